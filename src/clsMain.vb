' Entry point: loads the settings and the licence result, then acts on the first command-line
' argument. "/s" runs frmMain; "/p" first stores the handle given in the next argument. "/c" shows
' frmEnv owned by the window whose handle follows the colon, and any other argument, or none,
' shows frmEnv centred. Errors from loading or from the licence check are swallowed, which leaves
' LicenseOk True.
Imports System.Windows.Forms

Public Class clsMain

    '*******************************************************************************
    '　外部ライブラリ
    '*******************************************************************************
    Private Const GWL_HWNDPARENT As Integer = (-8)
    Public Declare Ansi Function SetWindowLong Lib "user32.dll" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    Public Shared PHandle As Integer = 0
    ''' <summary>
    ''' Starts True and becomes False only when LicCheck returns False.
    ''' </summary>
    Public Shared LicenseOk As Boolean = True

    '*******************************************************************************
    '　メインエントリー
    '*******************************************************************************
    <STAThread()> _
    Public Shared Sub Main()
        Try

            Try
                clsEnv.initialize()
                If (clsLicense.LicCheck = False) Then
                    LicenseOk = False
                End If
            Catch ex As Exception
            End Try

            Dim commands() As [String]
            'コマンドライン引数を配列にする
            commands = System.Environment.GetCommandLineArgs()
            '慣例に従い、commands(0)にはアプリケーションのパス名が取得される
            '引数が1個以上あることの確認
            If UBound(commands) >= 1 AndAlso commands(1).Length >= 2 Then
                ' Only the first two characters are compared, lower-cased, so "/S", "-s" and
                ' "/c:1234" all match.
                Select Case commands(1).Substring(0, 2).ToLower
                    Case "/s", "-s"
                        Application.Run(frmMain)
                        End
                    Case "/p", "-p"
                        If UBound(commands) >= 2 Then
                            ' Val gives 0 when the argument has no leading digits.
                            PHandle = Val(commands(2))
                        End If
                        Application.Run(frmMain)
                        End
                    Case "/c", "-c"
                        Dim i As Integer = commands(1).IndexOf(":")
                        ' In "/c:1234" the colon is at index 2, so PHandle becomes 1234; without a
                        ' colon it stays 0.
                        If (i >= 0) Then PHandle = Val(commands(1).Substring(i + 1))
                        ' Reading Handle creates the form's window before ShowDialog, so the owner
                        ' can be set first.
                        SetWindowLong(frmEnv.Handle, GWL_HWNDPARENT, PHandle)
                        frmEnv.ShowDialog()
                        End
                End Select
            End If

            frmEnv.StartPosition = FormStartPosition.CenterScreen
            frmEnv.ShowDialog()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
