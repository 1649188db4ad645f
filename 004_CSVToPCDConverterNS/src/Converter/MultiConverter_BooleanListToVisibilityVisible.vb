' Shows the target only when none of the bound Boolean values is False. Values of other types are
' skipped, so an array with no Booleans gives Visible. The first False, or an exception while
' inspecting a value, gives Hidden.
Option Compare Text

Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
    Public Class MultiConverter_BooleanListToVisibilityVisible : Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim objReturn As Object = Visibility.Hidden

            Try

                Try

                    Dim rootPanelName As String = String.Empty
                    If parameter IsNot Nothing Then
                        rootPanelName = parameter
                    End If

                    For Each item As Object In values
                        ' Checking the runtime type name skips inputs such as strings or unset
                        ' values. A null item throws on GetType and yields Hidden. Option Compare
                        ' Text makes the name comparison ignore case.
                        Dim type As String = item.GetType.Name
                        If type = "Boolean" Then
                            If CBool(item) = False Then
                                Return objReturn
                            End If
                        End If
                    Next
                Catch ex As Exception
                    Return objReturn
                End Try

                ' Reached only when every Boolean item was True.
                Return Visibility.Visible
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "MultiConverter_BooleanListToIsEnabledFalse - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return objReturn
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Dim objReturn As Object() = Nothing

            Return objReturn
        End Function
    End Class
End Namespace
