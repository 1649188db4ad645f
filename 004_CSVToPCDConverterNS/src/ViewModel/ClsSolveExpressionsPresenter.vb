' Shows the active part program's solvable expressions in a dockable pane and evaluates each
' expression against the part program's current command. ClsReadFromCommandPresenter gets the
' active part program through the CSV features presenter, builds a ClsSolveExpressions collection
' from its commands, and wraps that collection in a ListCollectionView grouped by function name.
' Each ClsSolveExpression holds the commands object, a function name and its parameters. Its
' command builds a call string, has a command wrapper solve it, and publishes the result through
' WrappedVariable. Option Compare Text makes string equality in this file ignore case.
Option Compare Text

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports AvalonDock.Presentation.ViewModel
Imports Common.Helper.nRelayCommand
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib

Namespace ViewModel
<Browsable(True)> _
Public Class ClsReadFromCommandPresenter
    Inherits PaneViewModel

    ''' <summary>
    ''' Prefix for the captions of the warning boxes shown by this class's error handlers.
    ''' </summary>
    Private ReadOnly ConstClassName As String = "ClsReadFromCommandPresenter"
    Private _CSVFeaturesPresenter As ViewModel_CSVFeatures

    Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
        Get
            Return _CSVFeaturesPresenter
        End Get
    End Property

    ''' <summary>
    ''' InitializeViewModel is not run here, so SolveExpressions and LCVSolveExpressions stay
    ''' Nothing.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' The steps run in order inside one Try: the presenter is stored before its VM_PCD chain is
    ''' read, and the collection must exist before the view wraps it. If any step throws, the
    ''' remaining steps are skipped and only a warning box appears, so SolveExpressions or
    ''' LCVSolveExpressions can stay Nothing.
    ''' </summary>
    Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim cnstr As String = String.Format("{0} - Sub New()", ConstClassName)
        Try
            Me._CSVFeaturesPresenter = _CSVFeaturesPresenter
            Dim partProg = Me.CSVFeaturesPresenter.VM_PCD.PCD.ActivePartProgram
            Me.SolveExpressions = New ClsSolveExpressions(partProg.Commands)
            Me.InitializeViewModel()
            Me.LCVSolveExpressions = New ListCollectionView(Me.SolveExpressions)
            ' Grouping reads a FunctionName property from each item, so the bound list shows one
            ' header per function name.
            Me.LCVSolveExpressions.GroupDescriptions.Add(New PropertyGroupDescription("FunctionName"))
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, cnstr, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private _SolveExpressions As ClsSolveExpressions
    Public Property SolveExpressions As ClsSolveExpressions
        Get
            Return Me._SolveExpressions
        End Get
        Set
            Me._SolveExpressions = Value
        End Set
    End Property

    Private _LCVSolveExpressions As ListCollectionView
    Public Property LCVSolveExpressions As ListCollectionView
        Get
            Return _LCVSolveExpressions
        End Get
        Set
            _LCVSolveExpressions = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the inherited pane title, close permission and icon; returns True only when all of them
    ''' succeed, and False after the failure has been shown in a warning box.
    ''' </summary>
    Private Function InitializeViewModel() As Boolean
        Dim success As Boolean = False
        Dim cnstr As String = String.Format("{0} - {1}", "ClsCADAccessViewPresenter", "InitializeViewModel")
        Try
            Title = "Read from Command"
            CanClose = True
            Dim imgConv As New ImageSourceConverter
            ' The pack URI names an image resource compiled into the application; if the result is
            ' not an ImageSource, TryCast gives Nothing and the pane has no icon.
            Dim imgObj = imgConv.ConvertFromInvariantString("pack://application:,,,/Images/ReadFromCommand.png")
            Me.IconSource = TryCast(imgObj, System.Windows.Media.ImageSource)
            success = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, cnstr, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return success
    End Function

    Private _Command_ReadCommand As RelayCommand
    Public ReadOnly Property Command_ReadCommand As RelayCommand
        Get
            If _Command_ReadCommand Is Nothing Then
                _Command_ReadCommand = New RelayCommand(Sub()
                                                            Dim cnstr As String = String.Format("{0} - {1}", ConstClassName, "Command_ReadCommand")
                                                            Try
                                                                Throw New NotImplementedException(cnstr)
                                                            Catch ex As Exception
                                                                CustomMessageBox.Show(ex.Message, cnstr, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                            End Try
                                                        End Sub, Function() True)

            End If
            Return _Command_ReadCommand
        End Get
    End Property

End Class

''' <summary>
''' A single function call that can be evaluated against a part program's commands; the name and
''' parameters are fixed at construction, and only WrappedVariable changes afterwards.
''' </summary>
Public Class ClsSolveExpression
    Implements INotifyPropertyChanged

    Private _Cmds As PCDLRN.Commands
    Public ReadOnly Property Cmds As PCDLRN.Commands
        Get
            Return Me._Cmds
        End Get
    End Property

    Private _FunctionName As String
    Public ReadOnly Property FunctionName As String
        Get
            Return Me._FunctionName
        End Get
    End Property

    Private _ParametersArray() As String
    <Browsable(False)>
    Public ReadOnly Property ParametersArray() As String()
        Get
            Return Me._ParametersArray
        End Get
    End Property

    ''' <summary>
    ''' Comma-joined copy of ParametersArray for display, for example X and Y give X,Y.
    ''' </summary>
    Private _Parameters As String
    Public ReadOnly Property Parameters As String
        Get
            Return Me._Parameters
        End Get
    End Property

    Sub New(_Cmds As PCDLRN.Commands, _FunctionName As String, _ParametersArray() As String)
        Me._Cmds = _Cmds
        Me._FunctionName = _FunctionName
        Me._ParametersArray = _ParametersArray
        Try
            ' String.Join throws on a Nothing array; the empty Catch then leaves Parameters as
            ' Nothing while the object is still created.
            Me._Parameters = String.Join(",", Me._ParametersArray)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Result of the latest evaluation; Nothing until Command_ReadFromCommand has run.
    ''' </summary>
    Protected _WrappedVariable As ClsVariableWrapper
    Public Property WrappedVariable As ClsVariableWrapper
        Get
            Return _WrappedVariable
        End Get
        Set
            _WrappedVariable = Value
            OnPropertyChanged("WrappedVariable")
        End Set
    End Property

    Private _Command_ReadFromCommand As RelayCommand
    ''' <summary>
    ''' Created on first access and cached, so every binding shares one command; its CanExecute
    ''' always returns True.
    ''' </summary>
    Public ReadOnly Property Command_ReadFromCommand As RelayCommand
        Get
            If _Command_ReadFromCommand Is Nothing Then
                _Command_ReadFromCommand = New RelayCommand(Sub()
                                                                ' The two trace lines bracket the solve, so its
                                                                ' duration can be read from the trace output.
                                                                Trace.WriteLine(String.Format("{0} : {1}", "Command_ReadFromCommand", Common.BasisKlassen.DateHelper.GetFormattedTime))
                                                                ' The expression is solved against whichever command
                                                                ' is current in Cmds when the command runs, not the
                                                                ' one current at construction.
                                                                Dim cmd As PCDLRN.Command = Me.Cmds.CurrentCommand
                                                                Dim clsCommand As New ClsCommandWrapper(cmd, Nothing)
                                                                Dim pcdVar As PCDLRN.Variable
                                                                Dim parametersList As New List(Of String)
                                                                For Each item In Me.ParametersArray.ToList
                                                                    ' Parameters are passed as quoted literals by
                                                                    ' default, but for a function named Function, in any
                                                                    ' case, they are passed unquoted. For example,
                                                                    ' GETTEXT with A and B gives GETTEXT("A","B"),
                                                                    ' Function with A and B gives Function(A,B), and an
                                                                    ' empty array gives GETTEXT().
                                                                    Dim itParam = String.Format("""{0}""", item)
                                                                    If Me.FunctionName.ToUpper = "Function".ToUpper Then
                                                                        itParam = item
                                                                    End If
                                                                    parametersList.Add(itParam)
                                                                Next
                                                                Dim pstrParameters As String = String.Join(",", parametersList)
                                                                Dim strFunctionExpression As String = String.Format("{0}({1})", Me.FunctionName, pstrParameters)
                                                                pcdVar = clsCommand.SolveExpression(strFunctionExpression)
                                                                ' Assigning through the property rather than the
                                                                ' field raises PropertyChanged, which refreshes
                                                                ' bound views with the new result.
                                                                Me.WrappedVariable = New ClsVariableWrapper(pcdVar)
                                                                Trace.WriteLine(String.Format("{0} Done at : {1}", "Command_ReadFromCommand", Common.BasisKlassen.DateHelper.GetFormattedTime))
                                                            End Sub, Function() True)

            End If
            Return _Command_ReadFromCommand
        End Get
    End Property

#Region "INotifyPropertyChanged"

    ''' <summary>
    ''' Raised only by the WrappedVariable setter, which is the one settable property of this class.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ' This method is called by the Set accessor of each property.  
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class
End Namespace
