Option Compare Text

Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter
    ''' <summary>
    ''' Shows a panel only when the IppDMS feature holds the sub-object named by the converter
    ''' parameter.
    ''' </summary>
    Public Class Converter_IppDMSVisibility : Implements IValueConverter

        ''' <summary>
        ''' Maps a ClsIppDMSFeaturePresenter and a sub-object name to Visible or Hidden. It gives
        ''' Visible only when the parameter matches one of the cases below and that member is set,
        ''' so an unknown name such as "IPECircle" falls through to Hidden.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Hidden, not Collapsed, so the panel keeps its layout space while not shown.
            Dim objReturn As Object = Visibility.Hidden

            ' Every failure inside this block, including a parameter that CStr cannot convert to a
            ' string, is reported and then ends in Hidden instead of reaching the binding engine.
            Try
                If value Is Nothing Then Return objReturn
                '-----------------------------------------------------------
                Dim VM_IppDMSFeature As ClsIppDMSFeaturePresenter = TryCast(value, ClsIppDMSFeaturePresenter)
                ' All of these give Hidden: a null value, a value that is not a
                ' ClsIppDMSFeaturePresenter, or a presenter without an IppDMSFeature.
                If VM_IppDMSFeature Is Nothing OrElse VM_IppDMSFeature.IppDMSFeature Is Nothing Then Return objReturn
                ' A missing ConverterParameter also gives Hidden.
                If parameter Is Nothing Then Return objReturn
                '-----------------------------------------------------------
                Select Case CStr(parameter)
                    ' Because of Option Compare Text, these string cases match without regard to
                    ' case, so a parameter of "iperoundhole" selects the same branch as
                    ' "IPERoundHole".
                    Case "IPERectangularHole"
                        ' Each case checks only its own member. A feature that carries both
                        ' IPERectangularHole and IPEOblongHole shows both panels, one per
                        ' parameter value.
                        If VM_IppDMSFeature Is Nothing OrElse VM_IppDMSFeature.IppDMSFeature.IPERectangularHole Is Nothing Then Return objReturn
                        Return Visibility.Visible
                    Case "IPEOblongHole"
                        If VM_IppDMSFeature Is Nothing OrElse VM_IppDMSFeature.IppDMSFeature.IPEOblongHole Is Nothing Then Return objReturn
                        Return Visibility.Visible
                    Case "IPERoundHole"
                        If VM_IppDMSFeature Is Nothing OrElse VM_IppDMSFeature.IppDMSFeature.IPERoundHole Is Nothing Then Return objReturn
                        Return Visibility.Visible
                    Case "IPECurvePoint"
                        If VM_IppDMSFeature Is Nothing OrElse VM_IppDMSFeature.IppDMSFeature.IPECurvePoint Is Nothing Then Return objReturn
                        Return Visibility.Visible
                    Case "IPEPoint"
                        If VM_IppDMSFeature Is Nothing OrElse VM_IppDMSFeature.IppDMSFeature.IPEPoint Is Nothing Then Return objReturn
                        Return Visibility.Visible
                    Case "IPEGeometric"
                        If VM_IppDMSFeature Is Nothing OrElse VM_IppDMSFeature.IppDMSFeature.IPEGeometric Is Nothing Then Return objReturn
                        Return Visibility.Visible
                    Case "IPESingle"
                        If VM_IppDMSFeature Is Nothing OrElse VM_IppDMSFeature.IppDMSFeature.IPESingle Is Nothing Then Return objReturn
                        Return Visibility.Visible
                    Case "IPEDistance"
                        If VM_IppDMSFeature Is Nothing OrElse VM_IppDMSFeature.IppDMSFeature.IPEDistance Is Nothing Then Return objReturn
                        Return Visibility.Visible
                    Case "IPEHole"
                        If VM_IppDMSFeature Is Nothing OrElse VM_IppDMSFeature.IppDMSFeature.IPEHole Is Nothing Then Return objReturn
                        Return Visibility.Visible
                    ' IPEPlane is tested on the presenter's IPEPlaneView. Every other case tests a
                    ' member of IppDMSFeature.
                    Case "IPEPlane"
                        If VM_IppDMSFeature Is Nothing OrElse VM_IppDMSFeature.IPEPlaneView Is Nothing Then Return objReturn
                        Return Visibility.Visible
                End Select

            Catch ex As Exception
                ' The dialog is raised from inside a binding evaluation, so an error that repeats
                ' can show it each time the binding updates. The result still falls back to Hidden
                ' below.
                CustomMessageBox.Show(ex.Message, "Converter_IppDMSVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            ' Reached after a caught exception, or when no case matched the parameter.
            Return objReturn
        End Function
        ''' <summary>
        ''' Visibility is not turned back into a presenter. The method hands back a
        ''' NotImplementedException instance as the converted value.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_IppDMSVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
