' Turns either an ENUM_AVALONTHEME value or a ViewModel.ENUM_CARSIDE value into a preview
' BitmapImage, loaded from a pack URI into the Images folder of the CSVToPCDConverter assembly.
' The runtime type of the bound value decides which of the two mappings is used. A value of any
' other type, including Nothing, returns Binding.DoNothing.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports Common.WpfCustomControlLib

Namespace Converter
''' <summary>
''' Convert the ENUM AvalonWindTheme or the car side to the preview image
''' </summary>
''' <remarks></remarks>
Public Class Converter_ThemeEnumToImage : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        ' Binding.DoNothing tells WPF to leave the target property as it is. A value of neither
        ' enum type, and any exception, therefore keep the previous image.
        Dim ConvertReturn As Object = Binding.DoNothing
        Try
            If TypeOf (value) Is ENUM_AVALONTHEME Then
                ' This empty BitmapImage is what is returned for a theme value outside the five
                ' cases, instead of DoNothing.
                Dim img As New BitmapImage

                Select Case CType(value, ENUM_AVALONTHEME)

                    Case ENUM_AVALONTHEME.AERO
                        ' The path is a pack URI to a resource compiled into the application
                        ' assembly. A new BitmapImage is created on every conversion.
                        img = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Aero-6519-theme-for-windows-7-356x260.jpg"))

                    Case ENUM_AVALONTHEME.EXPRESSION_DARK
                        img = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/WPF_Theme_ExpressionDark_lg.png"))

                    Case ENUM_AVALONTHEME.EXPRESSION_LIGHT
                        img = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/WPF_Theme_ExpressionLight_sm.png"))

                    Case ENUM_AVALONTHEME.METRO
                        img = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/WPF_Theme_Cosmopolitan_lg.png"))

                    Case ENUM_AVALONTHEME.VS2010
                        img = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/VS2010_1.jpg"))

                End Select
                ConvertReturn = img

            ElseIf TypeOf (value) Is ViewModel.ENUM_CARSIDE Then
                ' This empty BitmapImage is what is returned for a car side value outside the
                ' three cases, just like the theme branch.
                Dim ImageCarSide As New BitmapImage

                Select Case CType(value, ViewModel.ENUM_CARSIDE)

                    Case ViewModel.ENUM_CARSIDE.BOTH_SIDES
                        ImageCarSide = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Show_All.png"))

                    Case ViewModel.ENUM_CARSIDE.LEFT_SIDE_ONLY
                        ImageCarSide = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Show_Left.png"))

                    Case ViewModel.ENUM_CARSIDE.RIGHT_SIDE_ONLY
                        ImageCarSide = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Show_Right.png"))

                End Select
                ConvertReturn = ImageCarSide
            End If

        Catch ex As Exception
            ' If loading an image throws, the warning is shown and DoNothing is still returned.
            CustomMessageBox.Show(ex.Message, "Converter_ThemeEnumToImage - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ConvertReturn
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Converting back throws, so the binding has to be one-way.
        Throw New NotImplementedException("Converter_ThemeEnumToImage - ConvertBack()")
    End Function
End Class
End Namespace
