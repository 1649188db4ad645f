Imports System.Windows.Controls

''' <summary>
''' The licence information pane (ClsLicenceInformationView): the states it was given, and the
''' licence-check objects with the values of their properties.
''' </summary>
Partial Public Class UcLicenceInformationView
    Inherits UserControl

End Class
