' Option Compare Text makes every "=" and Select Case string comparison in this file
' case-insensitive. The file decides whether the converter may run by trying up to three licence
' checks, in an order set by the configured company and by ModuleReadOrder. The check that
' succeeds writes ModuleReadOrder, so the next call tries that check first. InitView builds the
' feature model, its view models, the settings view models and the command objects in a fixed
' order, because later objects are handed earlier ones or Me. Update_ViewModel and
' RefreshPropertyGrid then refresh that graph after features change.
Option Compare Text

Imports AvalonDock.Layout
Imports AvalonDock.Layout.Serialization
Imports CodeKontrolle
Imports CommonExtensionMethods
Imports CommunityToolkit.Mvvm.Input
Imports CSVConverter.Common
Imports CSVConverter.DataAccessFromXMLFile
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.Model
Imports CSVToPCDConverter_NS.Model.Interfaces
Imports CSVToPCDConverter_NS.View
Imports Common.Presentation.ViewModel
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.QuavoRio
Imports Common.PCDConnect
Imports Common.PCDInfo
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.MeasuredFeatures.View
Imports Common.Presentation
Imports Common.WriteToPCD
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input

Namespace ViewModel
    Partial Public Class ViewModel_CSVFeatures
        Inherits ViewModelBaseCommon
        Implements IDisposable,
            INotifyPropertyChanged

#Region "Feststellung, ob eine Lizens vorhanden ist"

        ''' <summary>
        ''' Returns True as soon as one licence check succeeds, and otherwise falls through to the
        ''' Hull licence check. An unsupported company throws inside the Try, so the error dialog is
        ''' shown, the Hull check is skipped and False is returned. The Finally block runs on the
        ''' early Returns as well.
        ''' </summary>
        Public Function IsLizensePresent() As Boolean
            Dim bReturn As Boolean = False

            Dim myCursor As Cursor = VM_MainWindow.Cursor

            ' This text becomes the caption of the error dialog if anything below throws.
            Dim sProcedureName As String = String.Format("{0} - {1}", ConstClassName, "IsLizensePresent")
            Try
                ' The wait cursor is set before any check runs, because the license checks can
                ' take time.
                VM_MainWindow.Cursor = Cursors.Wait
                ' Communicate with user via Statusbar
                VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = Localize.Activity.Activity_LeseLizens

                ' Each Case either returns True or falls out of the Select to the Hull check. Only
                ' the Case Else path throws.
                Select Case VM_CSVSettings.Firma
                    Case ENUM_COMPANIES.Test _
                        , ENUM_COMPANIES.TELRILIN _
                        , ENUM_COMPANIES.AutoDetect _
                        , ENUM_COMPANIES.Lanromex _
                        , ENUM_COMPANIES.Evlelix _
                        , ENUM_COMPANIES.GM _
                        , ENUM_COMPANIES.NORRALOR

                        ' Get license for MTA
                        If IsMTAConverterLizensePresent() Then
                            bReturn = True

                            Return bReturn
                        End If

                    Case ENUM_COMPANIES.BMW
                        ' ModuleReadOrder is written by the two converter checks: 0 after
                        ' IsBMWConverterLizensePresent succeeds, 1 after
                        ' IsMTAConverterLizensePresent succeeds. Example: if an earlier run set it
                        ' to 1, the MTA check runs first, and when it passes the other module is
                        ' never queried.
                        Select Case VM_CSVSettings.ModuleReadOrder
                            Case 0
                                ' Firstly get license for BMW
                                If IsBMWConverterLizensePresent() Then
                                    bReturn = True

                                    Return bReturn
                                End If

                                ' Secondly check for MTA license
                                If IsMTAConverterLizensePresent() Then
                                    bReturn = True

                                    Return bReturn
                                End If
                            ' Any value other than 0, including the 1 written by a successful MTA
                            ' check, takes this order.
                            Case Else
                                ' Firstly check for MTA license
                                If IsMTAConverterLizensePresent() Then
                                    bReturn = True

                                    Return bReturn
                                End If

                                ' Secondly get license for BMW
                                If IsBMWConverterLizensePresent() Then
                                    bReturn = True

                                    Return bReturn
                                End If
                        End Select

                    ' Enum.GetName gives the member's name for the message. For a value with no
                    ' defined member it returns Nothing, and the message then ends after the
                    ' colon.
                    Case Else
                        Dim sFirma = System.Enum.GetName(GetType(ENUM_COMPANIES), VM_CSVSettings.Firma)
                        Throw New Exception("Unsupported Company: " & sFirma)
                End Select

                ' Schließlich noch die Standard Hull Lizenz
                If IsHullAutoMessLizensePresent() Then
                    bReturn = True

                    Return bReturn
                End If

                ' This line is reached only when every check has failed. Each successful check
                ' returns before it.
                VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = Localize.Activity.Ready

            Catch ex As Exception
                s_DialogService.ShowError(ex.Message, sProcedureName)
            Finally
                ' The arrow cursor is restored only when the view model is not busy, so a wait
                ' cursor set by a running operation is left alone.
                If Not IsBusy Then
                    VM_MainWindow.Cursor = Cursors.Arrow
                End If
            End Try

            Return bReturn
        End Function

        ' In the App.config-file enter:
        '       <add key="Licensing.UseHullLicensing" value="true"/>
        Public Function IsHullAutoMessLizensePresent() As Boolean
            ' Returns True at once in the core view. Otherwise it returns True only when
            ' UseHullLicensing is on and both Hull features check out. When Hull licensing is off
            ' it returns False and HullLicensePresenter is left unchanged.
            Dim bReturn As Boolean = False

            Dim sProcedureName As String = String.Format("{0} - {1}", ConstClassName, "IsHullAutoMessLizensePresent")
            Try
                If VM_AvalonWorkspace.IsCoreView Then
                    bReturn = True
                    Return bReturn
                End If

                Trace.WriteLine(sProcedureName)

                If VM_PCD IsNot Nothing AndAlso VM_PCD.PCDInfo IsNot Nothing Then
                    ' The PCDInfo used here is the class-level property, so this call replaces the
                    ' shared PCDInfo and gives it a fresh ClsLizensing. Other code that reads
                    ' PCDInfo afterwards sees this instance.
                    PCDInfo = VM_PCD.PCDInfo
                Else
                    PCDInfo = New ClsPCDInfo
                End If
                PCDInfo.Licensing = New ClsLizensing(PCDInfo)

                If PCDInfo.Licensing.UseHullLicensing Then
                    Dim baseProductFeature As String = HullLicenseHelper.HullBaseProductFeature
                    Dim convProductFeature = HullLicenseHelper.HullAutoMessFeature
                    bReturn = HullLicenseHelper.CheckHullLicense(baseProductFeature, convProductFeature)
                    ' The presenter is rebuilt with the check result, so the Hull licence view
                    ' always reflects the latest check, whether it passed or failed.
                    HullLicensePresenter = New HullLicenseViewModel(baseProductFeature, convProductFeature, bReturn)
                End If

            Catch ex As Exception
                s_DialogService.ShowError(ex.Message, sProcedureName)
            End Try

            Return bReturn
        End Function

        ''' <summary>
        ''' Queries the licence through QuavoRioClass, using the license servers from a freshly
        ''' built ClsLizensing. A success is recorded in ModuleReadOrder. The result is kept in
        ''' LicenseModuleCSV, which IsBMWConverterLizensePresent reads later.
        ''' </summary>
        Public Function IsMTAConverterLizensePresent() As Boolean
            Dim bReturn As Boolean = False

            Dim sProcedureName As String = String.Format("{0} - {1}", ConstClassName, "IsMTAConverterLizensePresent")
            Try
                ' The core view skips the licence query completely and counts as licensed.
                If VM_AvalonWorkspace.IsCoreView Then
                    bReturn = True
                    Return bReturn
                End If

                Trace.WriteLine(sProcedureName)

                ' Get license for MTA
                Dim sAssemblyLizens = "Common.ReadLicense.exe"
                If VM_PCD IsNot Nothing AndAlso VM_PCD.PCDInfo IsNot Nothing Then
                    PCDInfo = VM_PCD.PCDInfo
                Else
                    PCDInfo = New ClsPCDInfo
                End If
                PCDInfo.Licensing = New ClsLizensing(PCDInfo)

                If Not bReturn Then

                    ' The first argument (127) is what differs from the query in
                    ' IsBMWConverterLizensePresent (72). The other arguments and the requested
                    ' check are the same in both.
                    LicenseModuleCSV = New QuavoRioClass(127,
                                                                         PCDInfo.Licensing.LmsLicenseServers,
                                                                         sAssemblyLizens,
                                                                         ENUM_READ_LICENSE.IsAutomessConverterLicensePresent)
                    ' IsLicensePresent is read only when ReadOk is set. A failed read leaves
                    ' bReturn False, which shows the missing-licence message below.
                    If LicenseModuleCSV.ReadOk Then
                        bReturn = LicenseModuleCSV.IsLicensePresent
                        If bReturn Then
                            ' Setting 1 makes IsLizensePresent try this check before the other
                            ' converter check on its next call.
                            VM_CSVSettings.ModuleReadOrder = 1
                        End If
                    End If

                    Dim fiLogFileReadLicense As System.IO.FileInfo = Nothing
                    ' The log written by Common.ReadLicense is copied into the trace output. This
                    ' happens whether or not a licence was found, so failed reads can be
                    ' diagnosed. If the name is empty or the file does not exist, the copy is
                    ' skipped.
                    If Not String.IsNullOrEmpty(Common.ReadLicense.LogfileWriter.LogfileFullName) Then
                        fiLogFileReadLicense = New FileInfo(Common.ReadLicense.LogfileWriter.LogfileFullName)
                        If fiLogFileReadLicense.Exists Then
                            Dim sr = fiLogFileReadLicense.OpenText
                            Trace.WriteLine(sr.ReadToEnd)
                            sr.Close()
                        End If
                    End If
                End If

                If Not bReturn Then
                    ' For ENUM_COMPANIES.BMW the missing-licence message is suppressed here,
                    ' because IsLizensePresent may still find the other converter licence.
                    Select Case VM_CSVSettings.Firma
                        Case ENUM_COMPANIES.BMW
                            ' No Error for a BMW project, the BMW license may be present instead.
                        Case Else
                            s_DialogService.ShowError(Localize.MessageBoxLocalize.MTALicenseIsMissing.Message, Localize.MessageBoxLocalize.MTALicenseIsMissing.Caption)
                    End Select
                End If

            Catch ex As Exception
                s_DialogService.ShowError(ex.Message, sProcedureName)
            End Try

            Return bReturn
        End Function

        ''' <summary>
        ''' Works like the MTA check, but keeps its result in LicenseModuleBMW and writes
        ''' ModuleReadOrder = 0 on success. It uses a local PCDInfo, so the class-level PCDInfo is
        ''' not replaced here.
        ''' </summary>
        Public Function IsBMWConverterLizensePresent() As Boolean
            Dim sProcedureName As String = String.Format("{0} - {1}", ConstClassName, "IsBMWConverterLizensePresent")
            Dim bReturn As Boolean = False
            Try
                Dim sAssemblyLizens = "Common.ReadLicense.exe"
                Dim PCDInfo As ClsPCDInfo
                If VM_PCD IsNot Nothing AndAlso VM_PCD.PCDInfo IsNot Nothing Then
                    PCDInfo = VM_PCD.PCDInfo
                Else
                    PCDInfo = New ClsPCDInfo
                End If
                PCDInfo.Licensing = New ClsLizensing(PCDInfo)

                If Not bReturn Then

                    ' The first argument is 72 here. Everything else matches the MTA query.
                    LicenseModuleBMW = New QuavoRioClass(72,
                                                                         PCDInfo.Licensing.LmsLicenseServers,
                                                                         sAssemblyLizens,
                                                                         ENUM_READ_LICENSE.IsAutomessConverterLicensePresent)
                    If LicenseModuleBMW.ReadOk Then
                        bReturn = LicenseModuleBMW.IsLicensePresent
                        If bReturn Then
                            ' Setting 0 makes IsLizensePresent try this check first on its next
                            ' call.
                            VM_CSVSettings.ModuleReadOrder = 0
                        End If
                    End If

                    Dim fiLogFileReadLicense As System.IO.FileInfo = Nothing
                    If Not String.IsNullOrEmpty(Common.ReadLicense.LogfileWriter.LogfileFullName) Then
                        fiLogFileReadLicense = New FileInfo(Common.ReadLicense.LogfileWriter.LogfileFullName)
                        If fiLogFileReadLicense.Exists Then
                            Dim sr = fiLogFileReadLicense.OpenText
                            Trace.WriteLine(sr.ReadToEnd)
                            sr.Close()
                        End If
                    End If
                End If

                ' LicenseModuleCSV holds whatever the last MTA check stored. With ModuleReadOrder
                ' 0 this method runs before the MTA check in the same call, so the value comes
                ' from an earlier call, or is Nothing if no MTA check has run yet. When that
                ' earlier result had a licence, the missing-licence dialog is skipped.
                If LicenseModuleCSV IsNot Nothing AndAlso LicenseModuleCSV.IsLicensePresent Then
                    ' No need to show Error, as Alternate License is present.
                    Return bReturn
                End If
                If Not bReturn Then
                    s_DialogService.ShowError(Localize.MessageBoxLocalize.BMWLicenseIsMissing.Message, Localize.MessageBoxLocalize.BMWLicenseIsMissing.Caption)
                End If

            Catch ex As Exception
                s_DialogService.ShowError(ex.Message, sProcedureName)
            End Try

            Return bReturn
        End Function

#End Region ' Feststellung, ob eine Lizens vorhanden ist

#Region "Close Panes in MainWindow"

        ''' <summary>
        ''' Clears the workspace's document collection. Any exception is swallowed with no message.
        ''' bReturn is never set, so the function returns False on every path.
        ''' </summary>
        Public Function Close_AllPanes() As Boolean
            Dim bReturn As Boolean = False

            Try
                VM_AvalonWorkspace._files.Clear()

            Catch ex As Exception

            End Try

            Return bReturn
        End Function

#End Region ' Close Panes in MainWindow

#Region "Sync PCDs"

        ''' <summary>
        ''' Takes the freshly loaded feature set and makes it the current one. It copies the
        ''' available optical ESFs onto it first, so verification sees them. It then verifies the
        ''' features against the active part program unless the operation reads an INS file, and
        ''' rebuilds the dependent view models. It returns True only if none of these steps threw.
        ''' </summary>
        Public Function Update_ViewModel(ByRef allCSVFeatures As ClsCSVFeatures, _Operation As ENUM_OPERATION) As Boolean
            Dim sProcedureName As String = String.Format("{0} - {1}", ConstClassName, "Update_ViewModel")
            Update_ViewModel = False

            Try
                If VM_AvailableESFsTactileAndOptical IsNot Nothing Then
                    allCSVFeatures.AvailableESFsOptical = VM_AvailableESFsTactileAndOptical.ESFOpticalAvailable
                End If
                ' From here on, _CSVFeatures is the caller's instance itself. ByRef changes
                ' nothing here, because the parameter is never reassigned.
                _CSVFeatures = allCSVFeatures

                ' Handhabung eines geaenderten CSVFiles
                Select Case _Operation
                    Case ENUM_OPERATION.INS_FromFusion,
                         ENUM_OPERATION.INS_FromFusion_ShowVWMP,
                         ENUM_OPERATION.INS_File_Changed

                        ' Wegen der Perfomance werden die PCDs hier nicht selektiert, diese werden 
                        ' stattdessen selektiert wenn sie eingelesen werden
                    Case Else

                        ' When there is no PCD connection or no active part program, verification
                        ' still runs, but with Nothing for the commands. When a program exists but
                        ' its Commands is Nothing, Verify_All is not called at all.
                        If VM_PCD IsNot Nothing AndAlso VM_PCD.PCD IsNot Nothing AndAlso VM_PCD.PCD.ActivePartProgram IsNot Nothing Then
                            Dim PCDCommands As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands
                            If PCDCommands IsNot Nothing Then
                                _CSVFeatures.Verify_All(PCDCommands, _Operation)
                            End If
                        Else
                            _CSVFeatures.Verify_All(Nothing, _Operation)
                        End If

                End Select

                VM_StandardParts_LayoutDocument.Update_ViewModel(Me)

                ' A new errors/warnings view model is built around the updated feature set,
                ' instead of the old one being updated.
                VM_ErrorWarningMessages = New ViewModel_ErrorsWarningsMessages(_CSVFeatures, Me)

                Update_ViewModel = True

            Catch ex As Exception
                s_DialogService.ShowError(ex.Message, sProcedureName)
            End Try

        End Function

        ''' <summary>
        ''' Asks each settings view model to refresh its property grid, one after another. A Nothing
        ''' view model or a failing refresh throws, which skips the rest, shows the error and
        ''' returns False. Only the VM_CSVSettingsTELRILIN change is raised to bindings afterwards.
        ''' </summary>
        Public Function RefreshPropertyGrid() As Boolean
            Dim bReturn As Boolean = False

            Try
                VM_AvailableESFsTactileAndOptical.RefreshPropertyGrid()
                VM_CSVSettingsBMW.RefreshPropertyGrid()
                VM_CSVSettingsCoreView.RefreshPropertyGrid()
                VM_CSVSettingsEvlelix.RefreshPropertyGrid()
                VM_CSVSettingsLanromex.RefreshPropertyGrid()
                VM_CSVSettingsGeneric.RefreshPropertyGrid()
                VM_CSVSettingsGM.RefreshPropertyGrid()
                VM_CSVSettingsTest.RefreshPropertyGrid()
                VM_CSVSettingsTELRILIN.RefreshPropertyGrid()

                OnPropertyChanged("VM_CSVSettingsTELRILIN")

                bReturn = True
            Catch ex As Exception
                ' StackTrace frame 0 is this method, so its name is read at run time rather than
                ' typed in.
                Dim sProcedureName As String = String.Format("{0} - {1}()", ConstClassName, New System.Diagnostics.StackTrace().GetFrame(0).GetMethod().Name)
                s_DialogService.ShowError(ex.Message, sProcedureName)
            End Try

            Return bReturn
        End Function

#End Region 'Aktualisierung der Pannels

#Region "Methodes"

        Private Sub InitProperties()
            Dim sProcedureName As String = String.Format("{0} - {1}()", ConstClassName, New System.Diagnostics.StackTrace().GetFrame(0).GetMethod().Name)

        End Sub

        ''' <summary>
        ''' The construction order matters. CSVFeatures must exist before VM_CSVSettings wraps
        ''' CSVFeatures.CSVSettings, and the company-specific settings view models are handed
        ''' VM_CSVSettings. The command and manager objects come last, since they receive Me with
        ''' the earlier members already set. Any exception stops the remaining construction and is
        ''' shown as an error.
        ''' </summary>
        Private Sub InitView(ByRef _allCSVFeatures As ClsCSVFeatures, Optional i_AsyncWorker As BackgroundWorker = Nothing, Optional _AvalonWorkspaceView As ViewModel_Workspace = Nothing)
            Dim sProcedureName As String = String.Format("{0} - {1}()", ConstClassName, New System.Diagnostics.StackTrace().GetFrame(0).GetMethod().Name)

            Try

                SubscribeLocalization()
                If _AvalonWorkspaceView IsNot Nothing Then
                    VM_AvalonWorkspace = _AvalonWorkspaceView
                End If
                ' IsPPAccessibleEvent is a shared event. Subscribing makes this instance follow
                ' part-program accessibility changes through IsPPAccessibleHasChanged.
                AddHandler Common.PCDConnect.ViewModel.ViewModel_PCDConnect.IsPPAccessibleEvent, AddressOf IsPPAccessibleHasChanged
                Dim sXmlSettings As New oCSVSettings

                If _AvalonWorkspaceView IsNot Nothing Then
                    ' Localization
                    _Localize = _AvalonWorkspaceView.Localize
                    sXmlSettings = _AvalonWorkspaceView.CSVSettings
                Else
                    ' Without a workspace, settings come from the XML settings reader. The
                    ' resource culture is set before LocalizeCSV is created.
                    sXmlSettings = New XMLSettingsReader().GetSettings
                    Common.Localization.CSVKonverter.Resources.ResourceCSVConverter.Culture = sXmlSettings.SelectedCulture
                    _Localize = New Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
                End If

                ' CSVFeaturesToCompare and CSVFeatures are two separate objects built from the
                ' same settings. The ByRef parameter then receives CSVFeatures, so the caller
                ' holds the same instance.
                CSVFeaturesToCompare = New ClsCSVFeatures(sXmlSettings, Localize)

                CSVFeatures = New ClsCSVFeatures(sXmlSettings, Localize)
                _allCSVFeatures = CSVFeatures

                CSVFeatures.Verify_All(Nothing, ENUM_OPERATION.PCDVersion)

                If VM_PCD IsNot Nothing AndAlso VM_PCD.PCDInfo IsNot Nothing Then
                    CurrentPCDVersion = VM_PCD.PCDInfo
                Else
                    CurrentPCDVersion = New ClsPCDInfo
                End If

                ' Flattens the list into feature view models. A plain feature is added directly.
                ' An operation adds its contained features in their own execution order, but gets
                ' no entry for itself.
                For Each _CSVFeature As ICSVFeature In _CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder
                    Dim _CSVFeatureInList = TryCast(_CSVFeature, ClsCSVFeature)
                    If _CSVFeatureInList IsNot Nothing Then
                        _VM_CSVFeatures.Add(New ViewModel_CSVFeature(_CSVFeatureInList, Me))
                    End If
                    Dim _CSVOperationInList = TryCast(_CSVFeature, CSV_OPR)
                    If _CSVOperationInList IsNot Nothing Then
                        For Each _CSVFeatureInOperation As ClsCSVFeature In _CSVOperationInList.FeatureInExecutionOrder
                            _VM_CSVFeatures.Add(New ViewModel_CSVFeature(_CSVFeatureInOperation, Me))
                        Next
                    End If
                Next

                ' The command line is split on single spaces, and each token is compared
                ' upper-cased, so "-xmldataaccess" matches too. A matching token sets XMLPostFix
                ' to "_". A quoted path that contains spaces is split into several tokens, but
                ' only an exact token match counts.
                Dim sParams() = Environment.CommandLine.Split(" "c)
                For i = 0 To sParams.Length - 1
                    If String.Equals(sParams(i).ToUpper, "-XMLDataAccess".ToUpper) Then
                        CSVFeatures.CSVSettings.XMLPostFix = "_"
                    End If
                Next

                _VM_MainWindow = New ViewModel_MainWindow(Me)

                TimeItTakesList = New ObservableCollection(Of ClsTimeItTakes)
                LCVTimeItTakes = New ListCollectionView(TimeItTakesList)

                VM_CSVSettings = New ViewModel_Settings(CSVFeatures.CSVSettings, Me)

                VM_CSVSettingsTELRILIN = New ViewModel_Settings_TELRILIN(VM_CSVSettings, Me)

                VM_CSVSettingsLanromex = New ViewModel_Settings_Lanromex(VM_CSVSettings, Me)

                VM_CSVSettingsEvlelix = New ViewModel_Settings_Evlelix(VM_CSVSettings, Me)

                VM_CSVSettingsGM = New ViewModel_Settings_GM(VM_CSVSettings, Me)

                VM_CSVSettingsBMW = New ViewModel_Settings_BMW(VM_CSVSettings, Me)

                VM_CSVSettingsNORRALOR = New ViewModel_Settings_NORRALOR(VM_CSVSettings, Me)

                VM_CSVSettingsGeneric = New ViewModel_Settings_Generic(VM_CSVSettings, Me)

                VM_CSVSettingsCoreView = New ViewModel_Settings_CoreView(VM_CSVSettings, Me)

                VM_AvailableESFsTactileAndOptical = New ViewModel_AvailableESFsTactileAndOptical(Me)

                Dim debugSettingsReader = New DebugSettingsReader()
                Dim debugSettings As CSVConverter.Common.DebugSettings = debugSettingsReader.GetSettings
                ' Without a workspace, DebugSettingsPresenter is not created here, and the
                ' UpdateVisibility handler at the end is skipped.
                If VM_AvalonWorkspace IsNot Nothing Then
                    DebugSettingsPresenter = New DebugSettingsPresenter(debugSettings, VM_AvalonWorkspace.LogfileWriter, VM_AvalonWorkspace.IsTestView, VM_AvalonWorkspace.IsPerformanceView)
                End If

                VM_CSVSettingsTest = New ViewModel_Settings_Test(VM_CSVSettings, Me)

                Dim datagridSettingsReader = New DatagridSettingsReader()
                Dim datagridSettings As CSVConverter.Common.DatagridSettings = datagridSettingsReader.GetSettings
                DatagridSettingsView = New DatagridSettingsView(datagridSettings)

                ' The update candidates are keyed by string in a ConcurrentDictionary, which
                ' allows thread-safe access.
                _UpdateCandidatesDictionary = New System.Collections.Concurrent.ConcurrentDictionary(Of String, IVWFeature)

                _VM_PCDCommands = New ViewModel_PCDCommands(Me)

                _VM_FeaturesInList = New ViewModel_FeaturesInList(_CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder)
                _VM_FeaturesAndOperationsInExecutionOrder = New ViewModel_FeaturesAndOperationsInExecutionOrder(_CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder, Me, ENUM_OPERATION.PCDVersion, False)

                _VM_StandardParts_LayoutDocument = New ViewModel_StandardParts_LayoutDocument(Me)

                _VM_FilterBitOnLayerPane = New ViewModel_FilterBitOnLayerPane(Me)

                _VM_Mappen = New ViewModel_MappenClass(Me)

                _VM_IPExport_Defaults = New ViewModel_IPExport_Defaults(Me)

                _VM_Funktionsmasse = New ViewModel_Funktionsmasse(Me)

                _VM_FunktionsmasseMTA = New ViewModel_FunktionsmasseMTA(Me)

                ViewOperations = New ClsViewOperations(Me)

                VM_Commands = New ViewModel_Commands(Me)

                ChangeManagerCompare = New ClsChangeManagerCompare(Me)

                ChangeManagerUpdate = New ClsChangeManagerUpdate(Me)

                EinlesenMessprogramm = New ClsEinlesenMessprogramm(Me)

                ReplacePOVectorPoints = New ClsReplacePOVectorPoints(Me)

                WritePOAlignment = New ClsWritePOAlignment(Me)

                ExportToFumFile = New ClsExportToFumFile(Me)
                ExportToXYZFiles = New ClsExportToXYZFiles(Me)

                WriteSelectedToCSVFile = New ClsWriteSelectedToCSVFile(Me)

                ShowVWMPsFromPP = New ClsShowVWMPsFromPP(Me)

                ImportXYZ = New ClsImportXYZ(Me)

                GroupCommands = New ClsGroupCommands(Me)

                ImportCSV = New ClsImportCSV(Me)

                ImportIppDms = New ClsImportIppDms(Me)

                ExportToCoreView = New ClsExportToCoreView(Me)

                ExportToIP = New ClsExportToIP(Me)

                ' Show Access the Inspection Files Comment
                AccessTheInspectionFilesComment = New ClsAccessTheInspectionFilesCommentCommand(Me)

                ' Verify All Menuoption
                VerifyAll = New ClsVerifyAll(Me)

                If DebugSettingsPresenter IsNot Nothing Then
                    AddHandler DebugSettingsPresenter.ShowDebugControlPropertyChanged, AddressOf UpdateVisibility
                End If

            Catch ex As Exception
                s_DialogService.ShowError(ex.Message, sProcedureName)
            End Try

        End Sub

        ''' <summary>
        ''' With Option Compare Text in effect, the "=" comparison against the property name ignores
        ''' case. Any property other than IsAttachedWrappedPPsHaveBeenVerified is ignored here.
        ''' Overrides can handle more.
        ''' </summary>
        Protected Overridable Sub MessprogranmPropertyChanged(_Messprogramm As ClsMessprogramm, _propertyName As String)
            'Implement Properties to handle the Visibility or other changes of Classmembers
            '  from ClsMessprogramm into Viewmodel here

            If _propertyName = NameOf(_Messprogramm.IsAttachedWrappedPPsHaveBeenVerified) Then
                IsAttachedWrappedPPsHaveBeenVerified = _Messprogramm.IsAttachedWrappedPPsHaveBeenVerified

            End If

        End Sub

#End Region 'Methoden

#Region "Static Methodes"

        ''' <summary>
        ''' Returns a DirectoryInfo for the given name, or for the default when the name is Nothing,
        ''' empty or whitespace. Example: "   " gives the default directory. The directory does not
        ''' have to exist. An invalid path makes the constructor throw, which shows an error and
        ''' returns Nothing.
        ''' </summary>
        Public Shared Function Get_LastUsedDirectoryName(sDirectoryName As String, sDefaultDirectoryName As String) As DirectoryInfo
            Dim doReturn As DirectoryInfo = Nothing

            Try
                Dim obDirectoryInfo As DirectoryInfo = Nothing
                If Not String.IsNullOrWhiteSpace(sDirectoryName) Then
                    obDirectoryInfo = New DirectoryInfo(sDirectoryName)
                End If
                If obDirectoryInfo Is Nothing Then
                    obDirectoryInfo = New DirectoryInfo(sDefaultDirectoryName)
                End If

                doReturn = obDirectoryInfo

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "Get_LastUsedDirectoryName")
            End Try

            Return doReturn
        End Function

        ''' <summary>
        ''' Same rule as Get_LastUsedDirectoryName, for files: a blank name falls back to the
        ''' default. The file is not checked for existence, and an invalid path gives Nothing after
        ''' the error dialog.
        ''' </summary>
        Public Shared Function Get_LastUsedFileName(sFileName As String, sDefaultFileName As String) As FileInfo
            Dim doReturn As FileInfo = Nothing
            Try
                Dim fiFileInfo As FileInfo = Nothing
                If Not String.IsNullOrWhiteSpace(sFileName) Then
                    fiFileInfo = New FileInfo(sFileName)
                End If
                If fiFileInfo Is Nothing Then
                    fiFileInfo = New FileInfo(sDefaultFileName)
                End If

                doReturn = fiFileInfo

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "ViewModel_CSVFeatures - Get_LastUsedFileName()")
            End Try

            Return doReturn
        End Function

#End Region ' Static Methodes

#Region "IsPPAccessibleHasChanged"
        ''' <summary>
        ''' Handler for the shared IsPPAccessibleEvent subscribed in InitView. It copies the flag
        ''' into IsPPAccessible.
        ''' </summary>
        Private Sub IsPPAccessibleHasChanged(_IsPPAccesible As Boolean)
            Dim sProcedureName As String = String.Format("{0} - {1}", ConstClassName, "IsPPAccessibleHasChanged")
            Try
                IsPPAccessible = _IsPPAccesible

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, sProcedureName)
            End Try
        End Sub
#End Region

#Region "InotifyPropertyChanged Implementierung"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' CallerMemberName fills in the calling property's name when no name is passed.
        ''' RefreshPropertyGrid passes one explicitly, because it is not a property setter.
        ''' </summary>
        Protected Sub OnPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#End Region ' InotifyPropertyChanged Implementierung

    End Class ' ViewModel_CSVFeatures - Controlling

End Namespace ' CSVToPCDConverter_NS.ViewModel
