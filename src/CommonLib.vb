''' <summary>
''' Holds the application's shared settings as module-level strings and moves them to and from an
''' INI file next to the executable through the Windows profile-string API. ReadIni fills every
''' field from one section, using a default for any missing key. WriteIni saves the current values
''' back under the same section and key names. ReadIni therefore has to run before other code relies
''' on these fields. WriteError only shows a fixed message box.
''' </summary>
Module CommonLib
#Region "宣言"
    Public appname As String = "LANDANOR 会議室Log保存機 1.0d"

    Public userid As String = ""
    Public userpass As String = ""
    Public userfolder As String = ""
    Public userurl As String = ""
    Public landanor As String = ""
    Public logname As String = ""

#Region "InI File"

    Public Declare Auto Function WritePrivateProfileString Lib "KERNEL32.DLL" ( _
        ByVal lpAppName As String, _
        ByVal lpKeyName As String, _
        ByVal lpString As String, _
        ByVal lpFileName As String _
    ) As Integer

    Public Declare Auto Function GetPrivateProfileString Lib "KERNEL32.DLL" ( _
        ByVal lpAppName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As System.Text.StringBuilder, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String _
    ) As Integer

    Public Declare Auto Function GetPrivateProfileInt Lib "KERNEL32.DLL" ( _
        ByVal lpAppName As String, _
        ByVal lpKeyName As String, _
        ByVal nDefault As Integer, _
        ByVal lpFileName As String _
    ) As Integer
#End Region

#End Region

    Public Sub ReadIni()
        Dim iniReturn As New System.Text.StringBuilder
        ' This capacity is also passed as nSize, so a stored value longer than 255 characters
        ' comes back cut short. The one builder is reused for every key, and each call overwrites
        ' what the previous call left in it.
        iniReturn.Capacity = 256
        ' The path is built from the startup folder, so the settings file moves with the
        ' executable rather than following the working directory.
        Dim settingini As String = System.IO.Path.Combine(Application.StartupPath, "landanor.ini")

        ' The default string is returned only when the key or the file is absent; a key that is
        ' present but empty yields an empty string.
        GetPrivateProfileString("TORSANIX", "savedir", "C:\LANDANOR\", iniReturn, iniReturn.Capacity, settingini) : userfolder = iniReturn.ToString
        GetPrivateProfileString("TORSANIX", "id", "", iniReturn, iniReturn.Capacity, settingini) : userid = iniReturn.ToString
        GetPrivateProfileString("TORSANIX", "pass", "", iniReturn, iniReturn.Capacity, settingini) : userpass = iniReturn.ToString
        GetPrivateProfileString("TORSANIX", "landanor", "san17", iniReturn, iniReturn.Capacity, settingini) : landanor = iniReturn.ToString
        GetPrivateProfileString("TORSANIX", "url", "http://host.example/cgi-bin/", iniReturn, iniReturn.Capacity, settingini) : userurl = iniReturn.ToString
        GetPrivateProfileString("TORSANIX", "logname", "", iniReturn, iniReturn.Capacity, settingini) : logname = iniReturn.ToString
    End Sub

    Public Sub WriteIni()
        Dim settingini As String = System.IO.Path.Combine(Application.StartupPath, "landanor.ini")

        ' The key names match those read in ReadIni, so saving and then reading back returns each
        ' field as it was, within the 255-character read limit.
        WritePrivateProfileString("TORSANIX", "savedir", userfolder, settingini)
        WritePrivateProfileString("TORSANIX", "id", userid, settingini)
        WritePrivateProfileString("TORSANIX", "pass", userpass, settingini)
        WritePrivateProfileString("TORSANIX", "landanor", landanor, settingini)
        WritePrivateProfileString("TORSANIX", "url", userurl, settingini)
        WritePrivateProfileString("TORSANIX", "logname", logname, settingini)

    End Sub

    ''' <summary>
    ''' The message is fixed and the Sub takes no details, so callers must detect the failed write
    ''' themselves before calling it.
    ''' </summary>
    Public Sub WriteError()
        MsgBox("ファイルの書き込みに失敗しました")
    End Sub

End Module
