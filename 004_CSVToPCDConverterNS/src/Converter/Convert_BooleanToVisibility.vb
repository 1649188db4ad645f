' Several independent WPF converters that turn a bound Boolean into an IsEnabled flag or a
' Visibility value; one parameter takes a presenter object instead. Most let the binding's
' ConverterParameter string choose a special mapping before the default mapping applies. Option
' Compare Text makes those parameter matches ignore case, so "hidden" selects the "Hidden" case.
' Each Convert catches conversion errors, reports them in a warning dialog and returns its preset
' default, so a bad bound value shows a dialog rather than breaking the binding.
Option Compare Text

Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports CSVConverter.Common.ENUM_RuleFileVersion


Namespace Converter
''' <summary>
''' Converts a Boolean to an IsEnabled flag: True stays True, while False, Nothing or an
''' unconvertible value gives False.
''' </summary>
Public Class Converter_BooleanToIsEnabled
    Implements IValueConverter


#Region "Converter Convert ConvertBack"

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim outputBool As Object = False
        Try
            ' The IsModified parameter returns CBool(value) directly; the result matches the
            ' general path, because a failed conversion lands in the catch and also yields False.
            If parameter IsNot Nothing Then
                If CType(parameter, String) = "MessprogrammView.IsModified" Then
                    Return CBool(value)
                End If
            End If
            ' CBool follows VB rules: Nothing becomes False, a string such as "True" is parsed,
            ' and an unparseable string throws into the catch.
            If CBool(value) Then outputBool = True
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_BooleanToIsEnabled - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


        Return outputBool
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_BooleanToIsEnabled - ConvertBack()")
    End Function
#End Region 'Converter Convert ConvertBack
End Class

''' <summary>
''' Maps True to Visible and False to Collapsed, except with the parameter LayoutDocumentItem, where
''' False gives Hidden so the pane keeps its space in the layout.
''' </summary>
Public Class Converter_BooleanToLayoutPaneVisibility
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Collapsed is also the result after a caught conversion error, even when the parameter is
        ' LayoutDocumentItem.
        Dim outputBool As Object = Visibility.Collapsed
        Try
            Dim OutputString As String = String.Empty
            If parameter IsNot Nothing Then
                If CType(parameter, String) = "LayoutDocumentItem" Then
                    If CBool(value) Then
                        Return Visibility.Visible
                    Else
                        Return Visibility.Hidden
                    End If

                End If
            End If
            If CBool(value) Then
                outputBool = Visibility.Visible
            End If

        Catch ex As System.Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_BooleanToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


        Return outputBool
    End Function


    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_BooleanToVisibility - ConvertBack()")
    End Function
End Class

''' <summary>
''' The default mapping is True to Visible and anything else to Hidden; a recognized
''' ConverterParameter replaces it with its own mapping.
''' </summary>
Public Class Converter_BooleanToVisibility
    Implements IValueConverter


#Region "Converter Convert ConvertBack"

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim outputBool As Object = Visibility.Hidden
        Try
            Dim OutputString As String = String.Empty
            If parameter IsNot Nothing Then
                Select Case CType(parameter, String)
                    ' These names have an empty branch, so they leave the Select and take the
                    ' default mapping below; an unlisted parameter does the same.
                    Case "Is_TolItem_4_ERuleDimension", "Is_TolItem_5_ERuleDimension", "IsESFOpticalSupportedByPCD"
                    ' Inverted mapping: value True returns Hidden and value False returns Visible.
                    Case "UcToolbarImportCSV"
                        If CBool(value) Then
                            Return Visibility.Hidden
                        Else
                            Return Visibility.Visible
                        End If

                    ' Direct mapping: True gives Visible, False gives Hidden.
                    Case "UcToolbarImportIPPDms"
                        If CBool(value) Then
                            Return Visibility.Visible
                        Else
                            Return Visibility.Hidden
                        End If


                    ' Inverted, in the same way as UcToolbarImportCSV.
                    Case "UserControl_NonIppImport"
                        If CBool(value) Then
                            Return Visibility.Hidden
                        Else
                            Return Visibility.Visible
                        End If

                    Case "UserControl_SearchBox"
                        If CBool(value) Then
                            Return Visibility.Visible
                        Else
                            Return Visibility.Hidden
                        End If

                    ' Unlike the Hidden default, this case returns Collapsed on True and Visible
                    ' on False, so the hidden element gives up its layout space.
                    Case "Hidden"
                        If CBool(value) Then
                            Return Visibility.Collapsed
                        Else
                            Return Visibility.Visible
                        End If

                    ' Here value is a ClsALGCommandsPresenter, not a Boolean, and every path
                    ' returns inside this case, so the CBool below never sees the presenter. Only
                    ' a selected presenter is Visible; Nothing or another type gives Hidden.
                    Case "ucAlignFeatureStatus"
                        If value Is Nothing Then
                            Return Visibility.Hidden
                        End If
                        Dim alg As ViewModel.ClsALGCommandsPresenter = TryCast(value, ViewModel.ClsALGCommandsPresenter)
                        If alg IsNot Nothing Then
                            If alg.IsSelected Then
                                Return Visibility.Visible
                            Else
                                Return Visibility.Hidden
                            End If
                        Else
                            Return Visibility.Hidden
                        End If
                End Select


            End If
            ' Reached with no parameter or after a case that does not return; for example, value
            ' False keeps Hidden.
            If CBool(value) Then
                outputBool = Visibility.Visible
            End If

        Catch ex As System.Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_BooleanToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


        Return outputBool
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_BooleanToVisibility - ConvertBack()")
    End Function
#End Region 'Converter Convert ConvertBack
End Class


''' <summary>
''' Inverse Boolean-to-visibility mapping: True collapses the element and False leaves it Visible,
''' with a few parameters changing that.
''' </summary>
Public Class Converter_BooleanToVisibilityCollapsed
    Implements IValueConverter


#Region "Converter Convert ConvertBack"

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim outputBool As Object = Visibility.Visible
        Try
            Dim OutputString As String = String.Empty
            ' A missing parameter becomes an empty string, which matches no case and follows the
            ' Case Else path.
            If parameter IsNot Nothing Then
                OutputString = CType(parameter, String)
            End If

            Select Case OutputString
                ' Always ends Collapsed: False falls through and returns the preset Collapsed, and
                ' True returns Collapsed below.
                Case "ImportINS"
                    outputBool = Visibility.Collapsed

                ' These two map directly instead of inversely; for example, False sets Collapsed,
                ' skips the check below and returns it.
                Case "DepthRestrictionSpecified", "RetractionDepthSpecified"
                    If CBool(value) = True Then
                        Return Visibility.Visible
                    Else
                        outputBool = Visibility.Collapsed
                    End If
                ' Gives the same result as the default path: True returns Collapsed here, and
                ' False falls through to Visible.
                Case "IsLastImportIPPDms"
                    If CBool(value) Then
                        Return Visibility.Collapsed
                    End If

                Case Else
            End Select


            ' Shared tail for every case that does not return; True always collapses, otherwise
            ' outputBool decides.
            If CBool(value) Then
                Return Visibility.Collapsed
            End If

        Catch ex As System.Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_BooleanToVisibilityCollapsed - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


        Return outputBool
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_BooleanToVisibilityCollapsed - ConvertBack()")
    End Function
#End Region 'Converter Convert ConvertBack
End Class

''' <summary>
''' True gives Visible and anything else gives Hidden; the parameter Select has only empty branches,
''' so the result depends on value alone.
''' </summary>
Public Class Converter_BooleanToVisibilityHidden
    Implements IValueConverter


#Region "Converter Convert ConvertBack"

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim outputBool As Object = Visibility.Hidden
        Try
            Dim OutputString As String = String.Empty
            If CBool(value) Then
                outputBool = Visibility.Visible
                If parameter IsNot Nothing Then
                    Select Case CType(parameter, String)
                        Case "Is_TolItem_4_ERuleDimension"

                        Case "Is_TolItem_5_ERuleDimension"

                        Case Else

                    End Select
                End If
            End If
        Catch ex As System.Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_BooleanToVisibilityHidden - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


        Return outputBool
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_BooleanToVisibilityHidden - ConvertBack()")
    End Function
#End Region 'Converter Convert ConvertBack
End Class
''' <summary>
''' Converts only when value is a Boolean and the binding target type is Visibility; any other
''' combination returns Collapsed.
''' </summary>
Public Class Converter_Btvc
    Implements IValueConverter

#Region "Converter Convert ConvertBack"

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        Dim outBool As Object = Visibility.Collapsed
        Try
            If TypeOf value Is Boolean AndAlso targetType Is GetType(Visibility) Then
                If CBool(value) Then
                    Return Visibility.Visible
                Else
                    ' For False, a parameter that is an actual Visibility value becomes the
                    ' result, so {x:Static Visibility.Hidden} gives Hidden. A plain XAML string
                    ' such as "Hidden" arrives as a String and yields Collapsed.
                    If parameter IsNot Nothing Then
                        If TypeOf parameter Is Visibility Then
                            Return parameter
                        End If
                    End If
                    Return Visibility.Collapsed
                End If
            End If
        Catch ex As System.Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_BooleanToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return outBool
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_BooleanToVisibility - ConvertBack()")
    End Function
#End Region 'Converter Convert ConvertBack
End Class
End Namespace
