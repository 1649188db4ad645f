' Imports an IPP DMS inspection plan and its product structure into the converter's feature model,
' then builds the workspace views for the result. GetProductStructureFileStatus finds the product
' structure file by swapping the plan file's suffix and records both files in FIInspectionPlan and
' FIProductStructure. ImportTheIppDmsFileAsync reads those paths later, either on this object or
' through CSVFeaturesPresenter.ImportIppDms. ImportTheIppDmsFileAsync resets the presenter state
' on the calling thread, then reads and parses on a background task, reporting progress through a
' Progress object. Back on the calling thread it writes the inspection file comment, creates the
' tree and execution-order presenters, attaches the part program and verifies all features. An
' instance needs the constructor that takes a presenter before any import runs.
Imports System.Windows
Imports System.IO
Imports Common.CommonEnumerations
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports PCDLib.CSVToPCDCommands
Imports CSVConverter.ViewModel
Imports CSVConverter.ViewModel.ViewModel_RaiseMessageEvent
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.WpfCustomControlLib
Imports Common.DataAccessFromXMLFile
Imports CSVToPCDConverter_NS.ViewModel
Imports IppDMSServiceLibraryNS
Imports CSVToPCDConverter_NS.ClsSelectedIppDmsFile
Imports System.Windows.Input
Imports Common.Localization.CSVConverterView.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel.ViewModel_MainWindow
Imports CommunityToolkit.Mvvm.Messaging


''' <summary>
''' Holds the workspace, main window and status bar presenters taken from the features presenter,
''' along with the file paths and the product-structure presenter that the import steps pass between
''' them.
''' </summary>
Public Class ClsImportIppDms
#Region "Define a shared ConstClass"
    ''' <summary>
    ''' Set only in the constructor, from the presenter's VM_AvalonWorkspace. The Finally block of
    ''' ImportTheIppDmsFileAsync writes it back to the presenter after every import.
    ''' </summary>
    Private ReadOnly Workspacepresenter As ViewModel_Workspace

    ''' <summary>
    ''' Set at the start of each ImportTheIppDmsFileAsync call. The Finally block also uses it to
    ''' restore the cursor and hide the progress bar.
    ''' </summary>
    Private MainWindowPresenter As ViewModel_MainWindow
    Private StatusBarPresenter As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    ''' <summary>
    ''' Set only when a product structure comes from an inspection file list entry. It is passed as
    ''' the file name to the tree presenter built after the background read.
    ''' </summary>
    Private sFileNameProductStructure As String

    ''' <summary>
    ''' Path of the plan being imported. The background task reads it for loading, for the status
    ''' messages and for the recent-file list.
    ''' </summary>
    Private i_IppDmsFileName As String

    ''' <summary>
    ''' Picked up from the workspace only for IMPORT_IPP_DMS and UPDATE_FROM_IPP_DMS. A file is
    ''' inserted into it only after a plain IMPORT_IPP_DMS read from disk.
    ''' </summary>
    Private i_RecentIppDMSFiles As RecentFileListLib_NS.Common.RecentIppDmsFileList


    'to identify with which class the following error occured
    Private Const ConstClassName As String = "ClsImportIppDms"
    Private _CSVFeaturesPresenter As ViewModel_CSVFeatures

    Private ReadOnly Localize As LocalizeCSV

    Public ReadOnly Property CSVFeaturesPresenter() As ViewModel_CSVFeatures
        Get
            Return _CSVFeaturesPresenter
        End Get
    End Property


    ''' <summary>
    ''' Leaves every presenter field as Nothing. ImportTheIppDmsFileAsync dereferences
    ''' CSVFeaturesPresenter at once, so it cannot run on an instance built this way.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies the workspace presenter and the localization from the given presenter. Any exception,
    ''' for example from a Nothing argument, is shown in a message box instead of being thrown, so
    ''' the caller still gets an object whose fields may be unset.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        'to identify with which class the following error occured
        Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
        Try
            Me._CSVFeaturesPresenter = _CSVFeaturesPresenter
            Me.Workspacepresenter = Me.CSVFeaturesPresenter.VM_AvalonWorkspace

            Me.Localize = CSVFeaturesPresenter.Localize
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
    End Sub


#End Region

#Region "IPP DMS Product Structure "
    ''' <summary>
    ''' Presenter for the product structure tree. It is filled by ImportProductStructure, by the
    ''' IMPORT_IPP_DMS setup when it is still Nothing, or after the background read when the plan
    ''' carried a product structure.
    ''' </summary>
    Private _IppDMSProductStructure As ClsIppDMSProductStructurePresenter

    Public Property IppDMSProductStructure() As ClsIppDMSProductStructurePresenter
        Get
            Return _IppDMSProductStructure
        End Get
        Set(value As ClsIppDMSProductStructurePresenter)
            _IppDMSProductStructure = value
        End Set
    End Property

#End Region 'IPP DMS Product Structure 

    ''' <summary>
    ''' NOT_FOUND means no product structure file could be located. ISPRESENT_IMBEDDED means a
    ''' product structure path was in the list passed in. MUST_WRITE_TO_COMMENT means the file was
    ''' found next to the plan on disk.
    ''' </summary>
    Public Enum ENUM_PRODUCT_STRUCTURE As Integer
        NOT_FOUND
        ISPRESENT_IMBEDDED
        MUST_WRITE_TO_COMMENT
    End Enum
    ''' <summary>
    ''' Stays NOT_FOUND until the background task calls GetProductStructureFileStatus, which happens
    ''' only when FIProductStructure was still Nothing.
    ''' </summary>
    Private _ProductStructureUpdateCommentMode As ENUM_PRODUCT_STRUCTURE = ENUM_PRODUCT_STRUCTURE.NOT_FOUND
    Public Property ProductStructureUpdateCommentMode() As ENUM_PRODUCT_STRUCTURE
        Get
            Return _ProductStructureUpdateCommentMode
        End Get
        Set(value As ENUM_PRODUCT_STRUCTURE)
            _ProductStructureUpdateCommentMode = value
        End Set
    End Property

    Private _ProductStructureFileName As String
    ''' <summary>
    ''' Loads the structure from the file and wraps it in a presenter owned by this object, then
    ''' replaces IppDMSProductStructure. On any failure a warning box is shown and the property
    ''' keeps its old value. ProductStructureFileName is not touched here.
    ''' </summary>
    Public Sub ImportProductStructure(_FileName As String)
        'to identify with which class the following error occured
        Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, NameOf(ImportProductStructure))
        Try
            Dim prodStruct As IppDmsNS.ProductStructure
            Dim _IppDMSProductStructure As ClsIppDMSProductStructurePresenter

            prodStruct = IppDmsNS.ProductStructure.LoadFromFile(_FileName)
            _IppDMSProductStructure = New ClsIppDMSProductStructurePresenter(prodStruct, _FileName, Me)
            IppDMSProductStructure = _IppDMSProductStructure
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
    Public Property ProductStructureFileName() As String
        Get
            Return _ProductStructureFileName
        End Get
        Set(value As String)
            _ProductStructureFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Both suffixes are matched with a case-sensitive substring test. The product structure path
    ''' is built by replacing InspectionPlanSuffix with ProductStructureSuffix in the whole plan
    ''' path.
    ''' </summary>
    Public Const InspectionPlanSuffix As String = "inspection_plan.xml"
    Public Const ProductStructureSuffix As String = "product_structure.xml"

    ''' <summary>
    ''' Both are reset and then set by GetProductStructureFileStatus. ImportTheIppDmsFileAsync later
    ''' reads FIProductStructure to load the structure and to name it in the comment.
    ''' </summary>
    Public Property FIInspectionPlan() As FileInfo
    Public Property FIProductStructure() As FileInfo
    ''' <summary>
    ''' is invoked from 
    ''' ClsImportIppDms.ImportTheIppDmsFileAsync
    ''' </summary>
    Public Function GetProductStructureFileStatus(_InspectionFileNameList As List(Of String)) As ENUM_PRODUCT_STRUCTURE
        'to identify with which class the following errror occured
        Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, NameOf(GetProductStructureFileStatus))
        Try
            ' Clearing the name and both FileInfo values first means the result depends only on
            ' the list passed in this call.
            Me.ProductStructureFileName = String.Empty
            FIInspectionPlan = Nothing
            FIProductStructure = Nothing
            Dim pathInspectionPlan As String = String.Empty
            Dim pathProductStructure As String = String.Empty
            Dim InspectionPlanFileName As String

            Dim ProductStructureUpdateCommentMode As ENUM_PRODUCT_STRUCTURE = ENUM_PRODUCT_STRUCTURE.NOT_FOUND
            ' Example: for the list {"C:\p\a_inspection_plan.xml"}, when that file exists,
            ' FIProductStructure becomes "C:\p\a_product_structure.xml". If that file also exists,
            ' the result is MUST_WRITE_TO_COMMENT. A later plan entry replaces an earlier one. The
            ' first product structure entry ends the loop, so entries after it are ignored.
            For Each ifn As String In _InspectionFileNameList
                If ifn.Contains(ClsImportIppDms.InspectionPlanSuffix) Then
                    Me.FIInspectionPlan = New FileInfo(ifn)
                    InspectionPlanFileName = Me.FIInspectionPlan.Name
                End If
                If ifn.Contains(ClsImportIppDms.ProductStructureSuffix) Then
                    Me.FIProductStructure = New FileInfo(ifn)
                    ' Returns at once, without checking that the file exists and without setting
                    ' ProductStructureFileName.
                    ProductStructureUpdateCommentMode = ENUM_PRODUCT_STRUCTURE.ISPRESENT_IMBEDDED
                    Return ProductStructureUpdateCommentMode
                Else
                    If FIInspectionPlan IsNot Nothing AndAlso FIInspectionPlan.Exists = True Then
                        ' Replace changes every occurrence of the suffix, so a directory name
                        ' containing "inspection_plan.xml" would be changed too.
                        Dim sProductStructureFileName As String = Me.FIInspectionPlan.FullName.Replace(InspectionPlanSuffix, ProductStructureSuffix)
                        Me.FIProductStructure = New FileInfo(sProductStructureFileName)
                    End If
                End If
            Next
            ' When no existing plan was in the list, FIProductStructure is still Nothing here. The
            ' Exists access then throws, and the Catch below reports it as a warning and returns
            ' NOT_FOUND.
            If Me.FIProductStructure.Exists = True Then
                ProductStructureUpdateCommentMode = ENUM_PRODUCT_STRUCTURE.MUST_WRITE_TO_COMMENT
                Me.ProductStructureFileName = Me.FIProductStructure.FullName
                Return ProductStructureUpdateCommentMode
            End If
            'the _product_structure.xml file is missing
            Dim sMessage As String =
                            String.Format(Localize.MessageBoxLocalize.ProductStructureFileIsMissing.Message,
                                                           Environment.NewLine,
                                                           Me.FIProductStructure.Name,
                                                           Me.FIInspectionPlan.DirectoryName
                                                           )
            Dim sCaption As String =
                            String.Format(Localize.MessageBoxLocalize.ProductStructureFileIsMissing.Caption,
                                         Me.FIProductStructure.Name)
            ' The box is requested through the messenger instead of being shown directly. This
            ' function also runs inside the background task of ImportTheIppDmsFileAsync.
            Dim msg As New SentMessagboxMessage(sMessage, sCaption, MessageBoxButton.OK, MessageBoxImage.Error)
            WeakReferenceMessenger.Default.Send(msg)
            ProductStructureUpdateCommentMode = ENUM_PRODUCT_STRUCTURE.NOT_FOUND
            Return ProductStructureUpdateCommentMode
        Catch ex As Exception
            Dim msg As New SentMessagboxMessage(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            WeakReferenceMessenger.Default.Send(msg)
        End Try
        ' Reached only after the Catch has sent its warning.
        Return ENUM_PRODUCT_STRUCTURE.NOT_FOUND
    End Function


    Public Overrides Function ToString() As String
        Return ConstClassName
    End Function

    ''' <summary>
    ''' Import the .ipp_dms file and collect all IPP_DMS_Content Commands
    ''' </summary>
    ''' <param name="IppDmsFileName">The selected IPP_DMS_File to be imported and that should be coloured</param>
    Public Async Function ImportTheIppDmsFileAsync(IppDmsFileName As String,
                                                 Optional _Operation As ENUM_OPERATION = ENUM_OPERATION.IMPORT_IPP_DMS,
                                                 Optional _InspectionFiles As ClsInspectionFiles = Nothing) As Task
        'to identify with which class the following errror occured
        Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, NameOf(ImportTheIppDmsFileAsync))
        ' Runs in a fixed order: reset the presenters, set up the status bar, read and parse on a
        ' background task, then write the comment, build the tree and execution-order views,
        ' attach the part program, verify all features and show the status pane.
        Try

            '  the MainWindow VM
            Me.MainWindowPresenter = Me.CSVFeaturesPresenter.VM_MainWindow
            Me.StatusBarPresenter = MainWindowPresenter.VM_StatusBar

            ' Operation and IsBusy are set before the license check, so an early Return still
            ' passes through the Finally block, which clears IsBusy and restores the UI.
            CSVFeaturesPresenter.Operation = _Operation
            CSVFeaturesPresenter.IsBusy = True
            If Not CSVFeaturesPresenter.IsLizensePresent Then
                Return
            End If
            i_IppDmsFileName = IppDmsFileName
            CSVFeaturesPresenter.VM_MeasuredFeatures = Nothing
            ' The new feature collection keeps only the settings of the previous one. All
            ' previously read features are discarded.
            Me.CSVFeaturesPresenter.CSVFeatures = New ClsCSVFeatures(Me.CSVFeaturesPresenter.CSVFeatures.CSVSettings, Me.CSVFeaturesPresenter.Localize) With {
                    .Operation = _Operation,
                    .InspectionFiles = _InspectionFiles
                    }
            Select Case CSVFeaturesPresenter.Operation
                Case ENUM_OPERATION.IMPORT_IPP_DMS, ENUM_OPERATION.UPDATE_FROM_IPP_DMS
                    ' Panes and workspace documents are cleared only when presenters will be
                    ' rebuilt. With DO_NOT_CREATE the existing views stay open.
                    If Me.CSVFeaturesPresenter.CreatePresentersMode <> ENUM_CREATE_PRESENTERS_MODE.DO_NOT_CREATE Then
                        CSVFeaturesPresenter.Close_AllPanes()
                        Me.Workspacepresenter._files.Clear()
                    End If
                    ' For a fresh import this needs
                    ' CSVFeaturesPresenter.ImportIppDms.FIProductStructure to have been set
                    ' beforehand, typically by GetProductStructureFileStatus.
                    If CSVFeaturesPresenter.Operation = ENUM_OPERATION.IMPORT_IPP_DMS AndAlso Me.CSVFeaturesPresenter.ImportIppDms.IppDMSProductStructure Is Nothing Then
                        Dim _FileName As String = (CSVFeaturesPresenter.ImportIppDms.FIProductStructure.FullName)
                        Dim _prodStr As IppDmsNS.ProductStructure = IppDmsNS.ProductStructure.LoadFromFile(_FileName)
                        CSVFeaturesPresenter.ImportIppDms.IppDMSProductStructure = New ClsIppDMSProductStructurePresenter(_prodStr, _FileName, CSVFeaturesPresenter.ImportIppDms)
                    End If
                    Me.CSVFeaturesPresenter.VM_CSVFeatures.Clear()

                    CSVFeaturesPresenter.VM_CSVSettings.IsLastImportIPPDms = True
                    ' Create the FeaturesAndOperationsInExecutionOrderPresenter 
                    ' to the Mainwindow operations-overview
                    With CSVFeaturesPresenter.CSVFeatures
                        ' Built from the still-empty feature collection just created. For every
                        ' operation except Import_InspectionFiles it is replaced after the read,
                        ' when presenters are created.
                        Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder =
                         New ViewModel_FeaturesAndOperationsInExecutionOrder(.AllCSVFeaturesAndOperationsInExecutionOrder, CSVFeaturesPresenter,
                             ENUM_OPERATION.UPDATE_FROM_LOADED_OPR_ORDER, False)
                    End With
                    Me.i_RecentIppDMSFiles = Me.Workspacepresenter.VM_RecentIppDmsFiles

            End Select

            Me.StatusBarPresenter.ProgressBar.Maximum = 100
            Me.StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible

            Me.StatusBarPresenter.Hauptaktivität.Text = MiscViewModelLocalization.GetString("Activity_Ready")
            Me.MainWindowPresenter.Cursor = Cursors.Wait

            ' Throttles the status text. With a maximum of 1000, iCounter becomes 10, so the text
            ' changes only when i is a multiple of 10. Because the lambda captures iCounter, a
            ' later report with a maximum of 200 or less keeps the last value instead of going
            ' back to 1.
            Dim iCounter As Integer = 1
            ' Run a new task to read the inspection plan and the product structure.

            'there is no access to the wpf mainwindow  Dispatcher in a new task
            Dim msg As String = CSVFeaturesPresenter.Localize.Activity.Message_Of

            ' this Progress object runs on the main thread.
            Dim pr As New Progress(Of ClsStatusBarInfo)(
                    Sub(info As ClsStatusBarInfo)
                        If info IsNot Nothing AndAlso info.HasAllDefined Then
                            Dim i As Integer
                            If info.AnyKindOfObject IsNot Nothing Then
                                i = CInt(info.AnyKindOfObject)
                            Else
                                i = info.Value
                            End If
                            Dim ClsProgressBarPresenter = Me.StatusBarPresenter.ProgressBar
                            ClsProgressBarPresenter.Maximum = info.PGBMaximum
                            ClsProgressBarPresenter.Value = CStr(CDbl(i))
                            ClsProgressBarPresenter.IsIndeterminate = info.IsIndeterminate
                            If Me.StatusBarPresenter.ProgressBar.IsIndeterminate = True Then
                                Me.StatusBarPresenter.Hauptaktivität.Text = info.Message
                                Me.StatusBarPresenter.Progress.Text = String.Empty
                            Else
                                If Me.StatusBarPresenter.ProgressBar.Maximum > 200 Then
                                    iCounter = CInt(Me.StatusBarPresenter.ProgressBar.Maximum / 100)
                                End If
                                If i Mod iCounter = 0 Then
                                    Me.StatusBarPresenter.Hauptaktivität.Text = info.Message
                                    Me.StatusBarPresenter.Progress.Text = String.Format("{0} {1} {2}", i, msg, Me.StatusBarPresenter.ProgressBar.Maximum)
                                End If
                            End If
                        End If
                    End Sub)
            ' Set only by the background Catch. It lets the code after the Await stop without the
            ' awaited task faulting.
            Dim IsReadFailed As Boolean = False
            Await Task.Run(
                Sub()
                    Try
                        Dim _iProgress As IProgress(Of ClsStatusBarInfo) = pr
                        ' use the Features data from CSVFeatures to generate the PCD-Commands
                        Dim iPlan As New IppDMSServiceLibraryNS.IppDMSwh.IPlan
                        ' Defaults to the passed file. It is replaced by the plan entry's path
                        ' when the plan comes from the inspection file list.
                        Dim fi As FileInfo = New FileInfo(i_IppDmsFileName)
                        ' Reads from the in-memory inspection files when some were given, and
                        ' otherwise from the plan file on disk.
                        If Me.CSVFeaturesPresenter.CSVFeatures.InspectionFiles IsNot Nothing Then
                            Select Case Me.CSVFeaturesPresenter.Operation
                                Case ENUM_OPERATION.UPDATE_FROM_IPP_DMS, ENUM_OPERATION.Import_InspectionFiles
                                    ' The counter is 1-based and the list index is 0-based. Each
                                    ' file is reported twice: indeterminate before parsing, then
                                    ' determinate so the bar shows i out of the maximum.
                                    For i As Integer = 1 To Me.CSVFeaturesPresenter.CSVFeatures.InspectionFiles.NumberOfInspectionFiles
                                        Dim inFile As ClsInspectionFile = Me.CSVFeaturesPresenter.CSVFeatures.InspectionFiles.InspectionFileList(i - 1)
                                        Dim content As String = String.Join(Environment.NewLine, inFile.Content)
                                        Dim msgInfo As New ClsStatusBarInfo With {
                                            .Message = String.Format("{0} {1}", Me.Localize.Activity.Activity_Read, inFile.InspectionFileInfo.FileName),
                                            .HasAllDefined = True,
                                            .IsIndeterminate = True,
                                            .AnyKindOfObject = i
                                            }
                                        _iProgress.Report(msgInfo)

                                        ' Entries of any other file type are skipped. A later
                                        ' entry of the same type overwrites the earlier result.
                                        Select Case inFile.GetFileTyp
                                            Case ClsInspectionFile.ENUM_FILETYP.IPP_DMS_PLAN
                                                iPlan.InspectionPlan = IppDmsNS.InspectionPlan.Deserialize(content)
                                                fi = New FileInfo(inFile.InspectionFileInfo.FullFileName)
                                            Case ClsInspectionFile.ENUM_FILETYP.FROM_IPP_DMS_PRODUCT_STRUCTURE_XML_FILE
                                                Me.sFileNameProductStructure = inFile.InspectionFileInfo.FullFileName
                                                iPlan.ProductStructure = IppDmsNS.ProductStructure.Deserialize(content)
                                        End Select
                                        msgInfo.IsIndeterminate = False
                                        _iProgress.Report(msgInfo)
                                    Next
                            End Select
                        Else
                            Select Case Me.CSVFeaturesPresenter.Operation
                                Case ENUM_OPERATION.IMPORT_IPP_DMS, ENUM_OPERATION.Import_InspectionFiles
                                    Dim msgInfo As New ClsStatusBarInfo With {
                                            .Message = String.Format("{0} {1}", Me.Localize.Activity.Activity_Read, New FileInfo(Me.i_IppDmsFileName).Name),
                                            .HasAllDefined = True,
                                            .IsIndeterminate = True
                                            }
                                    _iProgress.Report(msgInfo)
                                    iPlan.InspectionPlan = IppDmsNS.InspectionPlan.LoadFromFile(Me.i_IppDmsFileName)
                                    ' GetProductStructureFileStatus gets a one-element list
                                    ' holding the plan path. On NOT_FOUND its message has already
                                    ' been sent, and Return leaves only this lambda. IsReadFailed
                                    ' stays False, so the steps after the Await still run.
                                    If Me.CSVFeaturesPresenter.ImportIppDms.FIProductStructure Is Nothing Then
                                        _ProductStructureUpdateCommentMode = GetProductStructureFileStatus({Me.i_IppDmsFileName}.ToList)
                                        If _ProductStructureUpdateCommentMode = ClsImportIppDms.ENUM_PRODUCT_STRUCTURE.NOT_FOUND Then
                                            Return
                                        End If
                                    End If
                                    iPlan.ProductStructure = IppDmsNS.ProductStructure.LoadFromFile(Me.CSVFeaturesPresenter.ImportIppDms.FIProductStructure.FullName)
                            End Select
                            ' The last-used file, its folder and the recent-file list are updated
                            ' only for a fresh import from disk, never for updates or inspection
                            ' file imports.
                            If CSVFeaturesPresenter.Operation = ENUM_OPERATION.IMPORT_IPP_DMS Then
                                My.Settings.sLastSelectedIppDmsFile = fi.FullName
                                My.Settings.sLastSelectedIppDmsFileDirectory = fi.DirectoryName
                                My.Settings.Save()
                                Me.i_RecentIppDMSFiles.InsertFile(Me.i_IppDmsFileName)

                            End If
                        End If
                        ' The plan is attached before Einlesen_FromIppDmsPlan, which receives the
                        ' same CSVFeatures object and reports its own progress through pr.
                        Me.CSVFeaturesPresenter.CSVFeatures.IppDmsPlan = iPlan
                        Dim msgInfo1 As New ClsStatusBarInfo With {
                                            .Message = String.Format("{0} {1}", Me.Localize.Activity.Activity_Read, fi.Name),
                                            .HasAllDefined = True,
                                            .IsIndeterminate = True
                                            }
                        _iProgress.Report(msgInfo1)

                        ' IMPORT_IPP_DMS is passed whatever the current operation is.
                        Me.CSVFeaturesPresenter.CSVFeatures.Einlesen_FromIppDmsPlan(
                                 fi.FullName,
                                 Me.CSVFeaturesPresenter.CSVFeatures,
                                 Me.CSVFeaturesPresenter.VM_CSVSettings._Settings, ENUM_OPERATION.IMPORT_IPP_DMS,
                                 pr)
                        ' The execution-ordered lists must be built before
                        ' Verify_ThatAllOPRAreDefinedCompletely runs. The two status texts are
                        ' fixed strings, not localized ones.
                        Select Case Me.CSVFeaturesPresenter.Operation
                            Case ENUM_OPERATION.IMPORT_IPP_DMS, ENUM_OPERATION.UPDATE_FROM_IPP_DMS, ENUM_OPERATION.Import_InspectionFiles

                                msgInfo1 = New ClsStatusBarInfo With {
                                               .Message = "Ausführungsreihenfolge erstellen ...",
                                               .HasAllDefined = True,
                                               .IsIndeterminate = True
                                               }
                                _iProgress.Report(msgInfo1)
                                Me.CSVFeaturesPresenter.CSVFeatures.Create_TheExecutionOrderedLists()
                                msgInfo1 = New ClsStatusBarInfo With {
                                               .Message = "OPR-Vollständigkeit überprüfen ...",
                                               .HasAllDefined = True,
                                               .IsIndeterminate = True
                                              }
                                _iProgress.Report(msgInfo1)

                                Me.CSVFeaturesPresenter.CSVFeatures.Verify_ThatAllOPRAreDefinedCompletely()
                        End Select
                        'end of the new thread---
                        m_AllCSVFeatures = Me.CSVFeaturesPresenter.CSVFeatures
                    Catch ex As Exception
                        'transfer the Exception to the mainwindow Thread
                        Dim ex1 As Exception = ex ' Capture a copy of ex for use in the lambda.  
                        ' An exception in the background work ends here, so the awaited task never
                        ' faults. The message box is shown on the UI thread, Invoke blocks this
                        ' worker until the box is closed, and the import stops after the Await.
                        IsReadFailed = True
                        Application.Current.Dispatcher.Invoke(
                            Sub()
                                CustomMessageBox.Show(ex1.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Sub)
                    End Try
                End Sub)
            ' After a failed read the method stops here. The Finally block still clears IsBusy and
            ' restores the cursor and status bar.
            If IsReadFailed Then Return

            CSVFeaturesPresenter.VM_CSVSettings.IsLastImportIPPDms = True
            ' Taken after the read, so it holds the messages the read and the verification
            ' produced. A nonempty result later creates the error and warning view.
            Dim statusMessage As StatusFeatures = Me.CSVFeaturesPresenter.CSVFeatures.StatusFeatures
            'Write content to the Inspectionfiles comment
            If Me.CSVFeaturesPresenter.Operation = ENUM_OPERATION.IMPORT_IPP_DMS Then
                ' Only a fresh import writes both the plan path and the product structure path
                ' into the inspection files comment.
                CSVFeaturesPresenter.AccessTheInspectionFilesComment = New ClsAccessTheInspectionFilesCommentCommand(CSVFeaturesPresenter)
                Dim _FileNames() As String = {Me.i_IppDmsFileName, CSVFeaturesPresenter.ImportIppDms.FIProductStructure.FullName}
                CSVFeaturesPresenter.AccessTheInspectionFilesComment.Command_WriteToCommentCommand.Execute(_FileNames)
            End If
            'to show the product structure in the Treeview panel
            If Me.IppDMSProductStructure Is Nothing Then
                If Me.CSVFeaturesPresenter.CSVFeatures.IppDmsPlan IsNot Nothing Then
                    If Me.CSVFeaturesPresenter.CSVFeatures.IppDmsPlan.ProductStructure IsNot Nothing Then
                        Dim _IppDMSProductStructure As New ClsIppDMSProductStructurePresenter(Me.CSVFeaturesPresenter.CSVFeatures.IppDmsPlan.ProductStructure,
                                                                                              Me.sFileNameProductStructure,
                                                                                              Me)
                        Me.IppDMSProductStructure = _IppDMSProductStructure
                    End If
                End If
            End If
            If Me.CSVFeaturesPresenter.CreatePresentersMode <> ENUM_CREATE_PRESENTERS_MODE.DO_NOT_CREATE Then
                Select Case Me.CSVFeaturesPresenter.Operation
                Case ENUM_OPERATION.Import_InspectionFiles
                    ' Inspection file imports get their own execution-order presenter. It is not
                    ' added to the workspace, and no part program is attached or verified for it.
                    Me.CSVFeaturesPresenter.FeaturesFromImbeddedPlanInExecutionOrderPresenter =
                    New ViewModel_FeaturesAndOperationsInExecutionOrder(Me.CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder,
                                                                        Me.CSVFeaturesPresenter, Me.CSVFeaturesPresenter.Operation, False)
                Case Else
                ' the CSVConverter view
                Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder =
                    New ViewModel_FeaturesAndOperationsInExecutionOrder(Me.CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder,
                                                                        Me.CSVFeaturesPresenter, Me.CSVFeaturesPresenter.Operation, True)

                    ' The presenter is inserted as the first workspace document only when it has
                    ' entries.
                    If Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Count > 0 Then
                        Me.CSVFeaturesPresenter.IsBusy = True
                        Me.Workspacepresenter._files.Insert(0, Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder)
                    End If

                    If statusMessage.Count > 0 Then
                        ' Breaks into the debugger only when one is attached. The error and
                        ' warning view is created either way.
                        If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                            Me.CSVFeaturesPresenter.VM_ErrorWarningMessages =
                                        New ViewModel_ErrorsWarningsMessages(Me.CSVFeaturesPresenter.CSVFeatures, Me.CSVFeaturesPresenter)
                        End If
                    'load the ppFile into the PCD connection
                    Await Me.CSVFeaturesPresenter.EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(Me.CSVFeaturesPresenter, False)
                    'if this command is executed here, the CSVFeatures list are locked
                    ' until the comment is written
                    Await Me.CSVFeaturesPresenter.VerifyAll.VerifyAll_FromTaskAsync(CSVFeaturesPresenter,
                                                                                    Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).ToList,
                                                                                    ENUM_OPERATION.Verify_All, True)


                    'Show the Features-List in the MainWindow-RightPanel
                    Me.CSVFeaturesPresenter.Command_ShowStatusFeaturesPane.Execute(Nothing)
                End Select
            End If
            ' Reached only when no exception occurred.
            Me.CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = Me.CSVFeaturesPresenter.Localize.Activity.Ready

        Catch ex As Exception
            ' Failures on the calling thread are shown here. Failures inside the background task
            ' were already handled there.
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' Runs on every exit, including the license Return and a failed read. It resets IsBusy
            ' even after it was set to True for a nonempty execution order.
            CSVFeaturesPresenter.IsBusy = False
            ' Writes the workspace held since construction back to the presenter, including any
            ' documents inserted during this import.
            Me.CSVFeaturesPresenter.VM_AvalonWorkspace = Me.Workspacepresenter
            Me.MainWindowPresenter.Cursor = Cursors.Arrow
            Me.MainWindowPresenter.VM_StatusBar.ProgressBar.Visibility = Visibility.Collapsed
            Me.StatusBarPresenter.Progress.Text = String.Empty
        End Try
    End Function


End Class
