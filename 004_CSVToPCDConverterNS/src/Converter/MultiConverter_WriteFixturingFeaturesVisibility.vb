' Shows an element only when a CPV path is selected without a CAD path, export is active and at
' least one fixturing feature exists; otherwise it returns Visibility.Collapsed. The five inputs
' arrive in the order of the MultiBinding's bindings. All five must convert cleanly before any of
' them is evaluated.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.CommonEnumerations


Namespace Converter
    Public Class MultiConverter_WriteFixturingFeaturesVisibility
        Implements IMultiValueConverter


        Public Function Convert(ByVal values As Object(),
                                    ByVal targetType As Type,
                                    ByVal parameter As Object,
                                    ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

            ' Collapsed is the default, covering both failed conversions and any combination that
            ' does not meet every condition.
            Dim retVal As Object = Visibility.Collapsed
            'Values(0): CPVPath_IsSelected 
            'Values(1): CADPath_IsSelected 
            'Values(2): PPT_ExportActive 
            'Values(3): FixturingFeature_Count 
            'Values(4): PCDmisIsStarted 

            Try

                'values contains exactly 5 passed values from the binding,
                'The order of the values is determined by the order of the bindings
                ' in the xaml markup.
                Dim CPVPath_IsSelected As Boolean
                Dim CADPath_IsSelected As Boolean
                Dim PPT_ExportActive As Boolean
                Dim FixturingFeature_Count As Integer
                Dim PCDmisIsStarted As Boolean

                ' All five values are converted before any test. If any conversion fails, for
                ' example with fewer than five values, UnsetValue or a non-numeric count, the
                ' Catch returns Collapsed at once, so the fifth value must convert as well.
                Try
                    CPVPath_IsSelected = CBool(values(0))
                    CADPath_IsSelected = CBool(values(1))

                    PPT_ExportActive = CBool(values(2))
                    ' CInt accepts numeric strings as well as numbers, so "3" becomes 3.
                    FixturingFeature_Count = CInt(values(3))
                    PCDmisIsStarted = CBool(values(4))
                Catch ex As Exception
                    retVal = retVal
                    Return retVal
                End Try

                ' Example: {True, False, True, 3, False} gives Visible. The same input with a
                ' count of 0, or with CADPath_IsSelected True, gives Collapsed.
                If CPVPath_IsSelected AndAlso (Not CADPath_IsSelected) Then
                    If PPT_ExportActive AndAlso FixturingFeature_Count > 0 Then
                        retVal = Visibility.Visible
                    End If
                End If


            Catch ex As Exception
                ' Any other exception is shown in a warning dialog instead of reaching the binding
                ' engine, and Collapsed is returned.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "MultiConverter_WriteFixturingFeaturesVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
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
