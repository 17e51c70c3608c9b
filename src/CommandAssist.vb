' Removes an add-in's commands from Visual Studio 2010 through an automation session, started
' either from the command line or from a form. Start.Main copies the arguments into the shared
' array m_sArgs, which is read from index 1. With no arguments it runs Process interactively: the
' form's DoProcess event writes the action into m_sArgs(2) and then calls DoMain. With two valid
' arguments it runs Process unattended, which calls DoMain directly. DoMain confirms the
' installation in the registry, then DoMain_ForVsVersion disables the add-in's LoadBehavior, opens
' a DTE session, deletes the matching commands and quits, restoring LoadBehavior only for /repair.
Imports System.Runtime.InteropServices

Public Class Process
    Private m_bUnattended As Boolean
    Private m_bDevEnv10 As Boolean = False

    Public Sub New(ByVal unattended As Boolean, Optional ByVal devEnv10 As Boolean = False)
        m_bUnattended = unattended
        m_bDevEnv10 = devEnv10
    End Sub

    Public Sub Run()
        Try
            ' Instantiate Form.
            frmX = New Form1()

            If m_bUnattended Then
                ' Unattended, the form shrinks to its title bar and status strip, so only the
                ' status messages show, and TopMost keeps it above the IDE instance started later.
                frmX.Height = SystemInformation.CaptionHeight + SystemInformation.Border3DSize.Height + frmX.statusStrip1.Height
                frmX.TopMost = True
                ' Show is non-modal, so DoMain runs on this thread right after the form appears.
                frmX.Show()

                DoMain()
            Else
                ' ShowDialog blocks until the form closes; meanwhile the work runs through the
                ' DoProcess events handled below.
                frmX.ShowDialog()
            End If


            frmX.Close()
            frmX = Nothing
        Catch excp As Exception
            Start.ExceptionMessage("Exception in 'Process': ", excp)
        End Try
    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clause on frmX_DoProcess bind to whichever instance Run assigns
    ''' here.
    ''' </summary>
    Private WithEvents frmX As Form1

    ''' <summary>
    ''' Returns False only when reading the registry throws; otherwise it returns True. When the
    ''' flag is set, it is reset to whether the Setup key exists in the native or the Wow6432Node
    ''' view, so this can clear the flag but never set it.
    ''' </summary>
    Private Function ValidateInstalledDevEnvVersions()
        If m_bDevEnv10 Then
            Dim oRegHiveKey As Microsoft.Win32.RegistryKey

            Try
                oRegHiveKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\VisualStudio\10.0\Setup")

                If oRegHiveKey Is Nothing Then
                    ' VS 2010 x64
                    oRegHiveKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\Microsoft\VisualStudio\10.0\Setup")
                End If

            Catch excp As System.Security.SecurityException
                Start.ExceptionMessage("Security exception while reading registry. You probably run tool this from an untrusted location or account. Exiting.", excp)
                Return False
            Catch excp As Exception
                Start.ExceptionMessage("Exception while reading registry. Exiting.", excp)
                Return False
            End Try

            'if Vs2010 is installed in the machine
            m_bDevEnv10 = Not oRegHiveKey Is Nothing
            ' The key is only an existence test, so it is closed at once.
            If Not oRegHiveKey Is Nothing Then
                oRegHiveKey.Close()
            End If
        End If

        Return True
    End Function

    Private Sub DoMain()

        ' A registry failure ends the run here, so the repair step below is skipped too.
        If (Not ValidateInstalledDevEnvVersions()) Then
            Exit Sub
        End If

        If m_bDevEnv10 Then
            DoMain_ForVsVersion("10.0", "VisualStudio.DTE.10.0", "Visual Studio 2010")
        End If

        ' /repair was required for build 1091
        If Start.m_sArgs(2).ToLower.Equals("/repair") And m_bDevEnv10 Then
            ' This repair-only step resets Initialized to 0 under the current user's toolbar
            ' settings key; a failure to open or write is ignored, so a missing key just skips it.
            Dim rToolbars As Microsoft.Win32.RegistryKey = Nothing
            Try
                rToolbars = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SyvoRix\CodeSMART 10\Settings\Toolbars", True)
            Catch

            End Try
            If Not rToolbars Is Nothing Then
                Try
                    rToolbars.SetValue("Initialized", 0)
                Catch

                End Try
                rToolbars.Close()
            End If
        End If

    End Sub

    Private Sub DoMain_ForVsVersion(ByVal sRegVersionNumber As String, ByVal sPid As String, ByVal sDescriptiveVsVersion As String)
        Dim dteMain As EnvDTE80.DTE2 = Nothing
        ' Stays 0 when the add-in key is missing; the restore below is then skipped by its own
        ' Nothing check.
        Dim iInitialLoadBehavior As Integer = 0

        Dim rAddIn As Microsoft.Win32.RegistryKey = Nothing
        Try
            ' The key is opened writable because LoadBehavior is written twice; a missing key or
            ' an access error leaves Nothing and skips all LoadBehavior handling.
            rAddIn = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\VisualStudio\" & sRegVersionNumber & "\AddIns\AxtCS10.Connect", True)
        Catch
            rAddIn = Nothing
        End Try

        If Not rAddIn Is Nothing Then
            iInitialLoadBehavior = CType(rAddIn.GetValue("LoadBehavior", 0), Integer)

            ' Example: a stored 1 is written as 0 now and, under /repair, written back as 1 after
            ' the session closes; a stored 0 causes no write here.
            If iInitialLoadBehavior <> 0 Then
                Try
                    rAddIn.SetValue("LoadBehavior", 0)
                Catch excp As System.Security.SecurityException
                    Start.ExceptionMessage("Security exception while writing to the registry. A few errors may follow, but will do the job.", excp)
                Catch excp As Exception
                    Start.ExceptionMessage("Exception while writing to the registry. A few errors may follow, but will do the job.", excp)
                End Try
            End If
        End If

        frmX.UpdateStatus(sDescriptiveVsVersion & " - creating session...")
        Try
            ' CreateObject with the ProgID starts a new IDE instance; on failure dteMain stays
            ' Nothing and only the message box below follows.
            dteMain = CType(CreateObject(sPid), EnvDTE80.DTE2)
        Catch excp As System.Security.SecurityException
            Start.ExceptionMessage("Security exception while creating the VS object. Will not be able to do the job.", excp)
        Catch excp As Exception
            Start.ExceptionMessage("Exception while creating the VS object. Will not be able to do the job.", excp)
        End Try


        ' Without a session the commands stay, and /repair still restores the LoadBehavior below.
        If dteMain Is Nothing Then
            MsgBox("Could not create devenv.exe session", MsgBoxStyle.Critical, "Error")
        Else
            frmX.UpdateStatus(sDescriptiveVsVersion & " - session created")

            RemoveCodeSMART_UI(dteMain, sDescriptiveVsVersion & " - ")

            frmX.UpdateStatus(sDescriptiveVsVersion & " - closing session...")

            Try
                ' Errors from Quit are ignored because the commands were already deleted by then.
                dteMain.Quit()
            Catch

            End Try
        End If

        ' Only /repair puts the saved LoadBehavior back; /remove leaves the add-in disabled.
        If Start.m_sArgs(2).ToLower.Equals("/repair") Then
            If Not rAddIn Is Nothing Then
                Try
                    rAddIn.SetValue("LoadBehavior", iInitialLoadBehavior)
                Catch excp As System.Security.SecurityException
                    Start.ExceptionMessage("Security exception while writing to the registry. You will have to manually re-enable CodeSMART from the VS 'Add-in Manager'.", excp)
                Catch excp As Exception
                    Start.ExceptionMessage("Exception while writing to the registry. You will have to manually re-enable CodeSMART from the VS 'Add-in Manager'.", excp)
                End Try
            End If
        End If

        ' The key stays open until here because the restore above needs the same handle.
        If Not rAddIn Is Nothing Then
            rAddIn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Works in two passes: it collects the matches first, then deletes them, so the Commands
    ''' collection is not changed while it is being enumerated.
    ''' </summary>
    Private Sub RemoveCodeSMART_UI(ByVal dteMain As EnvDTE80.DTE2, ByVal StatusPart As String)
        Dim alRelevantCommands As New List(Of EnvDTE.Command)
        Dim sName As String
        frmX.UpdateStatus(StatusPart & "attempting to remove CodeSMART UI elements")
        For Each cmd As EnvDTE.Command In dteMain.Commands
            ' Reset on each pass so that a failed Name read leaves an empty string, which the
            ' length check skips.
            sName = ""
            Try
                sName = cmd.Name
            Catch

            End Try

            frmX.UpdateStatus(StatusPart & "analyzing command " & sName)
            If sName.Length > 0 Then
                ' The prefix match is case-sensitive, so only names beginning exactly with
                ' "AxtCS10" are removed.
                If sName.StartsWith("AxtCS10") Then
                    alRelevantCommands.Add(cmd)
                End If
            End If
        Next

        frmX.UpdateStatus(StatusPart & "removing CodeSMART commands")
        For Each cmd As EnvDTE.Command In alRelevantCommands
            ' Delete is not guarded; an exception stops the remaining deletes and leaves
            ' DoMain_ForVsVersion before the Quit and the LoadBehavior restore.
            cmd.Delete()

        Next
        frmX.UpdateStatus(StatusPart & "finished processing.")
    End Sub

    ''' <summary>
    ''' DoMain and DoMain_ForVsVersion read the action only from m_sArgs(2), so the form's choice is
    ''' written there first.
    ''' </summary>
    Private Sub frmX_DoProcess(ByVal vsName As String, ByVal IsRepair As Boolean) Handles frmX.DoProcess
        If IsRepair Then
            Start.m_sArgs(2) = "/repair"
        Else
            Start.m_sArgs(2) = "/remove"
        End If

        Select Case vsName
            Case "Visual Studio 2010"
                m_bDevEnv10 = True
            ' Any name other than exactly "Visual Studio 2010" clears the flag, and DoMain then
            ' does nothing.
            Case Else
                m_bDevEnv10 = False
        End Select

        DoMain()

    End Sub
End Class


Module Start
    ''' <summary>
    ''' Output Debug string kernel32
    ''' </summary>
    ''' <param name="lpOutputString">Sz to output</param>
    ''' <remarks>To view use dbmon or Debug Window from VB</remarks>
    Public Declare Sub ODS Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)
    Public S_EXCEPTION_CAPTION = "Exception in Command Assist"

    Const MAXNOPARAM = 6
    ''' <summary>
    ''' Indexes run from 0 to 6; arguments are stored from index 1, so m_sArgs(1) is the IDE switch,
    ''' m_sArgs(2) is the action and index 0 stays unused.
    ''' </summary>
    Public m_sArgs(MAXNOPARAM) As String
    ''' <summary>
    ''' This is separate from Process's own field; its value reaches Process only through the
    ''' constructor.
    ''' </summary>
    Private m_bDevEnv10 As Boolean = False

    Sub Main(ByVal CmdArgs() As String)

        Dim i, iParms As Integer
        Dim oP As Process = Nothing

        Try
            iParms = CmdArgs.GetLength(0)
            For i = 0 To iParms - 1
                Try
                    ' Example: with 7 arguments, i=6 writes index 7, which is out of range, so the
                    ' help box shows and Main exits before the count check.
                    m_sArgs(i + 1) = CmdArgs(i)
                Catch excp As Exception
                    ShowHelp("Exception while processing parameter. " & excp.Message)
                    Exit Sub
                End Try
            Next i
        Catch excp As Exception
            ShowHelp("Exception while processing the parameters. " & excp.Message)
            Exit Sub
        End Try

        ' With no arguments the form runs modally and waits for the user to choose.
        If iParms = 0 Then
            oP = New Process(False, False)
            oP.Run()
        ElseIf ParametersAreOK(iParms) Then
            oP = New Process(True, m_bDevEnv10)
            oP.Run()
        End If

        If Not oP Is Nothing Then
            oP = Nothing
        End If

    End Sub

    Private Function ParametersAreOK(ByVal iCount As Integer) As Boolean
        ' Only a count of 2 passes here, since Main has already handled 0.
        If iCount > 2 Or iCount = 1 Then
            ShowHelp("Incorrect number of parameters.")
            Return False
        End If

        ' Comparisons are lowercased, so "/DEVENV100" is accepted, but the leading slash is
        ' required even though the help text omits it.
        Select Case m_sArgs(1).ToLower
            Case "/devenv100"
                m_bDevEnv10 = True
            Case Else
                ShowHelp("You can enter only 'devenv100' as the first parameter.")
                Return False
        End Select

        If m_sArgs(2).ToLower.Equals("/repair") Or m_sArgs(2).ToLower.Equals("/remove") Then
        Else
            ShowHelp("You can enter only 'repair' or 'remove' as second parameter.")
            Return False
        End If

        Return True
    End Function

    Private Sub ShowHelp(Optional ByVal PrecedeWithThisText As String = "")
        If PrecedeWithThisText.Length > 0 Then
            ' Adds a blank line between the caller's text and the syntax help.
            PrecedeWithThisText &= vbCrLf & vbCrLf
        End If
        MsgBox(PrecedeWithThisText & _
               "Syntax: CommandAssist10 /<vsName> /<action>" & _
                Environment.NewLine() & Environment.NewLine() & _
                "<vsName> can be any of the following:" & _
                Environment.NewLine() & _
                "      devenv100" & _
                Environment.NewLine() & Environment.NewLine() & _
                "<action> can be any of the following:" & _
                Environment.NewLine() & _
                "      repair" & _
                Environment.NewLine() & _
                "      remove", _
               MsgBoxStyle.Information, "CodeSMART Command Assist")

    End Sub

    Public Sub ExceptionMessage(ByVal Msg As String, ByVal oE As Exception)
        ' The stack trace is appended for diagnosis; every caller passes the exception it caught,
        ' so oE is set.
        MessageBox.Show(Msg & _
            vbCrLf & vbCrLf & "Details: " & oE.Message & vbCrLf & oE.StackTrace, "Exception", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
End Module
