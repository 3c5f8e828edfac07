' Keeps one shared clsEnvF holding two colours, an evaluation flag and two date or key strings,
' and stores it as the SETTINGS section of an INI file through the ANSI kernel32 profile calls.
' serialize and deserialize build the same path: ALLUSERSPROFILE (or the application base
' directory when it is empty), plus "Application Data\" before NT 6, plus the settings folder and
' file name. initialize only calls deserialize, which reads each key with the current field value
' as its default, so a missing file or key keeps the built-in value. When reading fails, or the
' stored VersionDate is below VersionDateOrg, deserialize writes the fields back through
' serialize.
Imports System.Text

''' <summary>
''' Holds the shared settings in Fields and keeps them in BelneZo.ini in a RalroLin\BelneZo folder
''' under the all-users profile.
''' </summary>
Public Class clsEnv

    ''' <summary>
    ''' The folder is created under the profile path, and the INI file sits directly inside it.
    ''' </summary>
    Private Const FLD_SETTINGS As String = "RalroLin\BelneZo"
    Private Const FIL_SETTINGS As String = "BelneZo.ini"

    '*******************************************************************************
    '　外部ライブラリ
    '*******************************************************************************
    Public Declare Ansi Function GetEnvironmentVariable Lib "kernel32.dll" Alias "GetEnvironmentVariableA" (ByVal lpName As String, ByVal lpBuffer As Byte(), ByVal nSize As Integer) As Integer
    ''' <summary>
    ''' Fills lpReturnedString with the key's value, or with lpDefault when the key or file is
    ''' absent; nSize must not exceed the StringBuilder's capacity, which is 1024 here.
    ''' </summary>
    Public Declare Ansi Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpSectName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' lpValue is a String, so callers passing Integer or Boolean fields rely on implicit
    ''' conversion, which writes True as the text "True".
    ''' </summary>
    Public Declare Ansi Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpSection As String, ByVal lpKeyName As String, ByVal lpValue As String, ByVal lpFileName As String) As Integer

    '*******************************************************************************
    '　環境情報
    '*******************************************************************************
    Public Class clsEnvF
        '　デフォルトフォアカラー
        Public DefaultForeColor As Integer = RGB(&HC0, &HC0, &HC0)
        '　デフォルトバックカラー
        Public DefaultBackColor As Integer = RGB(48, 0, &H0)

        ''' <summary>
        ''' deserialize reads this back with CBool, so stored text that CBool cannot convert makes
        ''' the read fail and the file is rewritten from memory.
        ''' </summary>
        Public EvaFlag As Boolean = False               '　評価中の印（１回だけ設定）
        ''' <summary>
        ''' Text initialised from the Int64 constant and compared numerically with it in
        ''' deserialize, so the stored value must convert to a number.
        ''' </summary>
        Public VersionDate As String = VersionDateOrg   '　更新確認用の最終更新日時
        ''' <summary>
        ''' The leading "***" is the marker LicCheck tests before it passes the rest to
        ''' clsCriptDes3.CryptDesStrs.
        ''' </summary>
        Public VersionDate2 As String = "***SpS/ss6latkCA7uG/Y+nSg=="     '　ライセンスキー（暗号化された評価開始日時）
    End Class
    ''' <summary>
    ''' Single shared instance read and changed by clsEnv, clsLicense and frmEnv; its initial values
    ''' are the defaults that deserialize falls back on.
    ''' </summary>
    Public Shared Fields As New clsEnvF

    ''' <summary>
    ''' The lowest VersionDate deserialize accepts; a lower stored value is replaced by this one and
    ''' saved.
    ''' </summary>
    Public Const VersionDateOrg As Int64 = 20090711000000

    ''' <summary>
    ''' LicCheck starts the evaluation period only when the processed VersionDate2 equals this value
    ''' and EvaFlag is still False.
    ''' </summary>
    Public Const DefLicensekey As String = "20090701010203"
    ''' <summary>
    ''' Number of days after the first-use stamp that LicCheck still returns True.
    ''' </summary>
    Public Const EvaDays As Integer = 7

    '　ライセンスキー．２つの文字列を併記する．
    Public Const Licensekey1 As String = "BelneZo"
    Public Const LicenseDummy1 As String = "BelneZo#20090701"
    Public Const LicenseDummy2 As String = "010203#RalroLin........"
    Public Const LicenseDummy3 As String = "RalroLin#20090701......"
    ''' <summary>
    ''' LicCheck treats the licence as valid only when the processed key equals Licensekey1
    ''' immediately followed by this value.
    ''' </summary>
    Public Const Licensekey2 As String = "@RalroLin"

    '*******************************************************************************
    '　初期処理
    '　＜内容＞
    '　・ここは常に呼ばれる
    '*******************************************************************************
    Public Shared Sub initialize()
        ' Loads the settings, creating the file from the defaults when it cannot be read.
        deserialize()
    End Sub

    '*******************************************************************************
    '　環境情報のファイル書き込み
    '*******************************************************************************
    Public Shared Sub serialize()
        Dim ErrMsg As String

        Dim AppDataPath As String = ""
        ' 1024 bytes, matching the nSize passed to GetEnvironmentVariable.
        Dim buff(1023) As Byte
        Dim fName As String
        ' The ANSI call fills raw bytes, which are decoded with the system's ANSI code page below.
        GetEnvironmentVariable("ALLUSERSPROFILE", buff, 1024)
        AppDataPath = System.Text.Encoding.Default.GetString(buff)
        '　余計なデータがセットされる場合があるのでバッファリミットまでで切る
        Dim limit As Integer = AppDataPath.IndexOf(ControlChars.NullChar)
        ' For example, "C:\ProgramData" followed by zero bytes becomes "C:\ProgramData", and the
        ' next step adds the trailing backslash.
        If (limit >= 0) Then AppDataPath = AppDataPath.Substring(0, limit)
        If (AppDataPath = "") Then
            ' An unset variable decodes to an empty string, so the settings go under the
            ' executable's folder; the NT-version step below still applies to this path.
            AppDataPath = System.AppDomain.CurrentDomain.BaseDirectory
        Else
            If (AppDataPath.Substring(AppDataPath.Length - 1, 1) <> "\") Then AppDataPath = AppDataPath + "\"
        End If
        Dim OS As System.OperatingSystem = Environment.OSVersion
        ' Before NT 6 the shared data folder is "Application Data" inside the all-users profile,
        ' while from NT 6 the variable already names the data folder.
        If Not (OS.Platform = PlatformID.Win32NT _
        And OS.Version.Major >= 6) Then
            AppDataPath = AppDataPath + "Application Data\"
        End If
        fName = AppDataPath & FLD_SETTINGS & "\" & FIL_SETTINGS

        Try
            If (System.IO.Directory.Exists(AppDataPath & FLD_SETTINGS) = False) Then
                System.IO.Directory.CreateDirectory(AppDataPath & FLD_SETTINGS)
            End If
            ' Changes the current directory for the whole process; LicCheck later sets it back to
            ' the base directory.
            System.IO.Directory.SetCurrentDirectory(AppDataPath & FLD_SETTINGS)
            Try
                ' The full path is passed, so each write is independent of the current directory,
                ' and the API creates the file when it is missing.
                WritePrivateProfileString("SETTINGS", "DefaultForeColor", Fields.DefaultForeColor, fName)
                WritePrivateProfileString("SETTINGS", "DefaultBackColor", Fields.DefaultBackColor, fName)
                WritePrivateProfileString("SETTINGS", "EvaFlag", Fields.EvaFlag, fName)
                WritePrivateProfileString("SETTINGS", "VersionDate", Fields.VersionDate, fName)
                WritePrivateProfileString("SETTINGS", "VersionDate2", Fields.VersionDate2, fName)
            Catch ex As Exception
                ErrMsg = "環境設定ファイル(" & fName & ")の書き込みに失敗しました。"
                Throw New Exception(ErrMsg, ex)
            Finally
            End Try
        Catch ex As Exception
            ErrMsg = "環境設定ファイル(" & fName & ")の書き込みに失敗しました。"
            Throw New Exception(ErrMsg, ex)
        End Try
    End Sub
    '*******************************************************************************
    '　環境情報のファイル読み込み
    '*******************************************************************************
    Public Shared Sub deserialize()
        Dim ErrMsg As String

        Dim AppDataPath As String = ""
        Dim buff(1023) As Byte
        Dim fName As String
        GetEnvironmentVariable("ALLUSERSPROFILE", buff, 1024)
        AppDataPath = System.Text.Encoding.Default.GetString(buff)
        '　余計なデータがセットされる場合があるのでバッファリミットまでで切る
        Dim limit As Integer = AppDataPath.IndexOf(ControlChars.NullChar)
        If (limit >= 0) Then AppDataPath = AppDataPath.Substring(0, limit)
        If (AppDataPath = "") Then
            AppDataPath = System.AppDomain.CurrentDomain.BaseDirectory
        Else
            If (AppDataPath.Substring(AppDataPath.Length - 1, 1) <> "\") Then AppDataPath = AppDataPath + "\"
        End If
        Dim OS As System.OperatingSystem = Environment.OSVersion
        If Not (OS.Platform = PlatformID.Win32NT _
        And OS.Version.Major >= 6) Then
            AppDataPath = AppDataPath + "Application Data\"
        End If
        fName = AppDataPath & FLD_SETTINGS & "\" & FIL_SETTINGS

        Try
            If (System.IO.Directory.Exists(AppDataPath & FLD_SETTINGS) = False) Then
                System.IO.Directory.CreateDirectory(AppDataPath & FLD_SETTINGS)
            End If
            System.IO.Directory.SetCurrentDirectory(AppDataPath & FLD_SETTINGS)
            Try
                ' One builder is reused for every key; each call overwrites its contents, and 1024
                ' is both its capacity and the nSize passed.
                Dim sBuff As New StringBuilder(1024)
                ' Val reads the leading number, so the default RGB(&HC0, &HC0, &HC0) stored as
                ' "12632256" comes back as 12632256, and text with no digits gives 0.
                GetPrivateProfileString("SETTINGS", "DefaultForeColor", CStr(Fields.DefaultForeColor), sBuff, 1024, fName)
                Fields.DefaultForeColor = Val(sBuff.ToString)
                GetPrivateProfileString("SETTINGS", "DefaultBackColor", CStr(Fields.DefaultBackColor), sBuff, 1024, fName)
                Fields.DefaultBackColor = Val(sBuff.ToString)
                GetPrivateProfileString("SETTINGS", "EvaFlag", CStr(Fields.EvaFlag), sBuff, 1024, fName)
                Fields.EvaFlag = CBool(sBuff.ToString)
                GetPrivateProfileString("SETTINGS", "VersionDate", Fields.VersionDate, sBuff, 1024, fName)
                Fields.VersionDate = sBuff.ToString
                GetPrivateProfileString("SETTINGS", "VersionDate2", Fields.VersionDate2, sBuff, 1024, fName)
                Fields.VersionDate2 = sBuff.ToString
            Catch ex As Exception
                ErrMsg = "環境設定ファイル(" & fName & ")の読み込みに失敗しました。"
                Throw New Exception(ErrMsg, ex)
            Finally
            End Try

            '検索開始日が正しくないものは初期化
            If (Fields.VersionDate < VersionDateOrg) Then
                ' The comparison converts the text to a number: a stored "20090601000000" is below
                ' 20090711000000, so the constant is put back and saved at once.
                Fields.VersionDate = VersionDateOrg
                serialize()
            End If

        Catch ex As Exception
            ' A read error or a failed comparison ends with the in-memory fields written out; if
            ' that write also fails, its exception leaves deserialize.
            serialize()
        End Try
    End Sub
End Class
