Imports System.Windows.Controls

Partial Public Class UcToolbarImportCSV
    Inherits UserControl

End Class
