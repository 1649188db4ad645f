' Picks an icon for a ViewModel_ErrorWarningMessage from its Type: the listed error kinds get the
' error image, the listed warning kinds get the warning image, and every other kind gets the
' message image. Each icon starts as a System.Drawing bitmap from the project resources and
' becomes a WPF BitmapSource through a GDI bitmap handle, which CreateSourceFromBitmap releases
' afterwards. Other input types give Nothing, and an exception shows a warning box and also gives
' Nothing.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Interop
Imports System.Windows.Media.Imaging
Imports Common
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter
    '08/11/2022 OK
    Public Class Converter_ErrorWarningMessageTypeToImage
        Implements IValueConverter

        ''' <summary>
        ''' P/Invoke into Win32 GDI to free the HBITMAP created by GetHbitmap. Without this call,
        ''' every conversion would leave a GDI handle allocated.
        ''' </summary>
        Private Declare Function DeleteObject Lib "gdi32.dll" (hObject As IntPtr) As Boolean

        Friend Shared Function CreateSourceFromBitmap(bitmap As System.Drawing.Bitmap) As BitmapSource
            ' GetHbitmap allocates a new GDI bitmap that the caller owns, so the Finally block
            ' deletes it even when building the WPF image fails.
            Dim hBitmap As IntPtr = bitmap.GetHbitmap()
            Try
                ' The WPF image is built from the handle before Finally deletes it. The zero
                ' palette handle, empty rectangle and empty size options take the whole bitmap
                ' unchanged.
                Return Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
            Finally
                DeleteObject(hBitmap)
            End Try
        End Function

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim result As Object = Nothing

            Try
                Dim imageSource As BitmapSource = Nothing

                If value IsNot Nothing Then
                    Dim vm_errorWarningMessage As ViewModel_ErrorWarningMessage = TryCast(value, ViewModel_ErrorWarningMessage)

                    If vm_errorWarningMessage Is Nothing Then
                        '~ Unknown type
                        Return Nothing
                    End If

                    ' Type is cast to ENUM_STATUS_TYPE, so any number outside the listed members
                    ' falls to Case Else and shows the message image instead of failing.
                    Select Case CType(vm_errorWarningMessage.Type, ENUM_STATUS_TYPE)
                        Case ENUM_STATUS_TYPE.ENUM_ERROR,
                             ENUM_STATUS_TYPE.ENUM_NUMBER_OF_MANDATORY_KEYWORDS_NOT_MATCHED,
                             ENUM_STATUS_TYPE.ENUM_NOT_ALL_MANDATORY_HEADERS_VALUES_PRESENT,
                             ENUM_STATUS_TYPE.ENUM_DUPLICATE_CLASSIFICATION,
                             ENUM_STATUS_TYPE.ENUM_MANDATORY_VALUE_NOT_CORRECT,
                             ENUM_STATUS_TYPE.ENUM_REQUIRED_HEADER_VALUES_MISSING

                            ' Every call goes through CreateSourceFromBitmap, so each bound row
                            ' receives its own BitmapSource object.
                            imageSource = CreateSourceFromBitmap(My.Resources.Resources.ErrorImage)

                        Case ENUM_STATUS_TYPE.ENUM_WARNING,
                             ENUM_STATUS_TYPE.ENUM_FEATURE_CREATION_FAILED,
                             ENUM_STATUS_TYPE.ENUM_FEATURE_POSTPROCESSING_FAILED,
                             ENUM_STATUS_TYPE.ENUM_MESSAGE_LENGTH_EXCEEDED   '09.11.2022 OK

                            imageSource = CreateSourceFromBitmap(My.Resources.Resources.WarningImage)

                        Case Else
                            imageSource = CreateSourceFromBitmap(My.Resources.Resources.MessageImage)

                    End Select

                    ' Every branch of the Select assigns an image, so once a message is present,
                    ' result is set unless an exception interrupts.
                    If imageSource IsNot Nothing Then
                        result = imageSource
                    End If
                End If

            Catch ex As Exception
                Dim message As String = String.Format("{0} - {1}", NameOf(Converter_ErrorWarningMessageTypeToImage), NameOf(Convert))
                CustomMessageBox.Show(ex.Message,
                                        message,
                                        MessageBoxButton.OK,
                                        MessageBoxImage.Warning)
            End Try

            Return result
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException(String.Format("{0} - {1}", NameOf(Converter_ErrorWarningMessageTypeToImage), NameOf(ConvertBack)))
        End Function
    End Class
End Namespace
