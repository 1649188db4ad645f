' Holds feature view models in an observable collection and adds lookup by ID and grouping by
' direction. FindByID returns the one item whose ID matches. SortByWinkelAndDistance gathers the
' items parallel and antiparallel to a given feature and sorts each group by AbstandZumStartPunkt.
' It returns them as a new collection and also stores them on that feature. Every member catches
' its own exceptions, shows them in a warning box and returns whatever it held at that point.
Imports System.Windows
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel

Public Class CSVFeaturesViewCollectionClass
	Inherits MTObservableCollection(Of ViewModel_CSVFeature)

	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Items are added in list order; if adding fails, the items added so far stay and the error is
	''' shown rather than thrown.
	''' </summary>
	Public Sub New(ByVal CSVFeatureViewItemsList As List(Of ViewModel_CSVFeature))
		MyBase.New()

		Try
			For Each CSVFeatureView As ViewModel_CSVFeature In CSVFeatureViewItemsList
				Me.Add(CSVFeatureView)
			Next
		Catch ex As Exception
			Dim caption As String = $"Class {NameOf(CSVFeaturesViewCollectionClass)} - Sub New()"
			CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try
	End Sub

#Disable Warning CA1707 ' Bezeichner dürfen keine Unterstriche enthalten
	Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ViewModel_CSVFeature)
		MyBase.InsertItem(index, item)
	End Sub

	Protected Overrides Sub RemoveItem(ByVal index As Integer)
		MyBase.RemoveItem(index)
	End Sub
#Enable Warning CA1707 ' Bezeichner dürfen keine Unterstriche enthalten

	Public Function FindByID(ByVal FeatureID As String) As ViewModel_CSVFeature

		Dim CSVFeatureView As ViewModel_CSVFeature = Nothing

		Dim Caption As String = String.Empty

		Try

			If String.IsNullOrEmpty(FeatureID) Then
				CSVFeatureView = Nothing
				GoTo Done
			End If

			Caption = $"Class {NameOf(CSVFeaturesViewCollectionClass)} - {NameOf(FindByID)}()"

			' SingleOrDefault gives Nothing for no match but throws when two items share the ID;
			' the Catch then shows the ID and Nothing is returned. X?.ID lets Nothing entries
			' count as no match.
			CSVFeatureView = (From X As ViewModel_CSVFeature In Me Where String.Equals(X?.ID, FeatureID)).SingleOrDefault

		Catch ex As Exception
			CustomMessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & FeatureID, Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

Done:
		Return CSVFeatureView

	End Function

	Public Function SortByWinkelAndDistance(ByVal CSVFeatureView As ViewModel_CSVFeature) As CSVFeaturesViewCollectionClass

		Dim CSVFeaturesPCDDMISPoint As CSVFeaturesViewCollectionClass = Nothing

		Dim Caption As String = String.Empty

		Try

			' Both vectors are normalized, so only direction counts: (0,0,1) and (0,0,5) both
			' become (0,0,1), differ by length 0 and match, with 0.001 absorbing rounding.
			Dim X As List(Of ViewModel_CSVFeature) = (From X1 As ViewModel_CSVFeature In Me
							   Where (X1.CSVFeature.Vector.Normalize() - CSVFeatureView.CSVFeature.Vector.Normalize()).Lenght < 0.001
							   Select X1).ToList

			' The same-direction group is ordered nearest first by distance to the start point,
			' and the opposite group below farthest first.
			Dim X11 As IOrderedEnumerable(Of ViewModel_CSVFeature) = From CSVFeatureItemView As ViewModel_CSVFeature In X Order By CSVFeatureItemView.CSVFeature.NorralorAttributes.AbstandZumStartPunkt

			' Opposite direction: a difference of 2, e.g. (1,0,0) and (-1,0,0). A
			' tolerance of 0.001 is applied.
			Dim Y As List(Of ViewModel_CSVFeature) = (From Y1 As ViewModel_CSVFeature In Me
							   Where Math.Abs((Y1.CSVFeature.Vector.Normalize() - CSVFeatureView.CSVFeature.Vector.Normalize()).Lenght - 2) < 0.001
							   Select Y1).ToList

			Dim Y11 As IOrderedEnumerable(Of ViewModel_CSVFeature) = From CSVFeatureItemView As ViewModel_CSVFeature In Y Order By CSVFeatureItemView.CSVFeature.NorralorAttributes.AbstandZumStartPunkt Descending

			' Union keeps the first group's order, appends the second and drops items present in
			' both.
			Dim QueryResult As IEnumerable(Of ViewModel_CSVFeature) = X11.Union(Y11)

			CSVFeaturesPCDDMISPoint = New CSVFeaturesViewCollectionClass(QueryResult.ToList)

			Dim CSVFeats As List(Of ClsCSVFeature) = CSVFeaturesPCDDMISPoint.Select(Function(CSVFeatureItemView) CSVFeatureItemView.CSVFeature).ToList

			Dim PCDDMISPoints As New ICSVFeatures(CSVFeats)
			' Side effect: the given feature's NorralorAttributes receive the combined ordered
			' features wrapped in ICSVFeatures.
			CSVFeatureView.CSVFeature.NorralorAttributes.MessungenPerTieflochbohrungCollection = PCDDMISPoints
		Catch ex As Exception
			Caption = $"Class {NameOf(CSVFeaturesViewCollectionClass)} - {NameOf(SortByWinkelAndDistance)}()"
			CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

		' Nothing is returned if the query or the construction failed; a failure in the last
		' assignment still returns the new collection.
		Return CSVFeaturesPCDDMISPoint

	End Function

End Class
