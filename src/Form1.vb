''' <summary>
''' On load, picks an Access version from marker .ini files beside the executable, reads that
''' version's install folder from the registry, and starts MSAccess.exe on the .mde that shares the
''' executable's base name. It waits for Access to close and then exits, so the form only serves as
''' the program's entry point.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' find out which Access versions are installed
        ' find DB start .ini
        Dim versionNumber As Integer = 0
        ' The checks run in ascending order with no early exit, so the last file found wins: with
        ' 2003.ini and 2010.ini both present, versionNumber ends as 14.
        Dim _iniFile As String = Application.StartupPath & "\2002.ini"
        If System.IO.File.Exists(_iniFile) = True Then
            versionNumber = 10
        End If
        _iniFile = Application.StartupPath & "\2003.ini"
        If System.IO.File.Exists(_iniFile) = True Then
            versionNumber = 11
        End If
        _iniFile = Application.StartupPath & "\2007.ini"
        If System.IO.File.Exists(_iniFile) = True Then
            versionNumber = 12
        End If
        _iniFile = Application.StartupPath & "\2010.ini"
        If System.IO.File.Exists(_iniFile) = True Then
            versionNumber = 14
        End If
        _iniFile = Application.StartupPath & "\2013.ini"
        If System.IO.File.Exists(_iniFile) = True Then
            versionNumber = 15
        End If
        Dim pathNormal As String = ""
        Dim pathNative As String = ""
        Dim pathx86 As String = ""

        ' With no marker file, the registry is probed for 10, 14, 12, then 11, and the first
        ' version with either path non-empty is kept. Version 15 is not among them.
        If versionNumber = 0 Then
            ' in case of emergency set 2002
            versionNumber = 10
            ' GetValue returns the default "" when the value is missing, and Nothing when the key
            ' is missing. VB's = treats Nothing as equal to "", so both cases count as not
            ' installed.
            pathNative = Microsoft.Win32.Registry.GetValue _
            ("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\" & versionNumber & ".0\Access\InstallRoot", "Path", "")
            pathx86 = Microsoft.Win32.Registry.GetValue _
            ("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\" & versionNumber & ".0\Access\InstallRoot", "Path", "")
            If pathNative = "" And pathx86 = "" Then
                versionNumber = 14
                pathNative = Microsoft.Win32.Registry.GetValue _
                ("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\" & versionNumber & ".0\Access\InstallRoot", "Path", "")
                pathx86 = Microsoft.Win32.Registry.GetValue _
                ("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\" & versionNumber & ".0\Access\InstallRoot", "Path", "")
            End If
            If pathNative = "" And pathx86 = "" Then
                versionNumber = 12
                pathNative = Microsoft.Win32.Registry.GetValue _
                ("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\" & versionNumber & ".0\Access\InstallRoot", "Path", "")
                pathx86 = Microsoft.Win32.Registry.GetValue _
                ("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\" & versionNumber & ".0\Access\InstallRoot", "Path", "")
            End If
            If pathNative = "" And pathx86 = "" Then
                versionNumber = 11
                pathNative = Microsoft.Win32.Registry.GetValue _
                ("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\" & versionNumber & ".0\Access\InstallRoot", "Path", "")
                pathx86 = Microsoft.Win32.Registry.GetValue _
                ("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\" & versionNumber & ".0\Access\InstallRoot", "Path", "")
            End If
        Else
            ' With a marker file, only that version is probed. If it has no key, both paths stay
            ' empty and the launch below falls into the Catch.
            pathNative = Microsoft.Win32.Registry.GetValue _
           ("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\" & versionNumber & ".0\Access\InstallRoot", "Path", "")
            pathx86 = Microsoft.Win32.Registry.GetValue _
           ("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\" & versionNumber & ".0\Access\InstallRoot", "Path", "")
        End If


        ' Drops the last four characters (".exe"), so C:\Apps\Tool.exe becomes C:\Apps\Tool, and
        ' the launch opens C:\Apps\Tool.mde.
        Dim ownName As String = Application.ExecutablePath.Substring(0, Application.ExecutablePath.Length - 4)
        ownName = ownName.Trim()
        ' The Wow6432Node path is preferred; the native path is used only when that one is empty.
        pathNormal = pathx86
        If pathNormal = "" Then
            pathNormal = pathNative
        End If
        ' The install path is joined directly to MSAccess.exe, so it relies on InstallRoot ending
        ' in a backslash. The file name goes as it is; the quotes keep spaces in the .mde path intact.
        Try
            Dim Prog As Process = Process.Start(pathNormal & "MSAccess.exe", """" & ownName & ".mde""")
            ' Blocks the UI thread until Access closes.
            Prog.WaitForExit()
        Catch ex As System.ComponentModel.Win32Exception
            ' No Access was found (the path is empty or holds no MSAccess.exe): say so, then exit.
            MessageBox.Show(pathNormal & "MSAccess.exe: " & ex.Message)
        End Try
        ' Runs on both success and failure, so the program always ends here.
        Application.Exit()

    End Sub

End Class
