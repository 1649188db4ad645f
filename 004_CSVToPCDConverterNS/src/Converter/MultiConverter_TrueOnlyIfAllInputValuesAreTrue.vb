' Reduces any number of bound values to a single Boolean that is True only when every value
' converts to True, so one property can be driven by several conditions in a MultiBinding.
' ConvertBack returns Nothing, so the binding works one-way only.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
    Public Class MultiConverter_TrueOnlyIfAllInputValuesAreTrue
        Implements IMultiValueConverter


        Public Function Convert(ByVal values As Object(),
                                    ByVal targetType As Type,
                                    ByVal parameter As Object,
                                    ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

            ' False is the starting result and is also what any conversion failure or null array
            ' produces.
            Dim retVal As Object = False


            Try

                'TRUE if list contains only TRUE values
                'i.e. values contain the input from the list of boolean properties which are converted to one boolean property
                'and this boolean property is returned

                Try
                    ' An empty array skips the loop and yields True, while a null array throws and
                    ' the inner Catch returns False. A null element converts to False. Example:
                    ' {True, "True", 1} gives True, and {True, 0} stops at 0 and gives False.
                    For Each BooleanValue As Object In values

                        Dim isEnabled As Boolean = CBool(BooleanValue)

                        If isEnabled = False Then
                            retVal = False
                            Return retVal
                        End If

                    Next
                Catch ex As Exception
                    ' An InvalidCastException from CBool lands here and returns False. This
                    ' happens, for instance, on DependencyProperty.UnsetValue before a binding
                    ' resolves.
                    retVal = retVal
                    Return retVal
                End Try
                retVal = True


            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "MultiConverter_BooleanListToImportPPTIsEnabled - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return retVal
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetTypes As Type(),
                             ByVal parameter As Object,
                             ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack

            Dim retVal() As Object = Nothing

            Return retVal
        End Function

    End Class
End Namespace
