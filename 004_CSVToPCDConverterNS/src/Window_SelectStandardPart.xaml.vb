Imports System.Windows
Imports System.Windows.Input
Imports CSVToPCDConverter_NS.ViewModel

''' <summary>
''' Lets the user pick one of the available standard parts for a CSV feature
''' (ViewModel_CSVFeature.AssignStandardPart). OK returns the picked part in VM_SelectedNormteil;
''' "No standard part" returns True with VM_SelectedNormteil Nothing, which removes the assignment;
''' Cancel returns False and changes nothing.
''' </summary>
Public Class Window_SelectStandardPart

    Private ReadOnly i_VM_CSVFeatures As ViewModel_CSVFeatures

    ''' <summary>
    ''' The part with the given ID is selected when the window opens.
    ''' </summary>
    Public Sub New(normteilID As String, vorhandeneNormteile As ViewModel_StandardParts, csvFeatures As ViewModel_CSVFeatures)
        InitializeComponent()
        i_VM_CSVFeatures = csvFeatures
        VM_VorhandeneNormteile = vorhandeneNormteile
        If vorhandeneNormteile IsNot Nothing AndAlso Not String.IsNullOrEmpty(normteilID) Then
            VM_SelectedNormteil = vorhandeneNormteile.FirstOrDefault(Function(x) String.Equals(x.ID, normteilID))
        End If
        DataContext = Me
    End Sub

    Public ReadOnly Property VM_VorhandeneNormteile As ViewModel_StandardParts

    Public Property VM_SelectedNormteil As ViewModel_StandardPart

    Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures
        Get
            Return i_VM_CSVFeatures
        End Get
    End Property

    Private Sub Btn_OK_Click(sender As Object, e As RoutedEventArgs) Handles Btn_OK.Click
        DialogResult = True
    End Sub

    Private Sub Btn_None_Click(sender As Object, e As RoutedEventArgs) Handles Btn_None.Click
        VM_SelectedNormteil = Nothing
        DialogResult = True
    End Sub

    Private Sub DataGrid_StandardParts_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles DataGrid_StandardParts.MouseDoubleClick
        If VM_SelectedNormteil IsNot Nothing Then DialogResult = True
    End Sub

End Class
