' Keeps a list of inspection files (CSV or IPP-DMS XML) as serialized XML text inside a comment
' command of the active part program, and lets the user build, write, read, re-import, export and
' delete that embedded copy. The import commands turn the chosen file names into a
' ClsInspectionFiles and serialize it into the FileContent lines. The write command joins those
' lines into one comment placed behind an ID-marked command inside an ID-marked group, with an IPE
' mapping comment beside it. The read and import commands find the marker, step onto the comment
' after it and deserialize it back into InspectionFiles, which the export methods then write to
' disk. Several CanExecute checks store the command objects that the matching Execute methods then
' use, so each Execute relies on its CanExecute having run first. Option Compare Text makes every
' = and <> string comparison in this file case-insensitive.
Option Compare Text

Imports CommunityToolkit.Mvvm.Messaging
Imports System.Xml
Imports CommunityToolkit.Mvvm.Messaging.Messages
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Media
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports AvalonDock.Presentation.ViewModel
Imports Common.BasisKlassen
Imports Common.BasisKlassen.DateHelper
Imports Common.BasisKlassen.Messages
Imports Common.BasisKlassen.RelayCommand
Imports Common.CommonEnumerations
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.MeasuredFeatures.View
Imports Common.PCDmis
Imports Common.PCDWrapper
Imports Common.PCDWrapperPresenter
Imports Common.Presentation
Imports Common.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel
    ''' <summary>
    ''' class to add <see cref="IPP_DMS.ClsInspectionFiles" /> to Commenttext, to read Commenttext as <see cref="IPP_DMS.ClsInspectionFiles" /> and to delete Commenttext
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.BrowsableAttribute(True)>
    Public Class ClsAccessTheInspectionFilesCommentCommand
        Implements IAvalonPane, System.ComponentModel.INotifyPropertyChanged

        Private Const ConstClassName As String = NameOf(ClsAccessTheInspectionFilesCommentCommand)
        ''' <summary>
        ''' Shared across all instances and used for resource strings such as the CSV dialog filter
        ''' and the company-mismatch message; it defaults to the resx-based service until
        ''' SetLocalizationService replaces it.
        ''' </summary>
        Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()
        ''' <summary>
        ''' Swaps the localization source for every instance at once; a null argument throws
        ''' ArgumentNullException and keeps the current service.
        ''' </summary>
        Public Shared Sub SetLocalizationService(localizationService As ILocalizationService)
            ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
            s_localizationService = localizationService
        End Sub

        ''' <summary>
        ''' Holds whichever command the most recent write or delete CanExecute check looked up by
        ''' ID; ExecuteCommand_DeleteCommentCommand deletes the group through this field, so it is
        ''' only meaningful after CanExecuteCommand_DeleteCommentCommand has returned True.
        ''' </summary>
        Private cmdInspectionFilesGroup As PCDLRN.Command = Nothing
        ''' <summary>
        ''' Set by the constructor from ClsInspectionPlanMappen.GetInspectionFilesComment and reset
        ''' by the read and import CanExecute checks, which look up the marker by ID and then call
        ''' Next on it, leaving it on the command that follows the marker.
        ''' </summary>
        Public Property CmdInspectionFilesComment As PCDLRN.Command = Nothing

        Public Property CmdIPEUIDMappenComment As PCDLRN.Command = Nothing
        ''' <summary>
        ''' These ID strings are the keys used with Commands.Item and ItemInPP to find the marker
        ''' comment, the group and the mapping comment in the part program, so writing and reading
        ''' must use the same values.
        ''' </summary>
        Private ReadOnly Const_InspectionFiles_Comment = ClsInspectionFiles.Const_InspectionFiles_Comment
        Private ReadOnly Const_InspectionFiles_Group = ClsInspectionFiles.Const_InspectionFiles_Group
        Private ReadOnly Const_IPEUIDMappen_Comment = ClsInspectionFiles.Const_IPEUIDTable_Comment

        ''' <summary>
        ''' Folder under the user's local application data; InitializePresenter creates it if
        ''' missing, and DIInspectionFilesFromCommentDir lives inside it.
        ''' </summary>
        Private ReadOnly DILogfileDir As New IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Hexagon\CSV-Converter")
        Private ReadOnly FileNameXMLInspectionFiles = $"{DILogfileDir}\InspectionFilesInstance.Xml"
        Private ReadOnly FileNameXMLInspectionFilesFromComment = $"{DILogfileDir}\InspectionFilesFromComment.Xml"
        Private ReadOnly FileNameXMLIPEMappenUid = $"{DILogfileDir}\IPEToUidMapTable.Xml"
        ''' <summary>
        ''' Scratch folder that CreateInspectionFilesAndReturnFileNameList deletes recursively and
        ''' recreates on every call, so nothing kept there outlives the next call.
        ''' </summary>
        Private ReadOnly DIInspectionFilesFromCommentDir As New IO.DirectoryInfo($"{DILogfileDir.FullName}\_InspectionFilesFromComment")

        ''' <summary>
        ''' Shared by all instances, so two instances writing files in
        ''' CreateInspectionFilesAndReturnFileNameList at the same time take turns per file.
        ''' </summary>
        Private Shared ReadOnly VerifyDistancesLogfileLock As New Object
        Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
        Private ReadOnly Cmds As PCDLRN.Commands
        Private ReadOnly SettingPresenter As ViewModel_Settings
        ''' <summary>
        ''' Stays Nothing when the presenter has no loaded plan; CreateIPEMappedItemList then falls
        ''' back to FeaturesAndOperationsInExecutionOrder.
        ''' </summary>
        Private ReadOnly InspectionPlan As IppDMSServiceLibraryNS.IppDmsNS.InspectionPlan
        Private ReadOnly CSVFeatures As ProcessINSFile.ClsCSVFeatures
        Private ReadOnly FeaturesAndOperationsInExecutionOrder As ProcessINSFile.ICSVFeatures
        Private _Localize As LocalizeCSV
        Public ReadOnly Property Localize As LocalizeCSV
            Get
                Return _Localize
            End Get
        End Property

        ''' <summary>
        ''' Lines of the XML serialization of a ClsInspectionFiles, built by the import commands or
        ''' by the write command; the write command joins them with line feeds into the comment
        ''' text.
        ''' </summary>
        Private _FileContent As List(Of String)
        ''' <summary>
        ''' Lines of the comment text as last read back from the part program, split on line feeds;
        ''' cleared after a write and replaced with an empty list after a delete.
        ''' </summary>
        Private _FileContentCommentContent As List(Of String)
        ''' <summary>
        ''' Elapsed-time strings shown in the view; they start as zero and are replaced by
        ''' GetFormattedTimeSpan after each write or read.
        ''' </summary>
        Private _TimeToWriteTheCommentCommand As String = "00:00:00"
        Private _TimeToReadTheCommentCommand As String = "00:00:00"
        Private _InspectionFiles As IPP_DMS.ClsInspectionFiles
        Private _Command_ImportCSV As RelayCommand
        Private _Command_ImportRecentCSV As RelayCommand
        Private _Command_ImportIppDms As RelayCommand
        Private _Command_ImportRecentIppDMS As RelayCommand
        Private _Command_WriteToCommentCommand As RelayCommand
        Private _Command_DeleteCommentCommand As RelayCommand
        Private _Command_ReadFromCommentCommand As RelayCommand
        Private _Command_ImportFeaturesFromCommentCommand As AsyncRelayCommand
        Private _Command_CreateFilesFromCommentCommand As RelayCommand

        ''' <summary>
        ''' Leaves every ReadOnly field and the presenter unset; the command handlers read
        ''' CSVFeaturesPresenter, so an instance made this way can only hold data, not run the part
        ''' program commands.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies the presenter's features, settings and localization into ReadOnly fields, then,
        ''' if a part program is open, tries to load an already embedded file list from it; any
        ''' failure is reported in a message box and leaves the remaining fields unset.
        ''' </summary>
        Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
            Dim ReportError = $"{ConstClassName} - Sub New()"
            Try
                CSVFeaturesPresenter = _CSVFeaturesPresenter
                CSVFeatures = CSVFeaturesPresenter.CSVFeatures
                FeaturesAndOperationsInExecutionOrder = CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder
                SettingPresenter = CSVFeaturesPresenter.VM_CSVSettings
                _Localize = CSVFeaturesPresenter.Localize
                ' The plan is taken only when both the IPP-DMS plan wrapper and its InspectionPlan
                ' exist; otherwise InspectionPlan stays Nothing.
                If CSVFeatures.IppDmsPlan IsNot Nothing AndAlso CSVFeatures.IppDmsPlan.InspectionPlan IsNot Nothing Then
                    InspectionPlan = CSVFeatures.IppDmsPlan.InspectionPlan
                End If
                If CSVFeaturesPresenter.VM_PCD IsNot Nothing AndAlso CSVFeaturesPresenter.VM_PCD.ActivePartProgramm IsNot Nothing Then
                    Cmds = CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Commands
                    ' When the part program already carries the inspection files comment, its XML
                    ' is deserialized straight away, so InspectionFiles and the CreateFiles
                    ' command are ready without a separate read.
                    Dim T = ClsInspectionPlanMappen.GetInspectionFilesComment(Cmds)
                    If T IsNot Nothing Then
                        CmdInspectionFilesComment = T
                        InspectionFiles = CreateInspectionFilesInstanceFromComment(CmdInspectionFilesComment)
                    End If
                End If
                ' Runs even when no part program is open, so the pane title, icon and log folder
                ' are always set up.
                InitializePresenter()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

        ''' <summary>
        ''' Returns the enum's zero value when no files are loaded, because Nothing converts to the
        ''' default of a value type.
        ''' </summary>
        Public ReadOnly Property InspectionFilesType As ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE
            Get
                If InspectionFiles IsNot Nothing Then
                    Return InspectionFiles.InspectionFilesType
                End If
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Uses only the first file name; the directory is returned only when that file still
        ''' exists on disk, otherwise Nothing.
        ''' </summary>
        Public ReadOnly Property InspectionFilesDirectory As IO.DirectoryInfo
            Get
                If InspectionFiles IsNot Nothing AndAlso Not String.IsNullOrEmpty(InspectionFiles.InspectionFileNameList.First) Then
                    Dim fi As New IO.FileInfo(InspectionFiles.InspectionFileNameList.First)
                    If fi.Exists Then
                        Return fi.Directory
                    End If
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' List of string that contains the content of a commentcommand
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FileContent As List(Of String)
            Get
                Return _FileContent
            End Get
            Set(value As List(Of String))
                ' Each setter here raises PropertyChanged after storing the value so bound WPF
                ' views refresh; assigning the same list again still raises the event.
                _FileContent = value
                OnPropertyChanged(NameOf(FileContent))
            End Set
        End Property

        ''' <summary>
        ''' List of string that contains the content of the Commentcommand
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FileContentCommentContent As List(Of String)
            Get
                Return _FileContentCommentContent
            End Get
            Set(value As List(Of String))
                _FileContentCommentContent = value
                OnPropertyChanged(NameOf(FileContentCommentContent))
            End Set
        End Property

        ''' <summary>
        ''' Formatted by GetFormattedTimeSpan from a start time taken inside the write command; the
        ''' delete command sets it to an empty string.
        ''' </summary>
        Public Property TimeToWriteTheCommentCommand As String
            Get
                Return _TimeToWriteTheCommentCommand
            End Get
            Set(value As String)
                _TimeToWriteTheCommentCommand = value
                OnPropertyChanged(NameOf(TimeToWriteTheCommentCommand))
            End Set
        End Property

        Public Property TimeToReadTheCommentCommand As String
            Get
                Return _TimeToReadTheCommentCommand
            End Get
            Set(value As String)
                _TimeToReadTheCommentCommand = value
                OnPropertyChanged(NameOf(TimeToReadTheCommentCommand))
            End Set
        End Property

        ''' <summary>
        ''' Replaced, not merged, by the write, read and constructor paths; the export methods and
        ''' the company check all read whatever instance is current.
        ''' </summary>
        Public Property InspectionFiles As IPP_DMS.ClsInspectionFiles
            Get
                Return _InspectionFiles
            End Get
            Set(value As IPP_DMS.ClsInspectionFiles)
                _InspectionFiles = value
                OnPropertyChanged(NameOf(InspectionFiles))
            End Set
        End Property

        ''' <summary>
        ''' The command is created once on first access and reused; the CanExecute delegate always
        ''' returns True, so the button is never disabled.
        ''' </summary>
        Public ReadOnly Property Command_ImportCSV As RelayCommand
            Get
                If _Command_ImportCSV Is Nothing Then
                    _Command_ImportCSV = New RelayCommand(AddressOf ExecuteCommand_ImportCSV, Function() True)
                End If

                Return _Command_ImportCSV
            End Get
        End Property

        ''' <summary>
        ''' Lets the user pick one or more CSV files, serializes them as a new ClsInspectionFiles
        ''' into FileContent and remembers the names for the recent-import command; InspectionFiles
        ''' itself is not changed here.
        ''' </summary>
        Private Sub ExecuteCommand_ImportCSV()
            Const NameOfSub = NameOf(Command_ImportCSV)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
                Dim odlgImportCSV As New OpenFileDialog
                With odlgImportCSV
                    ' The dialog starts in the last stored folder only when the setting is
                    ' non-empty and the folder still exists; otherwise the dialog's own default
                    ' applies.
                    If My.Settings.sLastSelectedCSVFileDirectory <> String.Empty Then
                        Dim l_Di = New IO.DirectoryInfo(My.Settings.sLastSelectedCSVFileDirectory)
                        If l_Di IsNot Nothing AndAlso l_Di.Exists Then
                            .InitialDirectory = l_Di.FullName
                        End If
                    End If
                    .CheckFileExists = True
                    .CheckPathExists = True

                    .DefaultExt = "csv"
                    ' The filter text comes from the shared localization service, while the title
                    ' comes from the presenter's Localize object.
                    .Filter = s_localizationService.GetString("odlgImportSOL_Filter")
                    .Title = Localize.Title.OpenCSVFile_DCA3
                    .FilterIndex = 1
                    .DereferenceLinks = True
                    ' Multiselect allows several CSV files to end up in one ClsInspectionFiles.
                    .Multiselect = True
                    .RestoreDirectory = False

                    .ShowReadOnly = False
                    .ValidateNames = True

                    If .ShowDialog() = DialogResult.OK Then
                        ' Only ENUM_COMPANIES.BMW changes the type to CSV_BMW; every other
                        ' company, including Renishaw, gives CSV_DEA on this path.
                        Dim t_InspectionFileType As ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_DEA
                        Select Case SettingPresenter.Firma
                            Case Is = ENUM_COMPANIES.BMW
                                t_InspectionFileType = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_BMW
                        End Select
                        ' The type is fixed when the instance is built, so changing the company
                        ' afterwards does not change FileContent until the import is run again.
                        Dim t_InspectionFiles As New ClsInspectionFiles(t_InspectionFileType, .FileNames.ToList)
                        FileContent = XmlHelper.ToList(t_InspectionFiles)
                        ' Stored so Command_ImportRecentCSV can rebuild the same list later
                        ' without a dialog.
                        SettingPresenter.ImportedCSVFileList = .FileNames.ToList
                    End If

                End With
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        Public ReadOnly Property Command_ImportRecentCSV As RelayCommand
            Get
                If _Command_ImportRecentCSV Is Nothing Then
                    _Command_ImportRecentCSV = New RelayCommand(AddressOf ExecuteCommand_ImportRecentCSV, Function() True)
                End If

                Return _Command_ImportRecentCSV
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds FileContent from the CSV names stored by the last CSV import, skipping any that
        ''' no longer exist; nothing happens when the stored list is empty.
        ''' </summary>
        Private Sub ExecuteCommand_ImportRecentCSV()
            Const NameOfSub = NameOf(Command_ImportRecentCSV)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Dim StartTime = Date.Now
            Try
                ' If every stored file is missing, the filter leaves CSVFileList empty and a
                ' ClsInspectionFiles is still built from the empty list.
                If SettingPresenter.ImportedCSVFileList.Count > 0 Then
                    Dim CSVFileList As New List(Of String)
                    For Each CSVString In SettingPresenter.ImportedCSVFileList
                        ' A null or empty name is skipped before FileInfo is built, since FileInfo
                        ' rejects an empty path.
                        If Not String.IsNullOrEmpty(CSVString) AndAlso New IO.FileInfo(CSVString).Exists Then
                            CSVFileList.Add(CSVString)
                        End If
                    Next

                    ' The same type choice as Command_ImportCSV: CSV_BMW for ENUM_COMPANIES.BMW,
                    ' CSV_DEA for everything else.
                    Dim t_InspectionFileType As ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_DEA

                    Select Case SettingPresenter.Firma
                        Case Is = ENUM_COMPANIES.BMW
                            t_InspectionFileType = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_BMW
                    End Select
                    Dim FileNames = CSVFileList.ToArray
                    Dim t_InspectionFiles As New ClsInspectionFiles(t_InspectionFileType, FileNames.ToList)
                    FileContent = XmlHelper.ToList(t_InspectionFiles)
                End If
                Trace.WriteLine($"{ NameOf(Command_ImportRecentCSV)} Done at : {GetFormattedTimeSpan(StartTime)}")
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        Public ReadOnly Property Command_ImportIppDms As RelayCommand
            Get
                If _Command_ImportIppDms Is Nothing Then
                    _Command_ImportIppDms = New RelayCommand(AddressOf ExecuteCommand_ImportIppDms, Function() True)
                End If

                Return _Command_ImportIppDms
            End Get
        End Property

        ''' <summary>
        ''' Lets the user pick a single IPP-DMS XML file, wraps it as an IPPDMS ClsInspectionFiles,
        ''' serializes it into FileContent and remembers the name for the recent-import command.
        ''' </summary>
        Private Sub ExecuteCommand_ImportIppDms()
            Const NameOfSub = NameOf(Command_ImportIppDms)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
                Dim odlgImportCSV As New OpenFileDialog
                With odlgImportCSV
                    If My.Settings.sLastSelectedIppDmsFileDirectory <> String.Empty Then
                        Dim l_Di = New IO.DirectoryInfo(My.Settings.sLastSelectedIppDmsFileDirectory)
                        If l_Di IsNot Nothing AndAlso l_Di.Exists Then
                            .InitialDirectory = l_Di.FullName
                        End If
                    End If
                    .CheckFileExists = True
                    .CheckPathExists = True

                    .DefaultExt = "xml"
                    .Filter = Localize.Dialog.XmlFileFilter
                    .FilterIndex = 1
                    .DereferenceLinks = True
                    ' Single selection here, unlike the CSV import, so FileNames holds exactly one
                    ' name after OK.
                    .Multiselect = False
                    .RestoreDirectory = False
                    .ShowReadOnly = False
                    .ValidateNames = True
                    .Title = Localize.Dialog.XmlFileTitle

                    If .ShowDialog() = DialogResult.OK Then
                        ' The type is always IPPDMS on this path, whatever company is selected.
                        Dim t_InspectionFiles_1 As New ClsInspectionFiles(ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.IPPDMS, .FileNames.ToList)

                        FileContent = XmlHelper.ToList(t_InspectionFiles_1)
                        SettingPresenter.ImportedIppDmsFileList = .FileNames.ToList
                    End If

                End With
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        Public ReadOnly Property Command_ImportRecentIppDMS As RelayCommand
            Get
                If _Command_ImportRecentIppDMS Is Nothing Then
                    _Command_ImportRecentIppDMS = New RelayCommand(AddressOf ExecuteCommand_ImportRecentIppDMS, Function() True)
                End If

                Return _Command_ImportRecentIppDMS
            End Get
        End Property
        ''' <summary>
        ''' Rebuilds FileContent as an IPPDMS ClsInspectionFiles from the names stored by the last
        ''' IPP-DMS import, dropping names whose files are gone.
        ''' </summary>
        Private Sub ExecuteCommand_ImportRecentIppDMS()
            Const NameOfSub = NameOf(Command_ImportRecentIppDMS)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
                ' An empty stored list leaves FileContent as it was.
                If SettingPresenter.ImportedIppDmsFileList.Count > 0 Then
                    Dim IppDmsFileList As New List(Of String)
                    For Each iString In SettingPresenter.ImportedIppDmsFileList
                        If Not String.IsNullOrEmpty(iString) AndAlso New IO.FileInfo(iString).Exists Then
                            IppDmsFileList.Add(iString)
                        End If
                    Next

                    Dim FileNames = IppDmsFileList.ToArray
                    Dim t_InspectionFiles As New ClsInspectionFiles(ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.IPPDMS, FileNames.ToList)

                    FileContent = XmlHelper.ToList(t_InspectionFiles)
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

        Public ReadOnly Property Command_WriteToCommentCommand As RelayCommand
            Get
                If _Command_WriteToCommentCommand Is Nothing Then
                    ' The CanExecute delegate receives the same file name array as Execute; it
                    ' only enables the command while FileContent has lines and no marker comment
                    ' exists yet.
                    _Command_WriteToCommentCommand = New RelayCommand(AddressOf ExecuteCommand_WriteToCommentCommand, AddressOf CanExecuteCommand_WriteToCommentCommand)
                End If

                Return _Command_WriteToCommentCommand
            End Get
        End Property
        ''' <summary>
        ''' Embeds the inspection files in the active part program: it builds FileContent (from
        ''' FileNames when given), makes sure the ID group exists, adds or updates the marker
        ''' comment and the IPE mapping comment inside it, then puts the cursor back where it was.
        ''' </summary>
        Private Sub ExecuteCommand_WriteToCommentCommand(FileNames() As String)
            Const NameOfSub = NameOf(Command_WriteToCommentCommand)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Dim pp As PCDLRN.PartProgram = Nothing
            Try
                If CSVFeaturesPresenter.VM_PCD.PCD IsNot Nothing Then
                    pp = CSVFeaturesPresenter.VM_PCD.PCD.ActivePartProgram
                End If

                ' Without an active part program nothing is written and FileContent is not
                ' rebuilt.
                If pp Is Nothing Then
                    Exit Sub
                End If
                ' With FileNames Nothing, the lines already in FileContent from an earlier import
                ' are written unchanged.
                If FileNames IsNot Nothing Then
                    Dim t_InspectionFileType As ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.Unknown
                    ' Example: operation ImportToIppDMS with company Renishaw and CSV type
                    ' Renishaw_ModuScan gives CSV_Renishaw; the same company with any other CSV
                    ' type, or an operation not listed here, leaves the type Unknown.
                    Select Case CSVFeaturesPresenter.Operation
#Region "Import to IPPDMS"
                        Case ENUM_OPERATION.ResumeFromComment, ENUM_OPERATION.ImportToIppDMSwithSelectedTemplate
                            t_InspectionFileType = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.IPPDMS
#End Region
                        Case ENUM_OPERATION.ImportToIppDMS
                            Select Case SettingPresenter.Firma
#Region "Company = BMW"
                                Case ENUM_COMPANIES.BMW
                                    t_InspectionFileType = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_BMW
#End Region

#Region "Company = Renishaw"
                                Case ENUM_COMPANIES.Renishaw
                                    Select Case CSVFeatures.CSVFileType.InspectionFileType
                                        Case ENUM_CSVFILE_TYPE.Renishaw_ModuSpec, ENUM_CSVFILE_TYPE.Renishaw_ModuScan
                                            t_InspectionFileType = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_Renishaw
                                    End Select

#End Region
#Region "Company = Others"
                                ' Not_Set, CMMLib and DEA all map to CSV_DEA, matching how
                                ' IsInspectionFileTypeMatchSelectedCompany groups these companies.
                                Case ENUM_COMPANIES.Not_Set, ENUM_COMPANIES.CMMLib, ENUM_COMPANIES.DEA
                                    t_InspectionFileType = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_DEA
#End Region
                            End Select
                    End Select
                    ' InspectionFiles is replaced by the new instance, so readers of
                    ' InspectionFiles after this call see the files just written.
                    InspectionFiles = New ClsInspectionFiles(t_InspectionFileType, FileNames.ToList)

                    FileContent = XmlHelper.ToList(InspectionFiles)
                End If

                ' The timer starts after the file list is built, so TimeToWriteTheCommentCommand
                ' measures only the part program edits.
                Dim StartTime = Date.Now
                Dim ListOfINSFiles = FileContent.ToArray
                ' The comment stores all FileContent lines joined with line feeds; the read
                ' command splits on the same character to get the lines back.
                Dim csvStr = String.Join(vbLf, FileContent.ToArray)
                Dim MaximumCharactersPerString = csvStr.Length
                Dim t_Cmds = pp.Commands
                Dim cmdWrapper = New ClsCommandsWrapperPCD(t_Cmds)
                ' The cursor's current command is kept so the last step can return the cursor
                ' there after the insertions have moved it.
                Dim CurrentCommandWrapper = New ClsCommandWrapper(cmdWrapper.CurrentCommand, Nothing)
                ' Looks up the marker comment by its ID; Nothing means the files have not been
                ' embedded yet.
                Dim IppFilesCommmentCmdWrapper = CType(cmdWrapper.ItemInPP(Const_InspectionFiles_Comment), ClsCommandWrapper)
                ' When the marker is missing, the user is asked before a new embedded comment is
                ' created, except in the two cases below where creation is assumed.
                If IppFilesCommmentCmdWrapper Is Nothing Then
                    ' True when no confirmation is needed: ImportToIppDMS with ENUM_COMPANIES.BMW
                    ' and no BMWIPP_HEADER command, or ImportToIppDMSwithSelectedTemplate.
                    Dim HasInAllInitialCustomers = False
                    Select Case CSVFeaturesPresenter.Operation
                        Case Is = ENUM_OPERATION.ImportToIppDMS
                            If SettingPresenter.Firma = ENUM_COMPANIES.BMW Then
                                Dim cmd = t_Cmds.Item("BMWIPP_HEADER")
                                If cmd Is Nothing Then
                                    HasInAllInitialCustomers = True
                                End If
                            End If

                        Case ENUM_OPERATION.ImportToIppDMSwithSelectedTemplate
                            HasInAllInitialCustomers = True
                    End Select

                    ' If the user declines the dialog, the method returns before any group or
                    ' comment is added; FileContent and InspectionFiles have already been rebuilt
                    ' by then.
                    If Not HasInAllInitialCustomers Then
                        If Not ClsTaskDialogCreateInspectionFilesComment.Show(CSVFeaturesPresenter) Then
                            Exit Sub
                        End If
                    End If

                End If
                ' The marker, its comment and the mapping comment are all placed inside this
                ' ID-marked group.
                Dim IppFilesCommmentGroupWrapper = CType(cmdWrapper.ItemInPP(Const_InspectionFiles_Group), ClsCommandWrapper)
                If IppFilesCommmentGroupWrapper Is Nothing Then
                    ' A new group is inserted after the command at index 2 of the command list;
                    ' the end command is added right after the start so the two bracket an empty
                    ' group.
                    cmdWrapper.InsertionPointAfter(t_Cmds.Item(2))
                    ' These OBTYPE values come from casting integer literals; the added item is
                    ' given the group ID so later lookups find it.
                    IppFilesCommmentGroupWrapper = cmdWrapper.AddItem(CType(752, PCDLRN.OBTYPE), True)
                    IppFilesCommmentGroupWrapper.ID = Const_InspectionFiles_Group
                    Dim CommentEnde = CType(cmdWrapper.AddItem(CType(753, PCDLRN.OBTYPE), True), ClsCommandWrapper)
                    ' Moving the cursor above the end command makes every following AddItem land
                    ' inside the group.
                    CommentEnde.Uid.FindCommandAndPositionCursorAboveIt()
                Else
                    ' For an existing group, its end command is found through the group's UID
                    ' pair, and the cursor is placed above it so new items are appended at the
                    ' group's end.
                    Dim EndGroupUid = IppFilesCommmentGroupWrapper.Uid.Group.FindEndGroupUid()
                    Dim IppFilesCommmentEndGroup = CType(cmdWrapper.FindByUniqueID(EndGroupUid.Hi, EndGroupUid.Lo), ClsCommandWrapper)
                    IppFilesCommmentEndGroup.Uid.FindCommandAndPositionCursorAboveIt()
                End If
                ' CloseGroup is called on the group start after positioning and again after all
                ' insertions.
                IppFilesCommmentGroupWrapper.Uid.CloseGroup()

                ' Stays False when the marker is newly created or the stored text already matches;
                ' only a user-confirmed update of an existing comment sets it, and it also decides
                ' whether the mapping comment below is updated.
                Dim IsCommentResumedAndUpdateSelected = False
                ' A new marker gets the marker ID, then a separate comment command follows it
                ' carrying the text; the read and import checks rely on this marker-then-comment
                ' order.
                If IppFilesCommmentCmdWrapper Is Nothing Then
                    IppFilesCommmentCmdWrapper = cmdWrapper.AddItem(CType(72, PCDLRN.OBTYPE), True)
                    IppFilesCommmentCmdWrapper.ID = Const_InspectionFiles_Comment
                    Dim SystemCommentWrapper = CType(cmdWrapper.AddItem(CType(170, PCDLRN.OBTYPE), True), ClsCommandWrapper)
                    Dim wcomment = SystemCommentWrapper.WComment
                    wcomment.CommentType = CType(3, PCDLRN.ENUM_PCD_COMMENT_TYPES)
                    ' The whole serialized file list goes into one comment string.
                    wcomment.Comment = csvStr
                Else
                    ' For an existing marker, the cursor is placed behind it and Next steps the
                    ' command object to the comment that holds the text.
                    Dim t_Command = IppFilesCommmentCmdWrapper.Uid.FindCommandAndPositionCursorBehindIt
                    t_Command.Next()
                    Dim WComent = (New ClsCommandWrapper(t_Command, t_Cmds)).WComment
                    ' The comparison is ordinal and case-sensitive; only a difference prompts the
                    ' user, and the text is replaced only if they accept.
                    If Not String.Equals(WComent.Comment, csvStr) Then
                        IsCommentResumedAndUpdateSelected = ClsTaskDialogUpdateInspectionFilesComment.Show(CSVFeaturesPresenter)
                        If IsCommentResumedAndUpdateSelected Then
                            WComent.Comment = csvStr
                        End If
                    Else
                        'Nothing to do
                        Dim IsCommentUpToDate = True
                    End If

                End If

                ' The last read-back content no longer matches the part program after a write, so
                ' it is cleared; the null-conditional skips this when no read has happened yet.
                FileContentCommentContent?.Clear()

                ' The mapping list is rebuilt from the plan or the feature list each time and
                ' stored on the presenter before being serialized into comment text.
                Dim MappenItems = CreateIPEMappedItemList()
                CSVFeaturesPresenter.MappenItems = New IPP_DMS.ClsIPEMappenItems(MappenItems)
                Dim MappenItemValue = XmlHelper.ToPCDComment(CSVFeaturesPresenter.MappenItems)

                ' A missing mapping comment is always created; an existing one that differs is
                ' rewritten only when the user accepted the files update above.
                Dim IppFilesMappenItemCmdWrapper = CType(cmdWrapper.ItemInPP(Const_IPEUIDMappen_Comment), ClsCommandWrapper)
                If IppFilesMappenItemCmdWrapper Is Nothing Then
                    IppFilesMappenItemCmdWrapper = ClsInspectionPlanMappen.CreateMappenComment(cmdWrapper, MappenItemValue)

                Else
                    Dim t_Command = IppFilesMappenItemCmdWrapper.Uid.FindCommandAndPositionCursorBehindIt
                    t_Command.Next()
                    Dim WComent = (New ClsCommandWrapper(t_Command, t_Cmds)).WComment
                    ' Example: on a first write to a program that already has a mapping comment,
                    ' IsCommentResumedAndUpdateSelected is False, so a different mapping text is
                    ' left as it was.
                    If Not String.Equals(WComent.Comment, MappenItemValue) Then
                        If IsCommentResumedAndUpdateSelected Then
                            WComent.Comment = MappenItemValue
                        End If
                    Else
                        'Nothing to do
                    End If

                End If
                ' Closed again after the mapping comment was added inside the group.
                IppFilesCommmentGroupWrapper.Uid.CloseGroup()

                ' The import group's ID is the shared label prefix followed by IMPORT_GROUP; if
                ' such a group exists it is deleted with its contents.
                Dim ImportGroupLabelIndicator = Common.ProcessThePPCommands.SharedPattern.SharedStrings.BMWIppFeatureLabelIndicator & "IMPORT_GROUP"
                Dim ImportGroup As ClsCommandWrapper = CType(cmdWrapper.ItemInPP(ImportGroupLabelIndicator), ClsCommandWrapper)
                ImportGroup?.Uid.Group.Delete()

                TimeToWriteTheCommentCommand = GetFormattedTimeSpan(StartTime)
                Trace.WriteLine($"Time to execute { NameOf(Command_WriteToCommentCommand)} with {FileContent.Count} lines = { GetFormattedTimeSpan(StartTime)}")
                ' After the comments change, the presenter's feature list is remapped and its
                ' mapping comment refreshed, in that order.
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.MappenAllerElemente()
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.UpdateMappenComment()
                ' The presenter keeps this instance as its embedded-files accessor, which the
                ' import-from-comment command later calls through.
                CSVFeaturesPresenter.AccessTheInspectionFilesComment = Me

                ' Puts the cursor back behind the command that was current before the write.
                CurrentCommandWrapper.Uid.FindCommandAndPositionCursorBehindIt()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub
        ''' <summary>
        ''' Enables writing only when there are lines to write, a part program is open, and the
        ''' marker comment is absent, so an existing embedding is written from the
        ''' import-from-comment path rather than from the button.
        ''' </summary>
        Private Function CanExecuteCommand_WriteToCommentCommand(FileNames() As String) As Boolean
            If FileContent IsNot Nothing AndAlso FileContent.Count > 0 Then
                If CSVFeaturesPresenter.VM_PCD IsNot Nothing AndAlso CSVFeaturesPresenter.VM_PCD.ActivePartProgramm IsNot Nothing Then
                    Dim T = CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Commands
                    ' The marker lookup result is stored in cmdInspectionFilesGroup, overwriting
                    ' what the delete check stored there.
                    cmdInspectionFilesGroup = T.Item(Const_InspectionFiles_Comment)
                    If cmdInspectionFilesGroup Is Nothing Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

        Public ReadOnly Property Command_DeleteCommentCommand As RelayCommand
            Get
                If _Command_DeleteCommentCommand Is Nothing Then
                    _Command_DeleteCommentCommand = New RelayCommand(AddressOf ExecuteCommand_DeleteCommentCommand, AddressOf CanExecuteCommand_DeleteCommentCommand)
                End If

                Return _Command_DeleteCommentCommand
            End Get
        End Property
        ''' <summary>
        ''' Removes the marker comment held in CmdInspectionFilesComment and deletes the group held
        ''' in cmdInspectionFilesGroup, then clears the read-back content and the write time.
        ''' </summary>
        Private Sub ExecuteCommand_DeleteCommentCommand(obj As Object)
            Const NameOfSub = NameOf(Command_DeleteCommentCommand)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
                Dim StartTime = Date.Now
                Dim ActivePP = CSVFeaturesPresenter.VM_PCD.PCD.ActivePartProgram

                ' Uses whatever CmdInspectionFilesComment currently refers to; after a read or
                ' import check that is the comment following the marker, not the marker itself.
                Dim CmdWrapper = New ClsCommandWrapper(Me.CmdInspectionFilesComment, Nothing)
                CmdWrapper.Remove()

                ' Depends on CanExecuteCommand_DeleteCommentCommand having just stored the group
                ' command in cmdInspectionFilesGroup.
                Dim GroupCmdWrapper = New ClsCommandWrapper(Me.cmdInspectionFilesGroup, Nothing)
                GroupCmdWrapper.Uid.DeleteGroup()
                ' A new empty list rather than Nothing, so bound views show an empty list.
                FileContentCommentContent = New List(Of String)
                TimeToWriteTheCommentCommand = String.Empty
                Trace.WriteLine($"Time to execute { NameOf(Command_DeleteCommentCommand)} { GetFormattedTimeSpan(StartTime)}")

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub
        ''' <summary>
        ''' Enabled only while a part program is open and contains the ID group; the group command
        ''' found is kept for the Execute handler.
        ''' </summary>
        Private Function CanExecuteCommand_DeleteCommentCommand(obj As Object) As Boolean
            If CSVFeaturesPresenter.VM_PCD IsNot Nothing AndAlso CSVFeaturesPresenter.VM_PCD.ActivePartProgramm IsNot Nothing Then
                Dim T = CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Commands
                cmdInspectionFilesGroup = T.Item(Const_InspectionFiles_Group)
                If cmdInspectionFilesGroup IsNot Nothing Then
                    Return True
                End If
            End If
            Return False
        End Function

        Public ReadOnly Property Command_ReadFromCommentCommand As RelayCommand
            Get
                If _Command_ReadFromCommentCommand Is Nothing Then
                    _Command_ReadFromCommentCommand = New RelayCommand(AddressOf ExecuteCommand_ReadFromCommentCommand, AddressOf CanExecuteCommand_ReadFromCommentCommand)
                End If

                Return _Command_ReadFromCommentCommand
            End Get
        End Property
        ''' <summary>
        ''' Reads the comment text, splits it into FileContentCommentContent for display and
        ''' deserializes it into InspectionFiles; a malformed XML text ends in a message box.
        ''' </summary>
        Private Sub ExecuteCommand_ReadFromCommentCommand(obj As Object)
            Const NameOfSub = NameOf(Command_ReadFromCommentCommand)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
                Dim StartTime = Date.Now
                Dim CmdWrapper = New ClsCommandWrapper(Me.CmdInspectionFilesComment, Nothing)
                ' CmdInspectionFilesComment must already point at the comment after the marker,
                ' which CanExecuteCommand_ReadFromCommentCommand arranges by calling Next.
                Dim CommentString = CmdWrapper.WComment.Comment
                Dim RestoredInspectionFiles As IPP_DMS.ClsInspectionFiles
                ' Split on line feeds only, the separator the write command used;
                ' StringSplitOptions.None keeps empty lines, so a text ending with a line feed
                ' yields a trailing empty entry.
                FileContentCommentContent = CommentString.Split(vbLf, StringSplitOptions.None).ToList
                RestoredInspectionFiles = XmlHelper.FromXml(Of IPP_DMS.ClsInspectionFiles)(CommentString)
                InspectionFiles = RestoredInspectionFiles
                TimeToReadTheCommentCommand = GetFormattedTimeSpan(StartTime)

                Trace.WriteLine($"Time to execute { NameOf(Command_ReadFromCommentCommand)} { GetFormattedTimeSpan(StartTime)}")

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

        ''' <summary>
        ''' Enabled only when the part program is reachable, the marker exists and the command right
        ''' after it is a comment; a marker followed by anything else disables reading.
        ''' </summary>
        Private Function CanExecuteCommand_ReadFromCommentCommand(obj As Object) As Boolean
            If CSVFeaturesPresenter.VM_PCD IsNot Nothing AndAlso
                (CSVFeaturesPresenter.VM_PCD.IsPCDAccessible And
                CSVFeaturesPresenter.VM_PCD.ActivePartProgramm IsNot Nothing) Then
                Dim T = CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Commands
                CmdInspectionFilesComment = T.Item(Const_InspectionFiles_Comment)
                If CmdInspectionFilesComment IsNot Nothing Then
                    ' Next moves the stored command object off the marker, so after this check
                    ' CmdInspectionFilesComment refers to the comment text, which the Execute
                    ' handlers read.
                    CmdInspectionFilesComment.Next()
                    If CmdInspectionFilesComment.IsComment Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function


        Public ReadOnly Property Command_ImportFeaturesFromCommentCommand As AsyncRelayCommand
            Get
                If _Command_ImportFeaturesFromCommentCommand Is Nothing Then
                    _Command_ImportFeaturesFromCommentCommand = New AsyncRelayCommand(AddressOf ExecuteCommand_ImportFeaturesFromCommentCommand, AddressOf CanExecuteCommand_ImportFeaturesFromCommentCommand)
                End If
                Return _Command_ImportFeaturesFromCommentCommand
            End Get
        End Property

        ''' <summary>
        ''' Re-imports the embedded files: after a company check it either resumes an IPP-DMS import
        ''' or opens the embedded CSV files, using the InspectionFiles already loaded from the
        ''' comment.
        ''' </summary>
        Private Async Function ExecuteCommand_ImportFeaturesFromCommentCommand() As Task
            Const NameOfSub = NameOf(Command_ImportFeaturesFromCommentCommand)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
                Dim StartTime = Date.Now
                ' Guards against the Execute running without the CanExecute step that set
                ' CmdInspectionFilesComment to a comment command.
                If CmdInspectionFilesComment Is Nothing OrElse Not CmdInspectionFilesComment.IsComment Then
                    Throw New Exception("CmdInspectionFilesComment.IsComment is not True")
                End If

                ' Invalid is the starting value; IsInspectionFileTypeMatchSelectedCompany
                ' overwrites it for every known file type except Unknown.
                Dim ExpectedCompany As ENUM_COMPANIES = ENUM_COMPANIES.Invalid
                If Not IsInspectionFileTypeMatchSelectedCompany(ExpectedCompany) Then
                    Dim sentMessagboxMessage As New SentMessagboxMessage
                    Dim t_String = String.Empty
                    If ExpectedCompany <> ENUM_COMPANIES.Invalid Then
                        ' When a matching company is known, the user is offered to switch to it;
                        ' the format arguments are a newline, the stored file type, the selected
                        ' company and the expected company.
                        t_String = String.Format(s_localizationService.GetString("Messagbox_ImbeddedInspectionFilesDoesNotMatchCompany_Message"), {Environment.NewLine, InspectionFiles.InspectionFilesType, CSVFeaturesPresenter.VM_CSVSettings.Firma, ExpectedCompany})
                        sentMessagboxMessage = New SentMessagboxMessage(t_String, ReportError, MessageBoxButton.OKCancel, MessageBoxImage.Error)

                        ' WeakReferenceMessenger delivers the message to its recipients
                        ' synchronously, so MessageBoxResult is read from the same message object
                        ' after the recipient has shown the box.
                        WeakReferenceMessenger.Default.Send(sentMessagboxMessage)
                        If sentMessagboxMessage.MessageBoxResult = MessageBoxResult.OK Then
                            CSVFeaturesPresenter.VM_CSVSettings.Firma = ExpectedCompany
                        Else
                            Exit Function
                        End If

                    Else
                        ' Without a known matching company there is nothing to switch to, so the
                        ' user only sees the mismatch and the import stops.
                        t_String = $"The imbedded inspection files type : {InspectionFiles.InspectionFilesType}{Environment.NewLine}doesn't match with the selected company : {CSVFeaturesPresenter.VM_CSVSettings.Firma}"
                        sentMessagboxMessage = New SentMessagboxMessage(t_String, ReportError, MessageBoxButton.OK, MessageBoxImage.Error)

                        WeakReferenceMessenger.Default.Send(sentMessagboxMessage)
                        'Disallow the Import of CSV-String
                        Exit Function
                    End If
                End If

                ' The list of file names stored in the comment; the IPP-DMS branch may append the
                ' product structure file to it.
                Dim ListOfINSFiles = InspectionFiles.InspectionFileNameList

                Select Case InspectionFiles.InspectionFilesType
                    Case Is = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.IPPDMS
                        ' For IPP-DMS the product structure file is checked first: NOT_FOUND stops
                        ' the import, MUST_WRITE_TO_COMMENT appends the file and rewrites the
                        ' comment, any other status continues as is.
                        Dim PsImport = CSVFeaturesPresenter.ImportIppDms
                        PsImport.ProductStructureUpdateCommentMode = PsImport.GetProductStructureFileStatus(InspectionFiles.InspectionFileNameList)
                        Select Case PsImport.ProductStructureUpdateCommentMode
                            Case ClsImportIppDms.ENUM_PRODUCT_STRUCTURE.NOT_FOUND
                                Exit Function

                            Case ClsImportIppDms.ENUM_PRODUCT_STRUCTURE.MUST_WRITE_TO_COMMENT

                                ' The appended name makes the list passed to the write command
                                ' include the product structure file, so the rewritten comment
                                ' carries it too.
                                ListOfINSFiles.Add(PsImport.ProductStructureFileName)
                                ' Goes through the presenter's accessor; when that is this
                                ' instance, the write assigns a new InspectionFiles, which the
                                ' resume call below then receives.
                                CSVFeaturesPresenter.AccessTheInspectionFilesComment.Command_WriteToCommentCommand.Execute(ListOfINSFiles.ToArray)
                            Case Else

                        End Select
                        ' Only the first file name is passed as the file to import; the whole
                        ' InspectionFiles goes along as the resume source.
                        Await CSVFeaturesPresenter.ImportIppDms.ImportTheIppDmsFileAsync(ListOfINSFiles.First, ENUM_OPERATION.ResumeIppDmsFromComment, InspectionFiles)

                    ' All CSV types and Unknown go through the CSV import with every stored file
                    ' name.
                    Case Is = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.Unknown, ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_BMW,
                        ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_DEA, ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_Renishaw
                        'Try to Open the CSV in the list
                        Await CSVFeaturesPresenter.ImportCSV.ImportTheCSVFilesAsync(CSVFeaturesPresenter.VM_AvalonWorkspace, ListOfINSFiles.ToArray, ENUM_OPERATION.ResumeFromComment, InspectionFiles, Nothing)
                End Select
                TimeToReadTheCommentCommand = GetFormattedTimeSpan(StartTime)
                Trace.WriteLine($"Time to execute { NameOf(Command_ReadFromCommentCommand)} { GetFormattedTimeSpan(StartTime)}")

            Catch ex As Exception
                Dim sentMessagboxMessage As New SentMessagboxMessage(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                WeakReferenceMessenger.Default.Send(sentMessagboxMessage)
            End Try

        End Function

        ''' <summary>
        ''' The same marker-then-comment test as CanExecuteCommand_ReadFromCommentCommand, with the
        ''' same Next step that leaves CmdInspectionFilesComment on the comment.
        ''' </summary>
        Private Function CanExecuteCommand_ImportFeaturesFromCommentCommand() As Boolean
            If CSVFeaturesPresenter.VM_PCD IsNot Nothing AndAlso
                CSVFeaturesPresenter.VM_PCD.IsPCDAccessible AndAlso
                CSVFeaturesPresenter.VM_PCD.ActivePartProgramm IsNot Nothing Then
                Dim T = CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Commands
                CmdInspectionFilesComment = T.Item(Const_InspectionFiles_Comment)
                If CmdInspectionFilesComment IsNot Nothing Then
                    CmdInspectionFilesComment.Next()
                    If CmdInspectionFilesComment.IsComment Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

        Public ReadOnly Property Command_CreateFilesFromCommentCommand As RelayCommand
            Get
                If _Command_CreateFilesFromCommentCommand Is Nothing Then
                    _Command_CreateFilesFromCommentCommand = New RelayCommand(AddressOf ExecuteCommand_CreateFilesFrommentCommand, AddressOf CanExecuteCommand_CreateFilesFrommentCommand)
                End If
                Return _Command_CreateFilesFromCommentCommand
            End Get
        End Property

        ''' <summary>
        ''' Writes each embedded file back to disk as plain lines in the EmbeddedInspectionFiles
        ''' folder under the application directory, after the same company check the import uses.
        ''' </summary>
        Private Sub ExecuteCommand_CreateFilesFrommentCommand(_obj As Object)
            Const NameOfSub = NameOf(Command_CreateFilesFromCommentCommand)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
                Dim StartTime = Date.Now
                Dim ExpectedCompany As ENUM_COMPANIES = ENUM_COMPANIES.Invalid
                ' Same switch-or-stop logic as the import: OK switches the selected company to the
                ' expected one and continues, Cancel or an unknown expected company stops before
                ' any file is touched.
                If Not IsInspectionFileTypeMatchSelectedCompany(ExpectedCompany) Then
                    Dim sentMessagboxMessage As New SentMessagboxMessage

                    Dim t_String = String.Empty
                    If ExpectedCompany <> ENUM_COMPANIES.Invalid Then
                        t_String = $"The imbedded inspection files type : {InspectionFiles.InspectionFilesType}{Environment.NewLine}doesn't match with the selected company : {CSVFeaturesPresenter.VM_CSVSettings.Firma}{Environment.NewLine}{Environment.NewLine}Switch company to {ExpectedCompany} now to match file type ?"
                        sentMessagboxMessage = New SentMessagboxMessage(t_String, ReportError, MessageBoxButton.OKCancel, MessageBoxImage.Error)
                        WeakReferenceMessenger.Default.Send(sentMessagboxMessage)

                        If sentMessagboxMessage.MessageBoxResult = MessageBoxResult.OK Then
                            CSVFeaturesPresenter.VM_CSVSettings.Firma = ExpectedCompany
                        Else
                            Exit Sub
                        End If

                    Else
                        t_String = $"The imbedded inspection files type : {InspectionFiles.InspectionFilesType}{Environment.NewLine}doesn't match with the selected company : {CSVFeaturesPresenter.VM_CSVSettings.Firma}"
                        sentMessagboxMessage = New SentMessagboxMessage(t_String, ReportError, MessageBoxButton.OK, MessageBoxImage.Error)
                        WeakReferenceMessenger.Default.Send(sentMessagboxMessage)
                        Exit Sub
                    End If
                End If

                ' Existing top-level files in the target folder are deleted before writing;
                ' subfolders stay. When the folder lookup failed and fell back to the application
                ' directory, nothing is deleted or written.
                Dim DirectoryToWrite = GetFolderInApplicationDataToSaveInspectionFiles()
                If String.Equals(DirectoryToWrite.FullName, ApplicationContextAccessor.Current.ApplicationDirectory.FullName, StringComparison.OrdinalIgnoreCase) Then
                    Exit Sub
                End If
                Dim existingFiles = IO.Directory.GetFiles(DirectoryToWrite.FullName, "*.*", IO.SearchOption.TopDirectoryOnly)
                For Each existingFile In existingFiles
                    IO.File.Delete(existingFile)
                Next

                ' Each file name is checked by GetPathInsideFolder, so a stored name that would
                ' land outside the target folder throws and ends the loop with a message.
                For Each InspectionFile In InspectionFiles.InspectionFileList
                    Dim FileName = InspectionFile.InspectionFileInfo.FileName
                    Dim FileContent = InspectionFile.Content
                    Dim l_FileName = GetPathInsideFolder(DirectoryToWrite.FullName, FileName)

                    Using SW As New IO.StreamWriter(l_FileName)
                        For Each FeatureLine In FileContent
                            SW.WriteLine(FeatureLine)
                        Next
                        SW.Flush()
                        SW.Close()
                    End Using
                Next
                Trace.WriteLine($"Time to execute {NameOf(Command_CreateFilesFromCommentCommand)} {GetFormattedTimeSpan(StartTime)}")

            Catch ex As Exception
                Dim sentMessagboxMessage As New SentMessagboxMessage(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                WeakReferenceMessenger.Default.Send(sentMessagboxMessage)
            End Try
        End Sub
        ''' <summary>
        ''' Enabled as soon as InspectionFiles is loaded, whether from the constructor, a read or a
        ''' write.
        ''' </summary>
        Private Function CanExecuteCommand_CreateFilesFrommentCommand(obj As Object) As Boolean

            If InspectionFiles IsNot Nothing Then
                Return True
            End If
            Return False
        End Function


        ''' <summary>
        ''' Checks the stored file type against the selected company and returns the company that
        ''' would match through _ExpectedCompany; any exception is sent as a message and the result
        ''' stays False.
        ''' </summary>
        Private Function IsInspectionFileTypeMatchSelectedCompany(ByRef _ExpectedCompany As ENUM_COMPANIES) As Boolean
            IsInspectionFileTypeMatchSelectedCompany = False
            Const NameOfSub = NameOf(IsInspectionFileTypeMatchSelectedCompany)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
#Region "=>Company Verification for PC in older comments"
                ' Example: type CSV_DEA with company CMMLib returns True and sets Not_Set; type
                ' IPPDMS with company Renishaw returns False and sets BMW, so callers offer to
                ' switch to BMW.
                Select Case InspectionFiles.InspectionFilesType
                    Case Is = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_BMW
                        _ExpectedCompany = ENUM_COMPANIES.BMW
                        Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.BMW
                                IsInspectionFileTypeMatchSelectedCompany = True
                            Case Else
                        End Select

                    Case Is = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.IPPDMS
                        _ExpectedCompany = ENUM_COMPANIES.BMW
                        Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.BMW
                                IsInspectionFileTypeMatchSelectedCompany = True
                            Case Else
                        End Select

                    Case Is = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_DEA
                        ' Not_Set stands for the whole Not_Set, CMMLib and DEA group, since any of
                        ' those passes the check below.
                        _ExpectedCompany = ENUM_COMPANIES.Not_Set
                        Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.Not_Set, ENUM_COMPANIES.CMMLib, ENUM_COMPANIES.DEA
                                IsInspectionFileTypeMatchSelectedCompany = True
                            Case Else
                        End Select

                    Case Is = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_Renishaw
                        _ExpectedCompany = ENUM_COMPANIES.Renishaw
                        Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.Renishaw
                                IsInspectionFileTypeMatchSelectedCompany = True
                            Case Else
                        End Select
                    ' Unknown always passes and reports Invalid, so callers never prompt for it.
                    Case Is = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.Unknown
                        _ExpectedCompany = ENUM_COMPANIES.Invalid
                        IsInspectionFileTypeMatchSelectedCompany = True
                    ' Any other type throws; the catch sends the message and returns False with
                    ' _ExpectedCompany unchanged, which callers treat as a mismatch without a
                    ' company to switch to.
                    Case Else
                        Throw New NotSupportedException($"Not yet supported {NameOf(InspectionFilesType)} : {InspectionFiles.InspectionFilesType}")
                End Select
#End Region

            Catch ex As Exception
                Dim sentMessagboxMessage As New SentMessagboxMessage(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                WeakReferenceMessenger.Default.Send(sentMessagboxMessage)
            End Try
        End Function

        ''' <summary>
        ''' Sets the pane title and icon and makes sure the log folder exists; returns True on
        ''' success and False after showing an error.
        ''' </summary>
        Private Function InitializePresenter() As Boolean
            InitializePresenter = False
            Const NameOfSub = NameOf(InitializePresenter)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try

                Title = "Write to Comment"
                Dim converter As New ImageSourceConverter
                ' TryCast leaves IconSource Nothing if the pack URI does not convert to an
                ' ImageSource.
                Me.IconSource = TryCast(converter.ConvertFromInvariantString("pack://application:,,,/Images/AddComment.png"), ImageSource)

                ' The local application data folder is created on first use so later file writes
                ' under it have a parent.
                If Not DILogfileDir.Exists Then
                    DILogfileDir.Create()
                End If

                Return True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Returns the EmbeddedInspectionFiles folder under the application directory, creating it
        ''' if needed; on any error it shows a message and returns the application directory itself,
        ''' which the CreateFiles command detects and treats as a stop.
        ''' </summary>
        Public Function GetFolderInApplicationDataToSaveInspectionFiles() As IO.DirectoryInfo
            Dim returnDirectoryInfo As IO.DirectoryInfo
            Dim t_WorkingDirectory = ApplicationContextAccessor.Current.ApplicationDirectory

            returnDirectoryInfo = New IO.DirectoryInfo(t_WorkingDirectory.FullName)

            Const NameOfSub = NameOf(GetFolderInApplicationDataToSaveInspectionFiles)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
                ' With no active part program, pp.FullName throws, so the method falls back to the
                ' application directory.
                Dim pp As PCDLRN.PartProgram = CSVFeaturesPresenter.VM_PCD.ActivePartProgramm
                Dim PPFI As New IO.FileInfo(pp.FullName)
                Dim SubDirectoryname = "EmbeddedInspectionFiles"
                ' The folder name is fixed, so every part program shares the same
                ' EmbeddedInspectionFiles folder.
                Dim InspectionFilesSubDirectory = New IO.DirectoryInfo(IO.Path.Combine(t_WorkingDirectory.FullName, SubDirectoryname))
                If Not InspectionFilesSubDirectory.Exists Then
                    InspectionFilesSubDirectory.Create()
                End If

                Return InspectionFilesSubDirectory
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            ' Only reached after an exception, since the Try block returns the subfolder.
            Return returnDirectoryInfo
        End Function

        ''' <summary>
        ''' Deserializes the comment text of the given command into a ClsInspectionFiles; returns
        ''' Nothing after a message box if reading or parsing fails.
        ''' </summary>
        Public Function CreateInspectionFilesInstanceFromComment(cmdInspectionFilesComment As PCDLRN.Command) As IPP_DMS.ClsInspectionFiles
            CreateInspectionFilesInstanceFromComment = Nothing
            Const NameOfSub = NameOf(CreateInspectionFilesInstanceFromComment)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
                ' The parameter shadows the property of the same name, so this reads the command
                ' passed in, not CmdInspectionFilesComment.
                Dim t_CmdWrapper = New ClsCommandWrapper(cmdInspectionFilesComment, Cmds)
                Dim CommentString = t_CmdWrapper.WComment.Comment
                Return XmlHelper.FromXml(Of IPP_DMS.ClsInspectionFiles)(CommentString)

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Function

        ''' <summary>
        ''' Writes each embedded file into the scratch folder with a leading underscore and returns
        ''' the full paths; on error it returns the empty list assigned at the start, even if some
        ''' files were already written.
        ''' </summary>
        Public Function CreateInspectionFilesAndReturnFileNameList(_InspectionFiles As ClsInspectionFiles) As List(Of String)
            CreateInspectionFilesAndReturnFileNameList = New List(Of String)
            Const NameOfSub = NameOf(CreateInspectionFilesAndReturnFileNameList)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try

                Dim InspectionFilesFromComment = _InspectionFiles

                ' The scratch folder is deleted with all its contents and recreated, so only the
                ' files from this call remain.
                If DIInspectionFilesFromCommentDir.Exists Then
                    IO.Directory.Delete(DIInspectionFilesFromCommentDir.FullName, True)
                End If
                DIInspectionFilesFromCommentDir.Create()

                Dim outputFileList As New List(Of String)
                For Each iniSFile In InspectionFilesFromComment.InspectionFileList
                    Dim ffile = GetPathInsideFolder(DIInspectionFilesFromCommentDir.FullName, $"_{iniSFile.InspectionFileInfo.FileName}")
                    ' The shared lock wraps each file write only; the folder delete and create
                    ' above run outside it.
                    SyncLock VerifyDistancesLogfileLock
                        Using SW As New IO.StreamWriter(ffile, False)
                            For Each FeatureLine In iniSFile.Content
                                SW.WriteLine(FeatureLine)
                            Next
                        End Using
                    End SyncLock
                    outputFileList.Add(ffile)
                Next
                Return outputFileList

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Function

        ''' <summary>
        ''' Resolves fileName against baseFolder and returns the full path, throwing IOException
        ''' when the result is the folder itself, above it, or on another root.
        ''' </summary>
        Private Shared Function GetPathInsideFolder(baseFolder As String, fileName As String) As String
            Dim fullBase = IO.Path.GetFullPath(baseFolder)
            Dim fullPath = IO.Path.GetFullPath(IO.Path.Combine(fullBase, fileName))
            Dim relativePath = PathPolyfill.GetRelativePath(fullBase, fullPath)
            ' Example: base C:\Data with name ..\x.csv resolves to C:\x.csv and a relative path
            ' starting with ..\, so it throws; an empty name resolves to the base itself and gives
            ' ".", which also throws; a.csv returns C:\Data\a.csv.
            If relativePath = "." OrElse relativePath = ".." OrElse
                relativePath.StartsWith(".." & IO.Path.DirectorySeparatorChar) OrElse
                relativePath.StartsWith(".." & IO.Path.AltDirectorySeparatorChar) OrElse
                IO.Path.IsPathRooted(relativePath) Then
                Throw New IO.IOException($"The file name '{fileName}' leads outside of '{fullBase}'.")
            End If
            Return fullPath
        End Function

        ''' <summary>
        ''' Builds the IPE mapping list, one item per plan IPE with its UUID and name, or one item
        ''' per feature with only its ID when there is no plan; on error it returns the items
        ''' collected so far.
        ''' </summary>
        Public Function CreateIPEMappedItemList() As List(Of IPP_DMS.ClsIPEMappenItem)
            CreateIPEMappedItemList = New List(Of IPP_DMS.ClsIPEMappenItem)
            Const NameOfSub = NameOf(CreateIPEMappedItemList)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
                ' The plan takes precedence; the feature list is used only when InspectionPlan is
                ' Nothing.
                If InspectionPlan IsNot Nothing Then
                    Dim IPEs = InspectionPlan.IPE.ToList
                    For Each IPE In IPEs
                        Dim NewMapItem = New IPP_DMS.ClsIPEMappenItem(IPE.SystemID.uuid, IPE.name)
                        CreateIPEMappedItemList.Add(NewMapItem)
                    Next
                    Return CreateIPEMappedItemList

                ElseIf FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                    ' Feature items get Nothing as UUID, since without a plan there is no system
                    ' ID to map.
                    For Each Feature In FeaturesAndOperationsInExecutionOrder
                        Dim NewMapItem = New IPP_DMS.ClsIPEMappenItem(Nothing, Feature.ID)
                        CreateIPEMappedItemList.Add(NewMapItem)
                    Next
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Function

#Region "For the INotifyPropertyChanged Interface"
        ''' <summary>
        ''' For the INotifyPropertyChanged Interface
        ''' </summary>
        ''' <remarks></remarks>
        Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' For the INotifyPropertyChanged Interface
        ''' </summary>
        ''' <param name="propertyName"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            ' Raised by every property setter in this class, passing the property name so bindings
            ' refresh only that property.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
#End Region

#Region "Interface IAvalonPane implementation"
        ''' <summary>
        ''' Identifier the docking layout uses for this pane; it is not set in this class.
        ''' </summary>
        Public Property ContentId As String Implements IAvalonPane.ContentId

        <System.ComponentModel.BrowsableAttribute(False)>
        Protected _IconSource As ImageSource

        <System.ComponentModel.BrowsableAttribute(False)>
        Public Property IconSource As System.Windows.Media.ImageSource Implements IAvalonPane.IconSource
            Get
                Return _IconSource
            End Get
            Set(value As ImageSource)
                ' The icon setter, like the other pane setters, raises PropertyChanged with a
                ' literal name that must match the property name for the binding to refresh.
                _IconSource = value
                OnPropertyChanged("IconSource")
            End Set
        End Property

        <System.ComponentModel.BrowsableAttribute(False)>
        Protected _IsSelected As Boolean

        <System.ComponentModel.BrowsableAttribute(False)>
        Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged("IsSelected")
            End Set
        End Property

        <System.ComponentModel.BrowsableAttribute(False)>
        Protected _IsActive As Boolean

        <System.ComponentModel.BrowsableAttribute(False)>
        Public Property IsActive As Boolean Implements IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged("IsActive")
            End Set
        End Property

        <System.ComponentModel.BrowsableAttribute(False)>
        Protected _Title As String

        <System.ComponentModel.BrowsableAttribute(False)>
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
        ''' Panes start closable and hidden, by these initial values.
        ''' </summary>
        <System.ComponentModel.BrowsableAttribute(False)>
        Protected _CanClose As Boolean = True

        <System.ComponentModel.BrowsableAttribute(False)>
        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged("CanClose")
            End Set
        End Property

        <System.ComponentModel.BrowsableAttribute(False)>
        Protected _IsVisible As Boolean = False

        <System.ComponentModel.BrowsableAttribute(False)>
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

        ''' <summary>
        ''' Exports the embedded files into a folder named after the active part program next to
        ''' that program, or in My Documents, emptying the folder first, then opens it in Explorer;
        ''' returns True unless an error occurred.
        ''' </summary>
        Public Function WriteImbeddedInspectionFilesToFolder() As Boolean
            WriteImbeddedInspectionFilesToFolder = False
            Const NameOfSub = NameOf(WriteImbeddedInspectionFilesToFolder)
            Dim ReportError = $"{ConstClassName} - {NameOfSub}"
            Try
                Dim fileDirectory As String = String.Empty
                ' Used as the folder name suffix only when no part program is open; an open
                ' program always replaces it with the program's Name.
                Dim InspectionFilesDirectoryName = "From Comment"
                If CSVFeaturesPresenter.VM_PCD IsNot Nothing AndAlso CSVFeaturesPresenter.VM_PCD.ActivePartProgramm IsNot Nothing Then
                    Dim FilePath = CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.FullName
                    ' Example: a program whose Name is Part1 gives a folder named "InspectionFiles
                    ' (Part1)".
                    InspectionFilesDirectoryName = CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Name

                    If Not String.IsNullOrEmpty(FilePath) Then
                        Dim fi As New IO.FileInfo(FilePath)
                        If fi.Exists AndAlso (fi.Directory IsNot Nothing) Then
                            fileDirectory = fi.Directory.FullName
                        End If
                    End If
                End If

                ' My Documents is used when no program is open, the program has no path, or its
                ' file does not exist on disk.
                If String.IsNullOrEmpty(fileDirectory) Then
                    fileDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                End If

                Dim ExportDirectory = IO.Path.Combine(fileDirectory, $"InspectionFiles ({InspectionFilesDirectoryName})")

                Dim diInspectionFiles = New IO.DirectoryInfo(ExportDirectory)
                ' An existing export folder is emptied of files and subfolders, so leftovers from
                ' an earlier export do not mix with this one.
                If diInspectionFiles.Exists Then
                    'Clean Up the Directory before adding files to export
                    Dim fileToDelete = diInspectionFiles.GetFiles
                    For Each ff In fileToDelete
                        ff.Delete()
                    Next

                    Dim directorysToDelete = diInspectionFiles.GetDirectories
                    For Each fDir In directorysToDelete
                        fDir.Delete(Recursive:=True)
                    Next

                Else
                    diInspectionFiles.Create()
                End If

                ' With no files loaded the folder is still created or emptied, opened, and True is
                ' returned.
                If InspectionFiles IsNot Nothing Then
                    For Each NcInspectionFile In InspectionFiles.InspectionFileList
                        Dim FileName = NcInspectionFile.InspectionFileInfo.FileName
                        Dim FileContent = NcInspectionFile.Content

                        'Write File
                        Dim FileNameWithPath = GetPathInsideFolder(diInspectionFiles.FullName, FileName)
                        ' Each file is written line by line with StreamWriter's default encoding,
                        ' replacing any file of the same name.
                        Using fileWriter As New IO.StreamWriter(FileNameWithPath)
                            For Each FeatureLine In FileContent
                                fileWriter.WriteLine(FeatureLine)
                            Next
                            fileWriter.Flush()
                            fileWriter.Close()
                        End Using
                    Next
                End If
                ' The path is wrapped in quotes so a folder name with spaces reaches Explorer as
                ' one argument.
                If diInspectionFiles.Exists Then
                    Process.Start("explorer.exe", """" & diInspectionFiles.FullName & """")
                End If

                ' True is returned only when no exception occurred; otherwise the message box is
                ' shown and the function returns its initial False.
                Return True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ReportError, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

    End Class

End Namespace
