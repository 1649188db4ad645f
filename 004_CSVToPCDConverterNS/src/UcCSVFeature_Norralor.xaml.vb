''' <summary>
''' This class pairs with the x:Class in UcCSVFeature_Norralor.xaml; renaming either one alone breaks
''' the build.
''' </summary>
Public Class UcCSVFeature_Norralor
End Class
