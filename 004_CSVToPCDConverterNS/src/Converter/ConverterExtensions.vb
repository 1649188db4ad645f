' Provides a pass-through converter for inspecting bindings and a markup extension that hands out
' an instance of it, so XAML can use it as a converter without declaring it as a resource. Both
' directions of DebugConverter return the bound value unchanged only when the parameter is
' ContainerStyle_GroupedList. For any other parameter, or none, they reach a Stop statement, which
' breaks into an attached debugger so the value can be inspected. They then return
' Binding.DoNothing.
Option Compare Text
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports System.Windows

Namespace Converter

    ' Debug Converter
    Public Class DebugConverter
        Implements IValueConverter

        Public Function Convert(value As Object,
                targetType As Type,
                parameter As Object,
                culture As CultureInfo) As Object _
                Implements IValueConverter.Convert

            Dim errMsg As String = String.Format("{0} - {1}", "DebugConverter", "Convert")
            ' Binding.DoNothing tells the binding engine to leave the target untouched, so every
            ' path that does not set retVal produces no update at all.
            Dim retVal As Object = Binding.DoNothing

            Try
                Dim comparand As String = String.Empty

                If parameter IsNot Nothing Then
                    ' Option Compare Text makes this comparison case-insensitive. A parameter that
                    ' CStr cannot convert throws here and is reported by the Catch below.
                    If CStr(parameter) = "ContainerStyle_GroupedList" Then
                        retVal = value
                        Exit Try
                    End If
                End If
                ' Stop breaks into the debugger at this point; when execution resumes, retVal is
                ' still DoNothing.
                Stop

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, errMsg, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return retVal
        End Function

        Public Function ConvertBack(value As Object,
                targetType As Type,
                parameter As Object,
                culture As CultureInfo) As Object _
                Implements IValueConverter.ConvertBack

            Dim errMsg As String = String.Format("{0} - {1}", "DebugConverter", "Convert")
            Dim retVal As Object = Binding.DoNothing

            Try
                Dim comparand As String = String.Empty

                If parameter IsNot Nothing Then
                    If CStr(parameter) = "ContainerStyle_GroupedList" Then
                        retVal = value
                        Exit Try
                    End If
                End If
                Stop

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, errMsg, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return retVal

        End Function

    End Class

    ''' <summary>
    ''' General Binding-Extension to assign converters in Xaml-Code, without having all Converter Declared 
    ''' in a Resourcedictionary or Window.Resources.
    ''' </summary>
    Public Class DebugBindingExtension
        Inherits MarkupExtension

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            ' Each ProvideValue call creates a new DebugConverter, so every XAML usage gets its
            ' own instance.
            Return New DebugConverter()
        End Function
    End Class
End Namespace
