' Links one CSV feature to the run of wrapped PCD commands between its start and end labels, then
' checks the measured circles in that run for a plane reference. The constructor fills
' VWFeature.WCommandsFeature, and IsPlaneFeatureReferencedForMeasuredCircles reads it, so it only
' has work to do after a constructor that found both labels. The check writes the flagged circles
' into VWFeature and a reason into the view model. Errors in either method go to an error dialog
' rather than to the caller.
Imports System.Runtime.CompilerServices
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Public Class ClsCompare

  Private CSVFeatureView As ViewModel.ViewModel_CSVFeature
  Private VWFeature As ClsVWFeature

  Sub New(ByVal _CSVFeatureView As ViewModel.ViewModel_CSVFeature, ByVal _VWFeature As ClsVWFeature)

    Dim CommandInfo = String.Format("{0} - {1}", "Sub New()", "ClsCompare")
    Try

      CSVFeatureView = _CSVFeatureView
      VWFeature = _VWFeature
      ' Hilfspunkt features stop here with WCommandsFeature unset, so the later check returns
      ' False for them.
      If CSVFeatureView.CSVFeature.IsHilfspunkt Then
        Exit Sub
      End If

      Dim CommandWrapperStart As ClsCommandWrapper = Nothing
      Dim CommandWrapperEnd As ClsCommandWrapper = Nothing
      Dim colWrapped As ClsCommandsWrapper = CSVFeatureView.VM_CSVFeatures.WrappedCommands
      Dim ListIDWrapped As List(Of String) = colWrapped.LabelListWrapped
      Dim commandDictionaryWrapped As Dictionary(Of String, ClsCommandWrapper) = colWrapped.LabelDictionary
      If CSVFeatureView.CSVFeature.FeatureLabel IsNot Nothing Then
        Dim LabelStart As String = CSVFeatureView.CSVFeature.FeatureLabel.Label_S
        Dim LabelEnd As String = CSVFeatureView.CSVFeature.FeatureLabel.Label_E
        ' A label missing from the dictionary leaves its wrapper Nothing, and then no command
        ' range is assigned.
        commandDictionaryWrapped.TryGetValue(LabelStart, CommandWrapperStart)
        commandDictionaryWrapped.TryGetValue(LabelEnd, CommandWrapperEnd)
      End If
      If CommandWrapperStart IsNot Nothing AndAlso CommandWrapperEnd IsNot Nothing Then
        Dim count As Integer = CommandWrapperEnd.I - CommandWrapperStart.I + 1
        Dim sp_Pcd_CompleteCommandsOriginal_sp = colWrapped.Skip(CommandWrapperStart.I).Take(count)
        VWFeature.WCommandsFeature = sp_Pcd_CompleteCommandsOriginal_sp.ToList()
      End If

    Catch ex As Exception
      ViewModel.Services.PresenterServices.DialogService.ShowError(ex.Message, CommandInfo)
    End Try
  End Sub

  Public Function IsPlaneFeatureReferencedForMeasuredCircles() As Boolean

    IsPlaneFeatureReferencedForMeasuredCircles = False
    Dim CommandInfo = String.Format("{0} - {1}", "ClsCompare", "IsPlaneFeatureReferencedForMeasuredCircles")
    Try
      If VWFeature.WCommandsFeature Is Nothing Then
        IsPlaneFeatureReferencedForMeasuredCircles = False
        Exit Try
      End If

      If Not VWFeature.CSVFeature.IsVWHoleAsMEASFeatureThatReferencesAPlane Then
        IsPlaneFeatureReferencedForMeasuredCircles = False
        Exit Try
      End If

      Dim VWFeatureCirceList = VWFeature.WCommandsFeature.Where(Function(x) x.Type = PCDLRN.OBTYPE.MEAS_CIRCLE).ToList()

      If VWFeatureCirceList Is Nothing Then
        IsPlaneFeatureReferencedForMeasuredCircles = False
        Exit Try
      End If


      ' Circles whose toggle 5285 is not 1 are the ones treated as missing their referenced plane.
      VWFeature.WMissingReferencePlaneList = VWFeatureCirceList.Where(Function(x) Not x.GetToggleValue(5285) = 1).ToList()

      ' With no flagged circles the result stays False, and the view model is left unchanged.
      If VWFeature.WMissingReferencePlaneList Is Nothing OrElse VWFeature.WMissingReferencePlaneList.Count = 0 Then
        IsPlaneFeatureReferencedForMeasuredCircles = False
        Exit Try
      End If

      For Each CMD As ClsCommandWrapper In VWFeature.WMissingReferencePlaneList
        Dim I As Integer = CSVFeatureView.VM_CSVFeatures.WrappedCommands.IndexOf(CMD)
        Dim ReferencedPlane As String = CMD.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_PLANE)
        ' The FT_HIDE_NOT toggle is saved, forced to 1 while the plane text is read, then put
        ' back, so the command keeps its visible state.
        Dim toggleID As Integer = CMD.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.FT_HIDE_NOT)
        CMD.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FT_HIDE_NOT)
        ReferencedPlane = CMD.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_PLANE)
        CMD.SetToggleString(toggleID, PCDLRN.ENUM_FIELD_TYPES.FT_HIDE_NOT)
        ' Each pass overwrites the reason, so only the last flagged circle's message remains.
        If Not String.IsNullOrEmpty(ReferencedPlane) Then
          CSVFeatureView.IsChangeOn_ReferencedPlane = True
          CSVFeatureView.IsChangeOn_ID_Reason = $"Missing referenced plane ({ReferencedPlane}) on circle ({CMD.ID})"
        Else
          CSVFeatureView.IsChangeOn_ReferencedPlane = True
          CSVFeatureView.IsChangeOn_ID_Reason = $"Missing referenced plane on circle ({CMD.ID})"
        End If


      Next

      ' True means at least one measured circle was flagged.
      IsPlaneFeatureReferencedForMeasuredCircles = True

      Select Case VWFeature.PCDCmd.Type
        Case PCDLRN.OBTYPE.MEAS_CIRCLE
        Case Else


      End Select


    Catch ex As Exception
      ' An exception raised after the result is set to True still returns True.
      ViewModel.Services.PresenterServices.DialogService.ShowError(ex.Message, CommandInfo)
    End Try

  End Function


End Class
