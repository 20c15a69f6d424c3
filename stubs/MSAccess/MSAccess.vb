' Stand-in for Microsoft Access, a host program that can't be had here; it is not rebuilt.
' It does two things only: "/install N [Wow6432Node]" registers its own folder as Access N's
' InstallRoot, as Access's setup does, and "FILE" says that it opened the database FILE.
Module MSAccess

    Function Main(ByVal args() As String) As Integer
        ' InstallRoot paths end in the directory separator, so callers join MSAccess.exe directly.
        Dim ownFolder As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & System.IO.Path.DirectorySeparatorChar
        If args.Length >= 2 AndAlso args(0) = "/install" Then
            ' 32-bit Access on 64-bit Windows registers under Wow6432Node.
            Dim node As String = ""
            If args.Length >= 3 Then
                node = args(2) & "\"
            End If
            Microsoft.Win32.Registry.SetValue _
            ("HKEY_LOCAL_MACHINE\SOFTWARE\" & node & "Microsoft\Office\" & args(1) & ".0\Access\InstallRoot", "Path", ownFolder)
            Return 0
        End If
        Dim database As String = String.Join(" ", args)
        If Not System.IO.File.Exists(database) Then
            Console.WriteLine("Access in " & ownFolder & " can't find " & database)
            Return 1
        End If
        Console.WriteLine("Access in " & ownFolder & " opened " & database)
        Return 0
    End Function

End Module
