Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Data
Namespace Converter
    ''' <summary>
    ''' Picks an icon for a PC-DMIS command type. Only the auto vector and auto circle features have
    ''' icons.
    ''' </summary>
    Public Class Converter_PCDCommandTypeToImgage
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim ReturnValue As Object = Nothing

            Try
                ' A value that is not a PCDLRN.Command gives Nothing here, so PCDCommand.Type
                ' throws and ends in the message box with Nothing.
                Dim PCDCommand As PCDLRN.Command = TryCast(value, PCDLRN.Command)
                Dim image As System.Drawing.Bitmap = Nothing

                Select Case PCDCommand.Type
                    Case PCDLRN.OBTYPE.eFeatAutoVector
                        image = My.Resources.Auto_vector_feature
                    Case PCDLRN.OBTYPE.eFeatAutoCircle
                        image = My.Resources.Auto_circle_feature
                End Select

                ' Every other command type gives no image. Exit Function returns Nothing because
                ' the function result was never assigned.
                If image Is Nothing Then
                    ReturnValue = Nothing
                    Exit Function
                End If
                ' The GDI bitmap is copied into a new WPF BitmapSource on every conversion.
                Dim bmpsource As BitmapSource = Nothing
                Try
                    bmpsource = Converter_ErrorWarningMessageTypeToImage.CreateSourceFromBitmap(image)
                Finally
                    image.Dispose()
                End Try

                If bmpsource IsNot Nothing Then
                    ReturnValue = bmpsource
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_PCDCommandTypeToImgage - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ReturnValue

        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_TrueToFalse - ConvertBack()")
        End Function
    End Class
End Namespace
