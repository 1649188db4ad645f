Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports Common.BasisKlassen
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WriteToPCD
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports CSVToPCDConverter_NS.ViewModel

' The writers of Common.WriteToPCD whose signatures name the rows of this program. They write
' through the library's ClsWritePCDCommandsFromCSVFeature and update the rows.

Namespace Global.Common.WriteToPCD.WriteFeaturesToPP

    ''' <summary>Writes one CSV feature into the part program and marks its row as present.</summary>
    Public Class ClsSchreibeCSVFeature

        ''' <summary>
        ''' Writes the labels ID_S and ID_E (unless the program has them) and between them the probe
        ''' (when the settings ask for it) and the auto feature. Afterwards Cmd is the feature's command,
        ''' and the row has its UID, is present and no longer marked for writing.
        ''' </summary>
        ''' <param name="IsInsertAfterCmd">The commands go behind Cmd; otherwise at the current insertion point.</param>
        ''' <returns>False when the feature's command is not in the part program afterwards.</returns>
        Public Function Schreibe_CSVFeature(VM_Feature As ViewModel_FeatureAndOperation, CSVFeature As ClsCSVFeature, ByRef Cmd As PCDLRN.Command,
                                            IsInsertAfterCmd As Boolean, StatusBarInfo As ClsStatusBarInfo, Progress As IProgress(Of ClsStatusBarInfo)) As Boolean
            Dim cmds As PCDLRN.Commands = Cmd.Parent
            If IsInsertAfterCmd Then cmds.InsertionPointAfter(Cmd)
            Dim writer As New ClsWritePCDCommandsFromCSVFeature(CSVFeature, Nothing)
            Cmd = writer.CommandLabel.SchreibeLabels(Cmd)
            If CSVFeature.CSVSettings.IsWriteTip Then writer.Schreibe_Taster(Cmd, 2, CSVFeature.CSVSettings.InkrementB)
            writer.Schreibe_AutoFeature(Cmd)

            Dim written As PCDLRN.Command = cmds.Item(CSVFeature.ID)
            If written Is Nothing Then Return False
            Cmd = written
            VM_Feature.UidPCDCmd = New ClsUID(written, cmds)
            VM_Feature.IsAlreadyPresentInPP = True
            VM_Feature.IsMarkedForWriteIt = False

            Dim info As ClsStatusBarInfo = If(StatusBarInfo, New ClsStatusBarInfo())
            info.Message = CSVFeature.ID
            info.AnyKindOfObject = VM_Feature
            Progress?.Report(info)
            Return True
        End Function

    End Class

    ''' <summary>
    ''' Writes an operation between the labels of its own feature: its features, in the operation's
    ''' execution order and each between its own labels, then the operation's commands (the four
    ''' distances of a DIST, the midpoint of a SYM). Afterwards Cmd is the last command written.
    ''' </summary>
    Public Class ClsSchreibeOPR

        Private ReadOnly SchreibeCSVFeature As New ClsSchreibeCSVFeature

        ''' <returns>False when one of the features could not be written; the features after it are not written.</returns>
        Public Function Schreibe_OPR(VM_Feature As ViewModel_FeatureAndOperation, OPR As CSV_OPR, ByRef Cmd As PCDLRN.Command,
                                     IsInsertAfterCmd As Boolean, StatusBarInfo As ClsStatusBarInfo, Progress As IProgress(Of ClsStatusBarInfo)) As Boolean
            Cmd = New ClsCommandLabel(OPR.CSVFeature).SchreibeLabels(Cmd)
            Dim features = OPR.FeatureInExecutionOrder.Where(Function(f) f IsNot Nothing).ToList()
            For Each feature In features
                If Not SchreibeCSVFeature.Schreibe_CSVFeature(VM_Feature, feature, Cmd, IsInsertAfterCmd, StatusBarInfo, Progress) Then Return False
                Cmd = If(Cmd.Parent.Item(New ClsCommandLabel(feature).FeatureLabel.Label_E), Cmd)
            Next
            Dim oprFeature = OPR.CSVFeature
            Select Case OPR.OperationType
                Case "DIST" : Cmd = Schreibe_AlleVierAbstandMerkmale(Cmd, OPR, oprFeature)
                Case "SYM" : Cmd = ClsSharedSchreibeFeature.CONST_MID_POINT(Cmd, oprFeature.Center, oprFeature.Vector, features(0).ID, features(1).ID, oprFeature.ID, OPR.ArmAssignment)
            End Select
            Return True
        End Function

    End Class

End Namespace

''' <summary>The bulk writer of ClsWriteFeaturesToPP for the rows of this program.</summary>
Friend Module ClsWriteFeaturesToPPExtensions

    ''' <summary>
    ''' Writes the rows' features and operations behind Cmd: each in a group of its own when
    ''' IsWriteGroups, between its labels ID_S and ID_E, followed by its dimension comment and
    ''' dimension when IsWriteDimensions and the settings create dimensions. The rows are taken in the
    ''' order given when AddFeaturesInMarkedIndexOrder, otherwise in the execution order of
    ''' CSVFeatures. Every written command is added to RecentAddedCommands. Stops at the first row
    ''' that could not be written.
    ''' </summary>
    <Extension>
    Public Sub Schreibe_CSVFeaturesInsMessprogramm(Writer As ClsWriteFeaturesToPP, VM_Features As List(Of ViewModelBase_Feature), CSVFeatures As ClsCSVFeatures,
                                                   Cmd As PCDLRN.Command, IsWriteGroups As Boolean, IsWriteDimensions As Boolean, AddFeaturesInMarkedIndexOrder As Boolean,
                                                   RecentAddedCommands As ObservableCollection(Of ClsCommandWrapper),
                                                   Progress As IProgress(Of ClsStatusBarInfo), CancellationToken As CancellationToken)
        Dim rows = VM_Features.OfType(Of ViewModel_FeatureAndOperation)().ToList()
        If Not AddFeaturesInMarkedIndexOrder Then
            rows = rows.OrderBy(Function(row) CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.IndexOf(row.FeatureOrOperation)).ToList()
        End If
        Dim cmds As PCDLRN.Commands = Cmd.Parent
        Dim schreibeCSVFeature As New ClsSchreibeCSVFeature
        Dim schreibeOPR As New ClsSchreibeOPR

        For index = 0 To rows.Count - 1
            CancellationToken.ThrowIfCancellationRequested()
            Dim row = rows(index)
            Dim info As New ClsStatusBarInfo(rows.Count) With {.Value = index + 1, .ForProgressbar = ClsStatusBarInfo.ENUM_PROGRESSBAR.ONE}
            Dim rowStart As Integer = cmds.IndexOf(Cmd)

            Dim groupStart As ClsUID = Nothing
            Dim groupEnd As ClsUID = Nothing
            If IsWriteGroups Then Cmd = Write_FlowControlCommands.Schreibe_GROUP_Block(Cmd, row.ID & "_GRP", groupStart, groupEnd)

            Dim opr = TryCast(row.FeatureOrOperation, CSV_OPR)
            Dim feature As ClsCSVFeature = If(opr IsNot Nothing, opr.CSVFeature, TryCast(row.FeatureOrOperation, ClsCSVFeature))
            Dim isWritten As Boolean
            If opr IsNot Nothing Then
                isWritten = schreibeOPR.Schreibe_OPR(row, opr, Cmd, True, info, Progress)
            ElseIf feature IsNot Nothing Then
                isWritten = schreibeCSVFeature.Schreibe_CSVFeature(row, feature, Cmd, True, info, Progress)
            End If
            If Not isWritten Then
                row.IsFeatureCouldNotBeWritten = True
                Exit For
            End If

            If IsWriteDimensions AndAlso feature IsNot Nothing AndAlso feature.CSVSettings.CreateDimensions Then
                Dim dimensionWriter As New ClsWritePCDCommandsFromCSVFeature(feature, Nothing)
                Cmd = dimensionWriter.Schreibe_DimensionComment(Cmd)
                Cmd = dimensionWriter.Schreibe_Dimension(Cmd)
            End If

            If groupStart IsNot Nothing Then groupStart.CloseGroup()
            ' The next row follows the end of this one: its group end, or its label ID_E.
            Cmd = If(groupEnd?.FindCommandAndPositionCursorBehindIt(), If(cmds.Item(New ClsCommandLabel(feature).FeatureLabel.Label_E), Cmd))
            For n As Integer = rowStart + 1 To cmds.IndexOf(Cmd)
                RecentAddedCommands?.Add(New ClsCommandWrapper(cmds.Item(n), cmds))
            Next
        Next
    End Sub

End Module
