Imports System.Windows.Controls

''' <summary>
''' The pane of an imported I++DMS product structure (ClsIppDMSProductStructurePresenter).
''' </summary>
Partial Public Class UcIppDMSProductStructureView
    Inherits UserControl

End Class
