Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel

''' <summary>
''' Interaction logic for Window_AddNewSet.xaml
''' </summary>
Partial Public Class Window_AddNewSet

    ''' <summary>
    ''' The workspace view model becomes the data context. InitializeComponent runs outside the Try,
    ''' so XAML load errors reach the caller.
    ''' </summary>
    Protected i_VM_Workspace As ViewModel_Workspace
    Public Sub New(ByRef VM_Workspace As ViewModel_Workspace)
        Me.InitializeComponent()
        Try
            Me.i_VM_Workspace = VM_Workspace
            Me.DataContext = Me.i_VM_Workspace
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Window_AddNewSet - Sub New()")
        End Try
    End Sub

    Private Sub Window_AddNewSet_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' The app-wide scale is a LayoutTransform, so the docked content is re-measured at the
            ' zoomed size. Without the resource, the window stays unscaled.
            Dim scaleTransform = TryCast(Application.Current.TryFindResource("AppScaleTransform"), System.Windows.Media.ScaleTransform)
            If scaleTransform IsNot Nothing Then
                Me.DockingManager_AddSet.LayoutTransform = scaleTransform
            End If
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Window_AddNewSet - Loaded()")
        End Try
    End Sub

    Private _SetID As String
    Public Property SetID() As String
        Get
            Return Me._SetID
        End Get
        Set(ByVal value As String)
            Me._SetID = value
        End Set
    End Property

    Private Sub Button_Ok_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button_Ok.Click
        Try
            ' Setting DialogResult closes the window and throws if it was not opened with
            ' ShowDialog. SetID is only assigned here, so it stays Nothing after Cancel.
            Me.DialogResult = True
            Me.SetID = Me.TextBox_SetID.Text
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Window_AddNewSet - Button_Ok_Click()")
        End Try
    End Sub

    Private Sub Button_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Me.DialogResult = False
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Window_AddNewSet - Button_Click()")
        End Try
    End Sub

End Class
