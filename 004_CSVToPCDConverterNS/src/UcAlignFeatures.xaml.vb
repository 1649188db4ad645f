''' <summary>
''' Code-behind for a view whose XAML holds only an empty Grid.
''' </summary>
Class UcAlignFeatures

End Class
