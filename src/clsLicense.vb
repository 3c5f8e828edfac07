''' <summary>
''' Decides from the shared clsEnv fields whether the program may run. A VersionDate2 beginning with
''' "***" is passed through clsCriptDes3.CryptDesStrs, and a result equal to the two key constants
''' joined means licensed. Otherwise, on first use with the default key, the current time is
''' stamped, stored with "***" and saved. The result is then True only while the present time lies
''' from that stamp to EvaDays later, and any exception also gives True.
''' </summary>
Public Class clsLicense
    '*******************************************************************************
    '　キーの有効性のチェック
    '*******************************************************************************
    Public Shared Function LicCheck() As Boolean
        Dim ExName As String
        Dim ret As Boolean = True
        Dim FncName As String

        Dim st As New System.Diagnostics.StackTrace(False)
        ExName = st.GetFrame(0).GetMethod().ReflectedType.FullName
        FncName = st.GetFrame(0).GetMethod().Name
        Try
            System.IO.Directory.SetCurrentDirectory(System.AppDomain.CurrentDomain.BaseDirectory)
            Dim r As String
            r = clsEnv.Fields.VersionDate2
            If (r.IndexOf("***") = 0) And (r.Length > 3) Then
                r = r.Substring(3)
                r = clsCriptDes3.CryptDesStrs(r, False, "20050530")
            End If
            If (r = clsEnv.Licensekey1 & clsEnv.Licensekey2) Then
                ret = True
            Else
                ' Runs only while EvaFlag is False, so the stamp is written once, and r then holds
                ' the plain time text checked below.
                If (clsEnv.Fields.EvaFlag = False) And (r = clsEnv.DefLicensekey) Then
                    '評価期間中
                    r = Now.ToString("yyyy/MM/dd HH:mm:ss")
                    clsEnv.Fields.VersionDate2 = "***" & clsCriptDes3.CryptDesStrs(r, True, "20050530")
                    clsEnv.Fields.EvaFlag = True
                    clsEnv.serialize()
                End If

                '期限チェック
                If (r.Length = "yyyy/MM/dd HH:mm:ss".Length) _
                    AndAlso IsDate(r) Then
                    '現在の日時が初回使用日時と等しいか新しくて、
                    '初回使用日時から評価日数以内であれば表示
                    If (Now >= CDate(r)) And ((Now.AddDays(-clsEnv.EvaDays) <= CDate(r))) Then
                        ' A stamp three days old passes; one eight days old, or one later than the
                        ' present time, fails.
                        ret = True
                    Else
                        ret = False
                    End If
                Else
                    '無効な起動日時ならもう表示しない
                    ret = False
                End If
            End If
        Catch ex As Exception
            ret = True
        End Try

        Return ret
    End Function

End Class
