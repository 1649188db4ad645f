' Helpers that resolve which feature a VW feature is measured relative to.
' GetVWFeaturesFromPPInRMeasSortedList builds a list of features ordered by part-program position,
' and the other two functions take the feature just before a given one in that list as its
' reference. The first feature instead falls back to the part program's RMEAS or to a supplied
' target ID. Each function reports exceptions through the dialog service and returns its default.
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.ProcessINSFile.ProcessINSFile

Public Class ClsSharedMethods

  Public Shared Function GetRMEASId(VW_Feature As ClsVWFeature, sRmeasIDOnTargetFeature As String, OPR As CSV_OPR) As String
    Dim sRmeasId As String = String.Empty
    Try
      ' A feature missing from its list gives -1 here, so indexing at -2 throws, and the function
      ' returns an empty string.
      Dim indexOfVWFeature As Integer = VW_Feature.VWFeatureFromPPInRMeasList.IndexOf(VW_Feature)
      If indexOfVWFeature = 0 Then
        sRmeasId = OPR.CSVFeature.Get_RMEASIDFromPartProgram(VW_Feature.PCDCmd.Parent)
        ' When the part program reports the current alignment, the target feature's RMEAS ID is
        ' used instead.
        If sRmeasId = "<Current Alignment>" Then
          sRmeasId = sRmeasIDOnTargetFeature
        End If
      Else
        ' Each later feature references its predecessor: in the list A, B, C, the feature C gets
        ' B's ID.
        sRmeasId = VW_Feature.VWFeatureFromPPInRMeasList(indexOfVWFeature - 1).ID
      End If
    Catch ex As Exception
      Call PresenterServices.DialogService.ShowError(ex.Message, $"SharedMethods - {NameOf(GetRMEASId)}()")
    End Try
    Return sRmeasId
  End Function

  Public Shared Function GetRMeasVWFeature(VW_Feature As ClsVWFeature, sRmeasIDOnTargetFeature As String) As ClsVWFeature
    Dim featureRmeasVW As ClsVWFeature = Nothing
    Try
      If VW_Feature.VWFeatureFromPPInRMeasList Is Nothing Then
        featureRmeasVW = Nothing
      Else
        Dim indexOfVWFeature As Integer = VW_Feature.VWFeatureFromPPInRMeasList.IndexOf(VW_Feature)
        If indexOfVWFeature = 0 Then
          ' The first feature's reference is looked up by the target ID among the export features
          ' and may be Nothing if not found.
          featureRmeasVW = CType(VW_Feature.VWFeaturesForCSVExportToMTA.FindByFeatureID(sRmeasIDOnTargetFeature), ClsVWFeature)
        Else
          featureRmeasVW = CType(VW_Feature.VWFeatureFromPPInRMeasList(indexOfVWFeature - 1), ClsVWFeature)
        End If
      End If
    Catch ex As Exception
      Call PresenterServices.DialogService.ShowError(ex.Message, $"SharedMethods - {NameOf(GetRMeasVWFeature)}()")
    End Try
    Return featureRmeasVW
  End Function

  Public Shared Function GetVWFeaturesFromPPInRMeasSortedList(Opr As CSV_OPR, UpdateCandidates As VWFeatures) As VWFeatures
    Dim rMeasVWFeatures As VWFeatures = New VWFeatures
    Try
      Dim rMeasVWFeaturesSortedList As New List(Of ClsVWFeature)
      For Each csvFeature As ClsCSVFeature In Opr.FeatureInExecutionOrder
        Dim VW_Feature As ClsVWFeature = CType(UpdateCandidates.FindByFeatureID(csvFeature.CSVFeatureName), ClsVWFeature)
        If VW_Feature IsNot Nothing Then
          rMeasVWFeaturesSortedList.Add(VW_Feature)
        End If
      Next
      ' Sorting by part-program position replaces execution order. If A has IndexInPP 12 and B has
      ' 5, the result is B, A. List.Sort is not stable, so features with equal positions may come
      ' out in either order.
      rMeasVWFeaturesSortedList.Sort(Function(x, y) x.IndexInPP.CompareTo(y.IndexInPP))
      For Each vwFeature In rMeasVWFeaturesSortedList
        rMeasVWFeatures.Add(vwFeature)
      Next
      rMeasVWFeatures = rMeasVWFeatures
    Catch ex As Exception
      Call PresenterServices.DialogService.ShowError(ex.Message, $"SharedMethods - {NameOf(GetVWFeaturesFromPPInRMeasSortedList)}()")
    End Try
    Return rMeasVWFeatures
  End Function

End Class
