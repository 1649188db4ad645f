' Presents the section cut planes found among the features and operations as a dockable pane. The
' user can filter them by car side, group them by set or source file, and write them as auto
' planes into the active part program or a newly created one. The constructor links each feature
' to a shared section cut plane whose plane passes within 0.1 of the feature's center point, then
' builds two views: a grid view with one entry per plane ID and a view that shows only selected
' planes. The write command checks the license, optionally verifies the active program, asks where
' to write, loads IPD defaults and then starts the BackgroundWorker. DoWork inserts the planes,
' ProgressChanged updates the status bar and RunWorkerCompleted restores the UI, all relying on
' the state the command prepared beforehand.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports AvalonDock.Presentation.ViewModel
Imports Common.BasisKlassen
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Microsoft.WindowsAPICodePack.Dialogs

Namespace ViewModel
Public Class SectionCutPlanesView
    Inherits List(Of ClsCSVFeature)
    Implements IAvalonPane, INotifyPropertyChanged

    ' DI service (default = real WPF)
    Private Shared s_windowService As IWindowService = New WpfWindowService()

    ''' <summary>
    ''' Replaces the dialog service for every instance at once, because the field is Shared; the
    ''' write command uses it to show the measurement routine selection dialog, so a test can swap
    ''' in a fake here before any write. Nothing is rejected with an exception.
    ''' </summary>
    Public Shared Sub SetWindowService(windowService As IWindowService)
        ArgumentNullException.ThrowIfNull(windowService, NameOf(windowService))
        s_windowService = windowService
    End Sub

    Private Const ConstClassName = "SectionCutPlanesView"

    ''' <summary>
    ''' References to the surrounding view models are copied once in the constructor; the
    ''' parameterless constructor leaves all of them, and every view, unset.
    ''' </summary>
    Private VM_Workspace As ViewModel_Workspace
    Private VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    Private VM_MainWindow As ViewModel_MainWindow
    Private VM_CSVSettings As ViewModel_Settings

    Private StatusBarInfo As New ClsStatusBarInfo

    ''' <summary>
    ''' Created and wired to the three Bw handlers in the constructor and reused for every write; a
    ''' write request while it is busy cancels it instead of starting again.
    ''' </summary>
    Public Property AsyncWorker As BackgroundWorker

    ''' <summary>
    ''' Full path chosen in the save dialog of the write command and read later by DoWork when a new
    ''' measurement routine must be created.
    ''' </summary>
    Private SelectedMeasurementRoutine As String

#Region "PCDWrapper"
    ''' <summary>
    ''' Set by the write command so that it can look up part programs that are already open under
    ''' the chosen file name.
    ''' </summary>
    Private wPCD As WrapperPCDApplication
    Private SelectedMRIsOpenedAlready As ClsPPWrapper
#End Region

    Public Delegate Sub SelectedItemsChangedDelegate(_LCVSelectedItems As ListCollectionView)

    ''' <summary>
    ''' Shared, so handlers receive the selected-items view from whichever instance raises it in the
    ''' selection changed command.
    ''' </summary>
    Public Shared Event SelectedItemsChangedEvent As SelectedItemsChangedDelegate


    ''' <summary>
    ''' Holds one entry per shared-plane reference, so the same plane can appear more than once; it
    ''' is the source of LCVSelectedItems, not of the grid view.
    ''' </summary>
    Dim ObservableSectionCutPlanesCollection As ObservableCollection(Of ViewModel_CSVFeature)


    Public Sub New()
        'Für ADock alles als Überladung
    End Sub

    ''' <summary>
    ''' Builds all views from the features-and-operations view passed in; the order matters because
    ''' the SelectedCarSide assignment near the end needs CollectionView_SectionCutPlanes to exist
    ''' already. Any exception is shown in a message box and leaves the pane partly initialized.
    ''' </summary>
    Public Sub New(ByVal _VM_Workspace As ViewModel_Workspace, _LCVFeatureAndOperation As ListCollectionView)
        Dim ActMethodBase As String = $"{ConstClassName} - Sub New()"

        Try
            VM_Workspace = _VM_Workspace
            VM_CSVFeatures = VM_Workspace.VM_CSVFeatures
            VM_CSVSettings = VM_CSVFeatures.VM_CSVSettings
            VM_PCD = VM_CSVFeatures.VM_PCD
            Localize = VM_CSVFeatures.Localize
            VM_MainWindow = VM_CSVFeatures.VM_MainWindow
            VM_StatusBar = VM_MainWindow.VM_StatusBar
            CollectionView_FeatureAndOperation = _LCVFeatureAndOperation


            ' The wait cursor is set and events are pumped so the cursor is visible before the
            ' matching and view building below block the UI thread.
            VM_MainWindow.Cursor = Cursors.Wait
            PresenterServices.PumpEvents()


            ' Loaded as a WPF pack resource from the CSVToPCDConverter assembly, so the image must
            ' be compiled into that assembly.
            Me.IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Section_Cut_Planes.png"))

            Me._Title = Localize.MenuItems.MenuItem_SectionCutPlanes

            'Liste und Filter anlegen für die Gemeinschaftsfeatures
            Dim CSVFeature_NewList = CollectionView_FeatureAndOperation.SourceCollection.Cast(Of ViewModel_FeatureAndOperation).ToList

            ' Maps each grouping option to its localized label; the pane binds to it through
            ' GroupingOptionList.
            GroupingDictionary = New Dictionary(Of ENUM_GROUPING_SECTIONCUTPLANES, String) From {
                {ENUM_GROUPING_SECTIONCUTPLANES.OFF, Localize.Enumeration.ENUM_GROUPINGOPTION_OFF},
                {ENUM_GROUPING_SECTIONCUTPLANES.SETS, Localize.Enumeration.ENUM_GROUPINGOPTION_SET},
                {ENUM_GROUPING_SECTIONCUTPLANES.FILE, Localize.Enumeration.ENUM_GROUPINGOPTION_FILE}
            }

            ' Materialized before the loop, so features that receive a plane reference inside the
            ' loop do not join this list; only features that already carried a plane are treated
            ' as shared planes.
            Dim CSVFeature_CommonList = CSVFeature_NewList.Where(Function(x) x.VM_SectionCutPlane IsNot Nothing).ToList

            'Hier eine Korrektur der SectionCutPlaneListe durchführen
            'Zuerst wird eine Liste aus allen EinzelfeaturesListe erstellt
            'Diese enthält Querverweise auf die Gemeinschaftsfeatures, Mehrdeutig!
            'Dann wird die Korrekte Liste aus allen FeaturesandOperations immer wenn es ein Feature ist, auf die Mehrdeutigen referenzierten Feature der Gemeinschaftsebene gemappt
            'So wird dafür gesorgt, dass jedes verweis SectionCutPlane auf eine FeatureandOperation aus der ExecuteioneListe geht, obwohl diese auf Gemeinsamer Ebene angelegt sind, das ist bei der Erkennung Wichtig.

            For Each FeatureandOperation In CSVFeature_NewList

                'Gruppiert und referenzierung aufbauen
                For Each SectionCutPlane In CSVFeature_CommonList

                    ' Each shared plane is rebuilt from its feature's point and vector so that the
                    ' distance test below works against the real geometric plane.
                    Dim RefCSVFeature = SectionCutPlane.VM_SectionCutPlane.CSVFeature
                    Dim PlaneRefered = New Plane(RefCSVFeature.Point, RefCSVFeature.Vector, "")

                    'Teurer Vergleich, aber es soll sichergestellt werden das beide den gleichen Punkt mit Orientierung haben
                    If Structures.Point3.DistancePointPlane(FeatureandOperation.GetCenterPoint, PlaneRefered) < 0.1 AndAlso
                        FeatureandOperation.VM_SectionCutPlane Is Nothing Then

                        ' Only the first shared plane within 0.1 is taken, because the Nothing
                        ' check blocks later matches; a center point 0.05 from the plane is
                        ' linked, one 0.2 away is not.
                        FeatureandOperation.VM_SectionCutPlane = SectionCutPlane.VM_SectionCutPlane

                    End If
                Next

            Next

            ' One group description instance, grouping by SetID, is shared by all the
            ' referenced-by views created below.
            Dim PgD = New PropertyGroupDescription("SetID")

            ' ToList never returns Nothing, so this branch always runs and the grid view is always
            ' created, even for an empty list.
            If CSVFeature_CommonList IsNot Nothing Then

                Dim CSVFeature_SectionCutPlanes = CSVFeature_CommonList.Select(Function(x) x.VM_SectionCutPlane).ToList

                '****************Observable Collection Grid View*******************************
                'Observable Daten und Collection Anlegen, die später bei Änderung der Operationen Aktualisiert werden
                ObservableSectionCutPlanesCollection = New ObservableCollection(Of ViewModel_CSVFeature)(CSVFeature_SectionCutPlanes)

                'Jetzt detailiertere Gruppierbare Liste für DataGrip und Co
                For Each SectionCutPlane In CSVFeature_SectionCutPlanes

                    'Zuerst erstmal alle verweise in jeder SectionCutPlane anlegen
                    Dim LVWReferencedList = CSVFeature_CommonList.Where(Function(x) String.Equals(x.VM_SectionCutPlane.ID, SectionCutPlane.ID)).ToList

                    ' Each plane gets every shared-list entry whose plane ID equals its own, both
                    ' as a plain list and as a view grouped by SetID. A plane listed several times
                    ' receives the same result each time.
                    SectionCutPlane.SectionCutPlaneIsReferencedByList = LVWReferencedList
                    SectionCutPlane.LCVSectionCutPlaneIsReferencedBy = New ListCollectionView(LVWReferencedList)
                    SectionCutPlane.LCVSectionCutPlaneIsReferencedBy.GroupDescriptions.Add(PgD)

                    ' The value computed here is not read anywhere.
                    Dim i = LVWReferencedList.Count

                Next

                'Die Daten Anzeigen View auf die Collection, dann wird Gruppiert, dann die DatenView auf die Anzeigecollection erzeugen
                'es gibt drei Ansichten, diese erhalte ich in der Datenansicht. einmal View auf die ObservableCollection nach der nötigen Filterung. Danach mit der DatenView später die übergeordnete 

                'Achtung es werden nur die Selektieren angezeigt
                LCVSelectedItems = New ListCollectionView(ObservableSectionCutPlanesCollection) With {
                    .Filter = Function(de As ViewModel_CSVFeature) de.IsSelected
                }

                'Die Gruppierungsansicht:
                Dim GroupedSectionCutPlanes = CSVFeature_SectionCutPlanes.GroupBy(Function(x) x.ID).Select(Function(y) y.First).ToList
                ' The value computed here is not read anywhere.
                Dim GroupCount = GroupedSectionCutPlanes.Count

                ' GroupBy keeps the first-seen order and First keeps one plane per ID, so with IDs
                ' A, B, A the grid shows the first A and B.
                CollectionView_SectionCutPlanes = New ListCollectionView(GroupedSectionCutPlanes)

                If CSVFeature_SectionCutPlanes.Count > 0 Then
                    ' Because GroupBy keeps order, the plane marked here is also the first row of
                    ' the grid before the car-side filter applies.
                    CSVFeature_SectionCutPlanes.FirstOrDefault.IsSelectedItem = True
                End If

            End If

            ' Assigning through the property runs its setter, which installs the car-side filter
            ' and refreshes the grid view.
            Me.SelectedCarSide = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.SelectedCarSide


            ' The value computed here is not read anywhere.
            Dim Anzahl = CSVFeature_NewList.Count

            ' Instantiate the BackgroundWorker
            AsyncWorker = New BackgroundWorker()

            ' Create and assign an event handler for the ProgressChanged event
            AddHandler AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged

            ' Create and bind an event handler RunWorkerCompleted
            AddHandler AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted

            ' Create an event handler DoWork
            AddHandler AsyncWorker.DoWork, AddressOf BwAsync_DoWork

            ' Enable progress reporting
            AsyncWorker.WorkerReportsProgress = True
            ' Cancellation must be enabled because a second write request calls CancelAsync, which
            ' DoWork polls before each plane.
            AsyncWorker.WorkerSupportsCancellation = True

            ' The arrow cursor is restored only on success; after an exception the wait cursor set
            ' at the top stays.
            VM_MainWindow.Cursor = Cursors.Arrow
            PresenterServices.PumpEvents()

        Catch ex As Exception
            ' Exceptions in construction are reported here rather than rethrown, so the pane can
            ' exist with views still unset.
            CustomMessageBox.Show(ex.Message, ActMethodBase)

        End Try

    End Sub

#Region "Properties"

    '*****************Observable Collection Grid View*******************************
    Public Property CollectionView_SectionCutPlanes As ListCollectionView 'Mit dieser eine Ansicht aus der ObservableCollection ggf mit der Gruppierung der Connections

    Private _LCVSelectedItems As ListCollectionView
    ''' <summary>
    ''' Raising the change on replacement lets bindings pick up the new view; the constructor's
    ''' assignment is the only replacement in this class.
    ''' </summary>
    Public Property LCVSelectedItems As ListCollectionView
        Get
            Return _LCVSelectedItems
        End Get
        Set
            _LCVSelectedItems = Value
            OnPropertyChanged(NameOf(LCVSelectedItems))
        End Set
    End Property

    Private _SelectedItem As ViewModel_CSVFeature
    ''' <summary>
    ''' Set three times in a row by the Loaded command so that each assignment raises its own change
    ''' notification.
    ''' </summary>
    Public Property SelectedItem As ViewModel_CSVFeature
        Get
            Return _SelectedItem
        End Get
        Set
            _SelectedItem = Value
            OnPropertyChanged(NameOf(SelectedItem))
        End Set
    End Property

    Public Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
    Public Property VM_CSVFeatures As ViewModel_CSVFeatures
    Public Property VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect


    Public Property CollectionView_FeatureAndOperation As ListCollectionView
    ''' <summary>
    ''' BOTH_SIDES is only the starting value; the constructor overwrites it with the car side from
    ''' the execution-order view.
    ''' </summary>
    Private _SelectedCarSide As ENUM_CARSIDE = ENUM_CARSIDE.BOTH_SIDES
    Public Property SelectedCarSide As ENUM_CARSIDE
        Get
            Return _SelectedCarSide
        End Get
        Set
            _SelectedCarSide = Value
            ' The filter delegate is reassigned on every change and Refresh re-evaluates every
            ' row, so the grid shows only planes of the chosen side.
            CollectionView_SectionCutPlanes.Filter = AddressOf FilteredFeatures 'Mit dieser eine Ansicht aus der ObservableCollection ggf mit der Gruppierung der Connections
            'CollectionView_SectionCutPlanes ist ein Use Case für die GroupingAnimationen im CarsidePanel
            'Insbesondere um zu Prüfen, Tastschnitte die eigentlich spiegelgleich sind und sich in der Python Ausführung später nur um eine Drehung unterscheiden, die sollen auch in der PP nur einmal vorhanden sein.
            CollectionView_SectionCutPlanes.Refresh()
            OnPropertyChanged(NameOf(SelectedCarSide))
        End Set
    End Property


    ''' <summary>
    ''' Public field filled in the constructor; GroupingOptionList returns this same dictionary
    ''' instance.
    ''' </summary>
    Public GroupingDictionary As Dictionary(Of ENUM_GROUPING_SECTIONCUTPLANES, String)
    Public ReadOnly Property GroupingOptionList() As Dictionary(Of ENUM_GROUPING_SECTIONCUTPLANES, String)
        Get
            Return GroupingDictionary
        End Get
    End Property

    Private _SelectedGroupingOption As ENUM_GROUPING_SECTIONCUTPLANES = ENUM_GROUPING_SECTIONCUTPLANES.OFF
    Public Property SelectedGroupingOption As ENUM_GROUPING_SECTIONCUTPLANES
        Get
            Return _SelectedGroupingOption
        End Get
        Set
            _SelectedGroupingOption = Value
            ' Clearing first means switching options never stacks two group descriptions; OFF
            ' therefore leaves the grid ungrouped.
            CollectionView_SectionCutPlanes.GroupDescriptions.Clear()
            Select Case Value
                Case ENUM_GROUPING_SECTIONCUTPLANES.SETS
                    Dim pgd As New PropertyGroupDescription("SetID")
                    CollectionView_SectionCutPlanes.GroupDescriptions.Add(pgd)

                Case ENUM_GROUPING_SECTIONCUTPLANES.FILE
                    Dim pgd As New PropertyGroupDescription("CSVFileName")
                    CollectionView_SectionCutPlanes.GroupDescriptions.Add(pgd)

                Case ENUM_GROUPING_SECTIONCUTPLANES.OFF

                    'Nix machen halt

            End Select

            OnPropertyChanged(NameOf(SelectedGroupingOption))
        End Set
    End Property

    Public ReadOnly Property DatagridSettingsView As DatagridSettingsView
        Get
            Return VM_CSVFeatures.DatagridSettingsView
        End Get
    End Property

    ''' <summary>
    ''' Filter for the grid view that decides by the side of each plane's DY value. BOTH_SIDES
    ''' accepts a row when either side test passes, and any other enum value hides the row.
    ''' </summary>
    Public Function FilteredFeatures(ByVal de As Object) As Boolean

        Dim ObjBool = False

        Select Case SelectedCarSide
            Case ENUM_CARSIDE.LEFT_SIDE_ONLY
                ObjBool = LeftFeature(de)
            Case ENUM_CARSIDE.RIGHT_SIDE_ONLY
                ObjBool = RightFeature(de)
            Case ENUM_CARSIDE.BOTH_SIDES
                If LeftFeature(de) OrElse RightFeature(de) Then
                    ObjBool = True
                End If
            Case Else

        End Select

        Return ObjBool

    End Function

    ''' <summary>
    ''' A plane with DY of 0 or less counts as left, so DY = 0 belongs to the left side and DY =
    ''' 12.5 to the right. The argument is expected to be a ViewModel_CSVFeature.
    ''' </summary>
    Public Function LeftFeature(ByVal de As Object) As Boolean

        Dim ObjBool = False

        If TryCast(de, ViewModel_CSVFeature).CSVFeature.DY <= 0 Then
            ObjBool = True
        End If

        Return ObjBool
    End Function

    ''' <summary>
    ''' Mirror of LeftFeature with a strict DY &gt; 0 test, so the two tests never both accept the
    ''' same row.
    ''' </summary>
    Public Function RightFeature(ByVal de As Object) As Boolean

        Dim ObjBool = False

        If TryCast(de, ViewModel_CSVFeature).CSVFeature.DY > 0 Then
            ObjBool = True
        End If

        Return ObjBool
    End Function

#End Region

#Region "Commands"

    <Browsable(False)>
    Protected _Command_CloseDocument As Common.Helper.nRelayCommand.RelayCommand
    ''' <summary>
    ''' Created on first access and cached; closing removes this pane from the workspace's file
    ''' collection, which AvalonDock displays.
    ''' </summary>
    Public ReadOnly Property Command_CloseDocument As Common.Helper.nRelayCommand.RelayCommand
        Get
            If _Command_CloseDocument Is Nothing Then
                _Command_CloseDocument = New Common.Helper.nRelayCommand.RelayCommand(
                    Sub()
                        Me.VM_Workspace._files.Remove(Me)
                    End Sub, Function() True)
            End If
            Return _Command_CloseDocument
        End Get
    End Property

    Protected _Command_WriteSectionCutPlanes As Common.Helper.nRelayCommand.RelayCommand
    Public ReadOnly Property Command_WriteSectionCutPlanes As Common.Helper.nRelayCommand.RelayCommand
        Get
            If _Command_WriteSectionCutPlanes Is Nothing Then
                _Command_WriteSectionCutPlanes = New Common.Helper.nRelayCommand.RelayCommand(AddressOf Command_WriteSectionCutPlanes_call, AddressOf Command_WriteSectionCutPlanes_canEx)
            End If
            Return _Command_WriteSectionCutPlanes
        End Get
    End Property
    ''' <summary>
    ''' Prepares a write and starts the background worker. It checks the license and verifies the
    ''' active program if one is open, then asks where to write only when no plane is already
    ''' present in that program. It imports the IPD defaults before the worker starts, and every
    ''' exit path before the worker restores the status text.
    ''' </summary>
    Private Sub Command_WriteSectionCutPlanes_call(ByVal Obj As Object)

        Dim ActMethodBase As String = $"{ConstClassName} - {NameOf(Command_WriteSectionCutPlanes)}"
        Try

            ' A fresh settings object is created for each write, so probe and mode choices from an
            ' earlier write are not reused.
            VM_CSVFeatures.WriteSectionPlanesToPCD = New ClsWriteSectionPlanesToPCDView(VM_Workspace)

            Dim VM_CSVFeaturesView = VM_CSVFeatures.VM_MainWindow
            Dim VM_StatusBar = VM_CSVFeaturesView.VM_StatusBar
            Dim VM_PCD = VM_CSVFeatures.VM_PCD

            'Add WarpperPCD
            wPCD = New WrapperPCDApplication(VM_PCD.PCD)


            VM_StatusBar.Hauptaktivität.Text = VM_CSVFeatures.Localize.Activity.ReadingLicense
            VM_CSVFeaturesView.Window.Cursor = Cursors.Wait
            PresenterServices.PumpEvents()

            ' Without a license the cursor and status text are restored and nothing else happens.
            If Not VM_CSVFeatures.IsLizensePresent Then
                VM_StatusBar.Hauptaktivität.Text = VM_CSVFeatures.Localize.Activity.Ready
                VM_CSVFeaturesView.Window.Cursor = Cursors.Arrow
                PresenterServices.PumpEvents()

                Exit Sub
            Else
                VM_StatusBar.Hauptaktivität.Text = VM_CSVFeatures.Localize.Activity.Ready
                VM_CSVFeaturesView.Window.Cursor = Cursors.Arrow
                PresenterServices.PumpEvents()
            End If


            Dim wdMessBox As New Window_SelectMeasurementRoutine
            wdMessBox.DataContext = VM_Workspace
            ' The settings object is told which dialog window hosts it before the dialog is shown
            ' below.
            VM_CSVFeatures.WriteSectionPlanesToPCD.ParentWindow = wdMessBox

            Dim AlreadyPresentinPP As List(Of ViewModel_CSVFeature) = Nothing

            ' With an open part program the verify command runs first, marking planes already
            ' present; the mode is then switched to appending to the active program.
            If VM_PCD.PCD.ActivePartProgram IsNot Nothing Then

                'Hier bitteeinmal all verfizieren
                Command_VerifySectionCutPlanes.Execute(Nothing)

                ' SourceCollection is the list of one plane per ID without the car-side filter, so
                ' planes of the hidden side count here too.
                AlreadyPresentinPP = CollectionView_SectionCutPlanes.SourceCollection.Cast(Of ViewModel_CSVFeature).Where(Function(x) x.IsAlreadyPresentInPP).ToList

                VM_CSVFeatures.WriteSectionPlanesToPCD.IsCreateNewMR = False
                VM_CSVFeatures.WriteSectionPlanesToPCD.IsAppendToActiveMR = True


            End If

            ' When any plane is already present, no dialog is shown and the planes are appended to
            ' the active program as set above.
            If AlreadyPresentinPP Is Nothing OrElse AlreadyPresentinPP.Count = 0 Then

                ' Shown through the replaceable window service so the dialog can be substituted;
                ' the timer is disabled once the dialog has closed.
                Dim DialRes = s_windowService.ShowDialogWithResult(Of Window_SelectMeasurementRoutine)(Function() wdMessBox, Nothing)

                VM_CSVFeatures.WriteSectionPlanesToPCD.DispatcherTimer_UpdateViewOnOpenPartProgram.IsEnabled = False

                ' The first feature in execution order supplies the import file whose folder
                ' becomes the save dialog's start directory.
                Dim _VM_FileInfo As ViewModel_FileInfo = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder(0).VM_FileInfo_ImportCSV


                ' True continues, False aborts; any other dialog result matches neither branch and
                ' the write goes on.
                If DialRes = True Then

                    If VM_CSVFeatures.WriteSectionPlanesToPCD.IsCreateNewMR Then
                        ' Create an instance of the CommonSaveFileDialog class called dialog.
                        Dim _Dialog As New CommonSaveFileDialog
                        Dim FilterName = $"{Localize.Dialog.SectionCutPrgFileOpenFilter} (*.prg)"
                        ' The filter also makes the dialog append .prg when the user types a name
                        ' without extension.
                        Dim Filter As New CommonFileDialogFilter("PC-DMIS Messroutine (*.prg)", "*.prg")

                        _Dialog.EnsurePathExists = True
                        _Dialog.InitialDirectory = _VM_FileInfo.FI.DirectoryName
                        _Dialog.DefaultFileName = $"{Localize.MenuItems.MenuItem_SectionCutPlanes}.prg"

                        'Setting to add Add Extension 
                        _Dialog.Filters.Add(Filter)

                        'To retrieve the file path
                        If (_Dialog.ShowDialog() = CommonFileDialogResult.Ok) Then
                            SelectedMeasurementRoutine = _Dialog.FileName

                            If wPCD.PartProgramsWrapped.WrappedPPList IsNot Nothing Then
                                ' SingleOrDefault throws if two open programs share the chosen
                                ' full path, and the exception is caught by this method's handler.
                                SelectedMRIsOpenedAlready = wPCD.PartProgramsWrapped.WrappedPPList.Where(Function(x) String.Equals(x.FullName, SelectedMeasurementRoutine)).SingleOrDefault

                                'Wenn die Part Program existie
                                If SelectedMRIsOpenedAlready IsNot Nothing Then
                                    ' The open program is closed before its file is deleted, and
                                    ' only then is its wrapper removed from the open list, so the
                                    ' list never holds a program whose file is gone.
                                    SelectedMRIsOpenedAlready.Close()
                                    Dim FI_SelectedMeasurementRoutine = New System.IO.FileInfo(SelectedMeasurementRoutine)
                                    If FI_SelectedMeasurementRoutine.Exists Then
                                        FI_SelectedMeasurementRoutine.Delete()
                                    End If
                                    wPCD.PartProgramsWrapped.Remove(SelectedMRIsOpenedAlready)
                                End If

                            End If

                        Else
                            ' Cancelling the save dialog aborts the whole write.
                            Exit Sub
                        End If

                    End If

                ElseIf DialRes = False Then
                    Exit Sub
                End If

            End If

            VM_CSVFeaturesView.Cursor = Cursors.Wait

            Dim prgBar = VM_StatusBar.ProgressBar
            prgBar.IsIndeterminate = False
            prgBar.Value = 0
            ' Count of the filtered grid view, so only planes of the selected car side are written
            ' and counted.
            prgBar.Maximum = VM_CSVFeatures.SectionCutPlanesView.CollectionView_SectionCutPlanes.Count
            prgBar.Visibility = Visibility.Visible
            VM_StatusBar.Progress.Visibility = Visibility.Visible

            'Hier IPD Defaults einlernen und nach SectionCutPlaneWrite zurücksetzen
            Dim IPDFileName = VM_CSVFeatures.VM_CSVSettings.IPDFileName
            VM_StatusBar.Hauptaktivität.Text = $"{VM_CSVFeatures.Localize.Activity.Activity_EinlesenDerDefaultParameter} - {IPDFileName}"
            PresenterServices.PumpEvents()
            ' IPD defaults are loaded from the file named in the settings before writing. Only
            ' NONE aborts and restores the UI; AVAILABLE, MORETHANONE and ERROR all continue to
            ' the write.
            Select Case Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults.ImportIPDFileAndManageAllConditions(VM_CSVFeatures.CSVFeatures.IPDDefaults, IPDFileName, Avalon_Window.WindowTitle)
                Case Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults.ENUM_IPDFILE.NONE 'Nicht möglich, wird beim Erstellen der Liste abgefangen, also hier kein Einlesen möglich, Vorgang abbrechen oder nochmal Button drücken
                    VM_StatusBar.Hauptaktivität.Text = VM_CSVFeatures.Localize.Activity.Ready
                    prgBar.Visibility = Visibility.Hidden
                    VM_StatusBar.Progress.Visibility = Visibility.Collapsed
                    VM_CSVFeaturesView.Cursor = Cursors.Arrow
                    PresenterServices.PumpEvents()
                    Exit Sub

                Case Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults.ENUM_IPDFILE.AVAILABLE 'Verfügbar, Vorhanden, herrschen > Alles gut

                Case Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults.ENUM_IPDFILE.MORETHANONE

                Case Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults.ENUM_IPDFILE.ERROR

            End Select

            ' A second request while the worker is busy only requests cancellation, which takes
            ' effect before the next plane.
            If AsyncWorker.IsBusy Then
                AsyncWorker.CancelAsync()
            Else
                VM_CSVFeaturesView.Cursor = Cursors.Wait
                ' RunWorkerAsync calls BwAsync_DoWork on a pool thread; progress and completion
                ' come back through the two other handlers.
                AsyncWorker.RunWorkerAsync() 'Start Async to prevent GUI freezing
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ActMethodBase)
        End Try

    End Sub

    ''' <summary>
    ''' The write command is enabled as soon as a PCD connection exists; an active part program is
    ''' not required, because a new one can be created.
    ''' </summary>
    Private Function Command_WriteSectionCutPlanes_canEx(ByVal obj As Object) As Boolean

        If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Inserts each plane from the filtered grid view as an auto plane, in view order and each
    ''' directly after the previous one. The application is hidden while this runs, and each plane
    ''' is marked as present. Exceptions are shown here, so RunWorkerCompleted sees such a run as a
    ''' normal completion.
    ''' </summary>
    Private Sub BwAsync_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        Dim ActMethodBase As String = $"{ConstClassName} - {NameOf(BwAsync_DoWork)}()"

        Try

            Trace.WriteLine(ActMethodBase)

            Dim SectionCutPlanesList = VM_CSVFeatures.SectionCutPlanesView.CollectionView_SectionCutPlanes

            Dim WritingSectionCutPlaneForActivity = VM_CSVFeatures.Localize.Activity.Activity_WritingSectionCutPlaneFor
            Dim ofActivity = Localize.Activity.Activity_Of

            ' Only the starting maximum; each iteration replaces StatusBarInfo with a new object
            ' carrying the same maximum.
            StatusBarInfo.PGBMaximum = SectionCutPlanesList.Count
            ' Stays True when writing into an already open program; it is reset to False below
            ' only when a new routine is created.
            VM_Workspace.IsPartProgramWasOpenedToWriteSectionCutPlanes = True

            'Add WarpperPCD
            Dim AClsPCD = VM_PCD.PCD
            Dim PCD As New WrapperPCDApplication(AClsPCD)

            ' The application stays hidden while commands are inserted and is shown again at the
            ' end of DoWork and in RunWorkerCompleted.
            PCD.Visible = False

            If VM_CSVFeatures.WriteSectionPlanesToPCD.IsCreateNewMR Then

                Dim _SelectedMeasurementRoutine = SelectedMeasurementRoutine

                VM_StatusBar.Hauptaktivität.Text = $"{VM_CSVFeatures.Localize.Activity.Activity_CreateNewMeasurementRoutine} - {_SelectedMeasurementRoutine}"
                PresenterServices.PumpEvents()
                ' An existing file at the chosen path is deleted first, so the new routine is
                ' created from scratch under that name.
                Dim FI_SelectedMeasurementRoutine As New IO.FileInfo(_SelectedMeasurementRoutine)
                If FI_SelectedMeasurementRoutine.Exists Then
                    FI_SelectedMeasurementRoutine.Delete()
                End If

                'Add New MR to PC-DMIS
                PCD.PartProgramsWrapped.Add(FI_SelectedMeasurementRoutine.FullName, PCDLRN.UNITTYPE.MM, "OFFLINE", VM_CSVFeatures.WriteSectionPlanesToPCD.SelectedProbe.Name)

                VM_Workspace.IsPartProgramWasOpenedToWriteSectionCutPlanes = False

            End If

            'Returns the Instance of the Interface ICommands, Access to the Interface Commands of PC-DMIS to Insert Commands
            Dim _ICommands = AClsPCD.ActivePartProgram.Commands

            ' Insertion starts after the program's current last command; each AutoPlane call
            ' returns the inserted command, which becomes the anchor for the next plane.
            Dim _LastCommand = _ICommands.LastCommand

            Dim wPP As New ClsPPWrapper(AClsPCD.ActivePartProgram)

            ' Enumerating the collection view yields only rows that pass the car-side filter, and
            ' cancellation is checked before each plane.
            For Each SectionCutPlane As ViewModel_CSVFeature In SectionCutPlanesList

                If Me.AsyncWorker.CancellationPending Then
                    e.Cancel = True
                    Exit For
                End If

                ' i is 1-based and is passed to ReportProgress as a count, not a percentage: the
                ' third of five planes reports i = 3 with the message "... 3 of 5".
                Dim i As Integer = SectionCutPlanesList.IndexOf(SectionCutPlane) + 1
                ' A new info object per plane ensures each progress report carries its own
                ' message, even if the UI thread reads it after the next iteration has started.
                StatusBarInfo = New ClsStatusBarInfo With {.PGBMaximum = SectionCutPlanesList.Count}
                StatusBarInfo.Message = $"{WritingSectionCutPlaneForActivity} - {SectionCutPlane.CSVFeatureName} {i} {ofActivity} {SectionCutPlanesList.Count}"


                With SectionCutPlane.CSVFeature

                    ' The writer is created lazily and kept on the feature, so later writes reuse
                    ' it.
                    If .Schreibe Is Nothing Then .Schreibe = New ClsSchreibeNachPCD(SectionCutPlane.CSVFeature)

                    _LastCommand = .Schreibe.Feature.AutoPlane(_LastCommand)

                    ' Moving the insertion point after the new command keeps the planes in view
                    ' order at the end of the program.
                    _ICommands.InsertionPointAfter(_LastCommand)

                End With
                ' The plane now counts as fully present, which the next write command reads when
                ' deciding whether to show the routine dialog.
                SectionCutPlane.IsAlreadyPresentInPP = True
                SectionCutPlane.IsAlreadyPresentPartially = False 'CSVFeature wurde ermittelt, er ist also ganz enthalten, es ist nicht mehr Partially

                ' Tell the background worker to report progress.
                Me.AsyncWorker.ReportProgress(i, StatusBarInfo)

            Next


            PCD.Visible = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ActMethodBase)
        End Try

    End Sub


    ''' <summary>
    ''' Runs on the UI thread after DoWork returns. The Finally block restores cursor, visibility
    ''' and status bar in every case, including cancellation and errors.
    ''' </summary>
    Private Sub BwAsync_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

        Dim ActMethodBase As String = $"{ConstClassName} - {NameOf(BwAsync_RunWorkerCompleted)}()"

        Try
            ' First, handle the case where an exception was thrown.

            If Not (e.Error Is Nothing) Then
                ' e.Error is only set for exceptions that escape DoWork; those caught inside
                ' DoWork have already been shown there.
                CustomMessageBox.Show(e.Error.Message)
            ElseIf e.Cancelled Then
                ' Next, handle the case where the user canceled the operation.
                ' Note that due to a race condition in the DoWork event handler, the Cancelled flag may not have been set, even though CancelAsync was called.

            Else
                ' Finally, handle the case where the operation succeeded.                
                VM_StatusBar.Hauptaktivität.Text = VM_CSVFeatures.Localize.Activity.Ready
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ActMethodBase)
        Finally

            VM_MainWindow.Cursor = Cursors.Arrow
            PresenterServices.PumpEvents()

            ' The application is shown again here as well, because DoWork may have stopped before
            ' its own Visible reset.
            If VM_PCD.PCD IsNot Nothing Then
                VM_PCD.PCD.Visible = True
            End If

            VM_StatusBar.Hauptaktivität.Text = VM_CSVFeatures.Localize.Activity.Ready
            VM_StatusBar.Progress.Text = String.Empty
            VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
            VM_StatusBar.Progress.Visibility = Visibility.Collapsed
            VM_MainWindow.Cursor = Cursors.Arrow

        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread for each ReportProgress call and turns the plane count into a bar
    ''' position and a percentage text.
    ''' </summary>
    Private Sub BwAsync_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)

        Dim ActMethodBase As String = $"{ConstClassName} - {NameOf(BwAsync_ProgressChanged)}()"

        Try

            'Typumwandlung und Nullüberprüfung
            Dim _StatusBarInfo As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)
            ' Reports without a ClsStatusBarInfo are ignored, leaving the status bar unchanged.
            If _StatusBarInfo Is Nothing Then
                Exit Sub
            End If

            With VM_StatusBar.ProgressBar
                .Value = e.ProgressPercentage
                .Visibility = Visibility.Visible
            End With

            ' The percentage is count divided by the maximum: plane 3 of 12 gives 3 / 12 * 100 =
            ' 25, shown as "25%".
            Dim Relation = CInt((e.ProgressPercentage / _StatusBarInfo.PGBMaximum) * 100)
            VM_StatusBar.Progress.Text = String.Format(Globalization.CultureInfo.CurrentCulture, "{0:D1}%", Relation)

            VM_StatusBar.Hauptaktivität.Text = _StatusBarInfo.Message

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ActMethodBase)

        End Try

    End Sub

    Protected _Command_VerifySectionCutPlanes As Common.Helper.nRelayCommand.RelayCommand
    Public ReadOnly Property Command_VerifySectionCutPlanes As Common.Helper.nRelayCommand.RelayCommand
        Get
            If _Command_VerifySectionCutPlanes Is Nothing Then
                _Command_VerifySectionCutPlanes = New Common.Helper.nRelayCommand.RelayCommand(AddressOf Command_VerifySectionCutPlanes_call, AddressOf CanExecute_VerifySectionCutPlanes)
            End If
            Return _Command_VerifySectionCutPlanes
        End Get
    End Property

    ''' <summary>
    ''' The verification runs inside the VerifySectionCutPlanes constructor; the instance itself is
    ''' not kept.
    ''' </summary>
    Private Sub Command_VerifySectionCutPlanes_call(ByVal Obj As Object)

        Dim ActMethodBase As String = $"{ConstClassName} - {NameOf(Command_VerifySectionCutPlanes)}"
        Try

            Dim VerifyPlanes = New VerifySectionCutPlanes(VM_Workspace)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ActMethodBase)

        End Try

    End Sub

    ''' <summary>
    ''' Verification needs an open part program as well as a PCD connection.
    ''' </summary>
    Private Function CanExecute_VerifySectionCutPlanes(ByVal obj As Object) As Boolean

        If VM_PCD Is Nothing Then
            Return False
        Else
            If VM_PCD.PCD Is Nothing Then
                Return False
            ElseIf VM_PCD.PCD.ActivePartProgram Is Nothing Then
                Return False
            Else
                Return True
            End If

        End If

    End Function

    Protected _Command_SelectionChanged As Common.Helper.nRelayCommand.RelayCommand(Of SelectionChangedEventArgs)
    Public ReadOnly Property Command_SelectionChanged As Common.Helper.nRelayCommand.RelayCommand(Of SelectionChangedEventArgs)
        Get
            If _Command_SelectionChanged Is Nothing Then
                _Command_SelectionChanged = New Common.Helper.nRelayCommand.RelayCommand(Of SelectionChangedEventArgs)(
                    Sub(e As SelectionChangedEventArgs)
                        Dim ActMethodBase As String = $"{ConstClassName} - {NameOf(Command_SelectionChanged)}"
                        Try
                            ' Refresh re-runs the IsSelected filter so the view reflects the
                            ' grid's new selection before it is handed to subscribers of the
                            ' shared event.
                            If LCVSelectedItems IsNot Nothing Then
                                LCVSelectedItems.Refresh()
                                Dim Anzahl = LCVSelectedItems.Count
                                RaiseEvent SelectedItemsChangedEvent(LCVSelectedItems)
                            End If
                        Catch ex As Exception
                            CustomMessageBox.Show(ex.Message, ActMethodBase)
                        End Try
                    End Sub, Function() True)
            End If
            Return _Command_SelectionChanged
        End Get
    End Property

    Protected _Command_Loaded As Common.Helper.nRelayCommand.RelayCommand(Of RoutedEventArgs)
    Public ReadOnly Property Command_Loaded As Common.Helper.nRelayCommand.RelayCommand(Of RoutedEventArgs)
        Get
            If _Command_Loaded Is Nothing Then
                _Command_Loaded = New Common.Helper.nRelayCommand.RelayCommand(Of RoutedEventArgs)(
                    Sub(e As RoutedEventArgs)
                        Dim ActMethodBase As String = $"{ConstClassName} - {NameOf(_Command_Loaded)}"
                        Try
                            Dim _DataGrid = TryCast(e.Source, DataGrid)
                            ' Runs only while nothing is selected and the grid has rows; it then
                            ' selects the first row.
                            If SelectedItem Is Nothing AndAlso (_DataGrid IsNot Nothing And _DataGrid.Items.Count > 0) Then
                                Dim FirstItem = TryCast(_DataGrid.Items(0), ViewModel_CSVFeature)
                                If FirstItem IsNot Nothing Then
                                    ' Setting the item, then Nothing, then the item again raises
                                    ' three change notifications and ends on the first row, so
                                    ' bindings see a real change to it.
                                    SelectedItem = FirstItem
                                    SelectedItem = Nothing
                                    SelectedItem = FirstItem
                                End If
                            End If
                        Catch ex As Exception
                            CustomMessageBox.Show(ex.Message, ActMethodBase)
                        End Try
                    End Sub, Function() True)
            End If
            Return _Command_Loaded
        End Get
    End Property

    ''' <summary>
    ''' Closes the given part program, then waits five seconds before the returned task completes.
    ''' </summary>
    Private Async Function Task1(_PP As PCDLRN.PartProgram) As Task

        _PP.Close()
        Await Task.Delay(5000)

    End Function


#End Region


#Region "IAvalonPane members"

    ''' <summary>
    ''' Plain auto-property without change notification, unlike the other pane members.
    ''' </summary>
    Public Property ContentId As String Implements IAvalonPane.ContentId

    <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IconSource As ImageSource
    ''' <summary>
    ''' Each pane property below raises PropertyChanged with its own name so AvalonDock bindings
    ''' update.
    ''' </summary>
    Public Property IconSource As ImageSource Implements IAvalonPane.IconSource
        Get
            Return Me._IconSource
        End Get
        Set(ByVal value As ImageSource)
            Me._IconSource = value
            OnPropertyChanged("IconSource")
        End Set
    End Property

    <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsSelected As Boolean
    Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
        Get
            Return Me._IsSelected
        End Get
        Set(ByVal value As Boolean)
            Me._IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
    End Property


    <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsActive As Boolean
    Public Property IsActive As Boolean Implements IAvalonPane.IsActive
        Get
            Return Me._IsActive
        End Get
        Set(ByVal value As Boolean)
            Me._IsActive = value
            OnPropertyChanged("IsActive")
        End Set
    End Property

    ''' <summary>
    ''' The default title is only a placeholder; the constructor replaces it with the localized
    ''' section cut planes menu caption.
    ''' </summary>
    <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Title As String = "Prüfplan"
    Public Property Title As String Implements IAvalonPane.Title
        Get
            Return Me._Title
        End Get
        Set(ByVal value As String)
            Me._Title = value
            OnPropertyChanged("Title")
        End Set
    End Property
    ''' <summary>
    ''' Panes start not closable; closing is done through the close command.
    ''' </summary>
    Private _CanClose As Boolean = False
    Public Property CanClose As Boolean Implements IAvalonPane.CanClose
        Get
            Return Me._CanClose
        End Get
        Set(ByVal value As Boolean)
            Me._CanClose = value
            OnPropertyChanged("CanClose")
        End Set
    End Property

    <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsVisible As Boolean = False
    Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
        Get
            Return Me._IsVisible
        End Get
        Set(ByVal value As Boolean)
            Me._IsVisible = value
            OnPropertyChanged("IsVisible")
        End Set
    End Property


    Public Event PropertyChanged As PropertyChangedEventHandler Implements IAvalonPane.PropertyChanged

    ''' <summary>
    ''' Every property setter in this class reports its changes through this method, and a derived
    ''' class can override it to add handling.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region


#Region "Functions and Tasks"

#End Region

End Class
End Namespace
