' Decides whether the feature toolbar shows for a ViewModel_FeatureAndOperation by following
' VM_CSVFeatures and then VM_CSVSettings to the selected Firma. The result has three levels.
' Hidden means the view model or its CSV features are missing. Collapsed means the settings are
' missing or the company is not listed. Visible means one of the listed companies.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common
Imports Common.CommonEnumerations
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter
    'OK 07.11.22
    ''' <summary>
    ''' If VM is not null -> Visible, Collapsed otherwise
    ''' </summary>
    Public Class Converter_FeatureToolbarVisibility
        Implements IValueConverter
        ''' <summary>
        ''' Visible only when the CSV settings select Chery, Audi, PIAGGIO, BMW, BMW_IPC_Comet or
        ''' Lanromex. Any other company gives Collapsed. Results are boxed Visibility values.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Hidden serves both the early returns and the catch path, so a missing view model
            ' keeps the toolbar's space, unlike an unlisted company.
            Dim result As Object = Visibility.Hidden
            Dim message As String = String.Format("{0} - {1}", NameOf(Converter_FeatureToolbarVisibility), NameOf(Convert))

            Try
                Dim vm_FeatureAndOperation As ViewModel_FeatureAndOperation = TryCast(value, ViewModel_FeatureAndOperation)

                If vm_FeatureAndOperation Is Nothing Then
                    Return result
                End If

                ' Missing CSV features return here, so the combined check below only decides on
                ' VM_CSVSettings.
                If vm_FeatureAndOperation.VM_CSVFeatures Is Nothing Then
                    Return result
                End If

                If vm_FeatureAndOperation.VM_CSVFeatures IsNot Nothing AndAlso
                   vm_FeatureAndOperation.VM_CSVFeatures.VM_CSVSettings IsNot Nothing Then

                    ' All three Case groups give Visible, so adding an ENUM_COMPANIES member to
                    ' any group, or as a new Case, has the same effect.
                    Select Case vm_FeatureAndOperation.VM_CSVFeatures.VM_CSVSettings.Firma
                        Case ENUM_COMPANIES.Chery,
                             ENUM_COMPANIES.Audi,
                             ENUM_COMPANIES.PIAGGIO

                            result = Visibility.Visible
                            Return result

                        Case ENUM_COMPANIES.BMW,
                             ENUM_COMPANIES.BMW_IPC_Comet     '05.02.2024 ADDED

                            result = Visibility.Visible
                            Return result

                        Case ENUM_COMPANIES.Lanromex

                            result = Visibility.Visible
                            Return result

                    End Select
                End If

                ' Reached when VM_CSVSettings is Nothing or Firma matches no Case. Unlike the
                ' early returns, this gives Collapsed and frees the toolbar's layout space.
                Return Visibility.Collapsed

            Catch ex As Exception
                ' After an exception result still holds Hidden, because every Visible assignment
                ' returns at once.
                CustomMessageBox.Show(ex.Message,
                                      message,
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try

            Return result
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_CSVFeaturesPresentToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
