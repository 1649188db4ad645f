' Writes grouped features and operations into XYZ point files, one file per group, under a folder
' chosen from the company setting, then offers to open that folder. ExportToXYZFilesAsync sets
' CSVFeaturesPresenter and the root folder i_DI, recreates that folder and runs
' ExportToXYZFilesCore on a worker task. That method picks the groupings for the current Firma and
' passes each one to Write_CollectionViewGroupToXYZFile. A message carrying this instance follows,
' and TaskDialog_OpenXYZFolder, exposed through DelegateOpenXYZFolder, opens i_DI on request, so
' an export must run first. Option Compare Text makes the string Select Case matches
' case-insensitive.
Option Compare Text

Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services.PresenterServices
Imports Common.CommonEnumerations
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports Common.Math
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports TaskDialogInterop
Imports System.Windows.Data
Imports Common.CADAccessLib
Imports CSVConverter.Viewmodel
Imports Common.BasisKlassen
Imports Common.ProcessINSFile.ProcessINSFile
Imports CSVConverter.Common
Imports Common.ProcessThePPCommands.ThePPCommands
Imports Common.Presentation.StatusBarViewModel
Imports Common.Localization.CSVConverterView.ViewModel
Imports CommunityToolkit.Mvvm.Messaging
Imports System.Globalization.CultureInfo
Imports PCDLRN
Imports IppDMSServiceLibraryNS.IppDMSwh

Public Class ClsExportToXYZFiles

#Region "Declaration"

    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_StatusBar As ClsStatusBarPresenter
    ''' <summary>
    ''' Root export folder. Only ExportToXYZFilesAsync sets it, and both the writer and the folder
    ''' dialog read it, so both depend on an export having run first.
    ''' </summary>
    Private i_DI As DirectoryInfo

    Private i_IsExportOnlyMarkedFum As Boolean

    Private ReadOnly locStatusBarInfo As New ClsStatusBarInfo

    Private Const ConstClassName As String = "ClsExportToXYZFiles"

    ''' <summary>
    ''' Replaced on each ExportToXYZFilesAsync call, so the core writer and the dialog use the
    ''' presenter of the last export rather than the one passed to the constructor.
    ''' </summary>
    Private CSVFeaturesPresenter As ViewModel_CSVFeatures

    Private ReadOnly FeatureAndOperationsPresenter As ViewModel_FeaturesAndOperationsInExecutionOrder

#End Region 'Declaration

    ''' <summary>
    ''' Assigned only by the constructor that takes a presenter; after the parameterless constructor
    ''' it stays Nothing.
    ''' </summary>
    Public ReadOnly Property DelegateOpenXYZFolder As OpenFolderDelegate

#Region "Constructor"

    ''' <summary>
    ''' Leaves every field unset. ExportToXYZFilesAsync fills CSVFeaturesPresenter and i_DI itself,
    ''' but DelegateOpenXYZFolder remains Nothing.
    ''' </summary>
    Public Sub New()
        'The parameterless constructor is implicitly called when a derived class instance is created.

    End Sub

    Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim locMethodeName As String = String.Format("{0} - Sub New()", ConstClassName)
        Try

            CSVFeaturesPresenter = _CSVFeaturesPresenter
            ' Captured once here; ExportToXYZFilesCore reads the collection again from
            ' CSVFeaturesPresenter at export time.
            FeatureAndOperationsPresenter = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder

            ' Binds the delegate to the private dialog method so that code outside this class can
            ' show the open-folder dialog.
            _DelegateOpenXYZFolder = New OpenFolderDelegate(AddressOf TaskDialog_OpenXYZFolder)
        Catch ex As Exception
            ' A failure here, such as a Nothing presenter, is shown to the user and leaves the
            ' instance only partly set up.
            CustomMessageBox.Show(ex.Message, locMethodeName)
        End Try
    End Sub
#End Region 'Constructor

#Region "Export to Ascii"

    ''' <summary>
    ''' Runs on a worker task started by ExportToXYZFilesAsync, so i_DI and CSVFeaturesPresenter
    ''' must already be set.
    ''' </summary>
    Private Sub ExportToXYZFilesCore()
        Dim locMethodeName As String = String.Format("{0} - {1}", ConstClassName, "ExportToXYZFilesCore")
        Dim locSortedFeatureAndOperationView As ClsSortedFeaturesAndOperationsView

        Try

            ' Builds the grouped views once from the current execution-order list, so every
            ' grouping below works from the same snapshot.
            locSortedFeatureAndOperationView = New ClsSortedFeaturesAndOperationsView(CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder)

            ' Firma decides which groupings are exported, and each call's first argument becomes a
            ' subfolder name under i_DI. Firma values not listed export nothing. Each writer call
            ' catches its own exceptions, so a failure in one grouping still lets the later ones
            ' run.
            Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                Case ENUM_COMPANIES.CONTINENTAL_TALDENIA,
                         ENUM_COMPANIES.ELTAVEL,
                         ENUM_COMPANIES.DEFAULT

                    ' For example, a group named "Front" in the grouping by VWMP ends up as
                    ' MP\Front.xyz.
                    Write_CollectionViewGroupToXYZFile("MP", locSortedFeatureAndOperationView.GroupedByVWMP.Groups)
                    Write_CollectionViewGroupToXYZFile("Set", locSortedFeatureAndOperationView.GroupedBySets.Groups)
                    Write_CollectionViewGroupToXYZFile("Layer", locSortedFeatureAndOperationView.GroupedByLayers.Groups)
                    Write_CollectionViewGroupToXYZFile("File", locSortedFeatureAndOperationView.GroupedByFiles.Groups)
                    Write_CollectionViewGroupToXYZFile("RMeas", locSortedFeatureAndOperationView.GroupedByRMeas.Groups)
                    Write_CollectionViewGroupToXYZFile("Alignment", locSortedFeatureAndOperationView.GroupedByAlignment.Groups)

                Case ENUM_COMPANIES.LANROMEX

                    Write_CollectionViewGroupToXYZFile("File", locSortedFeatureAndOperationView.GroupedByFiles.Groups)
                    Write_CollectionViewGroupToXYZFile("Section", locSortedFeatureAndOperationView.LanromexGroupedBySection.Groups)
                    Write_CollectionViewGroupToXYZFile("MeasuringTask", locSortedFeatureAndOperationView.LanromexGroupedByMeasuringTask.Groups)
                    Write_CollectionViewGroupToXYZFile("DirectionOfCheck", locSortedFeatureAndOperationView.LanromexGroupedByDirectionOfCheck.Groups)
                    Write_CollectionViewGroupToXYZFile("PartNumber", locSortedFeatureAndOperationView.LanromexLastThreeDigitsOfThePartNumber.Groups)

                Case ENUM_COMPANIES.ZALVIRIO

                    Write_CollectionViewGroupToXYZFile("File", locSortedFeatureAndOperationView.GroupedByFiles.Groups)
                    Write_CollectionViewGroupToXYZFile("Set", locSortedFeatureAndOperationView.GroupedBySets.Groups)
                    Write_CollectionViewGroupToXYZFile("FeatureType", locSortedFeatureAndOperationView.GroupedByFeatureType.Groups)

                Case ENUM_COMPANIES.ZALRERIA
                    Write_CollectionViewGroupToXYZFile("File", locSortedFeatureAndOperationView.GroupedByFiles.Groups)
                    Write_CollectionViewGroupToXYZFile("FeatureType", locSortedFeatureAndOperationView.GroupedByFeatureType.Groups)
                Case ENUM_COMPANIES.SELROZO
                    Write_CollectionViewGroupToXYZFile("File", locSortedFeatureAndOperationView.GroupedByFiles.Groups)
                    Write_CollectionViewGroupToXYZFile("FeatureType", locSortedFeatureAndOperationView.GroupedByFeatureType.Groups)
                    Write_CollectionViewGroupToXYZFile("TouchDirection", locSortedFeatureAndOperationView.GroupedByTouchDirection.Groups)
                    ' The folder for this grouping is named with the literal "Bereich", not after
                    ' the property.
                    Write_CollectionViewGroupToXYZFile("Bereich", locSortedFeatureAndOperationView.GroupedByArea.Groups)

            End Select

        Catch ex As Exception
            ' Only reached for failures outside the writer calls, such as building the grouped
            ' views.
            CustomMessageBox.Show(ex.Message, locMethodeName)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Shows a task dialog with a single command button. Choosing that button opens i_DI in the
    ''' shell; Close does nothing.
    ''' </summary>
    Private Sub TaskDialog_OpenXYZFolder(ByRef VM_CSVFeatures As ViewModel_CSVFeatures, Optional ByVal IsPOPunkte As Boolean = False)
        Dim locMethodeName As String = String.Format("{0} - {1}()", ConstClassName, "TaskDialog_OpenXYZFolder")
        Dim LocalizedData As Localize_TaskDialog_ExportXYZ
        Dim result As TaskDialogResult
        Dim TaskDialogOptions As New TaskDialogOptions

        Try

            ' Texts come from the localisation of the presenter set by the last export, not from
            ' the VM_CSVFeatures argument.
            LocalizedData = CSVFeaturesPresenter.Localize.TaskDialogs.ExportXYZ

            With TaskDialogOptions
                .AllowDialogCancellation = True
                .Owner = System.Windows.Application.Current.MainWindow
                .Title = CSVFeaturesPresenter.VM_MainWindow.Title
                .MainInstruction = LocalizedData.MainInstruction
                .Content = LocalizedData.Content
                ' There is only one command button, so CommandButtonResult 0 below stands for that
                ' button.
                .CommandButtons = {LocalizedData.CommandButtonFirst}
                .MainIcon = VistaTaskDialogIcon.Information
                .CommonButtons = TaskDialogCommonButtons.Close
                .ExpandedInfo = LocalizedData.ExpandedInfo
                ' ExpandedInfo is shown without the user having to expand it.
                .ExpandedByDefault = True
                ' The argument reaches the callback as callbackData, where it is cast back.
                .CallbackData = VM_CSVFeatures
                .Callback = AddressOf TaskDialogCallback_OpenBMWIppFileOrFolder
            End With 'WithOptions

            result = Nothing
            result = TaskDialog.Show(TaskDialogOptions)

            ' A Close result skips opening the folder.
            If result.Result <> TaskDialogSimpleResult.Close Then

                Select Case result.CommandButtonResult
                    Case 0
                        ' With UseShellExecute, a folder path opens in the system file browser,
                        ' and ErrorDialog lets the shell report a start failure to the user.
                        Dim PSI As New ProcessStartInfo

                        PSI.ErrorDialog = True
                        ' Holds the root of the last export, including any _L or _R suffix.
                        PSI.FileName = i_DI.FullName
                        PSI.UseShellExecute = True
                        PSI.WindowStyle = ProcessWindowStyle.Maximized

                        Trace.WriteLine(String.Format("{0} - DirectoryName = ({1})", locMethodeName, i_DI.FullName))
                        Process.Start(PSI)
                    Case 1

                    Case 2
                        Exit Select
                End Select
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, locMethodeName)
        Finally


        End Try

    End Sub

    ''' <summary>
    ''' Called by the task dialog for its notifications. Link clicks, compared ordinally, and
    ''' verification clicks take no action, and the function returns False on every path.
    ''' </summary>
    Private Function TaskDialogCallback_OpenBMWIppFileOrFolder _
            (ByVal ActiveTaskDialog As IActiveTaskDialog,
             ByVal args As VistaTaskDialogNotificationArgs,
             ByVal callbackData As Object) As Boolean

        Dim Result As Boolean = False
        Dim locMethodeName As String = String.Format("{0} - {1}", ConstClassName, "TaskDialogCallback_OpenBMWIppFileOrFolder")

        Dim VM_CSVFeatures As ViewModel_CSVFeatures

        Try

            ' TryCast yields Nothing rather than throwing when the data has another type.
            VM_CSVFeatures = TryCast(callbackData, ViewModel_CSVFeatures)

            Select Case args.Notification
                Case VistaTaskDialogNotification.HyperlinkClick
                    'Handle links here directly
                    If args.Hyperlink.Equals("Learn", StringComparison.Ordinal) Then

                    ElseIf args.Hyperlink.Equals("blah", StringComparison.Ordinal) Then

                    End If
                    Exit Select
                Case VistaTaskDialogNotification.VerificationClicked
                    Exit Select
            End Select

            Result = False
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, locMethodeName)
        Finally


        End Try

        Return Result
    End Function


    ''' <summary>
    ''' Writes one .xyz file per group into i_DI\sFolderID. Groups with a skipped name, and groups
    ''' with no exportable item, get no file. Each file starts with the header XYZIJK METRIC,
    ''' followed by one record per exportable item.
    ''' </summary>
    Private Sub Write_CollectionViewGroupToXYZFile(ByVal sFolderID As String,
                                                   ByVal curObservableCollection As ReadOnlyObservableCollection(Of Object)
                                                   )
        Dim DirectoryName As String
        Dim locMethodeName As String = String.Format("{0} - {1}()", ConstClassName, "Write_CollectionViewGroupToXYZFile")
        Dim sw As StreamWriter
        Dim DI_XYZ As DirectoryInfo
        Dim FullFileName As String

        Try

            'Create XYZ Folder

            DI_XYZ = New DirectoryInfo(Path.Combine(i_DI.FullName, sFolderID))

            ' Normally absent, because ExportToXYZFilesAsync has already deleted i_DI. If deleting
            ' fails, the failure is only traced and export goes on.
            If DI_XYZ.Exists Then
                Try
                    DI_XYZ.Delete(True)
                Catch ex As Exception
                    Trace.WriteLine(String.Format("{0}: Cannot delete '{1}': {2}", locMethodeName, DI_XYZ.FullName, ex.Message))
                End Try
            End If

            ' Create does nothing when the folder already exists, so a failed delete above is not
            ' fatal; StreamWriter later overwrites files with equal names.
            DI_XYZ.Create()

            'um false zu erkennen oder prüfen welche Objekte exportiert werden sollen

            For Each item As CollectionViewGroup In curObservableCollection

                ' The group name becomes the file name, with a trailing .csv or .txt removed.
                ' Example: "Front.CSV" has length 9, and its last four characters lowered give
                ' ".csv", so the name becomes "Front". A name of exactly four characters, such as
                ' ".txt", is kept as it is because the length must exceed 4.
                DirectoryName = CStr(item.Name)
                If DirectoryName.Length > 4 Then
                    Dim Extension As String = DirectoryName.Substring(DirectoryName.Length - 4, 4).ToLower
                    If String.Equals(".csv", Extension) OrElse String.Equals(".txt", Extension) Then
                        DirectoryName = DirectoryName.Substring(0, DirectoryName.Length - 4)
                    End If
                End If

                ' Groups whose name is one of these values are skipped whole; Option Compare Text
                ' makes "va" match "VA" as well.
                Select Case DirectoryName
                    Case "VA", "VB", "VC", "SchreibeZZ", "VP",
                             "DIST",
                             "FRM", "SPT"

                    Case Else

                        ' This first pass only counts exportable items, so that groups with none
                        ' produce no empty file.
                        Dim PointsCollection As New List(Of ViewModel_FeatureAndOperation)
                        For Each subitem As ViewModel_FeatureAndOperation In item.Items

                            Select Case subitem.VWMP

                                ' Items whose VWMP is one of these values are left out, even
                                ' inside a group that is otherwise exported.
                                Case "VA", "VB", "VC", "SchreibeZZ", "VP"

                                Case Else

                                    ' Select Case True takes the first true branch. The listed
                                    ' feature types are excluded, and only the Case Else branch
                                    ' adds items.
                                    Select Case True
                                        Case (subitem.FeatureType.ToUpper(InvariantCulture) = "ACHSLINIE")

                                        Case (subitem.FeatureType.ToUpper(InvariantCulture) = "ABSTANDSLINIE")

                                        Case (subitem.FeatureType.ToUpper(InvariantCulture) = "ACHSE DEFINIEREN")

                                        Case (subitem.FeatureType.ToUpper(InvariantCulture) = "ABSTAND DEFINIEREN")

                                        Case (subitem.FeatureType.ToUpper(InvariantCulture) = "ALIGNMENT DEFINIEREN")

                                        Case (subitem.FeatureType.ToUpper(InvariantCulture) = "BODYDEFINITION")

                                        Case (subitem.FeatureType.ToUpper(InvariantCulture) = "NEUE DIMENSION")

                                        Case (subitem.FeatureType.ToUpper(InvariantCulture) = "MERKMAL")

                                        Case (subitem.FeatureType.ToUpper(InvariantCulture) = "MESSELEMENT")

                                        Case Else

                                            ' Calculated elements from the IppDMS data are
                                            ' excluded. A symmetric point passes quietly, while
                                            ' any other calculated element first breaks into an
                                            ' attached debugger. Both reach Continue For, which
                                            ' moves on to the next subitem.
                                            If subitem.CSVFeature IsNot Nothing AndAlso subitem.CSVFeature.IppDmsFeature IsNot Nothing Then
                                                Dim IppDmsFeature As IppDMSFeature = subitem.CSVFeature.IppDmsFeature
                                                If IppDmsFeature.IPESingle.CalculatedElement Then
                                                    If IppDmsFeature.IsIPESymmetricPoint Then

                                                    Else
                                                        If Debugger.IsAttached Then Debugger.Break()
                                                    End If

                                                    Continue For
                                                End If
                                            End If
                                            PointsCollection.Add(subitem)
                                    End Select
                            End Select
                        Next

                        ' Continue For here targets the outer loop over groups, so no file is
                        ' created for this group.
                        If PointsCollection.Count = 0 Then Continue For

                        ' Each character not allowed in Windows file names, plus the dot, becomes
                        ' an underscore; for example, "A/B.1" gives A_B_1.xyz.
                        Dim sChars As Char() = "^\/:*?""<>|.".ToCharArray
                        Dim sWriteFileName As String = DirectoryName
                        For Each c As Char In sChars
                            sWriteFileName = sWriteFileName.Replace(c, "_"c)
                        Next

                        FullFileName = Path.Combine(DI_XYZ.FullName, String.Format("{0}.xyz", sWriteFileName))
                        ' The StreamWriter constructor creates the file, or overwrites it if it
                        ' exists.
                        sw = New StreamWriter(FullFileName)

                        sw.WriteLine("XYZIJK METRIC")

                        ' PointsCollection only decides whether this file is created; the
                        ' records come from item.Items again, so the VWMP, feature-type and
                        ' calculated-element filters are repeated here to keep both passes in
                        ' step.
                        For Each curItem As ViewModel_FeatureAndOperation In item.Items

                            ' The point name depends on the Firma of the item's own presenter.
                            ' With ID 12, the three listed values give "_12" and all others give
                            ' "12_PO".
                            Dim sPunktName As String = String.Empty

                            Select Case curItem.VM_CSVFeatures.VM_CSVSettings.Firma
                                Case ENUM_COMPANIES.ZALVIRIO,
                                         ENUM_COMPANIES.CONTINENTAL_TALDENIA,
                                         ENUM_COMPANIES.ELTAVEL
                                    sPunktName = String.Concat("_", curItem.ID)
                                Case Else
                                    sPunktName = curItem.ID & "_PO"
                            End Select

                            Select Case curItem.VWMP
                                Case "VA", "VB", "VC", "SchreibeZZ", "VP"

                                Case Else

                                    Select Case True
                                        Case (curItem.FeatureType.ToUpper(InvariantCulture) = "ACHSLINIE")

                                        Case (curItem.FeatureType.ToUpper(InvariantCulture) = "ABSTANDSLINIE")

                                        Case (curItem.FeatureType.ToUpper(InvariantCulture) = "ACHSE DEFINIEREN")

                                        Case (curItem.FeatureType.ToUpper(InvariantCulture) = "ABSTAND DEFINIEREN")

                                        Case (curItem.FeatureType.ToUpper(InvariantCulture) = "ALIGNMENT DEFINIEREN")

                                        Case (curItem.FeatureType.ToUpper(InvariantCulture) = "BODYDEFINITION")

                                        Case (curItem.FeatureType.ToUpper(InvariantCulture) = "NEUE DIMENSION")

                                        Case (curItem.FeatureType.ToUpper(InvariantCulture) = "MERKMAL")

                                        Case (curItem.FeatureType.ToUpper(InvariantCulture) = "MESSELEMENT")

                                        Case Else

                                            ' Repeats the calculated-element filter of the first
                                            ' pass, so both passes drop the same items. Continue
                                            ' For skips only this item.
                                            If curItem.CSVFeature IsNot Nothing AndAlso curItem.CSVFeature.IppDmsFeature IsNot Nothing AndAlso
                                               curItem.CSVFeature.IppDmsFeature.IPESingle.CalculatedElement Then Continue For

                                            Dim X As String = String.Empty
                                            Dim Y As String = String.Empty
                                            Dim Z As String = String.Empty
                                            Dim objCSVFeature As ClsCSVFeature = Nothing
                                            Dim sXYZRecord As String = String.Concat(sPunktName, " ")
                                            ' The item's view model is either a feature or an
                                            ' operation, and each supplies the ClsCSVFeature. If
                                            ' it is neither, objCSVFeature stays Nothing, the
                                            ' reads below throw into the outer Catch, and this
                                            ' grouping ends there.
                                            Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(curItem.VM, ViewModel_CSVFeature)

                                            If Not VM_CSVFeature Is Nothing Then
                                                objCSVFeature = VM_CSVFeature.CSVFeature
                                            End If

                                            Dim VM_CSV_OPR As ViewModel_CSV_OPR = TryCast(curItem.VM, ViewModel_CSV_OPR)

                                            If Not VM_CSV_OPR Is Nothing Then
                                                objCSVFeature = VM_CSV_OPR.OPR.CSVFeature
                                            End If

                                            ' Direction components start from the unflipped values
                                            ' and are negated only when the item is marked.
                                            ' Example: IUnflipped 0.5 with IsMarkedForFlipVector
                                            ' set is written as -0.5.
                                            Dim i As Double = CDbl(objCSVFeature.IUnflipped)
                                            Dim j As Double = CDbl(objCSVFeature.JUnflipped)
                                            Dim k As Double = CDbl(objCSVFeature.KUnflipped)

                                            ' Coordinates are copied unchanged as strings, while
                                            ' i, j and k are reformatted with the presenter's D7
                                            ' format.
                                            X = objCSVFeature.X
                                            Y = objCSVFeature.Y
                                            Z = objCSVFeature.Z

                                            If curItem.IsMarkedForFlipVector Then
                                                i *= (-1)
                                                j *= (-1)
                                                k *= (-1)
                                            End If

                                            ' Record layout is name, X, Y, Z, i, j, k, separated
                                            ' by single spaces after the name prefix built above.
                                            sXYZRecord = String.Concat(sXYZRecord, X, " ", Y,
                                                                                   " ", Z, " ",
                                                                                   i.ToString(CSVFeaturesPresenter.D7), " ",
                                                                                   j.ToString(CSVFeaturesPresenter.D7), " ",
                                                                                   k.ToString(CSVFeaturesPresenter.D7))

                                            sw.WriteLine(sXYZRecord)
                                    End Select
                            End Select
                        Next

                        ' Closing releases the file before the next group is written.
                        sw.Flush()
                        sw.Close()
                End Select

            Next

        Catch ex As Exception
            ' An exception stops the remaining groups of this grouping only; ExportToXYZFilesCore
            ' then continues with the next grouping.
            CustomMessageBox.Show(ex.Message, locMethodeName)
        Finally

        End Try
    End Sub
#End Region 'Export to Ascii
#Region "Export PCD Format"

    ''' <summary>
    ''' TaskDialog_OpenXYZFolder is bound to this delegate in the constructor.
    ''' </summary>
    Public Delegate Sub OpenFolderDelegate(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)

    ''' <summary>
    ''' Chooses and recreates the root folder, runs the writer off the calling thread, resets the
    ''' status bar and cursor, and then sends the message that lets the folder be opened.
    ''' </summary>
    Public Async Function ExportToXYZFilesAsync(ByVal VM_CSVFeatures As ViewModel_CSVFeatures,
                                                Optional ByVal IsExportOnlyMarkedFum As Boolean = False) As Task

        Dim locMethodeName As String = String.Format("{0} - {1}", ConstClassName, "ExportToXYZFilesAsync")
        Dim locpcdapplication As PCDLRN.Application = Nothing

        Try

            Trace.WriteLine(locMethodeName)

            CSVFeaturesPresenter = VM_CSVFeatures
            i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar

            i_IsExportOnlyMarkedFum = IsExportOnlyMarkedFum

            Dim FirmsString As ENUM_COMPANIES = VM_CSVFeatures.VM_CSVSettings.Firma

            ' Default root is Documents\XYZ, kept when none of the branches below picks another
            ' place.
            i_DI = New DirectoryInfo(Path.Combine(New String() {Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "XYZ"}))

            ' For this Firma, only the active part program decides the folder: an existing program
            ' file in folder P gives P\XYZ. Because of the ElseIf chain, the comment and last-CSV
            ' folders are never used for it, even when no program is open.
            If FirmsString = ENUM_COMPANIES.LANROMEX Then
                Dim curPCDApplication As PCDLRN.Application = VM_CSVFeatures.VM_PCD.PCD
                If Not curPCDApplication Is Nothing Then
                    Dim locPartProgram As PCDLRN.PartProgram = curPCDApplication.ActivePartProgram
                    If Not locPartProgram Is Nothing Then
                        Dim locFI As New FileInfo(locPartProgram.FullName)
                        If locFI.Exists Then
                            i_DI = New DirectoryInfo(Path.Combine(locFI.DirectoryName, "XYZ"))
                        End If
                    End If
                End If

                ''Wenn es einen Comment gibt, dann nach Comment exportieren

            ElseIf Not CSVFeaturesPresenter.AccessTheInspectionFilesComment Is Nothing AndAlso
                       Not CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFilesDirectory Is Nothing Then

                ' Otherwise the inspection files directory from the comment takes priority, then
                ' the last selected CSV folder from the settings.
                i_DI = New DirectoryInfo(Path.Combine(CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFilesDirectory.FullName, "XYZ"))
            ElseIf My.Settings.sLastSelectedCSVFileDirectory <> String.Empty Then
                i_DI = New DirectoryInfo(Path.Combine(My.Settings.sLastSelectedCSVFileDirectory, "XYZ"))
            End If

            ' A one-side selection appends a suffix to the folder name itself, so Documents\XYZ
            ' becomes the sibling Documents\XYZ_L rather than a subfolder.
            Select Case CSVFeaturesPresenter.VM_CSVSettings.SelectedCarSide
                Case ENUM_CARSIDE.LEFT_SIDE_ONLY
                    i_DI = New DirectoryInfo(i_DI.FullName & "_L")
                Case ENUM_CARSIDE.RIGHT_SIDE_ONLY
                    i_DI = New DirectoryInfo(i_DI.FullName & "_R")
                Case Else
                    ''Ignore
            End Select

            Trace.WriteLine(String.Format("Directory = {0}", i_DI.FullName))

            ' The whole root is deleted and recreated, so no file from an earlier export remains.
            If Not i_DI Is Nothing Then
                If i_DI.Exists Then
                    Try
                        i_DI.Delete(True)
                    Catch ex As Exception
                        ''Fehlermeldung erzeugen, die ExportDateien bereits existieren und noch geöffnet sind
                        Trace.WriteLine(String.Format("Exception = {0}", ex.Message))
                        ' On failure the export stops before anything is written; the Finally
                        ' block still resets the status bar and cursor.
                        CustomMessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine}{i_DI.FullName}", locMethodeName)
                        Return
                    End Try

                End If

                i_DI.Create()

            End If

            Dim Status As ClsProgressBarPresenter
            Status = i_VM_StatusBar.ProgressBar
            ' Indeterminate, because the writer reports no counts.
            Status.IsIndeterminate = True
            Status.Visibility = Visibility.Visible

            SetCursorBusy(i_VM_MainWindow)

            ' Task.Run keeps the UI free while ExportToXYZFilesCore writes. Execution resumes here
            ' once it ends, even after errors, since those are caught inside.
            Await Task.Run(AddressOf ExportToXYZFilesCore)

            'Status Bar General Text
            i_VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
            'Status Bar Progress Bar Text
            i_VM_StatusBar.Progress.Text = String.Empty
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Collapsed
            SetCursorDefault(i_VM_MainWindow)


            ' A fresh DirectoryInfo checks the disk again instead of relying on the state cached
            ' in i_DI.
            Dim DI_TempXYZ As New DirectoryInfo(i_DI.FullName)
            If DI_TempXYZ.Exists Then
                ' The message carries this instance and the presenter, so a receiver can show the
                ' open-folder dialog.
                Dim Messager = New Messages.OpenXYZFolderTaskDialog(Me, CSVFeaturesPresenter)
                WeakReferenceMessenger.Default.Send(Messager)
            End If
            ' Set whether or not the folder exists at this point.
            CSVFeaturesPresenter.IsXYZFolderPresent = True

            ' Captured only at the end of the successful path, so the Finally block makes the
            ' application visible only after a completed export.
            If Not CSVFeaturesPresenter.VM_PCD Is Nothing Then
                locpcdapplication = CSVFeaturesPresenter.VM_PCD.PCD
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, locMethodeName)
        Finally

            If Not locpcdapplication Is Nothing Then
                locpcdapplication.Visible = True
            End If

            ' Repeats the reset so that the early Return and the Catch path also leave the status
            ' bar idle and the cursor normal.
            i_VM_StatusBar.Progress.Text = String.Empty
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Collapsed

            SetCursorDefault(i_VM_MainWindow)
        End Try
    End Function

#End Region 'Export PCD Format 

End Class
