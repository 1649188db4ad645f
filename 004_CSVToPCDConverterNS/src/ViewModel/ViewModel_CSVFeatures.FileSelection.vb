' Handles the file-related actions of the CSV feature view model: importing a single plan file,
' choosing IPD, probe and standard-part files, showing the VWMPs of the part program, and pruning
' recent-file lists. Each chooser seeds a file dialog from the stored setting or from My
' Documents, then writes the chosen path back into one or more settings view models. The probe
' chooser also walks the probe connections of the active PCDLRN part program to build component
' and tip items, and fills the NORRALOR settings with arm and sensor offsets. Each action handler
' catches its own exceptions and reports them through s_dialogService rather than rethrowing.
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO

Imports AvalonDock
Imports AvalonDock.Layout

Imports CommunityToolkit.Mvvm.Messaging

Imports CSVConverter.Viewmodel

Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel_NS.Common

Imports Common.Presentation.ViewModel

Imports Common.CADAccessLibrary
Imports Common.CommonEnumerations
Imports Common.BasisKlassen.MBKCSVRow
Imports Common.BasisKlassen.RelayCommand
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ClsInspectionplanFeature
Imports Common.PCDmis.ProbeData
Imports Common.PCDInfo

Imports Common.LambdaExpressionBuilder

Imports Common.Localization.CSVConverterView.ViewModel

Imports IppDMSServiceLibrary

Imports PCDLRN
Imports RecentFileListLib_NS
Imports RecentFileListLib_NS.Common


Imports Common.PCDWrapper
Imports Common.MTObservableCollection.Common
Imports Common.MeasuredFeatures.ViewModel.Calculation
Imports Common.CYNENORTracing.Common
Imports Common.MTObservableCollection

Imports System.Xml
Imports CommunityToolkit.Mvvm

Imports ICSharpCode.AvalonEdit
Imports ICSharpCode.AvalonEdit.Document
Imports System.Text.RegularExpressions


Namespace ViewModel

    Partial Public Class ViewModel_CSVFeatures
        Inherits ViewModelBaseCommon

#Region "Properties"

        ''' <summary>
        ''' Holds data for one part program: its name, its wrapped commands, a list of PCDLRN group
        ''' commands and a dictionary that maps string keys to integer values.
        ''' </summary>
        Public Class ClsFeaturesInPP

            ''' <summary>
            ''' Set in the constructor, so it is a non-null empty list after construction unless the
            ''' constructor failed or a caller later assigns Nothing.
            ''' </summary>
            Public Property GroupsToClose As List(Of PCDLRN.Command)

            ''' <summary>
            ''' If the list cannot be created, the error goes to the shared dialog service and
            ''' GroupsToClose stays Nothing.
            ''' </summary>
            Public Sub New()
                Try

                    GroupsToClose = New List(Of Command)
                Catch ex As Exception
                    s_dialogService.ShowError(ex.Message, "ClsFeaturesInPP - Sub New()")
                End Try
            End Sub

            ''' <summary>
            ''' Has no initializer, so it is Nothing until a caller assigns it.
            ''' </summary>
            Public Property WrappedCommands As ClsCommandsWrapper
            Protected _NameOfPP As String
            Public Property NameOfPP() As String
                Get
                    Return Me._NameOfPP
                End Get
                Set(value As String)
                    Me._NameOfPP = value
                End Set
            End Property

            ''' <summary>
            ''' Initialized at declaration, so every new instance starts with an empty dictionary;
            ''' the setter can replace it with any dictionary, including Nothing.
            ''' </summary>
            Protected _DictionaryFeatures As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
            Public Property DictionaryFeatures() As Dictionary(Of String, Integer)
                Get
                    Return Me._DictionaryFeatures
                End Get
                Set(value As Dictionary(Of String, Integer))
                    Me._DictionaryFeatures = value
                End Set
            End Property

        End Class

#End Region 'Properties

#Region "ImportTeileProgramme"

        ''' <summary>
        ''' Imports only when exactly one usable file is given. Null or empty names and paths that
        ''' do not exist are dropped first. Example: {"", "a.xml" (exists), "b.xml" (missing)}
        ''' leaves {"a.xml"}, which is imported, while two existing files import nothing. A Nothing
        ''' list raises an exception that the Catch reports.
        ''' </summary>
        Private Async Function ImportIppPlanAndIppProductStructureAsync(_FilenameList As List(Of String)) As Task
            Dim NameOfFunction = $"{ConstClassName} - {NameOf(ImportIppPlanAndIppProductStructureAsync)}"
            Try
                If _FilenameList.Count > 0 Then
                    Dim liststring As New List(Of String)
                    For Each strFileName In _FilenameList

                        If String.IsNullOrEmpty(strFileName) Then Continue For

                        Dim FIXLF = New FileInfo(strFileName)

                        ' A missing file is skipped silently, so the count check below decides
                        ' whether anything happens at all.
                        If FIXLF.Exists = False Then Continue For

                        liststring.Add(strFileName)
                    Next
                    liststring.ToArray()
                    ' Because only a count of exactly one passes, any extra valid file disables
                    ' the whole import.
                    If liststring.Count = 1 = True Then

                        If liststring(0) IsNot Nothing = True Then
                            Dim File = liststring(0)
                            ' The comment mode decides whether anything is imported. NOT_FOUND
                            ' skips both the product structure and the plan.
                            ImportIppDms.ProductStructureUpdateCommentMode = ImportIppDms.GetProductStructureFileStatus(liststring)
                            ' The order matters: the product structure is imported from
                            ' FIProductStructure before the plan is compared in eCompareInworkPlan
                            ' mode. FIProductStructure is read right after the status call and
                            ' only when the status is not NOT_FOUND.
                            If ImportIppDms.ProductStructureUpdateCommentMode <> ClsImportIppDms.ENUM_PRODUCT_STRUCTURE.NOT_FOUND Then
                                ImportIppDms.ImportProductStructure(ImportIppDms.FIProductStructure.FullName)
                                ' Awaited inside the Try, so failures in the asynchronous import
                                ' are also reported by the Catch below.
                                Await ImportIppDms.ImportTheIppDmsFileAsync(File, ENUM_OPERATION.eCompareInworkPlan, Nothing)
                            End If

                        End If
                    End If
                End If

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, NameOfFunction)
            End Try

        End Function

#End Region 'ImportTeileProgramme

        ''' <summary>
        ''' The command is created on the first read and cached in its backing field, so later reads
        ''' return the same instance. Execute first reads the part program through ClsMessprogramm
        ''' and only then shows the VWMPs. If the read throws, the display step is skipped and the
        ''' error is shown.
        ''' </summary>
        Public ReadOnly Property Command_ShowAllVWMPsFromPP As AsyncRelayCommand
            Get
                If _Command_ShowAllVWMPsFromPP Is Nothing Then
                    _Command_ShowAllVWMPsFromPP = New AsyncRelayCommand(
                                                         Async Function()
                                                             Dim NameOfFunction = $"{ConstClassName} - {NameOf(Command_ShowAllVWMPsFromPP)}"
                                                             Try
                                                                 Dim objMessprogramm = New ClsMessprogramm(Me)
                                                                 Await objMessprogramm.LeseMessprogrammAsync(True, False, Nothing)

                                                                 Await ShowVWMPsFromPP.ShowVWMPsFromPPAsync(Me)

                                                             Catch ex As Exception
                                                                 s_dialogService.ShowError(ex.Message, NameOfFunction)
                                                             End Try
                                                         End Function,
                                                         Function()
                                                             ' CanExecute is True only when a presenter exists,
                                                             ' the PCD part program is accessible and the
                                                             ' presenter reports IsVWMPInActive; AndAlso makes
                                                             ' sure VM_PCD is read only after the presenter check
                                                             ' passes.
                                                             If (CSVFeaturesPresenter IsNot Nothing AndAlso VM_PCD.IsPPAccessible AndAlso CSVFeaturesPresenter.IsVWMPInActive = True) Then
                                                                 Return True
                                                             End If
                                                             Return False
                                                         End Function)
                End If

                Return _Command_ShowAllVWMPsFromPP
            End Get
        End Property

#Region "Commands"

        ''' <summary>
        ''' Opens the IPD dialog. It starts from Default.IPD in My Documents when no name is stored;
        ''' otherwise it uses the last used file and directory, falling back to My Documents.
        ''' </summary>
        Private Sub OnClickExecute_SelectIPDFile()
            Try
                Trace.WriteLine("Command_SelectIPDFile")
                Dim FI_IPD As FileInfo = Nothing
                Dim DI_IPD As DirectoryInfo = Nothing
                Dim IPDFileName As String = VM_CSVSettings.IPDFileName
                If String.IsNullOrWhiteSpace(IPDFileName) Then
                    FI_IPD = New FileInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Default.IPD")
                    DI_IPD = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                Else
                    FI_IPD = Get_LastUsedFileName(IPDFileName, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                    DI_IPD = Get_LastUsedDirectoryName(FI_IPD.DirectoryName, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                End If
                ' Returns Nothing when the user cancels, and then no setting changes.
                Dim FI_Selected As FileInfo = s_fileDialogService.PickOpenFile(New FileDialogOptions With {
                    .Title = Localize.ToolTip.IPD_Datei,
                    .InitialDirectory = DI_IPD,
                    .DefaultFileName = FI_IPD.Name,
                    .DefaultExtension = ".ipd",
                    .FilterDisplayName = s_localizationService.GetString("IPD_Datei_Filter"),
                    .FilterPattern = "*.ipd"})
                If FI_Selected IsNot Nothing Then
                    FI_IPD = FI_Selected
                    ' The chosen path goes to six settings view models, not to VM_CSVSettings,
                    ' which was read above, so all of them share one IPD file.
                    VM_CSVSettingsLanromex.IPDFileName = FI_IPD.FullName
                    VM_CSVSettingsGM.IPDFileName = FI_IPD.FullName
                    VM_CSVSettingsTELRILIN.IPDFileName = FI_IPD.FullName
                    VM_CSVSettingsEvlelix.IPDFileName = FI_IPD.FullName
                    VM_CSVSettingsBMW.IPDFileName = FI_IPD.FullName
                    VM_CSVSettingsNORRALOR.IPDFileName = FI_IPD.FullName
                    ' Discards the IPD defaults that were already loaded, so nothing derived from
                    ' the previous file stays cached.
                    CSVFeatures.IPDDefaults = Nothing
                End If
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "OnClickExecute_SelectIPDFile")
            End Try
        End Sub

        ''' <summary>
        ''' Lets the user pick a probe file and, when an active part program holds a probe of that
        ''' name, rebuilds the probe structure from its connection descriptions. It derives the
        ''' B-axis increment and the arm and sensor offsets of tips T1A0B0, T2A0B0 and T3A0B0, then
        ''' clears the workspace lists.
        ''' </summary>
        Private Sub OnClickExecute_SelectProbeFile()
            Try
                Trace.WriteLine("Command_SelectProbeFile")
                Trace.Flush()
                Dim objPCDInfo As New ClsPCDInfo()
                Dim objProbeData As New clsProbeData(objPCDInfo)
                Dim FI_Probe As FileInfo = Nothing
                Dim DI_Probe As DirectoryInfo = Nothing
                Dim objPartProgram As PCDLRN.PartProgram = Nothing
                ' The active program is optional: without it the dialog still works, but the
                ' structure walk and offset calculation below are skipped.
                If VM_PCD IsNot Nothing AndAlso VM_PCD.PCD IsNot Nothing AndAlso VM_PCD.PCD.ActivePartProgram IsNot Nothing Then
                    objPartProgram = VM_PCD.PCD.ActivePartProgram
                End If
                Dim ProbeFileName As String = VM_CSVSettings.ProbeFileName
                ' With no stored name, the first probe of the active program seeds the dialog path
                ' (PCDLRN collections are read from index 1). Without a program, Default.IPD in My
                ' Documents is the default.
                If String.IsNullOrWhiteSpace(ProbeFileName) Then
                    If objPartProgram IsNot Nothing Then
                        Dim ProbeFullName As String = objPartProgram.Probes.Item(1).FullName
                        objPartProgram.Probes.Visible = False
                        FI_Probe = New FileInfo(ProbeFullName)
                        DI_Probe = New DirectoryInfo(FI_Probe.DirectoryName)
                    Else
                        FI_Probe = New FileInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Default.IPD")
                        DI_Probe = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                    End If
                Else
                    FI_Probe = New FileInfo(ProbeFileName)
                    DI_Probe = New DirectoryInfo(FI_Probe.DirectoryName)
                End If
                Dim FilterText As String = s_localizationService.GetString("Tasterdatei_Filter")
                Dim FI_Selected As FileInfo = s_fileDialogService.PickOpenFile(New FileDialogOptions With {
                    .Title = Localize.ToolTip.Tasterdatei,
                    .InitialDirectory = DI_Probe,
                    .DefaultFileName = FI_Probe.Name,
                    .DefaultExtension = ".prb",
                    .FilterDisplayName = FilterText,
                    .FilterPattern = "*.prb"})
                ' Only the NORRALOR settings receive the probe file. On cancel FI_Probe keeps the
                ' seeded file, so the offset calculation still runs on it if it exists.
                If FI_Selected IsNot Nothing Then
                    FI_Probe = FI_Selected
                    VM_CSVSettingsNORRALOR.ProbeFileName = FI_Probe.FullName
                End If
                ' The loop exits at the first unknown description, so this list holds at most one
                ' entry.
                Dim MissingComponents As New List(Of String)
                If objPartProgram IsNot Nothing AndAlso FI_Probe IsNot Nothing AndAlso FI_Probe.Exists Then
                    Dim ProbeName As String = FI_Probe.Name
                    ' The extension is removed in any case, so "Probe1.prb" and "Probe1.PRB" both
                    ' give "PROBE1". The result has to match a probe name in the active
                    ' program.
                    ProbeName = Regex.Replace(ProbeName, "\.prb", "", RegexOptions.IgnoreCase).ToUpper()
                    Dim objProbe As PCDLRN.Probe = objPartProgram.Probes.Item(ProbeName)
                    Dim CurrentItem As ProbedatItem = Nothing
                    Dim ParentItem As ProbedatItem = Nothing
                    ' OpenItems works as a stack of branch items (items with more than one
                    ' connection), so the walk can return to the last open branch after a tip ends
                    ' a path.
                    Dim OpenItems As New List(Of ProbedatItem)
                    ' ArmPattern is used only for connection 0. The other connections try
                    ' TipPattern first (a digit before ": "), then JointPattern, then
                    ' ComponentPattern (": " followed by a name).
                    Dim ArmPattern As String = "[A-Z0-9._-]*[ ]?"
                    Dim ComponentPattern As String = "[:][ ][A-Z0-9._-]*"
                    Dim JointPattern As String = "[:][ ][ab][ ][angle]*"
                    Dim TipPattern As String = "[0-9][:][ ][A-Z0-9_-]*"
                    Trace.WriteLine("ArmPattern =" & ArmPattern)
                    Trace.Flush()
                    If objProbe IsNot Nothing Then
                        Dim ComponentCount As Integer = objProbe.ComponentCount
                        Dim ConnectionCount As Integer = objProbe.ConnectionCount
                        Dim Tip_T1A0B0 As PCDLRN.Tip
                        Dim Tip_T2A0B0 As PCDLRN.Tip
                        Dim Tip_T3A0B0 As PCDLRN.Tip
                        Dim TipXYZ As PCDLRN.PointData
                        ' Connections are visited in order from index 0, and asterisks and outer
                        ' spaces are stripped from each description before matching.
                        For i As Integer = 0 To objProbe.ConnectionCount - 1
                            Dim IsComponent As Boolean = False
                            Dim IsTip As Boolean = False
                            Dim ConnectionDescription As String = objProbe.ConnectionDescription(i).Trim().Replace("*", "")
                            ' An item with more than one connection becomes the parent and is
                            ' pushed onto OpenItems once; its iConnectionAddress counts how many
                            ' connections have been consumed under it so far.
                            If CurrentItem IsNot Nothing AndAlso CurrentItem.ConnectDictionary.Count > 1 Then
                                If OpenItems.IndexOf(CurrentItem) = -1 Then
                                    OpenItems.Add(CurrentItem)
                                End If
                                ParentItem = CurrentItem
                            Else
                                ParentItem = Nothing
                            End If
                            If ParentItem IsNot Nothing Then
                                ParentItem.iConnectionAddress += 1
                            End If
                            ' Connection 0 is the arm: the leading name up to the first space is
                            ' kept and " ARM" is appended, e.g. "XYZ 123" gives "XYZ ARM".
                            If i = 0 Then
                                Dim ArmMatch As Match = Regex.Match(ConnectionDescription.Trim(), ArmPattern, RegexOptions.IgnoreCase)
                                If ArmMatch.Success Then
                                    ConnectionDescription = ArmMatch.Value.Trim()
                                    ConnectionDescription &= " ARM"
                                    IsComponent = True
                                    Trace.WriteLine("ConnectionDescription = " & ConnectionDescription)
                                    Trace.Flush()
                                End If
                            Else
                                Dim DescriptionMatch As Match = Regex.Match(ConnectionDescription, TipPattern, RegexOptions.IgnoreCase)
                                If DescriptionMatch.Success Then
                                    ConnectionDescription = DescriptionMatch.Value.Trim()
                                    IsTip = True
                                Else
                                    ' A joint match creates no item; the description is only added
                                    ' to the JointDictionary of the current item.
                                    DescriptionMatch = Regex.Match(ConnectionDescription, JointPattern, RegexOptions.IgnoreCase)
                                    If Not DescriptionMatch.Success Then
                                        DescriptionMatch = Regex.Match(ConnectionDescription, ComponentPattern, RegexOptions.IgnoreCase)
                                        If DescriptionMatch.Success Then
                                            ' Colons become spaces and are trimmed, so ": ABC"
                                            ' gives "ABC".
                                            ConnectionDescription = DescriptionMatch.Value.Replace(":"c, " "c).Trim()
                                            IsComponent = True
                                            ' The probe head is built from the item that precedes
                                            ' the new component, once that item has collected more
                                            ' than one joint.
                                            If CurrentItem.JointDictionary.Count > 1 Then
                                                objProbeData.ProbeHead = New Common.PCDmis.ProbeData.ProbeHead(CurrentItem)
                                            End If
                                        End If
                                    Else
                                        CurrentItem.JointDictionary.Add(ConnectionDescription)
                                    End If
                                End If
                                If IsComponent OrElse IsTip Then
                                    ' For a tip such as "2: ABC", the text after the last colon
                                    ' ("ABC") is joined to the component type from CurrentItem.
                                    ' Components have no colon left, so their whole name is kept.
                                    ' Without a current item the description stays unchanged.
                                    Dim DescriptionParts As String() = ConnectionDescription.Split(":"c, StringSplitOptions.None)
                                    If CurrentItem IsNot Nothing AndAlso DescriptionParts IsNot Nothing AndAlso DescriptionParts.Length > 0 Then
                                        ConnectionDescription = DescriptionParts(DescriptionParts.Length - 1).Trim() & " " & CurrentItem.GetComponentType(ConnectionDescription, ParentItem)
                                    End If
                                End If
                            End If
                            If IsComponent OrElse IsTip Then
                                Dim LinesOfItem As List(Of String) = Nothing
                                ' The final description has to be a key of LinesPerItemDictionary;
                                ' this is how each connection is tied to its definition lines.
                                If objProbeData.LinesPerItemDictionary.TryGetValue(ConnectionDescription, LinesOfItem) Then
                                    If IsComponent Then
                                        ' A new component is chained to the previous current item
                                        ' and stored under its connection index, which is unique
                                        ' for each pass.
                                        CurrentItem = New ProbedatItem(ConnectionDescription, LinesOfItem, CurrentItem)
                                        objProbeData.CurrentProbeItemsDictionary.Add(CStr(i), CurrentItem)
                                    ElseIf IsTip Then
                                        Dim ProbeTip As New Common.PCDmis.ProbeData.Tip(LinesOfItem, CurrentItem, objProbe.ConnectionDescription(i).Trim())
                                        ' Tips are keyed by tip number. Dictionary.Add throws on a
                                        ' duplicate number, and the Catch then ends the whole
                                        ' handler.
                                        objProbeData.CurrentProbeTipsDictionary.Add(ProbeTip.Tipnummer, ProbeTip)
                                        ' When the parent has consumed as many connections as it
                                        ' has, its branch is finished and the top of the stack is
                                        ' popped. The walk then goes on from the new top, if any.
                                        If ParentItem IsNot Nothing AndAlso ParentItem.ConnectDictionary.Count = ParentItem.iConnectionAddress Then
                                            OpenItems.Remove(OpenItems.Last())
                                        End If
                                        If OpenItems.Count > 0 Then
                                            ParentItem = OpenItems.Last()
                                            CurrentItem = ParentItem
                                        End If
                                    End If
                                Else
                                    MissingComponents.Add(ConnectionDescription)
                                    Exit For
                                End If
                            End If
                            Trace.WriteLine("ConnectionDescription = " & ConnectionDescription)
                        Next
                        ' An unresolved component clears the NORRALOR offsets and probe file name,
                        ' so no stale values remain. The Return also skips the workspace clearing
                        ' at the end.
                        If MissingComponents.Count > 0 Then
                            s_dialogService.ShowError("Compenent not found : " & MissingComponents(0).ToString() & Environment.NewLine & Environment.NewLine & "Please verify that the usrprobe.dat file is present in the PC-DMIS ProgramData directory (C:\ProgramData\Hexagon\PC-DMIS\...) and that it contains the requested component.", "Command_SelectProbeFile")
                            VM_CSVSettingsNORRALOR.ClearProbeOffset()
                            VM_CSVSettingsNORRALOR.ProbeFileName = Nothing
                            Return
                        End If
                        ' On failure the thrown exception is reported by the outer Catch. Offsets
                        ' are not cleared on this path, and the workspace lists stay as they are.
                        If Not objProbeData.FindTipOffsetsNew() Then
                            Throw New Exception("Could not compote the Offset from Sensor to Arm")
                        End If
                        Dim ProbeTips As PCDLRN.Tips = objProbe.Tips
                        Tip_T1A0B0 = ProbeTips.Item("T1A0B0")
                        Tip_T2A0B0 = ProbeTips.Item("T2A0B0")
                        Tip_T3A0B0 = ProbeTips.Item("T3A0B0")
                        ' Offsets are cleared before they are set, so a tip missing from the probe
                        ' leaves its offsets empty.
                        VM_CSVSettingsNORRALOR.ClearProbeOffset()
                        VM_CSVSettingsNORRALOR.ResolutionBAxis = objProbeData.ProbeHead.AutojointB.Resulution
                        ' Example: resolution 2.5 and multiplier 3 give an increment of 7.5. CInt
                        ' rounds the multiplier half to even, so 2.5 becomes 2.
                        VM_CSVSettingsNORRALOR.InkrementB = VM_CSVSettingsNORRALOR.ResolutionBAxis * CInt(VM_CSVSettingsNORRALOR.MultiplikantInkrementB)
                        ' The arm point is the raw tip XYZ. The taster point is the arm point
                        ' minus OffsetSensorZuArm and is set only when the parsed tips contain
                        ' number 1.
                        If Tip_T1A0B0 IsNot Nothing Then
                            TipXYZ = Tip_T1A0B0.XYZ
                            VM_CSVSettingsNORRALOR.OffsetArmPoint_T1A0B0 = New Common.Math.WAI.Point(TipXYZ)
                            Dim OffsetPoint_T1 As New Common.Math.WAI.Point(TipXYZ)
                            Dim Tip1 As Common.PCDmis.ProbeData.Tip = Nothing
                            If objProbeData.CurrentProbeTipsDictionary.TryGetValue(1, Tip1) Then
                                VM_CSVSettingsNORRALOR.OffsetTasterPoint_T1A0B0 = VM_CSVSettingsNORRALOR.OffsetArmPoint_T1A0B0 - objProbeData.OffsetSensorZuArm
                            End If
                        End If
                        ' Same calculation as for tip 1, keyed by tip number 2.
                        If Tip_T2A0B0 IsNot Nothing Then
                            TipXYZ = Tip_T2A0B0.XYZ
                            VM_CSVSettingsNORRALOR.OffsetArmPoint_T2A0B0 = New Common.Math.WAI.Point(TipXYZ)
                            Dim OffsetPoint_T2 As New Common.Math.WAI.Point(TipXYZ)
                            Dim Tip2 As Common.PCDmis.ProbeData.Tip = Nothing
                            If objProbeData.CurrentProbeTipsDictionary.TryGetValue(2, Tip2) Then
                                VM_CSVSettingsNORRALOR.OffsetTasterPoint_T2A0B0 = VM_CSVSettingsNORRALOR.OffsetArmPoint_T2A0B0 - objProbeData.OffsetSensorZuArm
                            End If
                        End If
                        ' Same calculation as for tip 1, keyed by tip number 3.
                        If Tip_T3A0B0 IsNot Nothing Then
                            TipXYZ = Tip_T3A0B0.XYZ
                            VM_CSVSettingsNORRALOR.OffsetArmPoint_T3A0B0 = New Common.Math.WAI.Point(TipXYZ)
                            Dim OffsetPoint_T3 As New Common.Math.WAI.Point(TipXYZ)
                            Dim Tip3 As Common.PCDmis.ProbeData.Tip = Nothing
                            If objProbeData.CurrentProbeTipsDictionary.TryGetValue(3, Tip3) Then
                                VM_CSVSettingsNORRALOR.OffsetTasterPoint_T3A0B0 = VM_CSVSettingsNORRALOR.OffsetArmPoint_T3A0B0 - objProbeData.OffsetSensorZuArm
                            End If
                        End If
                        objPartProgram.Probes.Visible = False
                    End If
                End If
                ' Runs after a successful parse and also when no program or file was available.
                ' The cast needs the collection to be a Collection(Of
                ' ViewModel_FeatureAndOperation) or derived from it; otherwise the Catch reports
                ' the InvalidCastException.
                VM_AvalonWorkspace._files.Clear()
                CType(VM_AvalonWorkspace.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder, System.Collections.ObjectModel.Collection(Of ViewModel_FeatureAndOperation)).Clear()
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "Command_SelectProbeFile")
            End Try
        End Sub

        ''' <summary>
        ''' Works like the IPD chooser but for XML standard-part files. EnsureFileExists keeps the
        ''' dialog from returning a path that does not exist, and the result goes back into
        ''' VM_CSVSettings, the same object the default came from.
        ''' </summary>
        Private Sub OnClickExecute_SelectStandardPartFile()
            Try
                Trace.WriteLine("Command_SelectStandardPartFile")
                Dim FI_StandardPart As FileInfo = Nothing
                Dim DI_StandardPart As DirectoryInfo = Nothing
                Dim StandardPartFileName As String = VM_CSVSettings.DefaultStandardPartFileName
                If String.IsNullOrWhiteSpace(StandardPartFileName) Then
                    FI_StandardPart = New FileInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Default.xml")
                    DI_StandardPart = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                Else
                    FI_StandardPart = Get_LastUsedFileName(StandardPartFileName, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                    DI_StandardPart = Get_LastUsedDirectoryName(FI_StandardPart.DirectoryName, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                End If
                Dim FI_Selected As FileInfo = s_fileDialogService.PickOpenFile(New FileDialogOptions With {
                    .Title = Localize.ToolTip.Normteil_Datei,
                    .InitialDirectory = DI_StandardPart,
                    .DefaultFileName = FI_StandardPart.Name,
                    .DefaultExtension = ".xml",
                    .FilterDisplayName = s_localizationService.GetString("Normteil_Datei_Filter"),
                    .FilterPattern = "*.xml",
                    .EnsureFileExists = True})
                If FI_Selected IsNot Nothing Then
                    FI_StandardPart = FI_Selected
                    VM_CSVSettings.DefaultStandardPartFileName = FI_StandardPart.FullName
                End If
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "OnClickExecute_SelectIPDFile")
            End Try
        End Sub

#End Region 'Commands

#Region "Get_LastUsedFileNames"

#End Region 'Get_LastUsedFileNames

#Region ".....Get_LastUsedDirectoryName(String)"

        ''' <summary>
        ''' Drops the CSV entry named by FI_RecentFileCSV from the given list when that file no
        ''' longer exists on disk; existing files are left in the list.
        ''' </summary>
        Private Sub OnClickExecute_UpdateRecentFileListCSV(RecentFileList As RecentFileList)
            Dim NameOfFunction = $"{NameOf(ViewModel_Workspace)} - {NameOf(Command_UpdateRecentFileListCSV)}"
            Try
                If FI_RecentFileCSV.Exists = False Then
                    RecentFileList.RemoveFile(FI_RecentFileCSV.FullName)
                End If
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, NameOfFunction)
            End Try

        End Sub

#End Region  '.....Get_LastUsedDirectoryName(String)

#Region ".....Get_LastUsedDirectoryName(String)"

        ''' <summary>
        ''' Drops the IPP DMS entry named by FI_RecentFileIPPDMS from the given list when that file
        ''' no longer exists; the list passed in is the one edited.
        ''' </summary>
        Private Sub OnClickExecute_UpdateRecentFileListIPPDMS(RecentFileList As RecentIppDmsFileList)
            Dim NameOfFunction = $"{NameOf(ViewModel_Workspace)} - {NameOf(Command_UpdateRecentFileListIPPDMS)}"
            Try
                If FI_RecentFileIPPDMS.Exists = False Then
                    RecentFileList.RemoveFile(FI_RecentFileIPPDMS.FullName)
                End If
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, NameOfFunction)
            End Try
        End Sub

#End Region  '.....Get_LastUsedDirectoryName(String)

    End Class

End Namespace
