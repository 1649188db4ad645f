''' <summary>
''' The alignment features of ViewModel_AlignmentFeatures with its toolbar; all layout is in the XAML.
''' </summary>
Class UcAlignFeatures

End Class
