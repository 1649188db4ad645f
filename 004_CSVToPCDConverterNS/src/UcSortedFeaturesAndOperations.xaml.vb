''' <summary>
''' The pane of the sorted and grouped views of the feature list; the class comes from its XAML
''' part.
''' </summary>
Public Class UcSortedFeaturesAndOperations

End Class
