Imports System.Windows.Controls

''' <summary>
''' Interaktionslogik für UcToolbarImportIPPDms.xaml
''' </summary>
Partial Public Class UcToolbarImportIPPDms
    Inherits UserControl

End Class
