' Code-behind for a user control that exposes a bindable Commands property, typed as IEnumerable
' with a null default, so a parent view can bind any collection into it.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports CSVToPCDConverter_NS.ViewModel

Partial Public Class UcCommandDatagrid
    Inherits UserControl

    ' DependencyProperty ObservableCollections 
    Public Shared ReadOnly CommandsProperty As DependencyProperty = DependencyProperty.Register(
        "Commands", GetType(IEnumerable), GetType(UcCommandDatagrid), New PropertyMetadata(Nothing))
    Public Property Commands As IEnumerable
        Get
            ' The wrapper only forwards to GetValue and SetValue, because XAML bindings set the
            ' dependency property directly and skip these accessors.
            Return CType(GetValue(CommandsProperty), IEnumerable)
        End Get
        Set(value As IEnumerable)
            SetValue(CommandsProperty, value)
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
