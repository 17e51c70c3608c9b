' Stand-in for Visual Studio 2010's automation object, which CreateObject("VisualStudio.DTE.10.0")
' finds when this DLL lies beside the program. Its commands are the lines of the text file that the
' environment variable VS_COMMANDS names. The members that the program does not call throw
' NotImplementedException or are empty auto-implemented properties.
<ProgId("VisualStudio.DTE.10.0")>
Public Class DTE
    Implements DTE2

    Public ReadOnly Property Commands As EnvDTE.Commands = New Commands() Implements DTE2.Commands, _DTE.Commands

    ''' <summary>Ends the session; the stand-in has no process of its own to close.</summary>
    Public Sub Quit() Implements DTE2.Quit, _DTE.Quit
    End Sub

    Public ReadOnly Property ActiveDocument As EnvDTE.Document Implements DTE2.ActiveDocument, _DTE.ActiveDocument
    Public ReadOnly Property ActiveSolutionProjects As Object Implements DTE2.ActiveSolutionProjects, _DTE.ActiveSolutionProjects
    Public ReadOnly Property ActiveWindow As EnvDTE.Window Implements DTE2.ActiveWindow, _DTE.ActiveWindow
    Public ReadOnly Property AddIns As EnvDTE.AddIns Implements DTE2.AddIns, _DTE.AddIns
    Public ReadOnly Property Application As EnvDTE.DTE Implements DTE2.Application, _DTE.Application
    Public ReadOnly Property CommandBars As Object Implements DTE2.CommandBars, _DTE.CommandBars
    Public ReadOnly Property CommandLineArguments As String Implements DTE2.CommandLineArguments, _DTE.CommandLineArguments
    Public ReadOnly Property ContextAttributes As EnvDTE.ContextAttributes Implements DTE2.ContextAttributes, _DTE.ContextAttributes
    Public ReadOnly Property Debugger As EnvDTE.Debugger Implements DTE2.Debugger, _DTE.Debugger
    Public Property DisplayMode As EnvDTE.vsDisplay Implements DTE2.DisplayMode, _DTE.DisplayMode
    Public ReadOnly Property Documents As EnvDTE.Documents Implements DTE2.Documents, _DTE.Documents
    Public ReadOnly Property DTE As EnvDTE.DTE Implements DTE2.DTE, _DTE.DTE
    Public ReadOnly Property Edition As String Implements DTE2.Edition, _DTE.Edition
    Public ReadOnly Property Events As EnvDTE.Events Implements DTE2.Events, _DTE.Events
    Public ReadOnly Property FileName As String Implements DTE2.FileName, _DTE.FileName
    Public ReadOnly Property Find As EnvDTE.Find Implements DTE2.Find, _DTE.Find
    Public ReadOnly Property FullName As String Implements DTE2.FullName, _DTE.FullName
    Public ReadOnly Property Globals As EnvDTE.Globals Implements DTE2.Globals, _DTE.Globals
    Public ReadOnly Property ItemOperations As EnvDTE.ItemOperations Implements DTE2.ItemOperations, _DTE.ItemOperations
    Public ReadOnly Property LocaleID As Integer Implements DTE2.LocaleID, _DTE.LocaleID
    Public ReadOnly Property Macros As EnvDTE.Macros Implements DTE2.Macros, _DTE.Macros
    Public ReadOnly Property MacrosIDE As EnvDTE.DTE Implements DTE2.MacrosIDE, _DTE.MacrosIDE
    Public ReadOnly Property MainWindow As EnvDTE.Window Implements DTE2.MainWindow, _DTE.MainWindow
    Public ReadOnly Property Mode As EnvDTE.vsIDEMode Implements DTE2.Mode, _DTE.Mode
    Public ReadOnly Property Name As String Implements DTE2.Name, _DTE.Name
    Public ReadOnly Property ObjectExtenders As EnvDTE.ObjectExtenders Implements DTE2.ObjectExtenders, _DTE.ObjectExtenders
    Public ReadOnly Property RegistryRoot As String Implements DTE2.RegistryRoot, _DTE.RegistryRoot
    Public ReadOnly Property SelectedItems As EnvDTE.SelectedItems Implements DTE2.SelectedItems, _DTE.SelectedItems
    Public ReadOnly Property Solution As EnvDTE.Solution Implements DTE2.Solution, _DTE.Solution
    Public ReadOnly Property SourceControl As EnvDTE.SourceControl Implements DTE2.SourceControl, _DTE.SourceControl
    Public ReadOnly Property StatusBar As EnvDTE.StatusBar Implements DTE2.StatusBar, _DTE.StatusBar
    Public Property SuppressUI As Boolean Implements DTE2.SuppressUI, _DTE.SuppressUI
    Public ReadOnly Property ToolWindows As ToolWindows Implements DTE2.ToolWindows
    Public ReadOnly Property UndoContext As EnvDTE.UndoContext Implements DTE2.UndoContext, _DTE.UndoContext
    Public Property UserControl As Boolean Implements DTE2.UserControl, _DTE.UserControl
    ''' <summary>
    ''' Version is Nothing in this stub, whereas Visual Studio 2010 reports "10.0".
    ''' </summary>
    Public ReadOnly Property Version As String Implements DTE2.Version, _DTE.Version
    Public ReadOnly Property WindowConfigurations As EnvDTE.WindowConfigurations Implements DTE2.WindowConfigurations, _DTE.WindowConfigurations
    Public ReadOnly Property Windows As EnvDTE.Windows Implements DTE2.Windows, _DTE.Windows

    Public ReadOnly Property IsOpenFile(ByVal ViewKind As String, ByVal FileName As String) As Boolean Implements DTE2.IsOpenFile, _DTE.IsOpenFile
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Properties(ByVal Category As String, ByVal Page As String) As EnvDTE.Properties Implements DTE2.Properties, _DTE.Properties
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' ExecuteCommand throws in this stub, unlike Visual Studio, which runs the named command.
    ''' </summary>
    Public Sub ExecuteCommand(ByVal CommandName As String, Optional ByVal CommandArgs As String = "") Implements DTE2.ExecuteCommand, _DTE.ExecuteCommand
        Throw New NotImplementedException()
    End Sub

    Public Function GetObject(ByVal Name As String) As Object Implements DTE2.GetObject, _DTE.GetObject
        Throw New NotImplementedException()
    End Function

    Public Function GetThemeColor(ByVal Element As vsThemeColors) As UInteger Implements DTE2.GetThemeColor
        Throw New NotImplementedException()
    End Function

    Public Function LaunchWizard(ByVal VSZFile As String, ByRef ContextParams() As Object) As wizardResult Implements DTE2.LaunchWizard, _DTE.LaunchWizard
        Throw New NotImplementedException()
    End Function

    Public Function OpenFile(ByVal ViewKind As String, ByVal FileName As String) As EnvDTE.Window Implements DTE2.OpenFile, _DTE.OpenFile
        Throw New NotImplementedException()
    End Function

    Public Function SatelliteDllPath(ByVal Path As String, ByVal Name As String) As String Implements DTE2.SatelliteDllPath, _DTE.SatelliteDllPath
        Throw New NotImplementedException()
    End Function
End Class

''' <summary>The commands: one for each line of the file that VS_COMMANDS names.</summary>
Public Class Commands
    Implements EnvDTE.Commands

    Private ReadOnly m_sFile As String = Environment.GetEnvironmentVariable("VS_COMMANDS")
    Private ReadOnly m_sNames As New List(Of String)

    Public Sub New()
        ' Without VS_COMMANDS the list stays empty, so enumeration yields no commands at all,
        ' unlike Visual Studio, which lists its own.
        If Not String.IsNullOrEmpty(m_sFile) Then
            m_sNames.AddRange(IO.File.ReadAllLines(m_sFile))
        End If
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements EnvDTE.Commands.GetEnumerator, IEnumerable.GetEnumerator
        Return m_sNames.Select(Function(sName) New Command(Me, sName)).ToList().GetEnumerator()
    End Function

    ''' <summary>Takes the command out and writes the file back without it.</summary>
    Friend Sub Delete(ByVal sName As String)
        m_sNames.Remove(sName)
        IO.File.WriteAllLines(m_sFile, m_sNames)
    End Sub

    ''' <summary>
    ''' Count is always 0 in this stub, unlike Visual Studio, where it gives the number of commands;
    ''' only enumerating the list reaches them here.
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements EnvDTE.Commands.Count
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Commands.DTE
    Public ReadOnly Property Parent As EnvDTE.DTE Implements EnvDTE.Commands.Parent

    Public Sub Add(ByVal Guid As String, ByVal ID As Integer, ByRef Control As Object) Implements EnvDTE.Commands.Add
        Throw New NotImplementedException()
    End Sub

    Public Function AddCommandBar(ByVal Name As String, ByVal Type As vsCommandBarType, Optional ByVal CommandBarParent As Object = Nothing, Optional ByVal Position As Integer = 1) As Object Implements EnvDTE.Commands.AddCommandBar
        Throw New NotImplementedException()
    End Function

    Public Function AddNamedCommand(ByVal AddInInstance As AddIn, ByVal Name As String, ByVal ButtonText As String, ByVal Tooltip As String, ByVal MSOButton As Boolean, ByVal Bitmap As Integer, ByRef ContextUIGUIDs() As Object, Optional ByVal vsCommandDisabledFlagsValue As Integer = 16) As EnvDTE.Command Implements EnvDTE.Commands.AddNamedCommand
        Throw New NotImplementedException()
    End Function

    Public Sub CommandInfo(ByVal CommandBarControl As Object, ByRef Guid As String, ByRef ID As Integer) Implements EnvDTE.Commands.CommandInfo
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Item throws in this stub, unlike Visual Studio, which returns the command for a name or an
    ''' index.
    ''' </summary>
    Public Function Item(ByVal index As Object, Optional ByVal ID As Integer = -1) As EnvDTE.Command Implements EnvDTE.Commands.Item
        Throw New NotImplementedException()
    End Function

    Public Sub Raise(ByVal Guid As String, ByVal ID As Integer, ByRef CustomIn As Object, ByRef CustomOut As Object) Implements EnvDTE.Commands.Raise
        Throw New NotImplementedException()
    End Sub

    Public Sub RemoveCommandBar(ByVal CommandBar As Object) Implements EnvDTE.Commands.RemoveCommandBar
        Throw New NotImplementedException()
    End Sub
End Class

''' <summary>One command, named by its line in the commands file.</summary>
Public Class Command
    Implements EnvDTE.Command

    Private ReadOnly m_oCommands As Commands

    Public Sub New(ByVal oCommands As Commands, ByVal sName As String)
        m_oCommands = oCommands
        Name = sName
    End Sub

    Public ReadOnly Property Name As String Implements EnvDTE.Command.Name

    Public Sub Delete() Implements EnvDTE.Command.Delete
        ' Deleting removes only the first line with this name and rewrites the whole commands
        ' file; Visual Studio instead removes the command from the environment.
        m_oCommands.Delete(Name)
    End Sub

    Public Property Bindings As Object Implements EnvDTE.Command.Bindings
    Public ReadOnly Property Collection As EnvDTE.Commands Implements EnvDTE.Command.Collection
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Command.DTE
    Public ReadOnly Property Guid As String Implements EnvDTE.Command.Guid
    Public ReadOnly Property ID As Integer Implements EnvDTE.Command.ID
    Public ReadOnly Property IsAvailable As Boolean Implements EnvDTE.Command.IsAvailable
    Public ReadOnly Property LocalizedName As String Implements EnvDTE.Command.LocalizedName

    Public Function AddControl(ByVal Owner As Object, Optional ByVal Position As Integer = 1) As Object Implements EnvDTE.Command.AddControl
        Throw New NotImplementedException()
    End Function
End Class
