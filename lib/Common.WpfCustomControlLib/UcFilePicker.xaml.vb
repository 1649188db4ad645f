Imports System.Windows.Media
Imports Microsoft.Win32

''' <summary>
''' A path box with a browse button. Path binds two-way; FileType is the extension the dialog
''' offers (besides all files); with AllowEmptyInput False an empty path is framed red; IsReadOnly
''' locks the box and the button.
''' </summary>
Partial Public Class UcFilePicker

    ''' <summary>
    ''' Path binds two-way by default, so a bound view model receives the chosen file without
    ''' Mode=TwoWay. Changes to Path, AllowEmptyInput and IsReadOnly all re-run UpdateInputState.
    ''' </summary>
    Public Shared ReadOnly PathProperty As DependencyProperty =
        DependencyProperty.Register(NameOf(Path), GetType(String), GetType(UcFilePicker),
                                    New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnInputStateChanged))

    ''' <summary>
    ''' FileType has no change callback because it is read only when the browse button is clicked.
    ''' </summary>
    Public Shared ReadOnly FileTypeProperty As DependencyProperty =
        DependencyProperty.Register(NameOf(FileType), GetType(String), GetType(UcFilePicker), New PropertyMetadata(String.Empty))

    Public Shared ReadOnly AllowEmptyInputProperty As DependencyProperty =
        DependencyProperty.Register(NameOf(AllowEmptyInput), GetType(Boolean), GetType(UcFilePicker), New PropertyMetadata(True, AddressOf OnInputStateChanged))

    Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty =
        DependencyProperty.Register(NameOf(IsReadOnly), GetType(Boolean), GetType(UcFilePicker), New PropertyMetadata(False, AddressOf OnInputStateChanged))

    Public Sub New()
        InitializeComponent()
        ' Default values never raise the change callbacks, so the initial border and button state
        ' must be applied here.
        UpdateInputState()
    End Sub

    Public Property Path As String
        Get
            Return CStr(GetValue(PathProperty))
        End Get
        Set(value As String)
            SetValue(PathProperty, value)
        End Set
    End Property

    Public Property FileType As String
        Get
            Return CStr(GetValue(FileTypeProperty))
        End Get
        Set(value As String)
            SetValue(FileTypeProperty, value)
        End Set
    End Property

    Public Property AllowEmptyInput As Boolean
        Get
            Return CBool(GetValue(AllowEmptyInputProperty))
        End Get
        Set(value As Boolean)
            SetValue(AllowEmptyInputProperty, value)
        End Set
    End Property

    Public Property IsReadOnly As Boolean
        Get
            Return CBool(GetValue(IsReadOnlyProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsReadOnlyProperty, value)
        End Set
    End Property

    Private Shared Sub OnInputStateChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, UcFilePicker).UpdateInputState()
    End Sub

    Private Sub UpdateInputState()
        ' Callbacks can run before InitializeComponent has connected the named parts. Those calls
        ' are skipped, and the constructor applies the state afterwards.
        If PathBox Is Nothing Then Return
        BrowseButton.IsEnabled = Not IsReadOnly
        ' A path of only spaces counts as empty.
        If Not AllowEmptyInput AndAlso String.IsNullOrWhiteSpace(Path) Then
            PathBox.BorderBrush = Brushes.Red
        Else
            ' ClearValue restores the border the style gives, rather than setting a fixed colour.
            PathBox.ClearValue(Control.BorderBrushProperty)
        End If
    End Sub

    Private Sub BrowseButton_Click(sender As Object, e As RoutedEventArgs)
        Dim dialog As New OpenFileDialog With {.CheckFileExists = True}
        If Not String.IsNullOrWhiteSpace(FileType) Then
            ' Example: "*.csv", ".csv" and "csv" all become "csv". That gives the filter "csv
            ' (*.csv)|*.csv|*.*|*.*", whose second entry is labelled "*.*".
            Dim ext = FileType.Trim().TrimStart("*"c, "."c)
            dialog.Filter = $"{ext} (*.{ext})|*.{ext}|*.*|*.*"
        End If
        If Not String.IsNullOrWhiteSpace(Path) Then
            Try
                ' Example: "C:\data\a.csv" opens in C:\data with a.csv preselected.
                dialog.InitialDirectory = IO.Path.GetDirectoryName(Path)
                dialog.FileName = IO.Path.GetFileName(Path)
            Catch ex As ArgumentException
                ' A path with invalid characters opens the dialog without a start folder.
            End Try
        End If
        ' ShowDialog returns a nullable Boolean, so a cancelled dialog leaves Path unchanged.
        ' Setting Path pushes the file through the two-way binding and re-evaluates the red frame.
        If dialog.ShowDialog(Window.GetWindow(Me)) = True Then Path = dialog.FileName
    End Sub

End Class
