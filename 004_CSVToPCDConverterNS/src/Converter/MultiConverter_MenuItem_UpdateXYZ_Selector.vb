' Decides whether a menu item is shown by combining an enabled flag with the settings view model's
' company selection, and returns Visibility.Collapsed unless every check passes. The
' ConverterParameter picks which menu item is being evaluated. Option Compare Text makes the
' Select Case matching on that parameter case-insensitive. Unresolved bindings are passed through
' as DependencyProperty.UnsetValue, so WPF can apply the binding's FallbackValue instead of a
' computed visibility.
Option Compare Text
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.CommonEnumerations
Imports CSVToPCDConverter_NS.ViewModel


Namespace Converter
    Public Class MultiConverter_MenuItem_UpdateXYZ_Selector
        Implements IMultiValueConverter


        Public Function Convert(ByVal values As Object(), ByVal targetType As Type,
                                    ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

            ' Collapsed is the default, so the item stays hidden on every path that does not reach
            ' an explicit Visible match.
            Dim retVal As Object = Visibility.Collapsed
            'Values(0): isEnabled (CtsPath, CPVPath, CADPath)
            'Values(1): ViewModel_Settings 

            Try
                Dim ParamAsString As String = String.Empty


                'values contains at least 2 passed values from the binding,
                'The order of the values is determined by the order of the bindings
                ' in the xaml markup.
                If ((values Is Nothing) OrElse (values.Length < 2)) Then
                    retVal = Visibility.Collapsed
                    Exit Try
                End If

                Dim IsEnabled As Object = values(0)
                Dim VM_Settings As Object = values(1)

                ' UnsetValue shows up while a source binding has not resolved yet. Returning it
                ' unchanged, rather than Collapsed, lets WPF use the binding's fallback.
                If IsEnabled Is DependencyProperty.UnsetValue Then
                    Return DependencyProperty.UnsetValue
                End If

                If VM_Settings Is DependencyProperty.UnsetValue Then
                    Return DependencyProperty.UnsetValue
                End If

                If values(0) IsNot Nothing Then
                    Dim IsEnabledBool As Boolean
                    ' If CBool cannot convert the value, such as a non-numeric string, the
                    ' exception is swallowed here. Exit Try leaves IsEnabledBool at False, so the
                    ' item stays Collapsed.
                    Try
                        values(0).GetType()
                        IsEnabledBool = CBool(values(0))
                    Catch ex As Exception
                        Exit Try
                    End Try


                    If IsEnabledBool = True Then

                        ' A null ConverterParameter throws at this point; the outer Catch reports
                        ' it and the result remains Collapsed.
                        ParamAsString = parameter.ToString
                        ' TryCast gives Nothing for any object that is not a ViewModel_Settings,
                        ' which leaves the result Collapsed instead of throwing.
                        Dim vm As ViewModel_Settings = TryCast(values(1), ViewModel_Settings)

                        If vm IsNot Nothing Then
                            ' Example: with the enabled flag True and a parameter of
                            ' "MenuItem_AusCM_Header", the item becomes Visible only if Firma is
                            ' one of the four members listed in that case, and any other Firma
                            ' keeps it Collapsed. Because of Option Compare Text,
                            ' "menuitem_auscm_header" matches as well.
                            Select Case ParamAsString
                                Case "MenuItem_UpdateXZY_Selector"
                                    Select Case vm.Firma
                                        Case ENUM_COMPANIES.BMW
                                            retVal = Visibility.Visible
                                    End Select
                                Case "MenuItem_EinCM_Header", "MenuItem_AusCM_Header"
                                    Select Case vm.Firma
                                        Case ENUM_COMPANIES.FiltrationVorn, ENUM_COMPANIES.Filtration,
                                             ENUM_COMPANIES.Filtration_ChangPointInfoFromNumbering,
                                             ENUM_COMPANIES.PRIRALOR
                                            retVal = Visibility.Visible
                                    End Select
                            End Select
                        End If

                    End If

                End If

            Catch ex As Exception
                ' Unexpected exceptions are shown in a warning dialog instead of propagating into
                ' the binding engine, and Convert then returns Collapsed.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "MultiConverter_MenuItem_UpdateXYZ_Selector - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return retVal
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetTypes As Type(),
                             ByVal parameter As Object,
                             ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack

            ' The converter supports one-way bindings only, so a TwoWay binding that pushes a
            ' value back will throw here.
            Throw New NotImplementedException("MultiConverter_MenuItem_UpdateXYZ_Selector - ConvertBack()")

        End Function

    End Class
End Namespace
