Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports System.Windows

Namespace Converter

    ''' <summary>
    ''' Converter for RadioButtons in Bindings from ViewModel to an Enum.
    ''' </summary>
    Public Class Converter_EnumToBoolean
        Implements IValueConverter
        ''' <summary>
        ''' Each RadioButton binds the same enum property with its own member name as the parameter.
        ''' The result is True only for the button whose name equals the current value.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
                Implements IValueConverter.Convert
            Dim retObjekt As Object = DependencyProperty.UnsetValue    ' Check for configured values in Binding RadioButtons
            Dim key As String = String.Empty

            Try
                key = TryCast(parameter, String)
                ' Without a parameter there is no member to compare against, so UnsetValue is
                ' returned and the binding falls back.
                If key Is Nothing Then
                    retObjekt = DependencyProperty.UnsetValue
                Else
                    ' A value of Nothing makes GetType throw. The Catch reports it with the key
                    ' and returns UnsetValue.
                    Dim isValidEnum As Boolean = [Enum].IsDefined(value.GetType, value)
                    If Not [Enum].IsDefined(value.GetType, value) Then '  RadioButtons are in groups and each button would trigger a change etc.
                        retObjekt = DependencyProperty.UnsetValue
                    Else
                        ' Enum.Parse is case-sensitive. A parameter that names no member throws,
                        ' and it is reported with the key in the caption. Example: parameter
                        ' "Fixed" with value Fixed gives True.
                        retObjekt = [Enum].Parse(value.GetType(), key).Equals(value) ' set parameter Enum to value. e.g. is value = "Fixed" Then set the Button "Fixed"
                    End If
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"Converter_EnumToBoolean - Convert() : {key}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return retObjekt
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim retObjekt As Object = DependencyProperty.UnsetValue
            Dim key As String = String.Empty
            Try
                key = TryCast(parameter, String)
                If key Is Nothing Then
                    retObjekt = DependencyProperty.UnsetValue
                Else ' Encapsulate state of control in binding value of target type.
                    ' The source is written only by the button becoming checked. Unchecking
                    ' returns UnsetValue, so a cleared button cannot overwrite the newly chosen
                    ' member. CBool(Nothing) is False.
                    retObjekt = If(CBool(value), [Enum].Parse(targetType, key), DependencyProperty.UnsetValue)
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"Converter_EnumToBoolean - ConvertBack() : {key}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return retObjekt

        End Function
    End Class

End Namespace
