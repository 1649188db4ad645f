' Decides whether a menu entry is shown. values(0) is a licence flag and values(1) is the
' ViewModel_CSVFeatures. The entry becomes Visible only when the flag is True, the parameter
' equals "MenuItem_TWOCSVFILES", and the settings' Firma is the one ENUM_COMPANIES member returned
' below. Every other case stays Hidden, and Option Compare Text makes the parameter comparison
' ignore case.
Option Compare Text

Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
    Public Class MultiConverter_MenuItem_CompareTwoCSVFiles : Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim objReturn As Object = Visibility.Hidden

            Try
                Dim enum_MenuEntry As String = String.Empty

                If values Is Nothing Then Return Visibility.Hidden
                ' A null flag, or one CBool rejects just below, ends as Hidden before the
                ' parameter is read.
                If values(0) Is Nothing Then Return objReturn

                Dim islicensed As Boolean
                Try
                    islicensed = CBool(values(0))
                Catch ex As Exception
                    Return objReturn
                End Try

                If islicensed = False Then Return objReturn

                ' The parameter must be set once the flag is True. A null parameter throws here
                ' and is reported in the warning box before Hidden is returned.
                enum_MenuEntry = parameter.ToString

                Dim Vm_CSVFeatures As ViewModel.ViewModel_CSVFeatures = TryCast(values(1), ViewModel.ViewModel_CSVFeatures)
                ' TryCast gives Nothing for any other type, so a missing view model or missing
                ' settings keeps the entry Hidden.
                If Vm_CSVFeatures Is Nothing OrElse Vm_CSVFeatures.VM_CSVSettings Is Nothing Then Return objReturn

                If enum_MenuEntry = "MenuItem_TWOCSVFILES" Then
                    Select Case Vm_CSVFeatures.VM_CSVSettings.Firma
                        ' UNDEFINED has an empty Case, so it keeps Hidden, as does every company
                        ' not listed.
                        Case Common.CommonEnumerations.ENUM_COMPANIES.UNDEFINED
                        Case Common.CommonEnumerations.ENUM_COMPANIES.BMW
                            Return Visibility.Visible
                    End Select
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "MultiConverter_MenuItem_CompareTwoCSVFiles - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return objReturn
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            ' Throws, so this converter suits only a one-way binding.
            Throw New NotImplementedException("MultiConverter_MenuItem_CompareTwoCSVFiles - ConvertBack()")
        End Function
    End Class
End Namespace
