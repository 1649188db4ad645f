' Modal picker listing the existing standard parts. The constructor binds the window to that list
' and sets a localized title on its layout document. OK copies the ListView selection into
' VM_SelectedNormteil and reports success through DialogResult. Close leaves DialogResult unset,
' so a ShowDialog caller gets False.
Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel

Public Class Window_Exchange

    ''' <summary>
    ''' Key definiert mit welchem Normteil verknüpft werden soll
    ''' </summary>
    Property VM_SelectedNormteil As ViewModel_StandardPart

    Private i_VM_VorhandeneNormteile As ViewModel_StandardParts

    ''' <param name="VM_VorhandeneNormteile">Liste vorhandener Normteile</param>
    Public Sub New(ByRef sID As String, ByRef VM_VorhandeneNormteile As ViewModel_StandardParts,
                   ByVal i_VM_CSVFeatures As ViewModel_CSVFeatures)

        Me.InitializeComponent()

        i_VM_VorhandeneNormteile = VM_VorhandeneNormteile

        DataContext = VM_VorhandeneNormteile

        ' Title comes from the CSV feature view model's localization, so a Nothing argument throws
        ' here, outside any Try.
        LayoutDocument_StandardParts.Title = i_VM_CSVFeatures.Localize.Title.Normteile


    End Sub

    Private Sub Window_Exchange_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

    Private Sub Button_Close_Click(sender As Object, e As RoutedEventArgs) Handles Button_Close.Click
        Try
            Me.Close()
        Catch ex As Exception
            Dim strMessage As String = ex.Message
            Common.WpfCustomControlLib.CustomMessageBox.Show(strMessage, "Window_Exchange - Button_Close_Click()", MessageBoxImage.Warning, MessageBoxButton.OKCancel)
        End Try
    End Sub

    Private Sub Button_Ok_Click(sender As Object, e As RoutedEventArgs) Handles Button_Ok.Click
        Try
            ' With no selection this stores Nothing but still reports success; an item of another
            ' type makes CType throw, which is caught below so the dialog stays open.
            VM_SelectedNormteil = CType(ListView_VorhandeneNormteile.SelectedItem, ViewModel_StandardPart)
            ' Setting DialogResult closes a window shown with ShowDialog, and throws if it was
            ' shown modelessly; that case lands in the Catch.
            Me.DialogResult = True
            Me.Close()
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Button_Ok_Click", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

End Class
