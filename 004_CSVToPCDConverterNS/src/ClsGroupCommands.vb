' Finds labelled ranges of feature commands in the part program opened through PCDLRN and wraps
' each range in a group command; it can also expand, collapse or delete all such group commands.
' FindCommandsToGroupAsync must run first on the same instance. It sets i_Firma and fills
' i_GroupsToWrite and i_Group321AlignmentToWrite with the unique IDs of start and end labels.
' GroupThePartProgramAsync then inserts an ALIGNMENT_G_321 command before each start label and an
' ENDMES_1 command after each end label. Each of the five async methods works inside Task.Run,
' calls ClsWritePCDCommands.InitializePCD with the shared i_PCD, i_Pp and i_Cmds fields, and does
' nothing more when that call returns False. Option Compare Text makes the = string tests here
' case-insensitive, while String.Equals and the regular expressions stay case-sensitive.
Option Compare Text

Imports CSVConverter.Common
Imports CSVConverter.DataAccessFromXMLFile
Imports CSVConverter.ViewModel
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.Localization
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.WpfCustomControlLib
Imports PCDLRN
Imports System.Diagnostics
Imports System.Text.RegularExpressions
Imports System.Threading

Public Class ClsGroupCommands
    ''' <summary>
    ''' The view model fields are assigned again at the start of every async method, so a call never
    ''' depends on view models left behind by an earlier call.
    ''' </summary>
    Private i_VM_MainWindow As CSVToPCDConverter_NS.ViewModel.ViewModel_MainWindow
    Private i_VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    ''' <summary>
    ''' The async methods pass i_PCD, i_Pp and i_Cmds to InitializePCD and use them only when it
    ''' returns True. i_cmd is reused as a moving cursor over the command list while groups are
    ''' written or deleted.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    Private i_cmd As PCDLRN.Command
    ''' <summary>
    ''' Assigned by the second constructor and again by every async method from its VM_CSVFeatures
    ''' argument. The company, IsPCDVisible and the localized status texts are read from it.
    ''' </summary>
    Private CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures

    ''' <summary>
    ''' Regular groups queued by FindCommandsToGroupAsync in program order, each holding start and
    ''' end label UIDs and a GroupID. The list is created only in that method, so
    ''' GroupThePartProgramAsync needs a search on the same instance first.
    ''' </summary>
    Private i_GroupsToWrite As List(Of PCDMISGroup)
    ''' <summary>
    ''' The single 321 alignment group, replaced by a new PCDMISGroup at the start of each search
    ''' and filled only in the VWGK, BMW and AUDI branch.
    ''' </summary>
    Private i_Group321AlignmentToWrite As PCDMISGroup
    ''' <summary>
    ''' UIDs of all ALIGNMENT_G_321 and ENDMES_1 commands, gathered by DeleteGroupsAsync and cleared
    ''' at the start of each delete run.
    ''' </summary>
    Private ReadOnly i_ListOfGroupsCommands As New List(Of ClsUID)
    ''' <summary>
    ''' UIDs of SET_ACTIVE_TIP commands that DeleteGroupsAsync appends during its first scan.
    ''' </summary>
    Private ReadOnly i_ListOfTipCommands As New List(Of ClsUID)
    ''' <summary>
    ''' Set only by FindCommandsToGroupAsync. GroupThePartProgramAsync uses it to choose the _TELRILIN or
    ''' _GRP suffix.
    ''' </summary>
    Private i_Firma As Common.CommonEnumerations.ENUM_COMPANIES

    ''' <summary>
    ''' Leaves every field unset; each async method supplies its view models when it runs.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Stores the features view model. These fields are private, and every async method overwrites
    ''' the field with its own argument, so the stored value is read only until one of them runs.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
        Dim msg As String = $"{NameOf(ClsExportToFumFile)} - Sun New()"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
        Catch ex As Exception
            ' An error is shown in a warning box instead of being rethrown, so construction
            ' completes either way.
            CustomMessageBox.Show($"{ex.Message}", msg, Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Walks every command once, in program order, as a small state machine: a group label sets the
    ''' current GroupID, a start label opens a range and records its UID, and an end label closes
    ''' the range and queues it. PCDmisgroup1 holds the regular range being built and
    ''' PCDMISgroup321Alignment holds the alignment, and both carry over from one command to the
    ''' next. Progress is reported with the 1-based command index. Cancelling stops the scan but
    ''' keeps the groups queued so far.
    ''' </summary>
    Public Async Function FindCommandsToGroupAsync(VM_CSVFeatures As ViewModel_CSVFeatures,
                                                   Optional progress As IProgress(Of Integer) = Nothing,
                                                   Optional cancellationToken As CancellationToken = Nothing) As Task
        ' The token is also passed to Task.Run, so a token that is already cancelled ends the
        ' awaited task as cancelled without running the body.
        Await Task.Run(Sub()

                           CSVFeaturesPresenter = VM_CSVFeatures
                           i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
                           i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar

                           ' Earlier results of this instance are dropped here, and the list is
                           ' cleared once more just before the scan.
                           i_Group321AlignmentToWrite = New PCDMISGroup

                           i_GroupsToWrite = New List(Of PCDMISGroup)
                           Dim j_ClsWritePCDCommands As New ClsWritePCDCommands(VM_CSVFeatures)
                           ' All PCDLRN work below depends on InitializePCD returning True;
                           ' otherwise the search ends with no queued groups.
                           Dim initializePCD As Boolean = j_ClsWritePCDCommands.InitializePCD(i_PCD,
                                                                                           i_Pp,
                                                                                           i_Cmds,
                                                                                           VM_CSVFeatures)
                           If initializePCD Then

                               i_PCD.Maximize()
                               ' The application window is always maximized first, and is then
                               ' hidden only when the settings ask for it.
                               If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then i_PCD.Visible = False

                               'Change the text of the activity
                               i_VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Activity_SearchingForGroups
                               ' The bar ends with the command count as its maximum, matching the
                               ' 1-based index reported inside the loop.
                               With i_VM_StatusBar.ProgressBar
                                   .IsIndeterminate = False
                                   .Maximum = 1
                                   .Maximum = i_Cmds.Count
                                   .Visibility = Windows.Visibility.Visible
                               End With
                               i_VM_StatusBar.Progress.Visibility = Windows.Visibility.Visible

                               ' The company picks the label patterns used here and, later, the
                               ' suffix that GroupThePartProgramAsync writes.
                               i_Firma = CSVFeaturesPresenter.VM_CSVSettings.Firma
                               Dim matchCollection As MatchCollection = Nothing
                               Dim PCDMISgroup1 As New PCDMISGroup
                               Dim PCDMISgroup321Alignment As PCDMISGroup = Nothing
                               Dim regexString1 As String = String.Empty
                               Dim regexStringForStartPartOf321Alignment As String = String.Empty
                               Dim regexStringForEndPartOf321Alignment As String = String.Empty
                               Dim regexStringForEndPartOfAlignmentGroup As String = String.Empty

                               ' regexString1 finds group labels, and the other two patterns find
                               ' start and end labels, each in its own Regex below. In the
                               ' VW-style patterns the | splits the whole expression, so a match
                               ' is either the PatternVWMP text followed by _VWG, _S or _E, or the
                               ' plain WKS_ALIGNMENT_ literal.
                               Select Case i_Firma
                                   Case ENUM_COMPANIES.VWGK,
                                    ENUM_COMPANIES.BMW,
                                    ENUM_COMPANIES.AUDI
                                       Dim reg = RegexPattern.PatternVWMP

                                       regexString1 = $"{reg}[_][V][W][G]|WKS_ALIGNMENT_TELRILIN"

                                       'finding first part of the alignment
                                       regexStringForStartPartOf321Alignment = $"{reg}[_][S]|WKS_ALIGNMENT_S"

                                       'finding the last part of the alignment
                                       regexStringForEndPartOf321Alignment = $"{reg}[_][E]|WKS_ALIGNMENT_E"

                                   ' For Lanromex, ready-made label patterns are taken from
                                   ' RegexPattern, and regexString1 ends up holding the
                                   ' group-label pattern.
                                   Case ENUM_COMPANIES.Lanromex
                                       regexString1 = RegexPattern.PatternLanromexFeature
                                       regexString1 = RegexPattern.m_PatternLanromexID_Label_GRP

                                       'finding first part of the alignment
                                       regexStringForStartPartOf321Alignment = RegexPattern.m_PatternLanromexID_Label_S

                                       'finding the last part of the alignment
                                       regexStringForEndPartOf321Alignment = RegexPattern.m_PatternLanromexID_Label_E
                                   ' Any other company ends the task body before the scan, leaving
                                   ' nothing queued to write.
                                   Case Else
                                       Return
                               End Select

                               i_GroupsToWrite.Clear()
                               ' Commands are read by index from 1 to Count; the scan adds or
                               ' removes nothing, so the indexes stay stable.
                               For i = 1 To i_Cmds.Count
                                   If cancellationToken.IsCancellationRequested Then Exit For
                                   If Not progress Is Nothing Then progress.Report(i)
                                   Dim j_cmd = i_Cmds.Item(i)
                                   ' Commands without an ID cannot carry a label and are passed
                                   ' over.
                                   If Not j_cmd.ID = "" Then
                                       ' Only these two command types can carry labels; every
                                       ' other type passes through without touching any state.
                                       Select Case j_cmd.Type
                                           ' Group start commands written by
                                           ' GroupThePartProgramAsync also have type
                                           ' ALIGNMENT_G_321, with IDs ending in _TELRILIN or _GRP. On
                                           ' a rerun they match regexString1 here, before any
                                           ' start or end label is looked at.
                                           Case OBTYPE.TOLERANCE_DIMENSIONAL_POSITION,
                                            OBTYPE.ALIGNMENT_G_321

                                               ' Step one, the group label. Exactly one match is
                                               ' needed, and it must start at position 0 of the ID,
                                               ' so a pattern found further inside an ID does not
                                               ' count.
                                               Dim r = New Regex(regexString1)
                                               matchCollection = r.Matches(j_cmd.ID)
                                               If matchCollection.Count = 1 Then
                                                   Dim match = matchCollection(0)
                                                   ' The VWGK, BMW and AUDI cases tell the literal
                                                   ' WKS_ALIGNMENT_TELRILIN apart from other group
                                                   ' labels; Lanromex has only regular groups.
                                                   Select Case i_Firma
                                                       Case ENUM_COMPANIES.VWGK,
                                                        ENUM_COMPANIES.BMW,
                                                        ENUM_COMPANIES.AUDI
                                                           ' A group label only records the current group ID
                                                           ' and skips the start and end checks for this
                                                           ' command. The literal WKS_ALIGNMENT_TELRILIN marks the
                                                           ' 321 alignment as grouped already.
                                                           If match.Index = 0 Then
                                                               If String.Equals(matchCollection(0).Value, "WKS_ALIGNMENT_TELRILIN") Then
                                                                   ' On a rerun the written group command comes before
                                                                   ' WKS_ALIGNMENT_S, so this grouped object also
                                                                   ' receives the later start and end UIDs. It is still
                                                                   ' handed to i_Group321AlignmentToWrite at the end
                                                                   ' label, and GroupThePartProgramAsync skips it
                                                                   ' because of the flag.
                                                                   PCDMISgroup321Alignment = New PCDMISGroup With {
                                                                           .GroupID = j_cmd.ID,
                                                                           .IsGroupedAlready = True
                                                                       }
                                                                   Continue For
                                                               End If
                                                               ' Any other group label becomes the current GroupID,
                                                               ' against which the 12-character check below
                                                               ' compares the labels that follow.
                                                               PCDMISgroup1.GroupID = j_cmd.ID
                                                               Continue For
                                                           End If
                                                       Case ENUM_COMPANIES.Lanromex
                                                           ' Lanromex group labels only need to match at
                                                           ' position 0 to become the current GroupID.
                                                           If match.Index = 0 Then
                                                               PCDMISgroup1.GroupID = j_cmd.ID
                                                               Continue For
                                                           End If
                                                   End Select
                                               End If

                                               ' Step two runs for every labelled command that did
                                               ' not stop at step one, including start and end
                                               ' labels. When the first 12 characters of the last
                                               ' group label equal those of this ID, the range was
                                               ' grouped in an earlier run. For example, a group
                                               ' label and a following 16-character start label
                                               ' that share their first 12 characters set
                                               ' IsGroupedAlready, and that start label then opens
                                               ' no new group. IDs shorter than 12 characters leave
                                               ' the flag as it was, so it carries forward.
                                               If Not PCDMISgroup1.GroupID Is Nothing Then
                                                   If j_cmd.ID.Length >= 12 Then
                                                       If String.Equals(PCDMISgroup1.GroupID.Substring(0, 12), j_cmd.ID.Substring(0, 12)) Then
                                                           PCDMISgroup1.IsGroupedAlready = True
                                                       Else
                                                           PCDMISgroup1.IsGroupedAlready = False
                                                       End If
                                                   End If
                                               End If

                                               ' Step three, the start label. In the VW-style
                                               ' branch, a 15-character WKS_ALIGNMENT_S opens the
                                               ' 321 alignment. A 16-character match opens a
                                               ' regular group unless step two found it grouped
                                               ' already. A match that passes neither test falls
                                               ' through to the end-label check.
                                               Dim rFirst As New Regex(regexStringForStartPartOf321Alignment)
                                               matchCollection = rFirst.Matches(j_cmd.ID)

                                               If matchCollection.Count = 1 Then
                                                   Dim match = matchCollection(0)
                                                   Select Case i_Firma
                                                       Case ENUM_COMPANIES.VWGK,
                                                        ENUM_COMPANIES.BMW,
                                                        ENUM_COMPANIES.AUDI
                                                           If match.Index = 0 AndAlso
                                                              j_cmd.ID.Length = 15 AndAlso
                                                              String.Equals(matchCollection(0).Value, "WKS_ALIGNMENT_S") Then

                                                               ' The alignment holder is created here on demand, or
                                                               ' reused when a WKS_ALIGNMENT_TELRILIN command has
                                                               ' already created it as grouped.
                                                               If PCDMISgroup321Alignment Is Nothing Then PCDMISgroup321Alignment = New PCDMISGroup

                                                               ' GetUniqueID writes the UID halves into the Hi and
                                                               ' Lo arguments. The UID is kept so that
                                                               ' GroupThePartProgramAsync can find this label again
                                                               ' after other commands have been inserted around it.
                                                               j_cmd.GetUniqueID(PCDMISgroup321Alignment.UidGroupStart.Hi,
                                                                                 PCDMISgroup321Alignment.UidGroupStart.Lo)

                                                               PCDMISgroup321Alignment.StartLabelID = j_cmd.ID 'without position label

                                                               Continue For
                                                           ElseIf match.Index = 0 AndAlso
                                                              j_cmd.ID.Length = 16 AndAlso
                                                              Not PCDMISgroup1.IsGroupedAlready Then

                                                               ' A new PCDMISGroup replaces the current one, so
                                                               ' values set on the previous object do not carry
                                                               ' into this range. A group that is already queued
                                                               ' keeps its own object in i_GroupsToWrite.
                                                               PCDMISgroup1 = New PCDMISGroup

                                                               'hier den Uid eintragen
                                                               j_cmd.GetUniqueID(PCDMISgroup1.UidGroupStart.Hi,
                                                                                 PCDMISgroup1.UidGroupStart.Lo)

                                                               PCDMISgroup1.StartLabelID = j_cmd.ID 'without position label

                                                               Continue For
                                                           End If
                                                       Case ENUM_COMPANIES.Lanromex
                                                           ' Lanromex start labels need only match at position
                                                           ' 0; their length is not checked, only the grouped
                                                           ' flag.
                                                           If match.Index = 0 Then
                                                               If Not PCDMISgroup1.IsGroupedAlready Then
                                                                   PCDMISgroup1 = New PCDMISGroup

                                                                   'hier den Uid eintragen
                                                                   j_cmd.GetUniqueID(PCDMISgroup1.UidGroupStart.Hi,
                                                                                     PCDMISgroup1.UidGroupStart.Lo)

                                                                   PCDMISgroup1.StartLabelID = j_cmd.ID 'without position label

                                                                   Continue For
                                                               End If
                                                           End If
                                                   End Select
                                               End If

                                               ' Step four, the end label. The UID is always taken
                                               ' from the end label itself, not from a command
                                               ' after it.
                                               Dim rLast As New Regex(regexStringForEndPartOf321Alignment)
                                               matchCollection = rLast.Matches(j_cmd.ID)
                                               If matchCollection.Count = 1 Then
                                                   Dim match As Match = matchCollection(0)
                                                   Select Case i_Firma
                                                       Case ENUM_COMPANIES.VWGK,
                                                        ENUM_COMPANIES.BMW,
                                                        ENUM_COMPANIES.AUDI
                                                           If match.Index = 0 Then

                                                               ' The alignment end is taken only when a start label
                                                               ' or a TELRILIN command created the alignment holder
                                                               ' first. Otherwise even WKS_ALIGNMENT_E goes to the
                                                               ' regular-group branch, where its 15 characters keep
                                                               ' it from being queued.
                                                               If Not PCDMISgroup321Alignment Is Nothing AndAlso String.Equals(matchCollection(0).Value, "WKS_ALIGNMENT_E") Then
                                                                   If String.Equals(matchCollection(0).Value, "WKS_ALIGNMENT_E") Then

                                                                       'hier den Uid eintragen
                                                                       j_cmd.GetUniqueID(PCDMISgroup321Alignment.GroupEndAt.Hi,
                                                                                         PCDMISgroup321Alignment.GroupEndAt.Lo)

                                                                       PCDMISgroup321Alignment.EndLabelID = j_cmd.ID 'without position label
                                                                       ' GroupID is the end label minus its last two
                                                                       ' characters. For example, WKS_ALIGNMENT_E (15
                                                                       ' characters) gives WKS_ALIGNMENT, which is written
                                                                       ' as WKS_ALIGNMENT_TELRILIN. The next search matches that
                                                                       ' in regexString1 and sets IsGroupedAlready, so the
                                                                       ' alignment is not grouped twice.
                                                                       With PCDMISgroup321Alignment
                                                                           If Not .IsGroupedAlready Then
                                                                               If Not .StartLabelID Is Nothing Then
                                                                                   If j_cmd.ID.Length = 15 Then
                                                                                       .GroupID = j_cmd.ID.ToString.Substring(0, j_cmd.ID.Length - 2)
                                                                                   End If
                                                                               End If
                                                                           End If
                                                                       End With

                                                                       ' The alignment is handed over even when it is
                                                                       ' grouped already, because GroupThePartProgramAsync
                                                                       ' checks IsGroupedAlready itself before writing.
                                                                       i_Group321AlignmentToWrite = PCDMISgroup321Alignment

                                                                       Continue For
                                                                   End If
                                                               Else
                                                                   'hier den Uid eintragen
                                                                   j_cmd.GetUniqueID(PCDMISgroup1.GroupEndAt.Hi,
                                                                                      PCDMISgroup1.GroupEndAt.Lo)

                                                                   PCDMISgroup1.EndLabelID = j_cmd.ID 'without position label
                                                                   With PCDMISgroup1
                                                                       If Not .IsGroupedAlready Then
                                                                           If Not .StartLabelID Is Nothing Then
                                                                               ' For example, a 16-character end label gives a
                                                                               ' 14-character GroupID, which
                                                                               ' GroupThePartProgramAsync writes with _TELRILIN as
                                                                               ' a 23-character ID.
                                                                               If j_cmd.ID.Length = 16 Then
                                                                                   .GroupID = j_cmd.ID.ToString.Substring(0, j_cmd.ID.Length - 2)
                                                                                   ' The same object stays in PCDMISgroup1, so later
                                                                                   ' labels still see its StartLabelID and flag until
                                                                                   ' the next start label replaces it.
                                                                                   i_GroupsToWrite.Add(PCDMISgroup1)
                                                                               End If
                                                                           End If
                                                                       End If
                                                                   End With
                                                                   Continue For
                                                               End If
                                                           End If
                                                       ' For Lanromex, neither the match position nor the label
                                                       ' length is checked here. The end UID is always
                                                       ' stored, and the group is queued only when a start
                                                       ' was seen and it is not grouped yet.
                                                       Case ENUM_COMPANIES.Lanromex
                                                           'hier den Uid eintragen
                                                           j_cmd.GetUniqueID(PCDMISgroup1.GroupEndAt.Hi,
                                                                              PCDMISgroup1.GroupEndAt.Lo)

                                                           PCDMISgroup1.EndLabelID = j_cmd.ID 'without position label
                                                           With PCDMISgroup1
                                                               If Not .IsGroupedAlready Then
                                                                   If Not .StartLabelID Is Nothing Then
                                                                       ' Lanromex GroupID is the end label minus its last two
                                                                       ' characters, written later with _GRP.
                                                                       .GroupID = j_cmd.ID.ToString.Substring(0, j_cmd.ID.Length - 2)
                                                                       ' A Lanromex end label of any length is accepted
                                                                       ' here, so the GroupID length follows the label.
                                                                       i_GroupsToWrite.Add(PCDMISgroup1)
                                                                   End If
                                                               End If
                                                           End With
                                                   End Select
                                               End If
                                       End Select
                                   End If
                               Next
                           End If
                       End Sub, cancellationToken)
    End Function

    ''' <summary>
    ''' Writes the group commands for the search results. Each queued group gets an ALIGNMENT_G_321
    ''' command directly before its start label and an ENDMES_1 command directly after its end
    ''' label; the 321 alignment follows, unless it is grouped already. It relies on
    ''' FindCommandsToGroupAsync having run on this instance, because i_GroupsToWrite and i_Firma
    ''' are set only there. Every new group is left with toggle value 1, the value
    ''' CollapseGroupsAsync sets.
    ''' </summary>
    Public Async Function GroupThePartProgramAsync(VM_CSVFeatures As ViewModel_CSVFeatures,
                                                   Optional progress As IProgress(Of Integer) = Nothing,
                                                   Optional cancellationToken As CancellationToken = Nothing) As Task
        Await Task.Run(Sub()

                           CSVFeaturesPresenter = VM_CSVFeatures
                           i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
                           i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar

                           Dim j_ClsWritePCDCommands As New ClsWritePCDCommands(VM_CSVFeatures)
                           Dim initializePCD As Boolean = j_ClsWritePCDCommands.InitializePCD(i_PCD,
                                                                                               i_Pp,
                                                                                               i_Cmds,
                                                                                               VM_CSVFeatures)
                           If initializePCD Then

                               i_PCD.Maximize()
                               If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then i_PCD.Visible = False

                               ' The bar covers the queued groups, and the loop reports each
                               ' group's 0-based list index.
                               With i_VM_StatusBar.ProgressBar
                                   .IsIndeterminate = False
                                   .Minimum = 1
                                   .Maximum = i_GroupsToWrite.Count
                                   .Value = 1
                                   .Visibility = Windows.Visibility.Visible
                               End With
                               i_VM_StatusBar.Progress.Text = String.Empty
                               i_VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Activity_WritingGroupCommandsFor

                               ' Groups are written in the order the search found them. Commands
                               ' are looked up again by UID at each step, because every insertion
                               ' shifts the indexes of the commands after it.
                               For Each group In i_GroupsToWrite
                                   ' Cancelling stops before the next group; groups already
                                   ' written stay in the program, and the alignment group is not
                                   ' written.
                                   If cancellationToken.IsCancellationRequested Then Return

                                   Dim uidOfLastWrittenGroupCommand As New ClsUID
                                   Dim index As Integer = i_GroupsToWrite.IndexOf(group)
                                   If Not progress Is Nothing Then progress.Report(index)
                                   If index > 0 Then
                                       uidOfLastWrittenGroupCommand.Hi = i_GroupsToWrite(index - 1).WrittenGroupEndAt.Hi
                                       uidOfLastWrittenGroupCommand.Lo = i_GroupsToWrite(index - 1).WrittenGroupEndAt.Lo
                                   End If

                                   ' A start label that can no longer be found ends the loop, so
                                   ' later groups are not written, but the 321 alignment below is
                                   ' still handled.
                                   i_cmd = i_Cmds.FindByUniqueID(group.UidGroupStart.Hi, group.UidGroupStart.Lo)
                                   If i_cmd Is Nothing Then Exit For

                                   ' Prev steps i_cmd back to the command before the start label,
                                   ' so inserting after it puts the group command directly in
                                   ' front of the start label.
                                   i_cmd.Prev()

                                   i_Cmds.InsertionPointAfter(i_cmd)

                                   ' The new group start is an ALIGNMENT_G_321 command added at
                                   ' the insertion point set just above.
                                   i_cmd = i_Cmds.Add(OBTYPE.ALIGNMENT_G_321, True)
                                   ' The VWGK, AUDI and BMW cases get _TELRILIN and every other
                                   ' company gets _GRP. A 14-character GroupID therefore gives a
                                   ' 23- or 18-character ID, whose written form a later search
                                   ' treats as a group label.
                                   Select Case i_Firma
                                       Case ENUM_COMPANIES.VWGK,
                                            ENUM_COMPANIES.AUDI,
                                            ENUM_COMPANIES.BMW
                                           i_cmd.ID = $"{group.GroupID}_TELRILIN"
                                       Case Else
                                           i_cmd.ID = $"{group.GroupID}_GRP"
                                   End Select

                                   ' The written start's UID is kept so the command can be found
                                   ' again after the end command has been inserted.
                                   i_cmd.GetUniqueID(group.WrittenGroupStartAt.Hi,
                                                     group.WrittenGroupStartAt.Lo)


                                   'Platz für die Group-EndAt Commands einfügen
                                   i_cmd = i_Cmds.FindByUniqueID(group.GroupEndAt.Hi,
                                                                 group.GroupEndAt.Lo)
                                   ' The end command goes directly after the end label, so the
                                   ' group spans from its start label through its end label.
                                   i_Cmds.InsertionPointAfter(i_cmd)
                                   ' ENDMES_1 marks the end of the group; DeleteGroupsAsync
                                   ' removes commands of this type together with the starts.
                                   i_cmd = i_Cmds.Add(OBTYPE.ENDMES_1, True)

                                   i_cmd.GetUniqueID(group.WrittenGroupEndAt.Hi,
                                                     group.WrittenGroupEndAt.Lo)

                                   Dim indexOfGroup = i_GroupsToWrite.IndexOf(group)
                                   ' The start is looked up again because i_cmd now points at the
                                   ' new end command.
                                   i_cmd = i_Cmds.FindByUniqueID(group.WrittenGroupStartAt.Hi,
                                                                group.WrittenGroupStartAt.Lo)

                                   ' Toggle value 1 on the MC_ARRAY field is the value
                                   ' CollapseGroupsAsync also sets, so each new group starts in
                                   ' that state.
                                   i_cmd.SetToggleString(1, ENUM_FIELD_TYPES.MC_ARRAY, 0)

                               Next

                               ' The alignment is written after all regular groups, only when the
                               ' search did not mark it as grouped. If its start label is gone,
                               ' the method ends here.
                               If Not i_Group321AlignmentToWrite Is Nothing Then

                                   With i_Group321AlignmentToWrite
                                       If Not .IsGroupedAlready Then
                                           i_cmd = i_Cmds.FindByUniqueID(.UidGroupStart.Hi,
                                                                         .UidGroupStart.Lo)
                                           If i_cmd Is Nothing Then Return

                                           i_cmd.Prev()
                                           i_Cmds.InsertionPointAfter(i_cmd)
                                           i_cmd = i_Cmds.Add(OBTYPE.ALIGNMENT_G_321, True)
                                           ' Always _TELRILIN whatever the company, because only the
                                           ' VWGK/BMW/AUDI branch of the search fills this group.
                                           i_cmd.ID = $"{ .GroupID}_TELRILIN"

                                           ' The alignment start gets the same UID bookkeeping as
                                           ' a regular group, so it can be found again after its
                                           ' end command is inserted.
                                           i_cmd.GetUniqueID(.WrittenGroupStartAt.Hi,
                                                             .WrittenGroupStartAt.Lo)

                                           'Platz für die Group-EndAt Commands einfügen
                                           i_cmd = i_Cmds.FindByUniqueID(.GroupEndAt.Hi,
                                                                         .GroupEndAt.Lo)

                                           i_Cmds.InsertionPointAfter(i_cmd)
                                           i_cmd = i_Cmds.Add(OBTYPE.ENDMES_1, True)

                                           i_cmd.GetUniqueID(.WrittenGroupEndAt.Hi,
                                                             .WrittenGroupEndAt.Lo)

                                           i_cmd = i_Cmds.FindByUniqueID(.WrittenGroupStartAt.Hi,
                                                                         .WrittenGroupStartAt.Lo)

                                           ' The alignment is left in the same toggle state as the
                                           ' regular groups.
                                           i_cmd.SetToggleString(1, ENUM_FIELD_TYPES.MC_ARRAY, 0)


                                       End If
                                   End With
                               End If
                           End If
                       End Sub, cancellationToken)
    End Function

    ''' <summary>
    ''' Sets toggle value 2 on the MC_ARRAY field of every ALIGNMENT_G_321 command in the program,
    ''' in index order, reporting the 1-based index. It does not use the search results, so it also
    ''' reaches group commands written in earlier runs and any other command of that type.
    ''' Cancelling stops midway, and the commands before that point stay changed.
    ''' </summary>
    Public Async Function ExpandGroupsAsync(VM_CSVFeatures As ViewModel_CSVFeatures,
                                            Optional progress As IProgress(Of Integer) = Nothing,
                                            Optional cancellationToken As CancellationToken = Nothing) As Task
        Await Task.Run(Sub()

                           CSVFeaturesPresenter = VM_CSVFeatures
                           i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
                           i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar

                           Dim j_ClsWritePCDCommands As New ClsWritePCDCommands(VM_CSVFeatures)
                           Dim initializePCD As Boolean = j_ClsWritePCDCommands.InitializePCD(i_PCD,
                                                                                               i_Pp,
                                                                                               i_Cmds,
                                                                                               VM_CSVFeatures)
                           If initializePCD Then

                               i_PCD.Maximize()
                               If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then i_PCD.Visible = False

                               ' The bar ends with the command count as its maximum, matching the
                               ' reported index.
                               With i_VM_StatusBar.ProgressBar
                                   .IsIndeterminate = False
                                   .Maximum = 1
                                   .Maximum = i_Cmds.Count
                                   .Value = 1
                                   .Visibility = Windows.Visibility.Visible
                               End With

                               PresenterServices.SetCursorBusy(i_VM_MainWindow)

                               ' Nothing is inserted or removed here, so a plain index walk visits
                               ' each command exactly once.
                               For index = 1 To i_Cmds.Count
                                   If cancellationToken.IsCancellationRequested Then Exit For

                                   Dim command = i_Cmds.Item(index)
                                   Select Case command.Type
                                       Case OBTYPE.ALIGNMENT_G_321
                                           command.SetToggleString(2, ENUM_FIELD_TYPES.MC_ARRAY, 0)

                                   End Select

                                   If Not progress Is Nothing Then progress.Report(index)
                               Next
                           End If
                       End Sub, cancellationToken)

    End Function

    ''' <summary>
    ''' Same walk as ExpandGroupsAsync, but sets toggle value 1, the value GroupThePartProgramAsync
    ''' gives to new groups.
    ''' </summary>
    Public Async Function CollapseGroupsAsync(VM_CSVFeatures As ViewModel_CSVFeatures,
                                              Optional progress As IProgress(Of Integer) = Nothing,
                                              Optional cancellationToken As CancellationToken = Nothing) As Task
        Await Task.Run(Sub()

                           CSVFeaturesPresenter = VM_CSVFeatures
                           i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
                           i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar

                           Dim j_ClsWritePCDCommands As New ClsWritePCDCommands(VM_CSVFeatures)
                           Dim initializePCD As Boolean = j_ClsWritePCDCommands.InitializePCD(i_PCD,
                                                                                               i_Pp,
                                                                                               i_Cmds,
                                                                                               VM_CSVFeatures)
                           If initializePCD Then

                               i_PCD.Maximize()
                               If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then i_PCD.Visible = False

                               With i_VM_StatusBar.ProgressBar
                                   .IsIndeterminate = False
                                   .Maximum = 1
                                   .Maximum = i_Cmds.Count
                                   .Value = 1
                                   .Visibility = Windows.Visibility.Visible
                               End With

                               PresenterServices.SetCursorBusy(i_VM_MainWindow)

                               For index = 1 To i_Cmds.Count
                                   If cancellationToken.IsCancellationRequested Then Exit For

                                   Dim command = i_Cmds.Item(index)
                                   Select Case command.Type
                                       Case OBTYPE.ALIGNMENT_G_321
                                           command.SetToggleString(1, ENUM_FIELD_TYPES.MC_ARRAY, 0)

                                   End Select

                                   If Not progress Is Nothing Then progress.Report(index)
                               Next
                           End If
                       End Sub, cancellationToken)

    End Function

    ''' <summary>
    ''' Removes every ALIGNMENT_G_321 and ENDMES_1 command in four passes: collect UIDs, set toggle
    ''' 2 on each start, remove the ends, then remove the starts; the part is refreshed after that.
    ''' Every command of those two types is removed whatever its ID, not only those
    ''' GroupThePartProgramAsync wrote. Cancelling returns at once, so some commands may already be
    ''' gone and the part is not refreshed.
    ''' </summary>
    Public Async Function DeleteGroupsAsync(VM_CSVFeatures As ViewModel_CSVFeatures,
                                            Optional progress As IProgress(Of Integer) = Nothing,
                                            Optional cancellationToken As CancellationToken = Nothing) As Task
        Await Task.Run(Sub()

                           CSVFeaturesPresenter = VM_CSVFeatures
                           i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
                           i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar

                           Dim j_ClsWritePCDCommands As New ClsWritePCDCommands(VM_CSVFeatures)
                           Dim initializePCD As Boolean = j_ClsWritePCDCommands.InitializePCD(i_PCD,
                                                                                               i_Pp,
                                                                                               i_Cmds,
                                                                                               VM_CSVFeatures)
                           If initializePCD Then

                               i_PCD.Maximize()
                               If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then i_PCD.Visible = False

                               ' The status text and the bar are set before the first pass, which
                               ' scans every command.
                               i_VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.DeletingGroups

                               With i_VM_StatusBar.ProgressBar
                                   .IsIndeterminate = False
                                   .Maximum = 1
                                   .Maximum = i_Cmds.Count
                                   .Visibility = Windows.Visibility.Visible
                               End With
                               i_VM_StatusBar.Timer.Visibility = Windows.Visibility.Visible

                               i_ListOfGroupsCommands.Clear()
                               ' The first pass only records UIDs, because removing commands
                               ' during an index walk would shift the commands still to be
                               ' visited.
                               For idx = 1 To i_Cmds.Count
                                   If cancellationToken.IsCancellationRequested Then Return

                                   i_cmd = i_Cmds.Item(idx)
                                   Select Case i_cmd.Type
                                       ' Tip commands are recorded in their own list and are not
                                       ' removed by the passes below.
                                       Case OBTYPE.SET_ACTIVE_TIP
                                           Dim uid_tip As New PCDWrapper.ClsUID
                                           i_cmd.GetUniqueID(uid_tip.Hi,
                                                             uid_tip.Lo)
                                           i_ListOfTipCommands.Add(uid_tip)
                                       Case OBTYPE.ALIGNMENT_G_321,
                                            OBTYPE.ENDMES_1
                                           Dim uid = New PCDWrapper.ClsUID
                                           i_cmd.GetUniqueID(uid.Hi,
                                                             uid.Lo)
                                           i_ListOfGroupsCommands.Add(uid)

                                   End Select
                                   If Not progress Is Nothing Then progress.Report(idx)
                               Next

                               For Each uid In i_ListOfGroupsCommands
                                   If cancellationToken.IsCancellationRequested Then Return

                                   ' In the second pass every start gets toggle value 2, the value
                                   ' ExpandGroupsAsync uses, before anything is removed. UIDs that
                                   ' no longer resolve are skipped.
                                   Dim cmd = i_Cmds.FindByUniqueID(uid.Hi, uid.Lo)
                                   If cmd Is Nothing Then Continue For

                                   Select Case cmd.Type
                                       Case OBTYPE.ALIGNMENT_G_321
                                           cmd.SetToggleString(2, ENUM_FIELD_TYPES.MC_ARRAY, 0)

                                   End Select
                               Next

                               ' The third pass removes only ENDMES_1 commands; the empty
                               ' ALIGNMENT_G_321 case leaves the starts for the last pass.
                               For Each uid In i_ListOfGroupsCommands
                                   If cancellationToken.IsCancellationRequested Then Return

                                   Dim cmd = i_Cmds.FindByUniqueID(uid.Hi, uid.Lo)
                                   Select Case cmd.Type
                                       Case OBTYPE.ALIGNMENT_G_321
                                       Case OBTYPE.ENDMES_1
                                           cmd.Remove()
                                   End Select

                               Next

                               ' The fourth pass removes the group starts, skipping UIDs that no
                               ' longer resolve to a command.
                               For Each uid In i_ListOfGroupsCommands
                                   If cancellationToken.IsCancellationRequested Then Return

                                   Dim cmd = i_Cmds.FindByUniqueID(uid.Hi, uid.Lo)
                                   If cmd Is Nothing Then Continue For

                                   Select Case cmd.Type
                                       Case OBTYPE.ALIGNMENT_G_321
                                           cmd.Remove()
                                   End Select

                               Next

                               ' The part is refreshed only when all four passes have finished
                               ' without being cancelled.
                               i_Pp.RefreshPart()
                           End If
                       End Sub, cancellationToken)

    End Function

End Class
