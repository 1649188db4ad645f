''' <summary>
''' Code-behind adds no members; the XAML holds a single DataGrid, DGV.
''' </summary>
Class UcEinstellpunkte

End Class
