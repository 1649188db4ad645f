Imports Common.MTObservableCollection
Imports Common.BasisKlassen

Namespace ViewModel
  ''' <summary>
  ''' ViewModel_DistanzenMinMax enthält eine Anzahl von ViewModel_Distanz
  ''' </summary>
  Public Class ViewModel_DistanzenMinMax
    Inherits MTObservableCollection(Of ViewModel_Distanz)

#Region "Constructers and intializer"

#End Region
  End Class
End Namespace
