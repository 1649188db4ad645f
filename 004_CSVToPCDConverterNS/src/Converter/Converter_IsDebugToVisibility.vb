' Offers a visibility converter that XAML can create either as a plain resource or through
' DebugConfigBindingExtension, which passes its service provider to the constructor. Convert
' collapses a Nothing value and otherwise returns Visible, whatever the parameter. ConvertBack
' passes a ViewModel_AvalonFile back unchanged and leaves the source alone for any other value.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter
    Public Class Converter_IsDebugToVisibility
        Implements IValueConverter

        ''' <summary>
        ''' XAML needs this parameterless constructor to create the converter as a resource;
        ''' ServiceProvider then stays Nothing.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(_serviceProvider As IServiceProvider)
            Dim strResult As String = String.Format("{0} - Sub New()", "Converter_IsDebugToVisibility")

            Try
                ServiceProvider = _serviceProvider

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, strResult, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Filled only by the second constructor or by direct assignment.
        ''' </summary>
        Public Property ServiceProvider As IServiceProvider

        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim result As Object = Visibility.Visible

            Dim strResult As String = String.Format("{0} - {1}", "Converter_IsDebugToVisibility", "Convert")

            Try
                If value Is Nothing Then
                    Return Visibility.Collapsed
                End If

                Dim Name = String.Empty

                If parameter IsNot Nothing Then
                    Dim _param As String = parameter
                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, strResult, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return result
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' TypeOf is False for Nothing, so a Nothing value returns DoNothing.
            If TypeOf (value) Is ViewModel_AvalonFile Then
                Return value

            Else
                Return Binding.DoNothing

            End If
        End Function
    End Class

    Public Class DebugConfigBindingExtension
        Inherits MarkupExtension

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            ' Every call creates a new converter that holds the service provider of that call.
            Return New Converter_IsDebugToVisibility(serviceProvider)
        End Function

    End Class
End Namespace
