' Builds the document panes for measurement programs in an AvalonDock workspace.
' ViewModel_Messprogramme walks the wrapped part programs held by the shared CSV features view
' model, reports each one to the progress sink, honours the cancellation token and adds one
' ViewModel_Messprogramm per program. Each pane takes its workspace, commands and PCD connection
' references from that shared view model. It then regroups its command tree so that commands
' between a frame-open and a frame-close hang under the frame-open node. Errors are shown in
' warning boxes rather than rethrown.
Option Strict On

Imports System.ComponentModel
Imports System.Windows
Imports AvalonDock.Presentation.ViewModel
Imports CSVConverter.Common
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.BasisKlassen
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.PCDWrapper
Imports Common.PCDCommandsMVVM
Imports Common.PCDCommandsMVVM.ViewModel_TreeView
Imports Common.PCDConnect
Imports Common.PCDConnect.PCD_State
Imports Common.PCDConnect.ViewModel
Imports Common.PCDInfo
Imports Common.WpfCustomControlLib
Imports PCDLRN


Namespace ViewModel
    Public Class ViewModel_Messprogramm
        Implements IAvalonPane, INotifyPropertyChanged

        ''' <summary>
        ''' Used as the caption prefix of the warning boxes shown by the constructor and
        ''' InitializeViewModel.
        ''' </summary>
        Const ConstClassName As String = "ViewModel_Messprogramm"


        ''' <summary>
        ''' Taken from CSVFeaturesView.VM_PCD in the constructor and used to look up
        ''' PCDConnectMessprogrammView.
        ''' </summary>
        Public Property PCDConnectView As Common.PCDConnect.ViewModel.ViewModel_PCDConnect

        ''' <summary>
        ''' The MessprogrammeView entry whose FullName equals WrappedPP.FullName, or Nothing when
        ''' none matches; more than one match makes SingleOrDefault throw, which the constructor
        ''' catches.
        ''' </summary>
        Public Property PCDConnectMessprogrammView As Common.PCDConnect.ViewModel.ClsMessprogrammView

        Public Property Commands As ViewModel_Commands
        ''' <summary>
        ''' Assigned first in the constructor because InitializeViewModel and the command tree both
        ''' read it.
        ''' </summary>
        Public Property WrappedPP As ClsPPWrapper
            Get
                Return _WrappedPP
            End Get
            Set(value As ClsPPWrapper)
                _WrappedPP = value
                OnPropertyChanged("WrappedPP")
            End Set
        End Property

        Public Property ExternalPCDCommandsView As Common.PCDCommandsMVVM.ViewModel_TreeView.ViewModel_PCDCommands
            Get
                Return _ExternalPCDCommandsView
            End Get
            Set(ByVal value As Common.PCDCommandsMVVM.ViewModel_TreeView.ViewModel_PCDCommands)
                _ExternalPCDCommandsView = value
                OnPropertyChanged("ExternalPCDCommandsView")
            End Set
        End Property

        ''' <summary>
        ''' Copied once from WrappedPP.IsModified at the end of the constructor; nothing in this
        ''' class keeps the two in step afterwards.
        ''' </summary>
        Public Property IsModified As Boolean
            Get
                Return _IsModified
            End Get
            Set(ByVal value As Boolean)
                _IsModified = value
                OnPropertyChanged("IsModified")
            End Set
        End Property

        Public Property IsModifiedText As String
            Get
                Return _IsModifiedText
            End Get
            Set(ByVal value As String)
                _IsModifiedText = value
                OnPropertyChanged("IsModifiedText")
            End Set
        End Property

        Public Property CSVFeaturesView As ViewModel_CSVFeatures

        Public Property WorkspaceView As ViewModel_Workspace

        Private _WrappedPP As ClsPPWrapper
        Private _ExternalPCDCommandsView As Common.PCDCommandsMVVM.ViewModel_TreeView.ViewModel_PCDCommands
        Private _IsModified As Boolean
        Private _IsModifiedText As String

        ''' <summary>
        ''' Delegates to CSVFeaturesView, so it throws NullReferenceException while CSVFeaturesView
        ''' is Nothing, as after the parameterless constructor.
        ''' </summary>
        Public ReadOnly Property Localize As LocalizeCSV
            Get
                Dim Retval As LocalizeCSV

                Retval = CSVFeaturesView.Localize
                Return Retval
            End Get
        End Property

        ''' <summary>
        ''' Leaves every reference Nothing and runs no initialisation, so Title stays
        ''' "Messprogramme" and IconSource stays unset.
        ''' </summary>
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Order matters: WrappedPP and CSVFeaturesView must be set before InitializeViewModel
        ''' reads Localize and WrappedPP.Name. Any exception is shown and swallowed, so the caller
        ''' still receives a partly initialised instance.
        ''' </summary>
        Public Sub New(ByRef _CSVFeaturesView As ViewModel_CSVFeatures, _WrappedPartProgram As ClsPPWrapper,
                       progress As IProgress(Of ClsStatusBarInfo), cancellationToken As System.Threading.CancellationToken)

            Dim strMethodeNAme As String = String.Format("{0} - Sub New(0)", ConstClassName)
            Dim tmpCommandList As List(Of ViewModel_TreeView_Base)

            Try
                WrappedPP = _WrappedPartProgram

                CSVFeaturesView = _CSVFeaturesView
                WorkspaceView = CSVFeaturesView.VM_AvalonWorkspace

                Commands = CSVFeaturesView.VM_Commands

                InitializeViewModel()

                ExternalPCDCommandsView = New Common.PCDCommandsMVVM.ViewModel_TreeView.ViewModel_PCDCommands(WrappedPP, progress, cancellationToken)
                tmpCommandList = CType(ExternalPCDCommandsView, ViewModel_TreeView_Base).Children.
                    Where(Function(y) y IsNot Nothing).OrderBy(Function(x) CType(x.wPCDCmd, ClsCommandWrapperBase).I).ToList

                Dim OpenFrame_Command As ViewModel_TreeView_Base = Nothing
                ' The root list is cleared so that only the regrouped nodes end up at the top
                ' level.
                CType(ExternalPCDCommandsView, ViewModel_TreeView_Base).Children.Clear()
                ' Example: [A, FRAME_OPEN F, B, C, FRAME_CLOSE, D] gives top-level A, F, D with B
                ' and C under F, and the close command itself is dropped. A second frame-open
                ' before a close becomes a new top-level parent, not a nested one.
                For Each _Value As ViewModel_TreeView_Base In tmpCommandList
                    Select Case _Value.wPCDCmd.Type
                        Case OBTYPE.FRAME_OPEN
                            OpenFrame_Command = _Value
                            CType(ExternalPCDCommandsView, ViewModel_TreeView_Base).Children.Add(_Value)

                        Case OBTYPE.FRAME_CLOSE
                            OpenFrame_Command = Nothing

                        Case Else
                            If OpenFrame_Command IsNot Nothing Then
                                OpenFrame_Command.Children.Add(_Value)
                            Else
                                CType(ExternalPCDCommandsView, ViewModel_TreeView_Base).Children.Add(_Value)
                            End If
                    End Select
                Next

                ' Selects the first top-level node; with no commands the selection is left
                ' untouched.
                If CType(ExternalPCDCommandsView, ViewModel_TreeView_Base).Children.Count > 0 Then
                    CType(ExternalPCDCommandsView, ViewModel_TreeView_Base).SelectedObject =
                        CType(ExternalPCDCommandsView, ViewModel_TreeView_Base).Children(0)
                End If

                PCDConnectView = CSVFeaturesView.VM_PCD
                ' String.Equals compares ordinally, so the full names must match exactly,
                ' including case.
                PCDConnectMessprogrammView = CType(PCDConnectView.MessprogrammeView.Where(Function(x) String.Equals(x.FullName, WrappedPP.FullName)).SingleOrDefault, ClsMessprogrammView)

                IsModified = WrappedPP.IsModified
            Catch ex As Exception
                ' Reports the failure and lets construction finish with whatever was assigned so
                ' far.
                CustomMessageBox.Show(ex.Message, strMethodeNAme, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Initialisierung der allgemeinen Daten im CSV-Viewmodel 
        ''' </summary>
        ''' <returns></returns>
        Private Function InitializeViewModel() As Boolean
            ' True only when both the title and the icon were set; the constructor ignores the
            ' result.
            Dim Retval As Boolean = False
            Dim strMethodeName As String = String.Format("{0} - {1}", ConstClassName, "InitializeViewModel")

            Try
                ' The format string uses only argument 1, so the title is just WrappedPP.Name,
                ' e.g. "Part1". Localize is still evaluated, so a missing CSVFeaturesView fails
                ' here.
                Title = String.Format("{1}", Localize.Title.Messprogramm, WrappedPP.Name)

                Dim imgConverter As New System.Windows.Media.ImageSourceConverter()

                ' Convert the invariant string to an image source
                Dim _objValue = CType(imgConverter.ConvertFromInvariantString("pack://application:,,,/Images/MeasurementRoutine.png"), System.Windows.Media.ImageSource)

                IconSource = TryCast(_objValue, System.Windows.Media.ImageSource)

                Retval = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return Retval

        End Function


#Region "DocumentClosing"

        ''' <summary>
        ''' Cached so the binding gets the same command instance on every read.
        ''' </summary>
        Protected _Command_CloseDocument As RelayCommand.RelayCommand

        Public ReadOnly Property Command_CloseDocument As RelayCommand.RelayCommand
            Get
                Dim strMethodName As String = String.Format("{0}- {1}", "ViewModel_ESF", "Command_CloseDocument")

                ' Created lazily on first access; CanExecute always returns True, whatever
                ' CanClose holds.
                If _Command_CloseDocument Is Nothing Then
                    _Command_CloseDocument = New RelayCommand.RelayCommand(
                        Sub()
                            Try
                                If WorkspaceView IsNot Nothing Then
                                    ' Removes this pane from the workspace's _files collection;
                                    ' without a workspace the command does nothing.
                                    WorkspaceView._files.Remove(Me)
                                End If
                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, strMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub, Function() True)
                End If
                Return _Command_CloseDocument
            End Get
        End Property

#End Region

#Region "Implementation Interface INotifiesPropertychanged"

#Region "PropertyChanged"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Callers pass the literal property name, which must match the property for bindings to
        ''' refresh.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub


#End Region

#End Region

#Region "Implementing IAvalonPane"

        Public Property ContentId As String Implements IAvalonPane.ContentId


        <Browsable(False)>
        Protected _IconSource As System.Windows.Media.ImageSource

        Public Property IconSource As System.Windows.Media.ImageSource Implements IAvalonPane.IconSource
            Get
                Return _IconSource
            End Get
            Set(value As System.Windows.Media.ImageSource)
                _IconSource = value
                OnPropertyChanged("IconSource")
            End Set
        End Property

        <Browsable(False)>
        Protected _IsSelected As Boolean

        Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged("IsSelected")
            End Set
        End Property

        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsActive As Boolean

        Public Property IsActive As Boolean Implements IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged("IsActive")
            End Set
        End Property

        ''' <summary>
        ''' Shown until InitializeViewModel replaces it with the program name.
        ''' </summary>
        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Title As String = "Messprogramme"

        ''' <summary>
        ''' Titel unter dem Fenster sichtbar wird
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Title As String Implements IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                OnPropertyChanged("Title")
            End Set
        End Property

        ''' <summary>
        ''' Panes are closable by default.
        ''' </summary>
        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanClose As Boolean = True

        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged("CanClose")
            End Set
        End Property

        ''' <summary>
        ''' Starts hidden until the docking layer sets it.
        ''' </summary>
        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVisible As Boolean = False

        Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged("IsVisible")
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Thread-aware observable collection of measurement-program panes that tracks whether it holds
    ''' any items through HasItems.
    ''' </summary>
    Public Class ViewModel_Messprogramme
        Inherits Common.MTObservableCollection.MTObservableCollection(Of ViewModel_Messprogramm)


        Public Property CSVFeaturesView As ViewModel_CSVFeatures
        Public Property StatusBarInfo As ClsStatusBarInfo
        Public Property WorkspaceView As ViewModel_Workspace
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _HasItems As Boolean

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Initialisierung von allen Messprogrammen
        ''' </summary>
        ''' <param name="_ViewCSVFeatures"></param>
        Public Sub New(ByRef _ViewCSVFeatures As ViewModel_CSVFeatures, progress As IProgress(Of ClsStatusBarInfo), cancellationToken As System.Threading.CancellationToken)
            ' Caption for the warning box shown when building the panes fails.
            Dim strMethodeNAme As String = String.Format("{0} - Sub New()", "ViewModel_Messprogramme")

            Try
                CSVFeaturesView = _ViewCSVFeatures
                WorkspaceView = CSVFeaturesView.VM_AvalonWorkspace

                ' Without part programs the collection stays empty and HasItems stays False.
                If CSVFeaturesView.WrappedPPs Is Nothing Then Exit Sub

                For Each _PP In CSVFeaturesView.WrappedPPs.WrappedPPList
                    ' Checked before each program; the OperationCanceledException is caught below,
                    ' leaving the panes already added in place. A cancellation raised inside a
                    ' pane's own constructor is caught by that constructor's general handler
                    ' instead.
                    cancellationToken.ThrowIfCancellationRequested()

                    ' The progress text is the program's ToString value.
                    Dim tmpStatusBarInfo As New ClsStatusBarInfo With {.Message = CStr(_PP.ToString)}
                    ' The null-conditional call lets callers pass Nothing for progress.
                    progress?.Report(tmpStatusBarInfo)

                    Dim _tmp As ViewModel_Messprogramm = New ViewModel_Messprogramm(CSVFeaturesView, _PP, progress, cancellationToken)
                    ' Add goes through the overridden InsertItem, which updates HasItems.
                    Me.Add(_tmp)
                Next

            Catch ex As OperationCanceledException
                ' do nothing
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strMethodeNAme, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public ReadOnly Property Localize As LocalizeCSV
            Get
                Dim Retval As LocalizeCSV

                Retval = CSVFeaturesView.Localize
                Return Retval
            End Get
        End Property

        ''' <summary>
        ''' The base insert runs outside the Try, so its failures propagate; after a successful
        ''' insert Count is at least 1, so HasItems becomes True.
        ''' </summary>
        Protected Overrides Sub InsertItem(index As Integer, item As ViewModel_Messprogramm)
            MyBase.InsertItem(index, item)
            Try
                If (Me.Count > 0) Then
                    Me.HasItems = True
                Else
                    Me.HasItems = False
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, String.Format("{0} - {1}", "ViewModel_Messprogramme", "InsertItem"), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Count is read after the removal, so removing the last pane sets HasItems to False;
        ''' failures of the base removal are caught and shown.
        ''' </summary>
        Protected Overrides Sub RemoveItem(index As Integer)
            Try
                Dim _value As ViewModel_Messprogramm = Items(index)
                MyBase.RemoveItem(index)

                If ((Me.Count > 0)) Then
                    Me.HasItems = True
                Else
                    Me.HasItems = False
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, String.Format("{0} - {1}", "ViewModel_Messprogramme", "RemoveItem"), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Set on every insert and remove, and it raises a notification even when the value does
        ''' not change.
        ''' </summary>
        Public Property HasItems() As Boolean
            Get
                Return _HasItems
            End Get
            Set(ByVal Value As Boolean)
                _HasItems = Value
                ' Uses the base collection's notification path, because this class has no
                ' PropertyChanged event of its own.
                MyBase.OnPropertyChanged(New PropertyChangedEventArgs("HasItems"))
            End Set
        End Property


    End Class

End Namespace
