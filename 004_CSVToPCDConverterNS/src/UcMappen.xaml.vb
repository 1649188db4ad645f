Imports System.Windows.Resources
Imports CSVConverter.Viewmodel

''' <summary>
''' Interaction logic for UcMappen.xaml
''' </summary>
Partial Public Class UcMappen

End Class ' UcMappen
