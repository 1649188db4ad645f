''' <summary>
''' Code-behind adds no members; the XAML holds the pane's toolbar and the DataGrid DGV.
''' </summary>
Class UcEinstellpunkte

End Class
