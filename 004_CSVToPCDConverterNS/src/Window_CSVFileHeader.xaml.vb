Imports CSVToPCDConverter_NS.ViewModel

''' <summary>
''' Interaction logic for Window_CSVFileHeader.xaml
''' </summary>
Partial Public Class Window_CSVFileHeader
    Protected i_VM_CSVFeatures As ViewModel_CSVFeatures
    Public Sub New(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)
        Me.InitializeComponent()
        Try
            Me.i_VM_CSVFeatures = VM_CSVFeatures
            ' Bindings resolve against the nested header view model. The outer view model is kept
            ' for the localized titles. A missing VM_ESFs leaves the window without a data
            ' context.
            Me.DataContext = VM_CSVFeatures.VM_ESFs.VM_CSVFileHeader
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Window_CSVFileHeader - Sub New()")
        End Try
    End Sub

    Private Sub Window_CSVFileHeader_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Dim ImageSourceConverter As New System.Windows.Media.ImageSourceConverter
            Me.LayoutDocument_Kopfdaten.Title = Me.i_VM_CSVFeatures.Localize.Title.Kopfdaten
            ' TryCast leaves the icon Nothing if the pack resource does not convert to an
            ' ImageSource. The window reuses the same icon.
            Me.LayoutDocument_Kopfdaten.IconSource = TryCast(ImageSourceConverter.ConvertFromInvariantString("pack://application:,,,/Images/CSV.png"), System.Windows.Media.ImageSource)
            Me.Icon = Me.LayoutDocument_Kopfdaten.IconSource
            Me.Title = Me.i_VM_CSVFeatures.Localize.Title.CSVDateiKopfdaten
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Window_CSVFileHeader_Loaded")
        End Try
    End Sub

    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ' Valid only when shown with ShowDialog. Otherwise the error is reported and the
            ' window stays open.
            Me.DialogResult = False
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Window_CSVFileHeader - Sub Button_Cancel_Click()")
        End Try
    End Sub

    Private Sub Button_OK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Me.DialogResult = True
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Window_CSVFileHeader - Sub Button_OK_Click()")
        End Try
    End Sub

End Class
