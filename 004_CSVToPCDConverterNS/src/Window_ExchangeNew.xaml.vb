' Dialog for assigning an existing standard part, bound to the view model passed in. The view
' model gets a reference to this window and is added to its own _files collection before it
' becomes the DataContext.
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.WpfCustomControlLib
Imports CustomControls
Imports System.Windows


Public Class Window_ExchangeNew

    Sub New(ByRef _AssignExistingStandardPartViewModel As ViewModel_AssignExistingStandardPart)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Dim strThisFunctionName As String = String.Format("{0} - Sub New()", NameOf(Window_ExchangeNew))

        Try

            Dim lstNeededStandardParts As ViewModel_StandardParts = _AssignExistingStandardPartViewModel.VM_BenötigteNormteile

            _AssignExistingStandardPartViewModel.ParentWindow = Me

            ' The view model is put into its own _files collection, so bindings to that collection
            ' see the model itself as an entry.
            _AssignExistingStandardPartViewModel._files.Add(_AssignExistingStandardPartViewModel)
            Me.DataContext = _AssignExistingStandardPartViewModel

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strThisFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

    End Sub

End Class
