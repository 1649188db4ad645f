''' <summary>
''' Header and feature list bind to the DataContext, a ViewModel_InspectionFileToCompare.
''' </summary>
Public Class UcInspectionFileToCompare

End Class
