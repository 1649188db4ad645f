''' <summary>
''' Code-behind with no members, completed by the partial class generated from its XAML.
''' </summary>
Public Class UcCSVFeatureVarThickEtc
End Class
