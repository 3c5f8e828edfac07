Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Steps shared by the tests: a new ALLUSERSPROFILE folder stands for a new install, and the
''' start runs clsEnv.initialize and clsLicense.LicCheck as clsMain.Main does.
''' </summary>
Module Install
    ''' <summary>
    ''' Each test starts here. Pointing ALLUSERSPROFILE at a new temp folder gives every test its
    ''' own empty settings location. Resetting the shared Fields and PHandle clears whatever an
    ''' earlier test left in that static state. This shared state is why the assembly attribute
    ''' turns off parallel test runs.
    ''' </summary>
    Public Function NewInstall() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Environment.SetEnvironmentVariable("ALLUSERSPROFILE", dir)
        clsEnv.Fields = New clsEnv.clsEnvF
        clsMain.PHandle = 0
        ' Tests read this file with File.ReadAllText to check what serialize wrote, so they pass
        ' only if it is the file that clsEnv writes under the new folder.
        Return Path.Combine(dir, "Application Data", "RalroLin", "BelneZo", "BelneZo.ini")
    End Function

    ''' <summary>
    ''' initialize must come before LicCheck so the check sees the loaded fields. The saver tests
    ''' rely on the result being kept in clsMain.LicenseOk.
    ''' </summary>
    Public Sub StartLikeMain()
        clsEnv.initialize()
        clsMain.LicenseOk = clsLicense.LicCheck()
    End Sub

    ''' <summary>
    ''' Stores an evaluation start daysAgo days before now, in the same "***"-prefixed, encrypted
    ''' form that the first licence test checks. For example, EvaDays + 1 puts the start one day
    ''' past the evaluation period. Fields is then reset so that the next initialize must read the
    ''' value back from the file.
    ''' </summary>
    Public Sub StoreStart(ByVal daysAgo As Integer)
        clsEnv.Fields.VersionDate2 = "***" & clsCriptDes3.CryptDesStrs(Now.AddDays(-daysAgo).ToString("yyyy/MM/dd HH:mm:ss"), True, "20050530")
        clsEnv.Fields.EvaFlag = True
        clsEnv.serialize()
        clsEnv.Fields = New clsEnv.clsEnvF
    End Sub

    ''' <summary>
    ''' DoEvents lets the form's pending load and paint work run before the tests inspect its label.
    ''' </summary>
    Public Function ShowSaver() As frmMain
        Dim f As New frmMain
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' OnKeyDown and OnMouseDown are protected members of Control, so they are reached by
    ''' reflection with NonPublic and Instance. A misspelt name makes GetMethod return Nothing, and
    ''' the call then fails.
    ''' </summary>
    Public Sub Raise(ByVal target As Control, ByVal method As String, ByVal args As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {args})
    End Sub
End Module

Public Class LicenseTests
    <Fact>
    Public Sub NewInstallStartsTheEvaluationAndStoresItsStartEncrypted()
        Dim ini As String = NewInstall()
        clsEnv.initialize()
        ' The default is captured after initialize but before LicCheck, so the inequality check
        ' below proves that LicCheck replaced it.
        Dim defaultKey As String = clsEnv.Fields.VersionDate2

        Assert.True(clsLicense.LicCheck())
        Assert.True(clsEnv.Fields.EvaFlag)
        Assert.StartsWith("***", clsEnv.Fields.VersionDate2)
        Assert.NotEqual(defaultKey, clsEnv.Fields.VersionDate2)
        Assert.Contains("VersionDate2=" & clsEnv.Fields.VersionDate2, File.ReadAllText(ini))
        ' Substring(3) drops the "***" prefix before decrypting with the same key string. A failed
        ' decrypt gives "", which IsDate rejects.
        Assert.True(IsDate(clsCriptDes3.CryptDesStrs(clsEnv.Fields.VersionDate2.Substring(3), False, "20050530")))
    End Sub

    <Fact>
    Public Sub StartOlderThanEvaDaysIsRefused()
        NewInstall()
        StoreStart(clsEnv.EvaDays + 1)
        clsEnv.initialize()
        Assert.False(clsLicense.LicCheck())
    End Sub

    <Fact>
    Public Sub UnreadableVersionDate2IsRefused()
        NewInstall()
        ' With no initialize call, Fields keeps the fresh defaults from NewInstall apart from this
        ' value, which is not Base64.
        clsEnv.Fields.VersionDate2 = "***not encrypted"
        Assert.False(clsLicense.LicCheck())
    End Sub
End Class

Public Class SettingsFileTests
    <Fact>
    Public Sub SerializedFieldsComeBackThroughInitialize()
        NewInstall()
        clsEnv.Fields.DefaultForeColor = &H123456
        clsEnv.Fields.DefaultBackColor = Color.Teal.ToArgb
        clsEnv.Fields.EvaFlag = True
        clsEnv.serialize()
        ' Replacing Fields before initialize proves the values come from the file rather than from
        ' memory.
        clsEnv.Fields = New clsEnv.clsEnvF

        clsEnv.initialize()
        Assert.Equal(&H123456, clsEnv.Fields.DefaultForeColor)
        Assert.Equal(Color.Teal.ToArgb, clsEnv.Fields.DefaultBackColor)
        Assert.True(clsEnv.Fields.EvaFlag)
    End Sub

    <Fact>
    Public Sub OldVersionDateIsResetAndSaved()
        Dim ini As String = NewInstall()
        ' The test expects initialize to replace this older value with VersionDateOrg in both
        ' memory and the file.
        clsEnv.Fields.VersionDate = "20010101000000"
        clsEnv.serialize()

        clsEnv.initialize()
        Assert.Equal(CStr(clsEnv.VersionDateOrg), clsEnv.Fields.VersionDate)
        Assert.Contains("VersionDate=" & clsEnv.VersionDateOrg, File.ReadAllText(ini))
    End Sub

    <Fact>
    Public Sub UnreadableValueMakesItWriteTheFieldsBack()
        Dim ini As String = NewInstall()
        clsEnv.serialize()
        ' Corrupts a single boolean. The test expects initialize to rewrite the file with the
        ' value it falls back to.
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("EvaFlag=False", "EvaFlag=maybe"))

        clsEnv.initialize()
        Assert.Contains("EvaFlag=False", File.ReadAllText(ini))
    End Sub
End Class

Public Class SaverTests
    <Fact>
    Public Sub PanelShowsMemoryAndCpuInTheStoredColoursAndAKeyClosesIt()
        NewInstall()
        ' &HFF00 is stored without an alpha byte. The label is expected to show &HFF00FF00, which
        ' is the same green made fully opaque.
        clsEnv.Fields.DefaultForeColor = &HFF00
        clsEnv.serialize()
        clsEnv.Fields = New clsEnv.clsEnvF
        StartLikeMain()

        Dim f As frmMain = ShowSaver()
        Assert.Contains("PHYSICAL MEMORY SIZE(MB)", f.lblMessage.Text)
        Assert.Contains("(TOTAL)", f.lblMessage.Text)
        Assert.Contains("CPU(%):PROCESS", f.lblMessage.Text)
        Assert.Equal(Color.FromArgb(&HFF00FF00).ToArgb, f.lblMessage.ForeColor.ToArgb)

        Raise(f, "OnKeyDown", New KeyEventArgs(Keys.Space))
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub RefusedLicenceShowsLicenseError()
        NewInstall()
        StoreStart(clsEnv.EvaDays + 1)
        StartLikeMain()

        Dim f As frmMain = ShowSaver()
        Assert.Contains("License Error...", f.lblMessage.Text)
        Assert.DoesNotContain("CPU(%):PROCESS", f.lblMessage.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub PreviewFillsTheHostWindowAndIgnoresInput()
        NewInstall()
        StartLikeMain()
        Dim host As New Form With {.FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(40, 30, 320, 240)}
        host.Show()
        Application.DoEvents()
        ' A nonzero PHandle switches the saver into preview mode inside this host window.
        clsMain.PHandle = host.Handle.ToInt32

        Dim f As frmMain = ShowSaver()
        ' In preview mode the form is expected to cover the host's area, starting at the host's
        ' top-left corner.
        Assert.Equal(New Rectangle(Point.Empty, host.Size), f.Bounds)
        ' SetParent returns the old parent: the form already sits in the host window.
        Assert.Equal(host.Handle.ToInt32, frmMain.SetParent(f.Handle.ToInt32, host.Handle.ToInt32))
        ' In preview, neither a mouse press nor a key may close the form.
        Raise(f.lblMessage, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Raise(f, "OnKeyDown", New KeyEventArgs(Keys.Space))
        Assert.False(f.IsDisposed)
        host.Close()
    End Sub
End Class

Public Class SettingsDialogTests
    <Fact>
    Public Sub OkStoresBothColoursAndCancelDiscardsThem()
        Dim ini As String = NewInstall()
        clsEnv.initialize()
        Dim f As New frmEnv
        f.Show()
        f.lblDefaultForeColor.BackColor = Color.Red
        f.lblDefaultBackColor.BackColor = Color.Blue
        ' Cancel after the labels' colours were changed must leave both fields at the fresh
        ' defaults.
        f.btnCancel.PerformClick()
        Assert.Equal(New clsEnv.clsEnvF().DefaultForeColor, clsEnv.Fields.DefaultForeColor)
        Assert.Equal(New clsEnv.clsEnvF().DefaultBackColor, clsEnv.Fields.DefaultBackColor)

        f = New frmEnv
        f.Show()
        f.lblDefaultForeColor.BackColor = Color.Red
        f.lblDefaultBackColor.BackColor = Color.Blue
        f.btnOK.PerformClick()
        ' Reloading from the file proves that OK wrote the colours taken from the labels'
        ' BackColor and then closed the dialog.
        clsEnv.Fields = New clsEnv.clsEnvF
        clsEnv.initialize()
        Assert.Equal(Color.Red.ToArgb, clsEnv.Fields.DefaultForeColor)
        Assert.Equal(Color.Blue.ToArgb, clsEnv.Fields.DefaultBackColor)
        Assert.True(f.IsDisposed)
    End Sub
End Class
