' Shows an alignment button only when the first three bound values all convert to True. If fewer
' than three values arrive, or a value cannot be converted, the inner Catch returns Hidden.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter
    Public Class MultiConverter_ButtonAlignmentVisibility : Implements IMultiValueConverter

        Private Const V As Integer = 3

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim objReturn As Object = Visibility.Hidden

            Try

                Dim bHasAlignment As Boolean
                Dim bHasCadElemente As Boolean
                Dim bIstMehrelementig As Boolean

                Try
                    ' Positions are fixed, so the MultiBinding must list its bindings in this
                    ' order, and any values after the third are ignored. A missing index throws
                    ' here and gives Hidden.
                    bHasAlignment = CBool(values(0))
                    bHasCadElemente = CBool(values(1))
                    bIstMehrelementig = CBool(values(2))
                Catch ex As Exception
                    Return objReturn
                End Try

                ' All three flags must be True. For example, True, True, False leaves the result
                ' Hidden.
                If bHasAlignment Then

                    If bHasCadElemente Then

                        If bIstMehrelementig Then

                            Return Visibility.Visible


                        End If
                    End If
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "MultiConverter_ButtonAlignmentVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return objReturn
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Dim objReturn As Object() = Nothing

            Return objReturn
        End Function
    End Class
End Namespace
