Option Compare Text
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports System.Windows
Imports System.Windows.Forms
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.ACS
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.CommonEnumerations
Imports Common.Localization
Imports Common.PCDConnect.ViewModel
Imports Common.PCDWrapper
Imports Common.SerializableCommentClasses
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.WpfCustomControlLib
Imports CSVConverter.ViewModel
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Namespace ViewModel
Partial Public Class ViewModel_Commands
    Const ConstClassName As String = "ViewModel_Commands"

    Public ReadOnly Property Command_CompareTwoFiles_Print As RelayCommand.RelayCommand
        Get
            If _Command_CompareTwoFiles_Print Is Nothing Then
                _Command_CompareTwoFiles_Print = New RelayCommand.RelayCommand(Sub(Parameter As Object)
                                                                                   If TypeOf Parameter Is ViewModel_CSVFeatures Then
                                                                                       Stop
                                                                                   End If
                                                                               End Sub, Function() True)
            End If
            Return _Command_CompareTwoFiles_Print
        End Get

    End Property

    Public ReadOnly Property Command_UpdateMessprogrammWithMappedFeature As RelayCommand.RelayCommand
        Get
            If _Command_UpdateMessprogrammWithMappedFeature Is Nothing Then
                _Command_UpdateMessprogrammWithMappedFeature = New RelayCommand.RelayCommand(Sub(gggg As Object)
                                                                                                 OnClickExecute_Command_UpdateMessprogrammWithMappedFeature()
                                                                                             End Sub, Function() True)
            End If
            Return _Command_UpdateMessprogrammWithMappedFeature
        End Get
    End Property
    Private Sub OnClickExecute_Command_UpdateMessprogrammWithMappedFeature()
        Try
            ' The trace line runs only when the mapping call returns without throwing.
            Module_ChangeManager_Mappen.ChangeManagerMappen_FromBackgroundWorker(CSVFeaturesPresenter)
            Trace.WriteLine("OnClickExecute_Command_UdateXYZ_EinCM")
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "OnClickExecute_Command_UdateXYZ_EinCM", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public ReadOnly Property Command_MarkAll As RelayCommand.RelayCommand
        Get
            If _Command_AllMark Is Nothing Then
                _Command_AllMark = New RelayCommand.RelayCommand(Sub(gggg As Object)
                                                                 End Sub, AddressOf CanMarkAllExecute)
            End If
            Return _Command_AllMark
        End Get
    End Property

    ''' <summary>
    ''' Returns -1 if no PCD is running, 0 if PCD process is in not accesible from Automation and 1 if accessible
    ''' </summary>
    Private Function IsPOWERPNTAccessibleFromAutomation() As ENUM_PROCESS
        ' Stays NOTPRESENT when no POWERPNT process is found, or when the outer catch handles an
        ' exception before any assignment.
        Dim retVal As ENUM_PROCESS = ENUM_PROCESS.NOTPRESENT
        Dim bStrThisIs32Bit As Boolean
        Dim bStrPCDis32BIt As Boolean

        Try
            Dim ProcessesPCD() As Process
            ' When several POWERPNT instances run, only the first one returned is checked. An
            ' empty array leaves retVal at NOTPRESENT.
            ProcessesPCD = Process.GetProcessesByName("POWERPNT")
            If ProcessesPCD.Length > 0 Then
                Dim PCDProcess As Process = ProcessesPCD(0)
                Trace.WriteLine("PCDProcess.ID:" & PCDProcess.Id)
                Trace.Flush()

                'Try to open the process handle.
                'If the handle is not granted, a Win32Exception is thrown.
                Try
                    ' Any exception from here on, including a denied handle, maps to NOTACCESSIBLE
                    ' without a message box.
                    Dim hWnd As IntPtr = PCDProcess.Handle

                    'If it was possible to grant a handle for PCDProcess but the second 'IsWow64Process' call failed
                    'with a RPC_S_SERVER_UNAVAILABLE Win32Exception error, we probably have a PCD which is only accessible
                    'over the DCOM infrastructure.
                    '
                    'RPC_S_SERVER_UNAVAILABLE = 1722;                    'Takes place when runninng PCD 2016 as the current running process is a (x86) process but the call was made for a x64 PCDProcess
                    'E_ACCESSDENIED = 0x80070005 = −2147024891           'Takes place when runninng PCD 2016 as (different user who is not an administrator) compared to the user who is not logged on to this machine

                    '--------------------------------------------------------------------------------------------------------------------------------------------------
                    ' PInvoke to IsWow64Process
                    '--------------------------------------------------------------------------------------------------------------------------------------------------
                    If NativeMethods.IsWow64Process(NativeMethods.GetCurrentProcess(), bStrThisIs32Bit) = False Then
                        'Error in the actual Pinvoke call!
                        CustomMessageBox.Show("The call to 'IsWow64Process' failed." & vbNewLine & "Error Code: " & Marshal.GetLastWin32Error, "IsPOWERPNTAccessibleFromAutomation()", MessageBoxButton.OK, MessageBoxImage.Error)
                        retVal = ENUM_PROCESS.NOTACCESSIBLE
                        Return retVal
                    Else
                        ' IsWow64Process sets the flag True only for a 32-bit process running
                        ' under WOW64 on 64-bit Windows. The branches below return ACCESSIBLE only
                        ' when both processes report the same value.
                        If NativeMethods.IsWow64Process(PCDProcess.Handle, bStrPCDis32BIt) = True Then
                            If bStrPCDis32BIt = True AndAlso bStrThisIs32Bit = True Then
                                Return ENUM_PROCESS.ACCESSIBLE
                            ElseIf bStrPCDis32BIt = True AndAlso bStrThisIs32Bit = False Then
                                CustomMessageBox.Show(s_localizationService.GetString("msgPowerpointCannotConnect_PowerpointIs32Bit_CSVIs64Bit"), s_localizationService.GetString("msgPowerpointCaption"), MessageBoxButton.OK, MessageBoxImage.Error)
                                retVal = ENUM_PROCESS.NOTACCESSIBLE
                                Return retVal
                            ElseIf bStrPCDis32BIt = False AndAlso bStrThisIs32Bit = True Then
                                'this might be the case, 32 bit CSVConverter  on a x64 operatting system. ( Back compatibility mode To launch 32 bit Applications on 64 bit OS )
                                CustomMessageBox.Show(s_localizationService.GetString("msgPowerpointCannotConnect_PowerpointIs64Bit_CSVIs32Bit"), s_localizationService.GetString("msgPowerpointCaption"), MessageBoxButton.OK, MessageBoxImage.Error)
                                retVal = ENUM_PROCESS.NOTACCESSIBLE
                                Return retVal
                            Else
                                ' Both flags are False when both processes are native 64-bit, or
                                ' when Windows itself is 32-bit and WOW64 does not exist. In
                                ' either case both run with the same bitness.
                                Return ENUM_PROCESS.ACCESSIBLE
                            End If
                        Else
                            'Error in the actual Pinvoke call!
                            CustomMessageBox.Show("The call to 'IsWow64Process' failed." & vbNewLine & "Error Code: " & Marshal.GetLastWin32Error, "IsPCDProcessAccessibleFromAutomation()", MessageBoxButton.OK, MessageBoxImage.Error)
                            retVal = ENUM_PROCESS.NOTACCESSIBLE
                            Return retVal
                        End If
                    End If
                Catch ex As Exception
                    retVal = ENUM_PROCESS.NOTACCESSIBLE
                    Return retVal
                Finally
                    For Each wProcess As Process In ProcessesPCD
                        wProcess.Dispose()
                    Next
                End Try
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_Commands - IsPOWERPNTAccessibleFromAutomation()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return retVal
    End Function

    Private Function CanExecute_ImportSpecificFiles() As Boolean
        Try

            ' Reading ActivePartProgram probes the automation connection, and a throwing call
            ' disables the command. A Nothing CSVFeaturesPresenter or VM_PCD also throws here and
            ' returns False, so the checks below in effect guard only the PCD and programme
            ' values.
            If CSVFeaturesPresenter.VM_PCD.PCD IsNot Nothing Then
                Dim x As Object = CSVFeaturesPresenter.VM_PCD.PCD.ActivePartProgram

            End If

        Catch ex As Exception
            Return False
        End Try


        If CSVFeaturesPresenter Is Nothing OrElse
           CSVFeaturesPresenter.VM_PCD Is Nothing OrElse
           CSVFeaturesPresenter.VM_PCD.PCD Is Nothing OrElse
           CSVFeaturesPresenter.VM_PCD.PCD.ActivePartProgram Is Nothing Then
            'pcd is not running or no active messprogamm
            Return False
        Else
            ' CanExecute stores the first programme view in ActiveMessprogammView as a side
            ' effect. OnExecute_ImportSpecificFiles reads that field, so it works with whatever
            ' the last CanExecute query found.
            ActiveMessprogammView = CSVFeaturesPresenter.VM_PCD.MessprogrammeView.FirstOrDefault
            If ActiveMessprogammView Is Nothing Then
                'check if a readed messprogramm is present in the workspacel; if not the programm starts first from scratch
                ' and new measurements are devired from files
                Return False
            Else
                ' Unsaved changes in the programme view enable the command regardless of what else
                ' is open.
                If ActiveMessprogammView.HasChange Then
                    Return True
                Else
                    'Check if there is a datasheet and esf in the workspace
                    Dim wEsf As ViewModel_Messprogramm = WorkspaceView._files.Where(Function(x) TypeOf (x) Is ViewModel_Messprogramm).SingleOrDefault
                    ' A loaded ESF document disables the command when there are no pending
                    ' changes, so the import then runs only on a workspace without one.
                    If wEsf IsNot Nothing Then
                        'if an ESF is present, force an reload of all data
                        Return False
                    Else
                        Return True
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' The body has no Await, so despite Async it runs synchronously on the calling thread.
    ''' Exceptions are caught here because an Async Sub cannot hand them back to its caller.
    ''' </summary>
    Private Async Sub OnExecute_ImportSpecificFiles(erzwingeEinlesen As Boolean)
        Try

            If CSVFeaturesPresenter.VM_PCD.PCD Is Nothing Then
                Exit Sub
            End If

            Dim msgBoxMessage As New SentMessagboxMessage

            Dim pcd As Integer
            Dim FilesInspectionCSVfile As Boolean = False
            If ActiveMessprogammView Is Nothing OrElse erzwingeEinlesen = True Then
                'Only in this case a re-read of the CSV file will be forced
                'Check if there is a datasheet and esf in the workspace
                Dim wEsf As ViewModel_Messprogramm = WorkspaceView._files.Where(Function(x) TypeOf (x) Is ViewModel_Messprogramm).SingleOrDefault

            Else
                'Check if a readed messprogramm is present in the workspace; if not the programm starts first from scratch
                'and new measurements are derived from files
                'If a readed messprogramm is present in the workspace, then don't re-read the CSV files to save time
                pcd = 0
            End If

            ' Everything below runs only when erzwingeEinlesen is False. A forced read leaves the
            ' method without a message or a settings save.
            If erzwingeEinlesen = True Then
            Else
                If pcd = 0 Then
                    If FilesInspectionCSVfile = True Then
                    Else
                        If erzwingeEinlesen = True Then
                        Else

                            'the PCD Graph holds the same information as the ESF file -- don't need to import the ESF file
                            'ESF file is necessary only for offline simulation
                            'Don't ask when erzwingeExclusiveCSVFiles = true and directory contains .CSV Files
                            '===================================================================================================================================
                            ' If there is no current connection to  PCD, then try to do an off-line analysis of the input file ( CM.LRN, .DMI or ..DMO)
                            'If the files to be read are in different directories, then ask for import the full mess plan for mapping or not
                            'in this case the Mapping. defined in the working directory will be ignored and creating an new mapping is performed
                            '===================================================================================================================================
                            'ASK for the import of the full measurement plan ( because in this case it will be imported all files to be queried purposes)
                            'msgText for the user
                            '===================================================================================================================================
                            Dim msgText As String
                            ' When the part number is unchanged, the connection and LRN checks are
                            ' skipped. Only the success message and settings save below run.
                            If CSVFeaturesPresenter.PartNumberChanged Then
                                'an import of a Measurementplan is only necessary if the part number changed
                                '=======================================
                                'ESFData aus dem Kernstueck einlesen?
                                '=======================================
                                'Check if the PCD graph holds data or if it is empty from scatch
                                'if the PCD Graph is empty from scratch -- the import of the ESF file is mandatory
                                CSVFeaturesPresenter.CB.CBWriteEventListEntry(True, ClsCallbackModule.ENUMEVENTLOGLEVEL.INFO, True, True, True, True, "check if there is a connection to PCD...")
                                ' A missing connection is reported but does not stop the import;
                                ' the LRN file checks still run.
                                If CSVFeaturesPresenter.VM_PCD.IsPPAccessible = False Then
                                    CSVFeaturesPresenter.CB.CBWriteEventListEntry(True, ClsCallbackModule.ENUMEVENTLOGLEVEL.INFO, True, True, True, True, "a connection to PCD is not possible !")
                                    msgText = "Error : a connection to PCD is not possible  !"
                                    msgBoxMessage = New SentMessagboxMessage(msgText, msgText, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                    ' WeakReferenceMessenger holds recipients weakly, so the box
                                    ' appears only if a live recipient is registered for
                                    ' SentMessagboxMessage.
                                    WeakReferenceMessenger.Default.Send(msgBoxMessage)
                                End If

                                'Filed for the Measurement routine (MessPlan) improts
                                'Geometry, Product-Code, Label-Code for uniqe identification of features and meas routines

                                'set the prefix pcd, to the numbers 1, if a connection to pcd is in place or 0 if not; this will create types like 
                                'pcd0, pcd1, icm100, icm010 depending on the state of the 3 available systems ( pcd, icm or machine )

                                CSVFeaturesPresenter.CB.CBWriteEventListEntry(True, ClsCallbackModule.ENUMEVENTLOGLEVEL.INFO, True, True, True, True, "check if there is a datasheet and esf in the workspace...")

                                '----------------------------------------------------------------------------------------------------------------
                                'Load the .DMO and the .LRN file in the off-line PCD and start the analyze mode
                                'if the offline PCD is not yet running -- start it up
                                '--------------------------------------------------------------------------------------------------------------------------------------------------
                                ' open the MeasurementPlan.DMO in the off-line PCD. This is for analysation purposes only and is not saved to the disc. Only 1 time per run is necessary
                                ' if there is no .DMO file name piut out a warning and go out
                                '--------------------------------------------------------------------------------------------------------------------------------------------------
                                Dim BMWAnalysesLRNFilename As String = String.Empty
                                ' Roundness measurements use their own LRN file name in the same
                                ' exchange folder. Every other measurement type shares the other
                                ' name.
                                If CSVFeaturesPresenter.VM_CSVSettings.Feature = TypesOfMess.RoundnessMeasurement Then
                                    BMWAnalysesLRNFilename = System.IO.Path.Combine(CSVFeaturesPresenter.VM_PCD.sPPExchangePfad, ClsPPExchange.CBMW_LRN_Datei_Rauheit)
                                Else
                                    BMWAnalysesLRNFilename = System.IO.Path.Combine(CSVFeaturesPresenter.VM_PCD.sPPExchangePfad, ClsPPExchange.CBMW_LRN_Datei)
                                End If

                                ' The flag starts True, is cleared when the LRN file is missing,
                                ' and is set again when the copy below succeeds.
                                Dim bHasBMW_LRN_FileAndVPS As Boolean = True
                                Try
                                    If FileIO.FileSystem.FileExists(BMWAnalysesLRNFilename) Then
                                        bHasBMW_LRN_FileAndVPS = True
                                    Else
                                        bHasBMW_LRN_FileAndVPS = False
                                        'create the file if missing
                                        'Payload is done in subroutine WriteToPCD, function CheckNeedsVPS
                                        Dim General_LRNFileName As String
                                        General_LRNFileName = System.IO.Path.Combine(WorkspaceView._ESFFilesFolder, ClsPPExchange.Cgeneral_LRN_Datei)
                                        ' AllDialogs shows the Windows copy dialogs, and
                                        ' ThrowException turns a user cancel into an exception.
                                        ' That, a missing general file or any other copy error
                                        ' lands in the catch and clears the flag.
                                        FileIO.FileSystem.CopyFile(General_LRNFileName, BMWAnalysesLRNFilename, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.ThrowException)
                                        bHasBMW_LRN_FileAndVPS = True


                                    End If

                                Catch ex As Exception
                                    bHasBMW_LRN_FileAndVPS = False
                                End Try


                                'if there are unrecoverable errors show a popup and stop execution
                                If bHasBMW_LRN_FileAndVPS = False Then
                                    'both file are not present: abort import
                                    msgText = $"Neither CM file {BMWAnalysesLRNFilename} (import is necessary ) nor the .DMO file were found ! "
                                    msgBoxMessage = New SentMessagboxMessage(msgText, msgText, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                    WeakReferenceMessenger.Default.Send(msgBoxMessage)
                                    ' Leaving here skips the success message and the settings save
                                    ' at the end.
                                    Exit Sub
                                Else
                                    'CM file is present ( with .VPS file later) - nothing more to do
                                End If

                                '--------------------------------------------------------------------------------------------------------------------------------------------------
                                ' on requenst, show the windows form file selector to anser the question Do you want to import the Meas.Plan
                                '--------------------------------------------------------------------------------------------------------------------------------------------------
                                Dim bt As MessageBoxButton = MessageBoxButton.YesNo
                                msgText = "Do you want to import the Meas.Plan for mapping purposes?"


                                '--------------------------------------------------------------------------------------------------------------------------------------------------
                                'show the messagebox and do the import if the uer confirms with Yses on the messageBox
                                '--------------------------------------------------------------------------------------------------------------------------------------------------
                                If CustomMessageBox.Show(msgText, "Import Meas.Plan for mapping purposes", bt, MessageBoxImage.Question, MessageBoxResult.Yes) = MessageBoxResult.Yes Then
                                    CustomMessageBox.Show("Need to implement IMPORTMeasPLan", "Need to implement IMPORTMeasPLan", MessageBoxButton.OK, MessageBoxImage.Warning)
                                    Exit Sub
                                Else
                                    'user clicked noo or closed the msgbox with the [x] symbol
                                End If

                                'read back the GeometryName
                                CSVFeaturesPresenter.CB.CBWriteEventListEntry(True, ClsCallbackModule.ENUMEVENTLOGLEVEL.INFO, True, True, True, True, $"the current geometry is {CSVFeaturesPresenter.Geometry}")
                                CSVFeaturesPresenter.CB.CBWriteEventListEntry(True, ClsCallbackModule.ENUMEVENTLOGLEVEL.INFO, True, True, True, True, "the offline PCD analysis is completed")
                            Else
                                'nothing to do : no PCD connection is present and no CSV files need to be imported ( the part-number is the same and ESF is already loaded)
                            End If

                            'import ocured with no error - print a message
                            msgText = String.Format("Import of files for Produt/Feature {0} into project {1} completed succesful!", CSVFeaturesPresenter.Geometry, CSVFeaturesPresenter.WorkingDirectory)
                            msgBoxMessage = New SentMessagboxMessage(msgText, "Import completed", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            WeakReferenceMessenger.Default.Send(msgBoxMessage)

                            ' Settings are saved only on this success path. Early exits and
                            ' exceptions do not reach this save.
                            My.MySettings.Default.Save()
                            Trace.Flush()


                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_Commands - Command_ImportSpecificFiles()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Function CanExecute_WithFeaturesAndOperations() As Boolean
        ' VM_PCD is dereferenced without a Nothing check, so the presenter must have VM_PCD set.
        ' The command is enabled only with an accessible part program and at least one feature or
        ' operation in the view.
        If CSVFeaturesPresenter.VM_PCD.IsPPAccessible = True AndAlso
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing AndAlso
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation IsNot Nothing AndAlso
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function CanExecute_WithFeaturesAndOperationsAlt() As Boolean

        ' Same conditions as CanExecute_WithFeaturesAndOperations.
        If CSVFeaturesPresenter.VM_PCD.IsPPAccessible = True AndAlso
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing AndAlso
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation IsNot Nothing AndAlso
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub OnExecute_ShowStandartParts()
        Try
            Trace.WriteLine("Command_ShowStandartParts")

            Dim x As Object = Nothing
            For Each item In WorkspaceView._files
                ' The second test also matches a different instance of the same document type, so
                ' this method never adds a second standard-parts document.
                If item Is CSVFeaturesPresenter.VM_StandardParts_LayoutDocument Then
                    x = item
                ElseIf TypeOf item Is ViewModel_StandardParts_LayoutDocument Then
                    x = item
                End If

            Next
            If x Is Nothing Then
                WorkspaceView._files.Add(CSVFeaturesPresenter.VM_StandardParts_LayoutDocument)
            End If
            ' If another instance of that type was found, nothing was added, and only the
            ' presenter's own instance is marked selected.
            CSVFeaturesPresenter.VM_StandardParts_LayoutDocument.IsSelected = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_Commands - Command_ShowStandartParts()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub OnExecute_ImportXYZ()
        ' Title for the trace and the warning box, e.g. "ViewModel_Commands - Command_ImportXYZ".
        Dim methodeName As String = $"{ConstClassName} - {NameOf(Command_ImportXYZ)}"

        Try
            Trace.WriteLine(methodeName)

            '=======================================================================
            'Get directory in which the actual CSV file resides to read .VPS files
            '=======================================================================
            Dim DirectoryStartAt As DirectoryInfo = New DirectoryInfo(My.Settings.sLastSelectedCSVFileDirectory & "\XYZ")

            Dim openFileDialog1 As New OpenFileDialog()
            If DirectoryStartAt IsNot Nothing AndAlso DirectoryStartAt.Exists = True Then openFileDialog1.InitialDirectory = DirectoryStartAt.FullName
            openFileDialog1.CheckFileExists = True
            openFileDialog1.CheckPathExists = True
            openFileDialog1.DefaultExt = "xyz"
            openFileDialog1.Filter = s_localizationService.GetString("odlgImportXYZ_Filter")
            openFileDialog1.FilterIndex = 1
            openFileDialog1.DereferenceLinks = True
            openFileDialog1.Multiselect = True
            ' With RestoreDirectory False, the process working directory may stay on the chosen
            ' folder after the dialog closes, which affects relative paths resolved later.
            openFileDialog1.RestoreDirectory = False
            openFileDialog1.ShowReadOnly = False
            openFileDialog1.ValidateNames = True
            openFileDialog1.Title = s_localizationService.GetString("odlgImportXYZ_Title")

            If openFileDialog1.ShowDialog() = DialogResult.OK Then

                ' All selected file names go to one background import call. The dialog checks that
                ' they exist only at selection time.
                CSVFeaturesPresenter.ImportXYZ.Sub_ImportXYZ_FromBackGroundWorker(CSVFeaturesPresenter, openFileDialog1.FileNames)

            Else
                'Do Nothing
            End If
            openFileDialog1 = Nothing

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

    End Sub

    Private Sub OnExecute_ImportBFC()
        Dim methodeName As String = $"{ConstClassName} - {NameOf(Command_ImportBFC)}"

        Try
            Trace.WriteLine(methodeName)

            '=======================================================================
            'Get directory in which the actual CSV file resides to read .VPS files
            '=======================================================================
            Dim LastSelectedDirectory As String = My.Settings.sLastSelectedCoreViewExportFile
            ' If the stored value names a file rather than a folder, DirectoryInfo.Exists is False
            ' and no start folder is set.
            If LastSelectedDirectory = String.Empty Then
                LastSelectedDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            End If
            Dim DirectoryStartAt As DirectoryInfo = New DirectoryInfo(LastSelectedDirectory)
            Dim CorrectedFilename As String
            Select Case CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage
                Case Common.CommonEnumerations.ENUM_LANGUAGE.ENGLISH
                    CorrectedFilename = String.Empty
                Case Common.CommonEnumerations.ENUM_LANGUAGE.GERMAN
                    CorrectedFilename = "_GERMAN"
                Case Else

            End Select

            Dim openFileDialog1 As New OpenFileDialog()
            If DirectoryStartAt IsNot Nothing AndAlso DirectoryStartAt.Exists = True Then openFileDialog1.InitialDirectory = DirectoryStartAt.FullName
            openFileDialog1.CheckFileExists = True
            openFileDialog1.CheckPathExists = True
            openFileDialog1.DefaultExt = "bfc"
            Dim wFilter As String = s_localizationService.GetString("odlgImportBFC_Filter")
            openFileDialog1.Filter = wFilter
            openFileDialog1.FilterIndex = 1
            openFileDialog1.DereferenceLinks = True
            openFileDialog1.Multiselect = True
            openFileDialog1.RestoreDirectory = False
            openFileDialog1.ShowReadOnly = False
            openFileDialog1.ValidateNames = True
            openFileDialog1.Title = s_localizationService.GetString("odlgImportBFC_Title")

            If openFileDialog1.ShowDialog() = DialogResult.OK Then

                Dim wClsImporBFC As New ClsImportBFC(CSVFeaturesPresenter)
                wClsImporBFC.ImportBFC_FromBackGroundWorker(openFileDialog1.FileNames)
            Else
                'Do Nothing
            End If
            openFileDialog1 = Nothing

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private Sub OnExecute_ExportToIGSFiles()
        Dim methodeName As String = $"{ConstClassName} - {NameOf(Command_ExportToIGSFiles)}"

        Try
            ' The date pattern comes from the UI culture, so the start-line text follows the
            ' Windows display language, while the header date below uses a fixed pattern.
            Dim wCulture As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            Dim wWindowsShortDatePattern As String = wCulture.DateTimeFormat.ShortDatePattern
            Dim IGESExporter As New Common.ExportToIGES.clsExportToIges
            Dim wDateTime As DateTime = DateTime.Now
            wDateTime = wDateTime.ToLocalTime

            Dim wTmpString As String = wDateTime.ToString(wCulture.DateTimeFormat.ShortDatePattern)
            ' PadRight(72) fills columns 1 to 72, so "S" sits in column 73 and the sequence number
            ' 1 is right-aligned in columns 74 to 80, giving one 80-column IGES start line. Text
            ' longer than 72 characters is not cut, and that pushes the S past column 73.
            Dim wIGESHeader As String = $"IGES file from {CSVFeaturesPresenter.VM_MainWindow.Title} created On {wTmpString}".PadRight(72) & "S      1"
            IGESExporter.Header.NameOfAuthor = Environment.UserName
            IGESExporter.Header.AuthorsOrganization = Environment.UserDomainName
            IGESExporter.Header.ProductIdentificationFromSendingSystem = CSVFeaturesPresenter.VM_MainWindow.Title
            Dim saveFileDialog1 As New SaveFileDialog()
            saveFileDialog1.DefaultExt = "igs"
            saveFileDialog1.Filter = "IGES (*.igs)|*.igs"
            If saveFileDialog1.ShowDialog() <> DialogResult.OK Then
                Exit Sub
            End If
            IGESExporter.Header.FileName = saveFileDialog1.FileName
            IGESExporter.Header.NativeSystemID = CSVFeaturesPresenter.VM_MainWindow.Title
            IGESExporter.Header.PreprocessorVersion = CSVFeaturesPresenter.VM_MainWindow.Title

            IGESExporter.Header.DateAndTimeOfExchangeFileGeneration = String.Format("{0:yyyyMMdd.HHmmss}", DateTime.Now.ToLocalTime)
            IGESExporter.Header.ApproximateMaximumCoordinateValueOccurringInTheModel = 1234.99


            Dim formatedHeader As List(Of String) = IGESExporter.CreateIGESFormattedHeaderLines
            Dim IGESFile As New FileInfo(saveFileDialog1.FileName)
            If IGESFile.Exists Then
                IGESFile.Delete()
            End If
            Dim fs2 As New StreamWriter(IGESFile.FullName)
            fs2.WriteLine(wIGESHeader)
            For Each wZeile In formatedHeader
                fs2.WriteLine(wZeile)
            Next
            fs2.Flush()
            fs2.Close()


            Trace.WriteLine(methodeName)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Each completed timing is appended, and nothing here removes entries, so the list grows with
    ''' every run.
    ''' </summary>
    Private Sub OnTimeItTakesCompleted(completedTimeItTakes As ClsTimeItTakes)
        CSVFeaturesPresenter.TimeItTakesList.Add(completedTimeItTakes)
    End Sub

    Private Sub OnExecute_ExportToDCA3Plus()
        Dim methodeName As String = $"{ConstClassName} - {NameOf(Command_ExportToDCA3Plus)}"
        Try
            Trace.WriteLine(methodeName)

            Dim wSentMessagboxMessages As New SentMessagboxMessage

            ' Created once and kept on the presenter, so later exports reuse the same instance.
            If CSVFeaturesPresenter.AccessTheInspectionFilesComment Is Nothing Then
                CSVFeaturesPresenter.AccessTheInspectionFilesComment = New ClsAccessTheInspectionFilesCommentCommand(CSVFeaturesPresenter)
            End If
            ' Only inspection files of type ESF_VIEW can be exported. Any other type is reported
            ' with its enum value and the export stops.
            Select Case CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles.InspectionFilesType
                Case ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.ESF_VIEW
                    'all OK
                Case Else
                    Dim txt As String = String.Format("The imbedded file type is invalid for the export to DCA3+{0}{0}{1}", Environment.NewLine, CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles.InspectionFilesType)
                    wSentMessagboxMessages = New SentMessagboxMessage(txt, methodeName, MessageBoxButton.OK, MessageBoxImage.Information)
                    WeakReferenceMessenger.Default.Send(wSentMessagboxMessages)
                    Exit Sub
            End Select

            If CSVFeaturesPresenter.MappenItems Is Nothing Then
                ' wMappenComment is set only in CanExecute_ExportToDCA3Plus. If it is still
                ' Nothing, the NullReferenceException ends in the catch below and is shown as a
                ' warning.
                CSVFeaturesPresenter.MappenItems = ClsIPEMappenItems.ReadFromComment(wMappenComment.WComment.Comment)
            End If

            ' An item with PCDUidHi of -1 counts as not mapped, and at least one mapped item is
            ' required.
            Dim wMappedItems = CSVFeaturesPresenter.MappenItems.IPEMappedItemList.Where(Function(x) x.PCDUidHi <> -1).ToList
            ' The method exits before the exporter is created, so no background work starts
            ' without a mapped feature.
            If wMappedItems.Count = 0 Then
                Dim txt As String = "No mapped features assigned to the measurement routine"
                wSentMessagboxMessages = New SentMessagboxMessage(txt, methodeName, MessageBoxButton.OK, MessageBoxImage.Error)
                WeakReferenceMessenger.Default.Send(wSentMessagboxMessages)
                Exit Sub
            Else
                'Do the export
            End If
            Dim DCA3PlusExporter As New ClsExportToDCA3Plus(CSVFeaturesPresenter)
            DCA3PlusExporter.ExportToDCA3Plus_FromBackgroundWorker()

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    Private Function CanExecute_ExportToDCA3Plus() As Boolean
        ' Only one company setting enables the export; every other value disables it without
        ' further checks.
        If CSVFeaturesPresenter.VM_CSVSettings.Firma = ENUM_COMPANIES.BMW Then
            ' The export also needs Command_ImportImbedded to be executable and an accessible PCD
            ' with an active part program.
            If CSVFeaturesPresenter.Command_ImportImbedded.CanExecute(Nothing) Then
                Dim wPCD = CSVFeaturesPresenter.VM_PCD
                If wPCD IsNot Nothing AndAlso wPCD.IsPPAccessible AndAlso wPCD.PCD IsNot Nothing AndAlso wPCD.PCD.ActivePartProgram IsNot Nothing Then
                    ' The command is looked up by the Const_IPEUIDTable_Comment key. The IsComment
                    ' test and the stored wrapper both use wCommand after Next has been called on
                    ' it.
                    Dim wCommand As PCDLRN.Command = wPCD.PCD.ActivePartProgram.Commands.Item(ClsInspectionFiles.Const_IPEUIDTable_Comment)
                    If wCommand IsNot Nothing Then
                        wCommand.Next()
                        Dim x As New ClsCommandWrapper(wCommand, Nothing)
                        If wCommand.IsComment Then
                            ' Storing this wrapper is a side effect of CanExecute.
                            ' OnExecute_ExportToDCA3Plus reads wMappenComment while MappenItems is
                            ' still Nothing, so that path needs an earlier True result from this
                            ' method.
                            wMappenComment = New ClsCommandWrapper(wCommand, Nothing)
                            Return True
                        End If
                    End If
                End If

            End If
            Return False
        Else
            Return False
        End If

    End Function

    Private Sub OnExecute_MatchESFWithCAD()
        Try
            Dim wClsMatchESFWithCAD As New ClsMatchESFWithCAD(CSVFeaturesPresenter, False)
            wClsMatchESFWithCAD.MatchESFWithCAD_FromBackgroundWorker()

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_Commands - Command_MatchESFWithCAD()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private Sub OnExecute_ShowMatchESFWithCADPanes()
        Try
            ' Each call builds a new match view from a snapshot list of the current ESFs and adds
            ' another pane. The earlier pane stays in the workspace, while VM_ESFs keeps only the
            ' newest reference.
            CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView = New ViewModel_ESFMatchCAD(CSVFeaturesPresenter.VM_ESFs.ToList, CSVFeaturesPresenter)

            CSVFeaturesPresenter.VM_AvalonWorkspace._files.Add(CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView)
            CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView.IsSelected = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_Commands - Command_ShowMatchESFWithCADPanes()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub OnExecute_OpenLogfile()
        Dim methodeName As String = $"{ConstClassName} - {NameOf(Command_OpenLogfile)}"
        Try
            WorkspaceView.LogfileWriter.OpenLogfile()

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

End Class
End Namespace
