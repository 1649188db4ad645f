' Runs one export of marked features and operations from the part program's feature list into a
' CSV file, started by WriteSelectedToCSVFileAsync. On the calling thread that method checks PCD,
' licence and references, reads the header assignments with Read_CSVHeaderFromPP, lets the user
' confirm the header and choose the target file. Inside Task.Run it then updates or creates the
' header group in the part program, writes the file header, the section-plane SET blocks and one
' SET block per SetID group, and hands each item to a type-specific writer. Progress reaches the
' status bar through Progress(Of T) and ReportProgress. FinalizeExportOperation runs from Finally
' to close the stream and restore the status bar and cursor.
Option Compare Text
Option Explicit On
Option Infer On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.PCDInfo.PCDInfo
Imports Common.PCDmis.ProbeData
Imports Common.PCDWrapper
Imports Common.Presentation.Utilities
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel.Services.DialogService
Imports PCDLRN
Imports CSVToPCDConverter_NS.Messages
Imports System.Diagnostics

''' <summary>
''' Exports the marked features and operations to one CSV file and keeps the file header as
''' assignments between the labels TELRILIN_CSVFILEHEADER_S and TELRILIN_CSVFILEHEADER_E in the part
''' program. Part program, command list, output stream and header flag live in instance fields,
''' so one instance runs one export at a time.
''' </summary>
Public Class ClsWriteSelectedToCSVFile
#Region "Fields"

#Region "Services"

    ''' <summary>
    ''' The three services are Shared, so a replacement made through the setters below applies to
    ''' every instance and every later export; the defaults use resx strings, message boxes and WPF
    ''' dispatching.
    ''' </summary>
    Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()
    Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()
    Private Shared s_uiDispatcherService As IUIDispatcherService = New WpfUIDispatcherService()

    ''' <summary>
    ''' Lets a host or test swap the source of localized dialog titles, filters and exception texts;
    ''' Nothing is rejected with ArgumentNullException, so this setter never leaves
    ''' s_localizationService unset.
    ''' </summary>
    Public Shared Sub SetLocalizationService(localizationService As ILocalizationService)
        ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
        s_localizationService = localizationService
    End Sub

    ''' <summary>
    ''' Replaces the dialog service used for the "Not yet supported" notice inside the background
    ''' task and for the error dialog in WriteSelectedToCSVFileAsync; Nothing is rejected.
    ''' </summary>
    Public Shared Sub SetDialogService(dialogService As IUserDialogService)
        ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
        s_dialogService = dialogService
    End Sub

    ''' <summary>
    ''' Replaces the dispatcher service through which the background task shows its notice and the
    ''' Finally block runs FinalizeExportOperation; Nothing is rejected.
    ''' </summary>
    Public Shared Sub SetUIDispatcherService(uiDispatcherService As IUIDispatcherService)
        ArgumentNullException.ThrowIfNull(uiDispatcherService, NameOf(uiDispatcherService))
        s_uiDispatcherService = uiDispatcherService
    End Sub

#End Region

#Region "Presenter and costudy"

    ''' <summary>
    ''' The presenter references are filled again at the start of each WriteSelectedToCSVFileAsync
    ''' call from the ViewModel_CSVFeatures passed in.
    ''' </summary>
    Private WorkspacePresenter As ViewModel_Workspace
    Private MainWindowPresenter As ViewModel_MainWindow
    Private StatusBarPresenter As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    Private i_VM_VWMPs As ViewModel_ESF
    ''' <summary>
    ''' i_PCD, i_Pp and i_Cmds are passed to InitializePCD at the start of an export; i_Pp later
    ''' supplies the part program path for the default file name, and i_Cmds is the command list
    ''' that the header methods search, walk and insert into.
    ''' </summary>
    Private i_PCD As PCDLRN.Application ' Create Part Program and Command
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As Commands
    Private ReadOnly i_Cmd As Command
    ''' <summary>
    ''' One dialog instance belongs to each object, so its Filter, Title, FileName and
    ''' InitialDirectory are set again before every ShowDialog call.
    ''' </summary>
    Private ReadOnly Dialog_SaveFileDialog As New Microsoft.Win32.SaveFileDialog
    Private ReadOnly i_DI As DirectoryInfo ' Output Folder
    ''' <summary>
    ''' Writer for the chosen CSV file: created by IsCSVFileSelectedAndFileStreamOpened, written
    ''' from the background task, then closed after the task and again checked in
    ''' FinalizeExportOperation.
    ''' </summary>
    Private i_SW As StreamWriter
    ''' <summary>
    ''' Holds the part program file first, for the default name and directory, then the file the
    ''' user picked; after the export it feeds CSVFileFullname, CSVFilename and the
    ''' ViewModel_FileInfo.
    ''' </summary>
    Private i_FI As FileInfo
    ''' <summary>
    ''' One status object is reused for every progress report; PGBMaximum is set once per export,
    ''' Value and Message once per item.
    ''' </summary>
    Private ReadOnly StatusBarInfo As New ClsStatusBarInfo
    ''' <summary>
    ''' The two label commands are either located by Read_CSVHeaderFromPP or created by
    ''' Write_CSVHeaderToPP; Write_CSVHeaderToPP reads the start label's ID from this field, so one
    ''' of the two must have set it before its update loop runs.
    ''' </summary>
    Private i_cmd_StartLabel_FileCSVHeader As Command ' Start CSV Header in PP
    Private i_cmd_EndLabel_CSVFileHeader As Command 'End CSV Header in PP
    Private i_sLanguage As String
    Private SentMessagboxMessage As SentMessagboxMessage
    Private Const ConstClassName As String = "ClsWriteSelectedToCSVFile" ' Für Trace-Ausgabe der Klasse und der Subroutine
    Private CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private ReadOnly CSVFeatures As ClsCSVFeatures
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands
    ''' <summary>
    ''' Reset to False at the start of Write_CSVHeaderToPP and set True only when that method had to
    ''' create the header group; after the background task it decides whether the "header was
    ''' written" message is sent.
    ''' </summary>
    Private HasGroupCSVFileHeaderBeenWritten As Boolean
    ''' <summary>
    ''' Result of Read_CSVHeaderFromPP: NICHT_VORHANDEN when neither label exists, GELESEN when both
    ''' exist and the values were read, STRUKTURFEHLER when only one label exists or the end label
    ''' lies more than 20 commands after the start label.
    ''' </summary>
    Private Enum ENUM_READHEADER
        NICHT_VORHANDEN
        GELESEN
        STRUKTURFEHLER
    End Enum
#End Region
#End Region

#Region "Construction and Initialization"

    Public Sub New()
    End Sub
    ''' <summary>
    ''' WritePCDCommands and CSVFeatures are ReadOnly and are set only here, so an instance used for
    ''' WriteSelectedToCSVFileAsync must be built with this constructor; an exception while wiring
    ''' up is shown as a warning and leaves the later fields Nothing.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim sFuncName As String = $"{ConstClassName} - {"Sub New()"}"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            CSVFeatures = CSVFeaturesPresenter.CSVFeatures
            WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sFuncName, MessageBoxButton.OK,
                                  MessageBoxImage.Warning)
        End Try
    End Sub

#End Region

#Region "Operations for preventing same layer for symmetrical irregular 2 Kreis"
    ''' <summary>
    ''' Chooses the layer string for a computed feature built from two input features: "33" when
    ''' both inputs are found in the CSV export collection and both are symmetrical, otherwise "32".
    ''' A list with fewer than two entries throws on the index, the exception is shown as a warning
    ''' and the default "32" is returned.
    ''' </summary>
    Private Function GetLayerOfComputedFeatureFromSymmetryOfInputFeatures(FeatureList As List(Of String)) As String
        Dim sLayer As String = "32"
        Dim sFuncName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName,
                                                "GetLayerOfComputedFeatureFromSymmetryOfInputFeatures")
        Try
            Dim sFeat1 As String = FeatureList(0)
            Dim sFeat2 As String = FeatureList(1) ' After Symmetry the User-ID of the features changes
            ' Lookup is by exact ID in VM_CSVFeatureCollectionForCSVExport; an ID missing from
            ' that collection yields Nothing, which keeps the default layer.
            Dim CSVFeat1 =
            CSVFeaturesPresenter.VM_ESFs.VM_CSVFeatureCollectionForCSVExport.Cast(Of ViewModel_CSVFeature)().
                FirstOrDefault(Function(x) x.ID.Equals(sFeat1))
            Dim CSVFeat2 =
            CSVFeaturesPresenter.VM_ESFs.VM_CSVFeatureCollectionForCSVExport.Cast(Of ViewModel_CSVFeature)().
                FirstOrDefault(Function(x) x.ID.Equals(sFeat2))
            If CSVFeat1 IsNot Nothing AndAlso CSVFeat2 IsNot Nothing Then
                If CSVFeat1.IsSymmetrical AndAlso CSVFeat2.IsSymmetrical Then
                    sLayer = "33"
                End If
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return sLayer
    End Function
#End Region

#Region "CSV Header Operations Between FILEHEADER_START_TELRILIN_CSV And FILEHEADER_END_TELRILIN_CSV"
    ''' <summary>
    ''' Asks the user for the target CSV file and opens it for writing. Returns False when the
    ''' dialog is cancelled or any step throws (the exception is shown as a warning); in both cases
    ''' i_SW is not replaced.
    ''' </summary>
    Private Function IsCSVFileSelectedAndFileStreamOpened() As Boolean
        Dim bDateidialogwurdeUsErfolgreichBedient As Boolean = False
        Dim sFuncName As String = $"{ConstClassName} - {"IsCSVFileSelectedAndFileStreamOpened"}" & "()"
        Try
            ' i_FI is first built from the part program path only to derive the starting folder
            ' and default name; it is overwritten with the user's choice below.
            i_FI = New FileInfo(i_Pp.FullName)
            Dim i_di As New DirectoryInfo(i_Pp.FullName)
            ' The default name is the part program name without its extension plus the suffix,
            ' e.g. "Bracket.PRG" becomes "Bracket_ExportESFToCSV.csv".
            Dim spDefaultFileNamenName As String = String.Format("{0}_ExportESFToCSV.csv", i_FI.Name.Substring(0, i_FI.Name.Length - i_FI.Extension.Length))
            Dim psCSVFilter As String = s_localizationService.GetString("SaveAsDialogWriteCSVFile_CSVFilter")
            Dim bCheckFileExists As Boolean = Dialog_SaveFileDialog.CheckFileExists

            With Dialog_SaveFileDialog
                .InitialDirectory = i_FI.DirectoryName
                .Title = s_localizationService.GetString("SaveAsDialogWriteCSVFile_Title")
                .FileName = spDefaultFileNamenName
                .CheckPathExists = True
                ' OverwritePrompt makes the user confirm replacing an existing file, because the
                ' stream below opens with FileMode.Create and truncates it.
                .OverwritePrompt = True
                .DefaultExt = ".csv"
                .Filter = String.Format("{0}|*.csv", psCSVFilter)
                .AddExtension = True
                ' ShowDialog returns a nullable Boolean; only True continues, while False or
                ' Nothing returns without opening any stream.
                If .ShowDialog Then
                    i_FI = New FileInfo(.FileName)
                Else
                    Return False
                End If
            End With

            ' FileMode.Create creates the file or empties an existing one; the FileStream is owned
            ' by i_SW, so closing i_SW also closes the file.
            Dim FS As New FileStream(i_FI.FullName, FileMode.Create, FileAccess.Write)
            ' AutoFlush pushes each WriteLine to the file at once, so rows written before a
            ' cancellation or error are already stored when the writer is closed.
            i_SW = New StreamWriter(FS) With {
                .AutoFlush = True
            }
            bDateidialogwurdeUsErfolgreichBedient = True
            Return True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return bDateidialogwurdeUsErfolgreichBedient
    End Function


#End Region

#Region "Export every created Sub-Directory to a single XYZ File"
    Private Sub Write_CollectionViewGroupToXYZFile(ByVal sFolderID As String, curObservableCollection As ReadOnlyObservableCollection(Of Object))
        Dim sFuncName As String = $"{ConstClassName} - {"Write_CollectionViewGroupToXYZFile"}" & "()"
        Try
            Dim di As New DirectoryInfo(String.Concat(i_DI.FullName, "\", sFolderID))
            If di.Exists Then
                di.Delete(True)
            End If
            di.Create()
            For Each tmpCollectionViewGroup As CollectionViewGroup In curObservableCollection
                Dim sFilenameTemp As String = CStr(tmpCollectionViewGroup.Name)
                'Prevent Chars like .CSV
                If sFilenameTemp.Length > 4 Then
                    Dim sExtension As String = sFilenameTemp.Substring(sFilenameTemp.Length - 4, 4).ToLower
                    If String.Equals(".csv", sExtension) Then
                        sFilenameTemp = sFilenameTemp.Substring(0, sFilenameTemp.Length - 4)
                    End If
                End If
                Select Case sFilenameTemp
                    Case "VA", "VB", "VC", "SchreibeZZ"
                        Continue For
                End Select
                Dim sFilename As String = String.Concat(di.FullName, "\", sFilenameTemp, ".xyz")
                Dim SW As New StreamWriter(sFilename)
                SW.WriteLine("XYZIJK METRIC")
                For Each wND As ViewModel_FeatureAndOperation In tmpCollectionViewGroup.Items
                    Select Case wND.VWMP

                        Case "VA", "VB", "VC", "SchreibeZZ"
                            Continue For
                    End Select
                    Dim sxPos As String = String.Empty
                    Dim syPos As String = String.Empty
                    Dim szPos As String = String.Empty
                    Dim dVector As Double
                    Dim jVector As Double
                    Dim kVector As Double
                    Dim oCSVFeature As ClsCSVFeature = Nothing

                    Dim sDimName As String = String.Concat(wND.ID, "_PO ")
                    Dim CSVFeat As ViewModel_CSVFeature = TryCast(wND.VM, ViewModel_CSVFeature)
                    If CSVFeat IsNot Nothing Then
                        oCSVFeature = CSVFeat.CSVFeature
                    End If
                    Dim CSVOPR As ViewModel_CSV_OPR = TryCast(wND.VM, ViewModel_CSV_OPR)
                    If CSVOPR IsNot Nothing Then
                        oCSVFeature = CSVOPR.OPR.CSVFeature
                    End If
                    dVector = CDbl(oCSVFeature.IUnflipped)
                    ' Set for Normal Vector Unflipped
                    jVector = CDbl(oCSVFeature.JUnflipped) ' Set for Normal Vector Unflipped
                    kVector = CDbl(oCSVFeature.KUnflipped)
                    sxPos = oCSVFeature.X
                    syPos = oCSVFeature.Y
                    szPos = oCSVFeature.Z
                    If wND.IsMarkedForFlipVector = True Then
                        dVector *= -1
                        jVector *= -1
                        kVector *= -1
                    End If

                    Dim sDimLocation As String = sDimName & sxPos & " " & syPos & " " & szPos & " " & dVector.ToString("F7") &
                                                 " " & jVector.ToString("F7") & " " & kVector.ToString("F7")
                    SW.WriteLine(sDimLocation)

                Next
                SW.Flush()
                SW.Close()
                SW = Nothing
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub
#End Region
    ''' <summary>
    ''' Finds the header labels in the part program and fills VM_CSVFileHeader from the assignments
    ''' between them. The result is set before each Throw, so the Catch, which only shows the
    ''' message, still returns STRUKTURFEHLER and the caller stops the export.
    ''' </summary>
    Private Function Read_CSVHeaderFromPP(ByRef VM_CSVFileHeader As ViewModel_CSVFileHeader) As ENUM_READHEADER
        Dim eHeaderEnum As ENUM_READHEADER = ENUM_READHEADER.NICHT_VORHANDEN
        Dim sFuncName As String = $"{ConstClassName} - {"Read_CSVHeaderFromPP"}" & "()"
        Try
            ' Commands are looked up by ID; an absent label gives Nothing, which the branches
            ' below use to tell a missing header from a broken one.
            i_cmd_StartLabel_FileCSVHeader = i_Cmds.Item("TELRILIN_CSVFILEHEADER_S")
            i_cmd_EndLabel_CSVFileHeader = i_Cmds.Item("TELRILIN_CSVFILEHEADER_E")
            If i_cmd_StartLabel_FileCSVHeader Is Nothing AndAlso i_cmd_EndLabel_CSVFileHeader Is Nothing Then
                eHeaderEnum = ENUM_READHEADER.NICHT_VORHANDEN
                Return eHeaderEnum
            ElseIf i_cmd_StartLabel_FileCSVHeader Is Nothing Then
                eHeaderEnum = ENUM_READHEADER.STRUKTURFEHLER
                Throw New Exception(s_localizationService.GetString("Exception_TELRILIN_CSVFILEHEADER_S_LabelIsMissing"))
            ElseIf i_cmd_EndLabel_CSVFileHeader Is Nothing Then
                eHeaderEnum = ENUM_READHEADER.STRUKTURFEHLER
                Throw New Exception(s_localizationService.GetString("Exception_TELRILIN_CSVFILEHEADER_E_LabelIsMissing"))
            Else
                ' The insertion point is placed behind the start label so that CurrentCommand
                ' gives the starting point for the walk towards the end label.
                i_Cmds.InsertionPointAfter(i_cmd_StartLabel_FileCSVHeader)
                Dim CurCmd_i As Command = i_Cmds.CurrentCommand
                Dim CSVHeaderCommands As New List(Of Command)
                Dim iTest As Integer
                ' The end label must be reached within 20 steps; this bounds the walk, which
                ' otherwise ends only on a command with the end label's ID.
                Dim iMaxCommands As Integer = 20
                For iTest = 1 To iMaxCommands ' Note that PCDmis is not able to provide a
                    ' Next() steps CurCmd_i forward; the insertion point follows it, and each
                    ' visited command, the end label included, is collected.
                    CurCmd_i.Next()
                    i_Cmds.InsertionPointAfter(CurCmd_i)
                    CSVHeaderCommands.Add(CurCmd_i)
                    If String.Equals(CurCmd_i.ID, i_cmd_EndLabel_CSVFileHeader.ID) Then
                        Exit For
                    End If
                Next
                ' When the end label is found, Exit For leaves iTest at the step that hit it (20
                ' at most); when it is never found, the For loop finishes with iTest = 21, which
                ' this test catches. E.g. an end label five commands after the start leaves iTest
                ' = 5 and the header is read.
                If iTest >= iMaxCommands + 1 Then
                    eHeaderEnum = ENUM_READHEADER.STRUKTURFEHLER
                    Throw New Exception(s_localizationService.GetString("Exception_TELRILIN_CSVFILEHEADER_TooManyCommands"))
                End If
                ' Each property is read by its own walk in Read_CSVHeaderPropertyFromPP; a missing
                ' assignment gives an empty string rather than an error.
                VM_CSVFileHeader.MAP = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                    i_cmd_EndLabel_CSVFileHeader,
                                                                    "TELRILIN_CSVFILEHEADER_MAP")
                ' Check MAP, MODEL, USER, NAME, DATUM, SNR and DZNR
                VM_CSVFileHeader.MODEL = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                      i_cmd_EndLabel_CSVFileHeader,
                                                                      "TELRILIN_CSVFILEHEADER_MODEL")
                VM_CSVFileHeader.USER = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                     i_cmd_EndLabel_CSVFileHeader,
                                                                     "TELRILIN_CSVFILEHEADER_USER")
                VM_CSVFileHeader.NAME = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                     i_cmd_EndLabel_CSVFileHeader,
                                                                     "TELRILIN_CSVFILEHEADER_NAME")
                ' DATUM is not read from the part program; it is set to the current date and time,
                ' so Write_CSVHeaderToPP later stores the time of this export.
                VM_CSVFileHeader.DATUM = Now.Date.ToShortDateString & " " & Now.ToLongTimeString
                VM_CSVFileHeader.SNR = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                    i_cmd_EndLabel_CSVFileHeader,
                                                                    "TELRILIN_CSVFILEHEADER_SNR")
                VM_CSVFileHeader.DZNR = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                     i_cmd_EndLabel_CSVFileHeader,
                                                                     "TELRILIN_CSVFILEHEADER_DZNR")
                VM_CSVFileHeader.Project = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                        i_cmd_EndLabel_CSVFileHeader,
                                                                        "TELRILIN_CSVFILEHEADER_PROJECT")
                VM_CSVFileHeader.VariantID = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                          i_cmd_EndLabel_CSVFileHeader,
                                                                          "TELRILIN_CSVFILEHEADER_VARIANT")
                VM_CSVFileHeader.Maturity = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                         i_cmd_EndLabel_CSVFileHeader,
                                                                         "TELRILIN_CSVFILEHEADER_MATURITY")
                VM_CSVFileHeader.Inspectionplan = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                               i_cmd_EndLabel_CSVFileHeader,
                                                                               "TELRILIN_CSVFILEHEADER_INSPECTIONPLAN")
                VM_CSVFileHeader.Category = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                         i_cmd_EndLabel_CSVFileHeader,
                                                                         "TELRILIN_CSVFILEHEADER_CATEGORY")
                VM_CSVFileHeader.Version = Read_CSVHeaderPropertyFromPP(i_cmd_StartLabel_FileCSVHeader,
                                                                        i_cmd_EndLabel_CSVFileHeader,
                                                                        "TELRILIN_CSVFILEHEADER_VERSION")
                ' Reached only when both labels exist and the end label lies within range.
                eHeaderEnum = ENUM_READHEADER.GELESEN
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return eHeaderEnum
    End Function

    ''' <summary>
    ''' Makes sure the header group with its start and end labels and one assignment per header
    ''' property exists in the part program, then overwrites the right side of each known assignment
    ''' with the current VM_CSVFileHeader value in quotes. Returns True unless an exception occurs,
    ''' which is shown as a warning; the caller in the background task does not check the result.
    ''' </summary>
    Private Function Write_CSVHeaderToPP() As Boolean
        Dim bCSVHeaderWrittenSuccessfully As Boolean = False
        Dim sFuncName As String = $"{ConstClassName} - {"Write_CSVHeaderToPP"}" & "()"
        Try
            Trace.WriteLine("Module_WriteSelectedToCSVFile:  Write_CSVHeaderToPP()")
            HasGroupCSVFileHeaderBeenWritten = False
            Dim VM_CSVFileHeader As ViewModel_CSVFileHeader = i_VM_VWMPs.VM_CSVFileHeader
            ' The group is found by its ID; if it already exists, this method relies on the labels
            ' located earlier by Read_CSVHeaderFromPP.
            Dim cmd As Command = i_Cmds.Item("TELRILIN_CSVFILEHEADER_GROUP")
            If cmd Is Nothing Then ' Create CSV Header if you haven't one
                ' A new header group is placed after the last command of the part program.
                cmd = i_Cmds.LastCommand
                i_Cmds.InsertionPointAfter(cmd)
                ' The command type numbers are cast to OBTYPE as they stand; the group command
                ' gets a fixed ID so the next export finds it and skips this creation branch.
                cmd = i_Cmds.Add(CType(752, OBTYPE), True)
                cmd.SetMasterArm()
                cmd.ID = "TELRILIN_CSVFILEHEADER_GROUP"
                ' A second command is added directly after the group command, then the insertion
                ' point moves back behind the group command, so the labels land between these two.
                i_Cmds.Add(CType(753, OBTYPE), True).SetMasterArm()
                i_Cmds.InsertionPointAfter(cmd)
                ' The start label is added first and the end label after it, so every later insert
                ' behind the start label falls between the two labels.
                i_cmd_StartLabel_FileCSVHeader = i_Cmds.Add(CType(72, OBTYPE), True)
                i_cmd_StartLabel_FileCSVHeader.SetMasterArm()
                i_cmd_StartLabel_FileCSVHeader.ID = "TELRILIN_CSVFILEHEADER_S"
                i_Cmds.InsertionPointAfter(i_cmd_StartLabel_FileCSVHeader)
                i_cmd_EndLabel_CSVFileHeader = i_Cmds.Add(CType(72, OBTYPE), True)
                i_cmd_EndLabel_CSVFileHeader.SetMasterArm()
                i_cmd_EndLabel_CSVFileHeader.ID = "TELRILIN_CSVFILEHEADER_E"
                i_Cmds.InsertionPointAfter(i_cmd_EndLabel_CSVFileHeader)
                cmd.ReDraw()
                ' cmdTemp is passed ByRef, so each Write_CSVHeaderPropertyToPP call moves it to
                ' the command just added; the thirteen assignments therefore follow the start
                ' label in the order listed here, all before the end label.
                Dim cmdTemp As Command = i_Cmds.Item(i_cmd_StartLabel_FileCSVHeader.ID)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_MAP", VM_CSVFileHeader.MAP)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_MODEL", VM_CSVFileHeader.MODEL)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_USER", VM_CSVFileHeader.USER)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_NAME", VM_CSVFileHeader.NAME)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_DATUM", VM_CSVFileHeader.DATUM)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_SNR", VM_CSVFileHeader.SNR)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_DZNR", VM_CSVFileHeader.DZNR)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_PROJECT", VM_CSVFileHeader.Project)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_VARIANT", VM_CSVFileHeader.VariantID)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_MATURITY", VM_CSVFileHeader.Maturity)
                Write_CSVHeaderPropertyToPP(cmdTemp,
                                            "TELRILIN_CSVFILEHEADER_INSPECTIONPLAN",
                                            VM_CSVFileHeader.Inspectionplan)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_CATEGORY", VM_CSVFileHeader.Category)
                Write_CSVHeaderPropertyToPP(cmdTemp, "TELRILIN_CSVFILEHEADER_VERSION", VM_CSVFileHeader.Version)
                ' The flag is set only on this creation path, so the message about a newly written
                ' header appears only for a part program that had no header group.
                HasGroupCSVFileHeaderBeenWritten = True
            End If
            ' Update gelesene Commands into CSV Header
            cmd = i_Cmds.Item(i_cmd_StartLabel_FileCSVHeader.ID)
            ' Runs for new and existing headers alike; a just-created header is rewritten with the
            ' same values, an existing one receives the values confirmed in the header dialog.
            If cmd IsNot Nothing Then
                cmd.Next()
                ' The walk stops at the end label or at the first command that is not a
                ' flow-control command, so any other command placed inside the header block ends
                ' the update there and later assignments keep their old values.
                While Not String.Equals(cmd.ID, "TELRILIN_CSVFILEHEADER_E")
                    If cmd.IsFlowControl = False Then Exit While
                    Dim flowcontrolcmd As FlowControlCmd = cmd.FlowControlCommand
                    Dim Property_ As String = flowcontrolcmd.GetLeftSideOfExpression
                    ' Matching is on the left side of each assignment; left sides not listed here
                    ' are left unchanged. Values are wrapped in double quotes, e.g. a MAP of AB12
                    ' is stored as "AB12", which Read_CSVHeaderPropertyFromPP strips again.
                    Select Case Property_
                        Case "TELRILIN_CSVFILEHEADER_MAP"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote, VM_CSVFileHeader.MAP,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_MODEL"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote,
                                                                                  VM_CSVFileHeader.MODEL,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_USER"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote,
                                                                                  VM_CSVFileHeader.USER,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_NAME"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote,
                                                                                  VM_CSVFileHeader.NAME,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_DATUM"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote,
                                                                                  VM_CSVFileHeader.DATUM,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_SNR"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote, VM_CSVFileHeader.SNR,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_DZNR"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote, VM_CSVFileHeader.DZNR,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_PROJECT"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote,
                                                                                  VM_CSVFileHeader.Project,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_VARIANT"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote,
                                                                                  VM_CSVFileHeader.VariantID,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_MATURITY"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote,
                                                                                  VM_CSVFileHeader.Maturity,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_INSPECTIONPLAN"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote,
                                                                                  VM_CSVFileHeader.Inspectionplan,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_CATEGORY"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote,
                                                                                  VM_CSVFileHeader.Category,
                                                                                  ControlChars.Quote))

                        Case "TELRILIN_CSVFILEHEADER_VERSION"
                            flowcontrolcmd.SetRightSideOfAssignment(String.Concat(ControlChars.Quote,
                                                                                  VM_CSVFileHeader.Version,
                                                                                  ControlChars.Quote))

                    End Select
                    ' Advances the same Command object so the While test checks the next command's
                    ' ID.
                    cmd.Next()
                End While
            End If
            Trace.WriteLine(
                String.Format("{0} {1} = {2}", sFuncName,
                              "HasGroupCSVFileHeaderBeenWritten", HasGroupCSVFileHeaderBeenWritten))

            bCSVHeaderWrittenSuccessfully = True
        Catch ex As Exception

            CustomMessageBox.Show(ex.Message, sFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return bCSVHeaderWrittenSuccessfully
    End Function
    ''' <summary>
    ''' Returns the right side, without quotes, of the first assignment whose left side equals
    ''' sHeaderProperty, looking at no more than 20 commands after the start label and stopping at
    ''' the end label. A property that is not found gives an empty string.
    ''' </summary>
    Private Function Read_CSVHeaderPropertyFromPP(cmdStartFileCSVHeader As Command, cmdEndCSVFileHeader As Command,
                                                  sHeaderProperty As String) As String
        Dim sReadHeaderProperty As String = String.Empty
        Dim sFuncName As String = $"{ConstClassName} - {"Read_CSVHeaderPropertyFromPP"}" & "()"
        Try
            i_Cmds.InsertionPointAfter(cmdStartFileCSVHeader)
            Dim CurCmd_i As Command = i_Cmds.CurrentCommand
            ' Each call starts again at the start label, so reading the header walks the block
            ' once per property; it also moves the insertion point as a side effect.
            For iReE As Integer = 1 To 20
                CurCmd_i.Next()
                i_Cmds.InsertionPointAfter(CurCmd_i)
                If String.Equals(CurCmd_i.ID, cmdEndCSVFileHeader.ID) Then
                    Exit For
                End If
                Select Case CurCmd_i.Type
                    ' Only commands of this type are examined as assignments; other commands
                    ' between the labels are passed over.
                    Case CType(195, OBTYPE)
                        Dim fcmd As FlowControlCmd = CurCmd_i.FlowControlCommand
                        Dim sLeftSide As String = fcmd.GetLeftSideOfExpression
                        Dim sRightSide As String = fcmd.GetRightSideOfExpression
                        If String.Equals(sLeftSide, sHeaderProperty) Then
                            ' Every double quote is removed, not only the outer ones, e.g. a
                            ' stored right side "A1" reads back as A1.
                            sReadHeaderProperty = sRightSide.Replace(ControlChars.Quote, String.Empty)
                            Return sReadHeaderProperty
                        End If
                End Select
            Next
            Return sReadHeaderProperty
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return sReadHeaderProperty
    End Function

    ''' <summary>
    ''' Inserts a new assignment command right after Cmd, sets the property name and the quoted
    ''' value, and hands the new command back through the ByRef Cmd so the next call chains after
    ''' it. On an exception a warning is shown and False returned; if the failure happens before Add
    ''' returns, Cmd keeps its old value.
    ''' </summary>
    Private Function Write_CSVHeaderPropertyToPP(ByRef Cmd As Command, sHeaderPropertyID As String,
                                                 sHeaderProperty As String) As Boolean
        Dim bCSVHeaderWriteSuccessfull As Boolean = False
        Dim sFuncName As String = $"{ConstClassName} - {"Write_CSVHeaderPropertyToPP"}" & "()"
        Try
            i_Cmds.InsertionPointAfter(Cmd)
            Cmd = i_Cmds.Add(CType(195, OBTYPE), True)
            Cmd.SetMasterArm()
            Cmd.PutText(sHeaderPropertyID, CType(133, ENUM_FIELD_TYPES), 0)
            ' The value is stored with surrounding quotes, e.g. SNR 4711 becomes "4711".
            Cmd.PutText(String.Concat(ControlChars.Quote, sHeaderProperty, ControlChars.Quote),
                        CType(134, ENUM_FIELD_TYPES), 0)
            bCSVHeaderWriteSuccessfull = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return bCSVHeaderWriteSuccessfull
    End Function

    ''' <summary>
    ''' Writes the readable header block at the top of the CSV file from
    ''' i_VM_VWMPs.VM_CSVFileHeader, then an empty line, the VER line and another empty line.
    ''' Returns False after a warning if a write fails, which makes the background task abort.
    ''' </summary>
    Private Function Write_CSVHeaderToFile(SW As StreamWriter) As Boolean
        Dim bCSVHeaderWriteSuccessfull As Boolean = False
        Dim sFuncName As String = $"{ConstClassName} - {"Write_CSVHeaderToFile"}" & "()"
        Try
            Dim VM_CSVFileHeader As ViewModel_CSVFileHeader = i_VM_VWMPs.VM_CSVFileHeader
            SW.WriteLine("MAP       : " & VM_CSVFileHeader.MAP)
            SW.WriteLine("MODEL     : " & VM_CSVFileHeader.MODEL)
            ' USER is padded with spaces to 11 characters so NAME starts in the same column for
            ' short user names, e.g. "abc" gets eight trailing spaces; longer names are not cut.
            SW.WriteLine("USER      : " & VM_CSVFileHeader.USER.PadRight(11, " "c) & " NAME: " & VM_CSVFileHeader.NAME &
                         " DATUM:  " & VM_CSVFileHeader.DATUM)
            SW.WriteLine("SNR: " & VM_CSVFileHeader.SNR & " DZNR: " & VM_CSVFileHeader.DZNR)
            SW.WriteLine("Project: " & VM_CSVFileHeader.Project)
            SW.WriteLine("Variant:" & VM_CSVFileHeader.VariantID)
            SW.WriteLine("Maturity:" & VM_CSVFileHeader.Maturity)
            SW.WriteLine("Inspectionplan:" & VM_CSVFileHeader.Inspectionplan)
            SW.WriteLine("Category:" & VM_CSVFileHeader.Category)
            SW.WriteLine("Version:" & VM_CSVFileHeader.Version)
            SW.WriteLine("")
            SW.WriteLine("VER,4,1.4," & Reflection.Assembly.GetExecutingAssembly().GetName().Name & "," &
                         Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major & "." &
                         Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor & "." &
                         Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build)
            SW.WriteLine("")
            bCSVHeaderWriteSuccessfull = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return bCSVHeaderWriteSuccessfull
    End Function

#Region "Write the Selected Features in the features list to CSV File Async"
    ''' <summary>
    ''' Updates the status bar on the UI thread through the Dispatcher; a Nothing report is ignored.
    ''' </summary>
    Private Sub ReportProgress(ByVal info As ClsStatusBarInfo)
        System.Windows.Application.Current.Dispatcher.InvokeAsync(Sub()
                                                                      If info IsNot Nothing Then
                                                                          With StatusBarPresenter.ProgressBar
                                                                              .Value = CStr(info.Value)
                                                                              .Visibility = Visibility.Visible
                                                                          End With

                                                                          ' Update status text
                                                                          Dim percent As Integer = 0
                                                                          ' Percent is Value divided by PGBMaximum times 100,
                                                                          ' rounded by CInt, e.g. 3 of 8 gives 37.5, which
                                                                          ' CInt rounds to the even 38; a maximum of 0 leaves
                                                                          ' 0 and avoids dividing by zero.
                                                                          If info.PGBMaximum > 0 Then
                                                                              percent =
                                                                               CInt((CDbl(info.Value) / CDbl(info.PGBMaximum)) * 100)
                                                                          End If
                                                                          StatusBarPresenter.Progress.Text =
                                                                           String.Format(CultureInfo.CurrentCulture, "{0:D1}%",
                                                                                         percent)
                                                                          StatusBarPresenter.Hauptaktivität.Text = info.Message
                                                                      End If
                                                                  End Sub)
    End Sub

    ''' <summary>
    ''' Completes the export operation: closes the SW stream, resets the progress bar,
    ''' switches the cursor back to normal.
    ''' Called via UIDispatcherService on the UI thread.
    ''' </summary>
    Private Sub FinalizeExportOperation()
        ' Closing i_SW flushes and releases the file; i_SW is already Nothing when the export
        ' ended before a file was chosen or when the normal path closed it.
        i_SW?.Close()
        i_SW = Nothing

        ' Reset progress bar and cursor
        If StatusBarPresenter IsNot Nothing Then
            ' Called from the Finally block, so it runs on every exit from
            ' WriteSelectedToCSVFileAsync, including each early Exit Function inside the Try.
            StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter?.Localize.Activity.Ready
            StatusBarPresenter.Progress.Text = String.Empty
            StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
            StatusBarPresenter.Progress.Visibility = Visibility.Collapsed
        End If
        ' MainWindowPresenter is Nothing when the export stopped before it was assigned, so the
        ' cursor reset is skipped then.
        If MainWindowPresenter IsNot Nothing Then
            MainWindowPresenter.SwitchTheCursor(Cursors.Arrow)
        End If
    End Sub

    ''' <summary>
    ''' Writes the marked features to a CSV file on a background task.
    ''' Uses Progress&lt;T&gt; for UI updates and CancellationToken for graceful cancellation.
    ''' </summary>
    Public Async Function WriteSelectedToCSVFileAsync(VM_CSVFeatures As ViewModel_CSVFeatures,
                                                       Optional cancellationToken As CancellationToken = Nothing) As Task
        ' Steps before Task.Run run on the calling thread and touch presenters, dialogs and the
        ' part program directly; only the writing runs in the background, and the code after Await
        ' resumes on the caller's synchronization context, so status and messages are updated
        ' there when the method started on the UI thread.
        Dim sFuncName As String = String.Format("{0} - {1}", ConstClassName, "WriteSelectedToCSVFileAsync")
        Try
#Region "Init Values and PCD Verification"
            ' The PCD fields are handed to InitializePCD; a False result ends the export, and
            ' Finally still resets cursor and status bar.
            If Not WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, VM_CSVFeatures) Then Exit Function
            CSVFeaturesPresenter = VM_CSVFeatures
            WorkspacePresenter = VM_CSVFeatures.VM_AvalonWorkspace
            MainWindowPresenter = VM_CSVFeatures.VM_MainWindow
            ' StatusBarPresenter comes from the main window presenter, so MainWindowPresenter must
            ' be assigned first.
            StatusBarPresenter = MainWindowPresenter.VM_StatusBar
            i_VM_VWMPs = CSVFeaturesPresenter.VM_ESFs
            i_sLanguage = CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage
            StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.ReadingLicense
            Trace.WriteLine(String.Format("{0}(): CSVFeaturesPresenter.IsLizensePresent()", NameOf(WriteSelectedToCSVFileAsync)))
            MainWindowPresenter.SwitchTheCursor(Cursors.Wait)
            ' Without a licence the export stops before anything is read from or written to the
            ' part program.
            If Not CSVFeaturesPresenter.IsLizensePresent() Then
                StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
                MainWindowPresenter.SwitchTheCursor(Cursors.Arrow)
                Exit Function
            End If
            StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.ExportInCSVDatei
            ' The filter limits CollectionView_MarkedFeatures to items with IsMarkedForWriteIt
            ' before the checks below use it.
            i_VM_VWMPs.CollectionView_MarkedFeatures.Filter =
                Function(x) ViewModel_ESF.IsMarkedForWriteIt(DirectCast(x, ViewModel_FeatureAndOperation))
            ' A False result from the reference check ends the export with the cursor restored;
            ' nothing has been written yet.
            If Not WritePCDCommands.Validate_ThatReferencedFeaturesAreSelected(VM_CSVFeatures, i_VM_VWMPs, ClsWritePCDCommands.ENUM_RMEAS_WRITECASE.CSV_FILE) Then
                MainWindowPresenter.SwitchTheCursor(Cursors.Arrow)
                Exit Function
            End If

            'This filter and removal of ALL no marked objects are mandatory to ensure correct number of 2nd time RMEAS command and CADGUID comment parameter
            i_VM_VWMPs.CollectionView_MarkedFeatures.Filter =
                Function(x) ViewModel_ESF.IsMarkedForWriteIt(DirectCast(x, ViewModel_FeatureAndOperation))
            ' The RMEAS availability check follows the same pattern: False stops the export before
            ' the header is read.
            If Not WritePCDCommands.Verify_ThatAllRMEASFeaturesAreAvailable(CSVFeaturesPresenter, i_VM_VWMPs,
                                                                            i_Cmds, False,
                                                                            ClsWritePCDCommands.ENUM_RMEAS_WRITECASE.CSV_FILE) Then
                MainWindowPresenter.SwitchTheCursor(Cursors.Arrow)
                Exit Function
            End If
            'Insert NEw Group of CSV Header if You haven't an Own Header in Inspection-Plan mst CSVStartLabel
            Trace.WriteLine(String.Format("{0}(): Read_CSVHeaderFromPP()", NameOf(WriteSelectedToCSVFileAsync)))

            ' The header must be read here, before Write_CSVHeaderToPP runs in the background,
            ' because that method uses the start label found here when the header group already
            ' exists.
            Dim eRead_CSVHeaderFromPP As ENUM_READHEADER = Read_CSVHeaderFromPP(i_VM_VWMPs.VM_CSVFileHeader)
            Select Case eRead_CSVHeaderFromPP
                ' A structural error is reported through the messenger and ends the export; the
                ' part program header is left untouched.
                Case ENUM_READHEADER.STRUKTURFEHLER
                    Dim SentMessagboxMessage As New SentMessagboxMessage With {
                        .Message = s_localizationService.GetString("Messagebox_Strukturfehler_Message"),
                        .Caption = s_localizationService.GetString("Messagebox_Strukturfehler_Caption"),
                        .MessageBoxImage = MessageBoxImage.Error
                    }
                    WeakReferenceMessenger.Default.Send(SentMessagboxMessage)
                    Exit Function

                ' Absent and read headers take the same path: the user sees the header dialog,
                ' holding the read values when there were any.
                Case ENUM_READHEADER.NICHT_VORHANDEN, ENUM_READHEADER.GELESEN

                    Trace.WriteLine(String.Format("{0}(): OpenWindowCSVFileHeader.ShowDialog()", NameOf(WriteSelectedToCSVFileAsync)))
                    MainWindowPresenter.SwitchTheCursor(Cursors.Arrow)
                    Dim OpenWindowCSVFileHeader = New OpenWindowCSVFileHeader(CSVFeaturesPresenter)
                    ' WeakReferenceMessenger.Send delivers the message to its recipients
                    ' synchronously, so DialogResult is set once Send returns.
                    WeakReferenceMessenger.Default.Send(OpenWindowCSVFileHeader)
                    OpenWindowCSVFileHeader.Window.Close()
                    ' Only an explicit False cancels; a DialogResult of Nothing lets the export go
                    ' on to the file dialog.
                    If OpenWindowCSVFileHeader.DialogResult.HasValue Then
                        If OpenWindowCSVFileHeader.DialogResult.Value = False Then
                            StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
                            Exit Function
                        End If
                    End If
                    ' Nothing has been written yet at this point, so cancelling the file dialog
                    ' ends the export without creating a file.
                    If Not IsCSVFileSelectedAndFileStreamOpened() Then
                        'No Selection in Dialog, or No FileStream Open, No Selected Features, No Marked Features
                        StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
                        Exit Function
                    End If
            End Select
#End Region

#Region "Iterate through the Marked Features To Set the Vector"
            MainWindowPresenter.SwitchTheCursor(Cursors.Wait)

            Dim pgb = StatusBarPresenter.ProgressBar
            With pgb
                .IsIndeterminate = False
                ' The bar maximum is MarkedItems.Count, the same count shown as the total in the
                ' "x of y" progress message.
                .Maximum = VM_CSVFeatures.VM_ESFs.MarkedItems.Count
                .Visibility = Visibility.Visible
            End With

            StatusBarPresenter.Progress.Visibility = Visibility.Visible

            ' Progress(Of T) captures the current synchronization context when constructed, so it
            ' is created here, before Task.Run, for its callback to be posted back to the UI side.
            Dim progress = New Progress(Of ClsStatusBarInfo)(AddressOf ReportProgress)

            ' cancellationToken keeps Task.Run from starting once cancelled and is checked inside
            ' the loops; either case surfaces as OperationCanceledException, which is only traced.
            Await Task.Run(Sub()
                               Dim sActivity_Analyzing_Commands As String =
                                    CSVFeaturesPresenter.Localize.Activity.Analyzing_Commands
                               Dim sActivity_Activity_Of As String = CSVFeaturesPresenter.Localize.Activity.Activity_Of
                               Dim iMaxActivity As Integer = CSVFeaturesPresenter.VM_ESFs.MarkedItems.Count
                               ' Total Iterations number
                               StatusBarInfo.PGBMaximum = iMaxActivity
                               Dim iActivity As Integer = 0
                               ' The part program header is updated before the file header is
                               ' written, so both hold the same values; the return value of
                               ' Write_CSVHeaderToPP is not used.
                               Write_CSVHeaderToPP()
                               ' A failed file header becomes an OperationCanceledException, which
                               ' the outer Catch only traces, so the export ends after the warning
                               ' already shown by Write_CSVHeaderToFile.
                               If Not Write_CSVHeaderToFile(i_SW) Then
                                   Throw New OperationCanceledException()
                               End If

                               'LZ & ZE Values
                               Dim loZE = 1
                               ' loLZ and loZE start at 1 and are passed to each type-specific
                               ' writer below; this method does not change them.
                               Dim loLZ = 1
#Region "Find and Write SETRs"
                               ' Changed code to consider both cases for 1 or 2 separate Setr.
                               Dim lstSETRWrapper As List(Of ClsCommandWrapper) =
                                       CSVFeaturesPresenter.WrappedCommands.Where(Function(x) x.IsDimension).ToList()

                               ' Each of the two views gets its own SetID group description: one
                               ' for the marked items, one for the section planes.
                               Dim PropertyGroupDescription As New PropertyGroupDescription("SetID")
                               Dim PropertySetIDGroupDescription = New PropertyGroupDescription("SetID")

                               ' MarkedFeatures is a list of the items with IsMarkedForWriteIt
                               ' taken when the task starts; both views below are built from it.
                               Dim MarkedFeatures As List(Of ViewModel_FeatureAndOperation) =
                                    i_VM_VWMPs.Where(Function(x) x.IsMarkedForWriteIt).ToList()

                               Dim CollectionViewSetR As New ListCollectionView(MarkedFeatures)


                               ' Sorting by SetID and then ID fixes the order of the SET blocks
                               ' and of the rows inside each block, e.g. items of SetID 1 come
                               ' before those of SetID 2, and A before B within a set.
                               CollectionViewSetR.SortDescriptions.Add(New SortDescription("SetID", ListSortDirection.Ascending))
                               CollectionViewSetR.SortDescriptions.Add(New SortDescription("ID", ListSortDirection.Ascending))

                               CollectionViewSetR.GroupDescriptions.Add(PropertyGroupDescription)

                               ' Section cut planes of the marked items, with duplicates by ID
                               ' removed and the first one kept, so a plane shared by several
                               ' features is written once.
                               Dim SetRList = MarkedFeatures.Where(Function(x) x.VM_SectionCutPlane IsNot Nothing).
                               Select(Function(x) x.VM_SectionCutPlane).ToList().
                               GroupBy(Function(x) x.ID).
                               Select(Function(y) y.First()).ToList()

                               Dim CollectionViewSetRForCSVExport = New ListCollectionView(SetRList)

                               CollectionViewSetRForCSVExport.GroupDescriptions.Add(PropertySetIDGroupDescription)

                               ' Writes one SET block per SetID of the section planes:
                               ' "SET,<SetID>,<count>" and one PLN row per plane. Both format
                               ' strings end with Environment.NewLine and are written with
                               ' WriteLine, so each line is followed by an empty one; e.g. two
                               ' planes in set 3 give "SET,3,2", blank, PLN, blank, PLN, blank.
                               For Each curObservableCollection As CollectionViewGroup In CollectionViewSetRForCSVExport.Groups ' Determine Rows Number of the Set
                                   cancellationToken.ThrowIfCancellationRequested()
                                   ' Items are cast to ViewModel_CSVFeature, so each section cut
                                   ' plane object must be of that type; any other type throws
                                   ' InvalidCastException, which the outer Catch shows as an
                                   ' error.
                                   Dim cFeatures As List(Of ViewModel_CSVFeature) = curObservableCollection.Items.Cast(Of ViewModel_CSVFeature).ToList()
                                   Dim sSetAndRows = String.Format("SET,{0},{1}{2}", curObservableCollection.Name, curObservableCollection.ItemCount, Environment.NewLine)
                                   i_SW.WriteLine(sSetAndRows)
                                   For Each SetFeature As ViewModel_CSVFeature In cFeatures
                                       Dim oCSVFeature = SetFeature.CSVFeature
                                       ' PLN fields are name, X, Y, Z, I, J, K of the plane's
                                       ' CSVFeature, in that order.
                                       Dim sPLNRow = String.Format("PLN,{0},{1},{2},{3},{4},{5},{6},{7}", oCSVFeature.CSVFeatureName, oCSVFeature.X, oCSVFeature.Y, oCSVFeature.Z, oCSVFeature.I, oCSVFeature.J, oCSVFeature.K, Environment.NewLine)
                                       i_SW.WriteLine(sPLNRow)
                                   Next
                               Next
#End Region

                               'End of Merging, You must extend this loop always here in the code!
#Region "Find and Write PLN|LNR Commands, Up to 20 OPR| DIM|SETR Commands and DATMS only in case of 1 SETR commands are written "
                               ' Second pass: one SET block per SetID of the marked items
                               ' themselves; the row count is computed first because the SET line,
                               ' which carries it, precedes the rows.
                               For Each curObservableCollection As CollectionViewGroup In CollectionViewSetR.Groups
                                   ' Determine Rows Number of the Solid
                                   cancellationToken.ThrowIfCancellationRequested()
                                   ' Row count rules: a VC or VA operation counts 1, any other
                                   ' operation counts its FeatureInExecutionOrder entries, a CSV
                                   ' feature counts 1. E.g. one VA, one operation with 3 features
                                   ' and 2 points give 1 + 3 + 2 = 6.
                                   Dim iNumberOfRows As Integer = 0
                                   Dim MarkedFeaturesAndOperations As New List(Of ViewModel_FeatureAndOperation)
                                   For Each obj In curObservableCollection.Items
                                       Dim WrapperObj As ViewModel_FeatureAndOperation = TryCast(obj, ViewModel_FeatureAndOperation)
                                       ' Group items that are not ViewModel_FeatureAndOperation
                                       ' add neither rows nor output.
                                       If WrapperObj Is Nothing Then Continue For
                                       If WrapperObj.IsMarkedForWriteIt Then
                                           MarkedFeaturesAndOperations.Add(CType(obj, ViewModel_FeatureAndOperation))

                                           Dim OPR As ViewModel_CSV_OPR = TryCast(WrapperObj.VM, ViewModel_CSV_OPR)
                                           If OPR IsNot Nothing Then
                                               Dim CSV_OPR = OPR.OPR
                                               'Increment of the Row1=SETR/ or Row1=PNTR & Count of Points which Row1=PNT Features contain
                                               If CSV_OPR IsNot Nothing Then
                                                   If VerifyIf.IsVC(CSV_OPR.Name) OrElse VerifyIf.IsVA(CSV_OPR.Name) Then
                                                       iNumberOfRows += 1 'For VC or VA Only Feature itself, no Points of Feature
                                                   Else
                                                       iNumberOfRows += CSV_OPR.FeatureInExecutionOrder.Count
                                                       'For all other operations, PLN + all points
                                                   End If
                                               End If
                                           End If

                                           Dim CSVFeat As ViewModel_CSVFeature = TryCast(WrapperObj.VM, ViewModel_CSVFeature)
                                           If CSVFeat IsNot Nothing Then
                                               If CSVFeat.CSVFeature IsNot Nothing Then
                                                   iNumberOfRows += 1 'Only Point. No Points of Feature included
                                               End If
                                           End If
                                       End If
                                   Next

                                   ' A group without marked items writes no SET line; a group
                                   ' whose SetID is empty or missing uses the localized title for
                                   ' an undefined set.
                                   If MarkedFeaturesAndOperations.Count > 0 Then
                                       If Not String.IsNullOrEmpty(CStr(curObservableCollection.Name)) Then
                                           i_SW.WriteLine("SET," & CStr(curObservableCollection.Name) & "," &
                                                          CStr(iNumberOfRows))
                                       Else
                                           i_SW.WriteLine("SET," & CSVFeaturesPresenter.Localize.Title.CSVDateiUndefiniertesSet & "," & CStr(iNumberOfRows))
                                       End If
                                       ' An empty line separates the SET line from its rows.
                                       i_SW.WriteLine()
                                   End If
                                   'Rows of Types PLN|LNR followed by SETR, DIM and DATMS Commands only for One SETR (see above for CSVHeader Start/End Labels and CSVHeader written)
                                   For Each sw As ViewModel_FeatureAndOperation In MarkedFeaturesAndOperations
                                       'Stream and Execute InspectionPlan Commands here
                                       cancellationToken.ThrowIfCancellationRequested()
                                       ' iActivity counts processed items across all groups, so it
                                       ' runs through the whole export instead of restarting per
                                       ' set.
                                       iActivity += 1
                                       StatusBarInfo.Value = iActivity
                                       StatusBarInfo.Message = sActivity_Analyzing_Commands & "... " & CStr(iActivity) &
                                                               " " & sActivity_Activity_Of & " " & CStr(iMaxActivity)
                                       ' The cast to IProgress(Of T) is needed because Progress(Of
                                       ' T) implements Report explicitly; the callback then runs
                                       ' on the captured UI context.
                                       CType(progress, IProgress(Of ClsStatusBarInfo)).Report(StatusBarInfo)
                                       Dim CSVSettings = sw.VM_CSVFeatures.VM_CSVSettings._Settings
                                       ' The candidate is found by the item's ID; its type decides
                                       ' which writer handles the item, and the first matching
                                       ' type in the chain below wins.
                                       Dim VWFeature = CSVFeaturesPresenter.UpdateCandidates.
                                           FindByFeatureID(sw.ID)
#Region "MELLETOR Point, MELLETOR Contour Point, CA CB DG GA StandardPart"
                                       ' MELLETOR Single Points
                                       Dim VWSinglePoint As VW_Point = TryCast(VWFeature, VW_Point)
                                       If VWSinglePoint IsNot Nothing Then
                                           ' Each branch copies the marked item's layer onto the
                                           ' candidate before writing, so the row carries the
                                           ' layer set on the item, then skips the remaining
                                           ' branches with Continue For.
                                           VWSinglePoint.Feature.Layer = sw.Layer
                                           VW_Point.Write_ToCSVFile(
                                               i_SW, VWSinglePoint, loLZ, loZE, CSVSettings)
                                           Continue For
                                       End If
                                       ' MELLETOR Contour Points
                                       Dim VWContourPoint As VWContourPoint = TryCast(VWFeature, VWContourPoint)
                                       ' Contour points get the layer on the object itself rather
                                       ' than on a Feature member, and are written through the
                                       ' instance.
                                       If VWContourPoint IsNot Nothing Then
                                           VWContourPoint.Layer = sw.Layer
                                           VWContourPoint.Write_ToCSVFile(i_SW, VWContourPoint, loLZ, loZE,
                                       CSVSettings)
                                           Continue For
                                       End If
                                       '### Feature Calculation with MELLETOR Point
                                       ' CA VWHole
                                       Dim VWCA As VW_CA = TryCast(VWFeature, VW_CA)
                                       ' CA, DG, GA and standard parts set the layer on their
                                       ' Feature, CB on the object itself, before the shared
                                       ' Write_ToCSVFile call with the same LZ, ZE and settings.
                                       If VWCA IsNot Nothing Then
                                           VWCA.Feature.Layer = sw.Layer
                                           VW_CA.Write_ToCSVFile(i_SW, VWCA, loLZ, loZE, CSVSettings)

                                           Continue For
                                       End If
                                       ' CB Group of Holes VWHoles
                                       Dim VWCB As VW_CB = TryCast(VWFeature, VW_CB)
                                       If VWCB IsNot Nothing Then
                                           VWCB.Layer = sw.Layer
                                           VW_CB.Write_ToCSVFile(i_SW, VWCB, loLZ, loZE, CSVSettings)
                                           Continue For
                                       End If
                                       ' DG Diverse Geometrien
                                       Dim VWDG As VW_DG = TryCast(VWFeature, VW_DG)
                                       If VWDG IsNot Nothing Then
                                           VWDG.Feature.Layer = sw.Layer
                                           VW_DG.Write_ToCSVFile(i_SW, VWDG, loLZ, loZE, CSVSettings)
                                           Continue For
                                       End If
                                       ' GA Group Alligning
                                       Dim VWGA As VW_GA = TryCast(VWFeature, VW_GA)
                                       If VWGA IsNot Nothing Then
                                           VWGA.Feature.Layer = sw.Layer
                                           VW_GA.Write_ToCSVFile(i_SW, VWGA, loLZ, loZE, CSVSettings)
                                           Continue For
                                       End If
                                       Dim VWStandardPart As ClsVWStandardPart = TryCast(VWFeature, ClsVWStandardPart)
                                       If VWStandardPart IsNot Nothing Then
                                           VWStandardPart.Feature.Layer = sw.Layer
                                           ClsVWStandardPart.Write_ToCSVFile(i_SW, VWStandardPart, loLZ,
                                                                             loZE, CSVSettings)
                                           Continue For
                                       End If
#End Region

#Region "Find Feature Position in CADGeometry, Write Feature Object to CSV File"
                                       ' Generic features write a row only when they are VC or VA
                                       ' built from exactly two input features; any other
                                       ' ClsVWFeature is passed over without output.
                                       Dim VWFeature1 As ClsVWFeature = TryCast(VWFeature, ClsVWFeature)
                                       If VWFeature1 IsNot Nothing Then
                                           Dim sFT1OPR As New oAllDefaults_TELRILIN With {
                                           .IsT1WrittenToTheCSVFile = True
                                       }
                                           Dim sAdditionalT1Line As String = String.Empty
                                           Dim bIsT1WrittenForTheCSVFile As Boolean = False
                                           ' The layer is set before writing; for VC it is "33"
                                           ' when both inputs are symmetrical, otherwise "32". The
                                           ' extra OPR line lists both inputs, e.g. inputs P1 and
                                           ' P2 give "OPR,<ID>,SYM,2,P1,P2".
                                           If VerifyIf.IsVC(VWFeature1.ID) AndAlso VWFeature1.FeatureListForCSVExport.Count = 2 Then
                                               'VerifyIf MUST BE FIRST TO ASSIGN A Layer if needed and then the Layer
                                               'in case of VC prevent same Layer 32 for 2 Kreis RND with VC calculation
                                               VWFeature1.Layer = GetLayerOfComputedFeatureFromSymmetryOfInputFeatures(VWFeature1.FeatureListForCSVExport)
                                               bIsT1WrittenForTheCSVFile = True
                                               sAdditionalT1Line = String.Concat("OPR,", VWFeature1.ID, ",SYM,2,",
                                                                                 VWFeature1.FeatureListForCSVExport(0), ",",
                                                                                 VWFeature1.FeatureListForCSVExport(1))
                                               ' The first dimension wrapper whose first feature is
                                               ' this VC supplies location, dimension and comments;
                                               ' when none matches, the feature is written without
                                               ' them.
                                               Dim TmpCmdWrapperForFind1stSETRForVa As ClsCommandWrapper = lstSETRWrapper.Where(Function(x) Not (x.WDimension Is Nothing) AndAlso String.Equals(x.WDimension.Feat1, VWFeature1.ID)).FirstOrDefault()
                                               If Not (TmpCmdWrapperForFind1stSETRForVa Is Nothing) Then
                                                   VWFeature1.GetLoctionDimensionAndComments(TmpCmdWrapperForFind1stSETRForVa, CSVFeaturesPresenter.WrappedCommands, lstSETRWrapper)
                                               End If
                                           End If
                                           'VA
                                           If VerifyIf.IsVA(VWFeature1.ID) AndAlso VWFeature1.FeatureListForCSVExport.Count = 2 Then
                                               'VerifyIf MUST BE FIRST TO ASSIGN A Layer if needed and then the Layer
                                               'in case of VA prevent same Layer 32 for 2 Kreis RND with VA calculation
                                               VWFeature1.Layer = GetLayerOfComputedFeatureFromSymmetryOfInputFeatures(VWFeature1.FeatureListForCSVExport)
                                               bIsT1WrittenForTheCSVFile = True
                                               ' For VA the extra line uses DIST instead of SYM,
                                               ' e.g. "OPR,<ID>,DIST,2,P1,P2"; a VA gets no
                                               ' dimension lookup.
                                               sAdditionalT1Line = String.Concat("OPR,", VWFeature1.ID, ",DIST,2,",
                                                                                 VWFeature1.FeatureListForCSVExport(0), ",",
                                                                                 VWFeature1.FeatureListForCSVExport(1))
                                           End If
                                           ' sFT1OPR, with IsT1WrittenToTheCSVFile set, and the
                                           ' extra OPR line go to the writer together with the
                                           ' feature.
                                           If bIsT1WrittenForTheCSVFile Then
                                               ClsVWFeature.Write_ToCSVFile(i_SW, VWFeature1, sFT1OPR, loLZ, CSVSettings,
                                                                            Nothing, sAdditionalT1Line)
                                           End If
                                           Continue For
                                       End If
#End Region

                                       ' When T1 will be applied to Points and Other featuter will be handled by CS Commands beginning with CS Hit Line
                                       ' MELLETOR Point, hier wird nix oder VW_Point also das Triangle MELLETOR Point oder ein Punkt von Kreis,Arc,Vektor wird gesucht bzw erzeugt"
                                       ' VWPNT ist ein Characteristics-Objekt, dass kein PCD MswInternalSurface, RoundExternalSurface, VWSphere, VWCylinder ist
                                       Dim IsSinglePoint As Boolean = False
                                       ' Planes write one PLN row straight from the item's
                                       ' CSVFeature: name, X, Y, Z, I, J, K, eight empty fields,
                                       ' the layer and nine trailing empty fields, then an empty
                                       ' line.
                                       If sw.IsVWPlane Then
                                           IsSinglePoint = True
                                           Dim VmCSVPlane = sw.CSVFeature
                                           Dim sPLNT1Command = String.Concat("PLN,", VmCSVPlane.CSVFeatureName,
                                                                             ",",
                                                                             VmCSVPlane.X, ",",
                                                                             VmCSVPlane.Y, ",",
                                                                             VmCSVPlane.Z, ",", VmCSVPlane.I,
                                                                             ",",
                                                                             VmCSVPlane.J, ",",
                                                                             VmCSVPlane.K,
                                                                             ",,,,,,,,,", ' Von CADX, Y, Z, I, J, K bis IncludedAngle
                                                                             VmCSVPlane.Layer, ",,,,,,,,,")
                                           i_SW.WriteLine(sPLNT1Command)
                                           i_SW.WriteLine()
                                           Continue For
                                       End If
                                       ' Items whose candidate matched none of the types produce
                                       ' no row; the user is told through an information dialog
                                       ' naming the item ID.
                                       If VWSinglePoint Is Nothing AndAlso VWContourPoint Is Nothing AndAlso VWCA Is Nothing AndAlso VWCB Is Nothing AndAlso
                                          VWDG Is Nothing AndAlso VWGA Is Nothing AndAlso VWStandardPart Is Nothing AndAlso VWFeature1 Is Nothing AndAlso Not IsSinglePoint Then
                                           Dim sNotSupportedMessage As String = "Not yet supported: " & sw.ID
                                           ' The dialog goes through the dispatcher service
                                           ' because this code runs on the background task, not on
                                           ' the UI thread.
                                           s_uiDispatcherService.Invoke(Sub()
                                                                            s_dialogService.ShowInformation(
                                                                            sNotSupportedMessage,
                                                                            sFuncName)
                                                                        End Sub)
                                           Continue For
                                       End If
                                       sw.Write_ToCSVFile(i_SW)
                                   Next
                               Next
#End Region
                           End Sub, cancellationToken)
#End Region

            ' Reached only after the background task finished without an exception.
            StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
            Dim MsgBoxLocalize =
                    CSVFeaturesPresenter.Localize.
                    MessageBoxLocalize.CSVFileHeaderWasWritten
            ' The message about a new header group appears only when Write_CSVHeaderToPP created
            ' it during this export.
            If HasGroupCSVFileHeaderBeenWritten Then
                SentMessagboxMessage = New SentMessagboxMessage With {
                    .Message = MsgBoxLocalize.Message, .Caption = MsgBoxLocalize.Caption,
                    .MessageBoxImage = MessageBoxImage.Information
                }
                WeakReferenceMessenger.Default.Send(SentMessagboxMessage)
            End If

            ' The ESF view model is added to the workspace file list only once; IndexOf = -1 means
            ' it is not there yet.
            If CSVFeaturesPresenter.VM_AvalonWorkspace._files.IndexOf(CSVFeaturesPresenter.VM_ESFs) = -1 Then
                CSVFeaturesPresenter.VM_AvalonWorkspace._files.Add(CSVFeaturesPresenter.VM_ESFs)
            End If

            ' i_FI holds the chosen CSV file here, because the file dialog replaced the part
            ' program path before the stream was opened.
            If i_FI IsNot Nothing Then
                CSVFeaturesPresenter.VM_ESFs.CSVFileFullname = i_FI.FullName
                CSVFeaturesPresenter.VM_ESFs.CSVFilename = i_FI.Name
            End If
            ' Closing here completes the file before the success message; FinalizeExportOperation
            ' then finds i_SW Nothing.
            i_SW?.Close()
            i_SW = Nothing
            CSVFeaturesPresenter.VM_ESFs.IsSelected = True
            ' The ViewModel_FileInfo pairs the exported CSV file with the features and operations
            ' in execution order.
            CSVFeaturesPresenter.VM_ESFs.VM_FileInfo_ExportCSV = New ViewModel_FileInfo(i_FI,
                                                                                        CSVFeaturesPresenter.
                                                                                        VM_FeaturesAndOperationsInExecutionOrder,
                                                                                        Nothing)

            ' The success text is the localized message, two line breaks and the file name, e.g.
            ' "<message>", blank line, "Bracket_ExportESFToCSV.csv".
            SentMessagboxMessage = New SentMessagboxMessage With {
                .Message = String.Format("{0}{1}{1}{2}", CSVFeaturesPresenter.Localize.MessageBoxLocalize.ExportToCSV.Message, System.Environment.NewLine, i_FI.Name),
                .Caption = CSVFeaturesPresenter.Localize.MessageBoxLocalize.ExportToCSV.Caption,
                .MessageBoxImage = MessageBoxImage.Information
            }
            WeakReferenceMessenger.Default.Send(SentMessagboxMessage)

            ' The PCD application is made visible at the end only when both the PCD view model and
            ' its application object exist.
            If CSVFeaturesPresenter.VM_PCD IsNot Nothing AndAlso CSVFeaturesPresenter.VM_PCD.PCD IsNot Nothing Then
                CSVFeaturesPresenter.VM_PCD.PCD.Visible = True
            End If
        Catch ocex As OperationCanceledException
            ' Cancellation, including TaskCanceledException from Task.Run and the exception raised
            ' after a failed file header, is only traced and shows no dialog.
            Trace.WriteLine($"{sFuncName}: {ocex.Message}")
        Catch csv As Exception
            ' Other exceptions, including those thrown inside the background task and rethrown by
            ' Await, are shown as an error.
            s_dialogService.ShowError(csv.Message, sFuncName)
        Finally
            ' FinalizeExportOperation touches the status bar and cursor, so it is dispatched to
            ' the UI thread; Finally runs it on every exit path.
            s_uiDispatcherService.Invoke(AddressOf FinalizeExportOperation)
        End Try
    End Function
#End Region
End Class
