''' <summary>
''' Code-behind for an auto-move view; its XAML holds only an empty Grid.
''' </summary>
Class ucAutoMoveLine

End Class
