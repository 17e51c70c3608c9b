''' <summary>
''' Runs the jobs through Start.Main, as the command line starts them, against the Visual Studio
''' stand-in (its commands file named by VS_COMMANDS) and Mono's registry.
''' </summary>
Public Class StartTests
    Implements IDisposable

    ''' <summary>
    ''' Each test starts LoadBehavior at 3; remove is expected to leave 0 and repair 3.
    ''' </summary>
    Private Const S_ADDIN_KEY = "Software\Microsoft\VisualStudio\10.0\AddIns\AxtCS10.Connect"
    ''' <summary>
    ''' Initialized starts at 1; repair is expected to set it to 0, while remove leaves it at 1.
    ''' </summary>
    Private Const S_TOOLBARS_KEY = "Software\SyvoRix\CodeSMART 10\Settings\Toolbars"
    ''' <summary>
    ''' Created empty in the constructor; NothingChangesWhenVisualStudio2010IsNotInstalled deletes
    ''' it to make Visual Studio 2010 look absent.
    ''' </summary>
    Private Const S_SETUP_KEY = "Software\Microsoft\VisualStudio\10.0\Setup"
    ''' <summary>
    ''' Two of the four names begin with "AxtCS10.Connect."; those two are expected to go and the
    ''' other two to stay in their order.
    ''' </summary>
    Private ReadOnly m_sCommands() As String = {"File.Open", "AxtCS10.Connect.Options", "Edit.Copy", "AxtCS10.Connect.Find"}
    Private ReadOnly m_sCommandsFile As String = IO.Path.GetTempFileName()

    Public Sub New()
        Registry.CurrentUser.CreateSubKey(S_ADDIN_KEY).SetValue("LoadBehavior", 3)
        Registry.CurrentUser.CreateSubKey(S_TOOLBARS_KEY).SetValue("Initialized", 1)
        ' No value is written here, so the key is only created and its handle released.
        Registry.LocalMachine.CreateSubKey(S_SETUP_KEY).Close()
        IO.File.WriteAllLines(m_sCommandsFile, m_sCommands)
        ' Set before Start.Main runs, so that Commands, when it is built, reads this file.
        Environment.SetEnvironmentVariable("VS_COMMANDS", m_sCommandsFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKey(S_ADDIN_KEY)
        Registry.CurrentUser.DeleteSubKey(S_TOOLBARS_KEY)
        ' False lets Dispose pass when a test has already deleted this key.
        Registry.LocalMachine.DeleteSubKey(S_SETUP_KEY, False)
        IO.File.Delete(m_sCommandsFile)
    End Sub

    ''' <summary>
    ''' Runs Start.Main with the arguments. A timer closes each message box that opens and hands
    ''' any other window to oWork; returns the texts of the message boxes.
    ''' </summary>
    Private Function RunMain(ByVal sArgs() As String, Optional ByVal oWork As Action(Of Form) = Nothing) As List(Of String)
        Dim sShown As New List(Of String)
        ' Start.Main runs on this thread, so the ticks are only handled while a dialog or message
        ' box it opens pumps messages.
        Using oTimer As New Timer With {.Interval = 100}
            AddHandler oTimer.Tick,
                Sub()
                    ' The Tag marks a form as handled so later ticks skip it; ToList copies the
                    ' forms first because Close changes OpenForms.
                    For Each oForm In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible And f.Tag Is Nothing).ToList()
                        oForm.Tag = oForm
                        ' Only forms whose type has a private field named msgbox_text are treated
                        ' as message boxes.
                        Dim oText = oForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        If oText IsNot Nothing Then
                            sShown.Add(oText.GetValue(oForm))
                            oForm.Close()
                        ElseIf oWork IsNot Nothing Then
                            oWork(oForm)
                        End If
                    Next
                End Sub
            oTimer.Start()
            Start.Main(sArgs)
        End Using
        Return sShown
    End Function

    Private Sub AssertAddIn(ByVal iLoadBehavior As Integer, ByVal iInitialized As Integer, ByVal sCommands() As String)
        ' GetValue returns a boxed Object, so the expected Integer is compared as Object.
        Assert.Equal(Of Object)(iLoadBehavior, Registry.CurrentUser.OpenSubKey(S_ADDIN_KEY).GetValue("LoadBehavior"))
        Assert.Equal(Of Object)(iInitialized, Registry.CurrentUser.OpenSubKey(S_TOOLBARS_KEY).GetValue("Initialized"))
        Assert.Equal(sCommands, IO.File.ReadAllLines(m_sCommandsFile))
    End Sub

    <Fact>
    Public Sub WrongArgumentsShowTheSyntaxWithTheReasonAndChangeNothing()
        Dim sReasons = {"Incorrect number of parameters.",
                        "You can enter only 'devenv100' as the first parameter.",
                        "You can enter only 'repair' or 'remove' as second parameter."}
        ' Each row matches the reason at the same index: too few arguments, the wrong Visual
        ' Studio name, and an unknown action.
        Dim sArgs = {({"/devenv100"}), ({"/devenv90", "/remove"}), ({"/devenv100", "/delete"})}

        For i = 0 To 2
            Dim sShown = RunMain(sArgs(i))
            Assert.Equal(1, sShown.Count)
            Assert.StartsWith(sReasons(i) & vbCrLf & vbCrLf & "Syntax: CommandAssist10 /<vsName> /<action>", sShown(0))
        Next
        AssertAddIn(3, 1, m_sCommands)
    End Sub

    <Fact>
    Public Sub RemoveDeletesTheAddInCommandsAndDisablesIt()
        Assert.Empty(RunMain({"/devenv100", "/remove"}))
        AssertAddIn(0, 1, {"File.Open", "Edit.Copy"})
    End Sub

    <Fact>
    Public Sub RepairDeletesTheAddInCommandsAndRestoresItsLoadBehavior()
        ' The capitals check that the action is recognised regardless of case.
        Assert.Empty(RunMain({"/devenv100", "/REPAIR"}))
        AssertAddIn(3, 0, {"File.Open", "Edit.Copy"})
    End Sub

    <Fact>
    Public Sub DialogRemoveDeletesTheAddInCommands()
        Dim sShown = RunMain({},
            Sub(oForm)
                Dim frmX = CType(oForm, Form1)
                ' Selecting by the display text sets the combo box's Text, which btnAction_Click
                ' passes on as the Visual Studio name.
                frmX.cboVsName.SelectedItem = "Visual Studio 2010"
                frmX.btnRemove.PerformClick()
                frmX.Close()
            End Sub)

        Assert.Empty(sShown)
        AssertAddIn(0, 1, {"File.Open", "Edit.Copy"})
    End Sub

    <Fact>
    Public Sub NothingChangesWhenVisualStudio2010IsNotInstalled()
        Registry.LocalMachine.DeleteSubKey(S_SETUP_KEY)
        Assert.Empty(RunMain({"/devenv100", "/remove"}))
        AssertAddIn(3, 1, m_sCommands)
    End Sub
End Class
