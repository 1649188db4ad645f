' Backs a dockable pane where the user picks a probe file and chooses between creating a new MR
' and appending to the active MR. The workspace constructor takes the PCD connection and settings
' from the workspace's CSV features. It lists the .PRB files in the directory named by the current
' PCD user setting. It then restores the probe stored in the settings, or falls back to the first
' file found. A one-second timer keeps the append option enabled only while PCD has an active part
' program, and the OK command sets the dialog result on ParentWindow and broadcasts a close
' message for it.
Option Infer On
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Windows.Markup
Imports AvalonDock
Imports AvalonDock.Layout
Imports System.IO
Imports CommunityToolkit.Mvvm.Messaging

Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.PCDInfo
Imports Common.PCDConnect.ViewModel
Imports Common.PCDConnect.Model
Imports Common.Presentation.ViewModel
Imports Common.Helper.nRelayCommand

Namespace ViewModel

Public Class ClsWriteSectionPlanesToPCDView
    Inherits ViewModelBaseCommon
    Implements AvalonDock.Presentation.ViewModel.IAvalonPane 'This line is for avalondock


    ''' <summary>
    ''' Must be set before VM_CSVFeatures, Localize, VM_PCD or VM_CSVSettings are read, because all
    ''' of them resolve through this workspace.
    ''' </summary>
    Private VM_Workspace As ViewModel_Workspace
    Private VM_CSVSettings As ViewModel_Settings
    Private VM_PCD As ViewModel_PCDConnect
    Private Section As ViewModel_PCDConnect
    Private _DialogResult As Boolean?
    Private _ParentWindow As System.Windows.Window

#Region "Constructor"

    Public Sub New()
        ' This constructor is intentionally empty. Use it to make the IDE happy
    End Sub
    ''' <summary>
    ''' Any exception below is caught and shown as a warning box, so construction still completes
    ''' with the remaining steps skipped; for example, a missing probe directory leaves ProbeFiles
    ''' as Nothing and no probe selected.
    ''' </summary>
    Public Sub New(ByVal _VM_Workspace As ViewModel_Workspace)

        MyBase.New()

        Dim sSubName As String = $"{NameOf(ClsWriteSectionPlanesToPCDView)} - Sub New()"

        Try

            ' Assigned first because the next two lines read VM_CSVFeatures, which goes through
            ' VM_Workspace.
            VM_Workspace = _VM_Workspace
            VM_PCD = VM_CSVFeatures.VM_PCD
            VM_CSVSettings = VM_CSVFeatures.VM_CSVSettings

            IconSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Section_Cut_Planes.png"))

            _Title = Localize.MenuItems.MenuItem_SectionCutPlanes

            ' The pane adds itself to its own collection, so Files contains this view model.
            _files = New FilesCollection(_VM_Workspace)
            _files.Add(Me)

            ' Without a PCD instance the timer is never started and ProbeFiles stays Nothing, so
            ' appending remains disabled and create-new stays off.
            If VM_PCD.PCD Is Nothing Then Exit Sub

            If VM_PCD.PCD IsNot Nothing AndAlso VM_PCD.PCD.ActivePartProgram IsNot Nothing Then
                IsAppendToActiveMREnabled = True
            End If
            ' Create-new is the starting choice whether or not appending is enabled.
            IsCreateNewMR = True
            DispatcherTimerSub_UpdateViewOnOpenPartProgram()

            Dim PcdInfo As New ClsPCDInfo(VM_PCD.PCD.FullName)
            Dim sSection As String = "Option"
            Dim SKey As String = "LoadProbeUserSearchDirectory"
            Dim sGetValue As String = String.Empty
            ' Reads the probe search directory from the current user's PCD settings in section
            ' Option; an empty value aborts the rest of the setup through the catch below.
            sGetValue = PcdInfo.GetCurrentUserSetting(sSection, SKey)

            If String.IsNullOrEmpty(sGetValue) Then Throw New Exception($"String.IsNullOrEmpty(sGetValue)")

            Dim DirectoryWithonlyProbes As New DirectoryInfo(sGetValue)
            If Not DirectoryWithonlyProbes.Exists Then
                Throw New Exception($"Directory does not exist - {DirectoryWithonlyProbes.FullName}")
            End If

            ' The extension is upper-cased, so .prb and .Prb files match too; other files are
            ' ignored and subdirectories are not searched.
            ProbeFiles = DirectoryWithonlyProbes.GetFiles.Where(Function(x) String.Equals(x.Extension.ToUpper, ".PRB")).ToList

            If Not String.IsNullOrEmpty(VM_CSVSettings.SelectedProbeFile) Then

                ' Matches on the full path; the result is Nothing when the stored probe is no
                ' longer in the list, for example after the directory setting changed.
                Dim SelectedProbe = ProbeFiles.Where(Function(x) String.Equals(x.FullName, VM_CSVSettings.SelectedProbeFile)).SingleOrDefault

                If SelectedProbe IsNot Nothing Then
                    Me.SelectedProbe = SelectedProbe
                End If
            End If

            'set default
            If SelectedProbe Is Nothing AndAlso ProbeFiles.Count > 0 Then
                Me.SelectedProbe = ProbeFiles(0)
            End If

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, sSubName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#End Region 'Constructor

#Region "Properties"

    Public Property DialogResult() As Boolean?
        Get
            Return _DialogResult
        End Get
        Set(value As Boolean?)
            _DialogResult = value
        End Set
    End Property

    Public Property ParentWindow() As System.Windows.Window
        Get
            Return _ParentWindow
        End Get
        Set(value As Windows.Window)
            _ParentWindow = value
        End Set
    End Property

    Public Property ProbeFiles As List(Of FileInfo)
    Private _SelectedProbe As IO.FileInfo
    ''' <summary>
    ''' The setter stores the path in VM_CSVSettings before keeping it, so the next constructor run
    ''' can restore the choice; value must not be Nothing, since FullName is read.
    ''' </summary>
    Public Property SelectedProbe As IO.FileInfo
        Get
            Return _SelectedProbe
        End Get
        Set(value As IO.FileInfo)
            VM_CSVSettings.SelectedProbeFile = value.FullName
            _SelectedProbe = value
            OnPropertyChanged()
        End Set
    End Property

    Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
        Get
            Return VM_CSVFeatures.Localize
        End Get
    End Property


    Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures
        Get
            Return VM_Workspace.VM_CSVFeatures
        End Get
    End Property

    Public _files As FilesCollection
    Private _readonyFiles As ReadOnlyObservableCollection(Of Object) = Nothing
    ''' <summary>
    ''' The read-only wrapper is built once on first access and reflects later changes to _files, so
    ''' _files must already exist, as the workspace constructor ensures.
    ''' </summary>
    Public ReadOnly Property Files() As ReadOnlyObservableCollection(Of Object)
        Get
            If _readonyFiles Is Nothing Then
                _readonyFiles = New ReadOnlyObservableCollection(Of Object)(_files)
            End If
            Return _readonyFiles
        End Get
    End Property


    Private _IsAppendToActiveMR As Boolean
    Public Property IsAppendToActiveMR As Boolean
        Get
            Return _IsAppendToActiveMR
        End Get
        Set(value As Boolean)
            _IsAppendToActiveMR = value
            OnPropertyChanged()
        End Set
    End Property

    Private _IsAppendToActiveMREnabled As Boolean
    Public Property IsAppendToActiveMREnabled As Boolean
        Get
            Return _IsAppendToActiveMREnabled
        End Get
        Set(value As Boolean)
            _IsAppendToActiveMREnabled = value
            OnPropertyChanged()
        End Set
    End Property

    Private _IsCreateNewMR As Boolean
    Public Property IsCreateNewMR As Boolean
        Get
            Return _IsCreateNewMR
        End Get
        Set(value As Boolean)
            _IsCreateNewMR = value
            OnPropertyChanged()
        End Set
    End Property

#End Region 'Properties

#Region "Commands"

    <Browsable(False)>
    Protected _Command_Ok As RelayCommand
    ''' <summary>
    ''' Created once and always executable. ParentWindow must be assigned before it runs, because
    ''' its DialogResult is set. The CloseWindowMessage then goes to whatever recipients are
    ''' registered for it with the default messenger.
    ''' </summary>
    Public ReadOnly Property Command_Ok As RelayCommand
        Get
            If _Command_Ok Is Nothing Then
                _Command_Ok = New RelayCommand(Sub()
                                                   Me.DialogResult = True
                                                   ParentWindow.DialogResult = New System.Nullable(Of Boolean)(True)
                                                   WeakReferenceMessenger.Default.Send(New CSVToPCDConverter_NS.Messages.CloseWindowMessage(ParentWindow))
                                               End Sub, Function() True)
            End If
            Return _Command_Ok
        End Get
    End Property

#End Region 'Commands

#Region "Properties which are used to open PC-DMIS files"

    Public Property DispatcherTimer_UpdateViewOnOpenPartProgram As Services.IUITimerHandle
    ''' <summary>
    ''' Ticks every second, and the handle is kept in the property so the timer can be reached
    ''' later.
    ''' </summary>
    Private Sub DispatcherTimerSub_UpdateViewOnOpenPartProgram()

        DispatcherTimer_UpdateViewOnOpenPartProgram = Services.PresenterServices.CreateTimer(New TimeSpan(0, 0, 0, 1, 0), AddressOf UpdateViewOnOpenPartProgram)
        DispatcherTimer_UpdateViewOnOpenPartProgram.IsEnabled = True

    End Sub

    ''' <summary>
    ''' Polls PCD on each tick. With no part program open, appending is disabled and create-new is
    ''' forced on. When one opens, appending is enabled again, but IsAppendToActiveMR keeps whatever
    ''' value it had.
    ''' </summary>
    Private Sub UpdateViewOnOpenPartProgram()

        Dim sSubName As String = $"{NameOf(ViewModel_Workspace)} - {NameOf(UpdateViewOnOpenPartProgram)}"

        Try

            If VM_PCD.PCD.ActivePartProgram IsNot Nothing Then
                IsAppendToActiveMREnabled = True
            Else
                IsCreateNewMR = True
                IsAppendToActiveMREnabled = False
            End If

            ' Makes WPF re-evaluate CanExecute of bound commands after the flags change.
            System.Windows.Input.CommandManager.InvalidateRequerySuggested()

        Catch ex As Exception
            ' An error is shown on the tick that raised it; the timer is not stopped here, so
            ' later ticks run again.
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, sSubName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#End Region 'Properties which are used to open PC-DMIS Files

#Region "Interface Property Implementation"
    Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId

    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IconSource As ImageSource
    ''' <summary>
    ''' These pane properties raise PropertyChanged so AvalonDock's bound layout items follow
    ''' changes made in the view model.
    ''' </summary>
    Public Property IconSource As ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource
        Get
            Return _IconSource
        End Get
        Set(value As ImageSource)
            _IconSource = value
            OnPropertyChanged()
        End Set
    End Property

    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsSelected As Boolean
    Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            OnPropertyChanged()
        End Set
    End Property

    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsActive As Boolean
    Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
        Get
            Return _IsActive
        End Get
        Set(value As Boolean)
            _IsActive = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Replaced by the localized menu title in the workspace constructor; the parameterless
    ''' constructor keeps this default.
    ''' </summary>
    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Title As String = "Prüfplan"

    Public Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
            OnPropertyChanged()
        End Set

    End Property

    ''' <summary>
    ''' Starts False, and nothing in this class sets it to True.
    ''' </summary>
    Private _CanClose As Boolean = False
    Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)
            _CanClose = value
            OnPropertyChanged()
        End Set
    End Property


    ''' <summary>
    ''' Starts False, and nothing in this class changes it.
    ''' </summary>
    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsVisible As Boolean = False
    Public Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            _IsVisible = value
            OnPropertyChanged()
        End Set
    End Property

#End Region 'Interface Property Implementation

End Class

End Namespace
