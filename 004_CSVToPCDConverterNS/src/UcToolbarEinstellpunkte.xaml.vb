''' <summary>
''' Interaktionslogik für UcToolbarEinstellpunkte.xaml
''' </summary>
Partial Public Class UcToolbarEinstellpunkte
    Inherits System.Windows.Controls.UserControl

End Class
