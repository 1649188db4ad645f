' Decides a Visibility for a bound value, with the converter parameter choosing which rule
' applies. A first Select handles parameters whose answer depends on the contents of a
' ClsIppDMSFeaturePresenter, and each of those cases returns at once. For any other parameter, a
' Nothing value collapses; a second Select then tests the value's type for each parameter. Unknown
' or missing parameters keep the default Visible. Option Compare Text makes every parameter match
' case-insensitive, so "ipegroups" selects the same case as "IPEGroups".
Option Compare Text
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Converter
    Public Class Converter_NothingToVisibility
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim returnValue As Object = Visibility.Visible
            ' Holds the parameter's text so the same string drives both Select blocks.
            Dim ParameterWithoutScheme As String = String.Empty
            Try
                ' With a Nothing parameter this block is skipped, and the result depends only on
                ' whether value is Nothing below.
                If parameter IsNot Nothing Then
                    ParameterWithoutScheme = parameter.ToString
                    Select Case ParameterWithoutScheme
                        ' Plain presence test: any non-null value shows, Nothing collapses,
                        ' whatever its type.
                        Case "Calculation_NominalElement"
                            If value IsNot Nothing Then
                                returnValue = Visibility.Visible
                            Else
                                returnValue = Visibility.Collapsed
                            End If
                            Return returnValue

                        ' Shows only if at least one nominal element of the presenter's single IPE
                        ' carries operation parameters. Every failing guard ends in Collapsed.
                        Case "OperationParameter"
                            'Read Operation
                            If value IsNot Nothing Then
                                Dim CSVFeature As ViewModel.ClsIppDMSFeaturePresenter = TryCast(value, ViewModel.ClsIppDMSFeaturePresenter)
                                Dim exist As Boolean = False

                                ' All three links must exist before the array is read; a missing
                                ' link drops to the Collapsed return at the end of this case.
                                If CSVFeature IsNot Nothing AndAlso
                                CSVFeature.IPESingleView IsNot Nothing AndAlso
                                CSVFeature.IPESingleView.CalculationNominalElementsView IsNot Nothing Then

                                    ' The array comes from IPESingleView.IPESingle, while the
                                    ' guard above checked CalculationNominalElementsView. A
                                    ' Nothing array falls through to Collapsed.
                                    Dim NominalElements As IppDMSServiceLibraryNS.IppDmsNS.Calculation_NominalElement() = CSVFeature.IPESingleView.IPESingle.Calculation_NominalElement
                                    If NominalElements IsNot Nothing Then
                                        For NominalElementCount = 0 To NominalElements.Length - 1
                                            Dim _NominalElement As IppDMSServiceLibraryNS.IppDmsNS.Calculation_NominalElement = NominalElements(NominalElementCount)
                                            If _NominalElement IsNot Nothing Then
                                                ' An element counts only if its OperationParameter
                                                ' array has at least one entry. For elements with
                                                ' Nothing, empty and two-entry arrays, the third
                                                ' makes the result Visible and the loop stops there.
                                                If _NominalElement.OperationParameter IsNot Nothing AndAlso _NominalElement.OperationParameter.Length > 0 Then
                                                    exist = True
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                        ' An array that is present but whose elements all lack
                                        ' operation parameters, or that has no elements, gives
                                        ' Collapsed.
                                        If exist = True Then
                                            returnValue = Visibility.Visible
                                        Else
                                            returnValue = Visibility.Collapsed
                                        End If
                                        Return returnValue

                                    End If
                                End If
                            End If
                            ' Reached when value is Nothing, is not a presenter, lacks a view
                            ' link, or has no nominal element array.
                            returnValue = Visibility.Collapsed
                            Return returnValue

                        ' Visible only for a presenter whose IPEGroupList exists and holds at
                        ' least one entry.
                        Case "IPEGroups"
                            If value IsNot Nothing Then
                                Dim CSVFeature As ViewModel.ClsIppDMSFeaturePresenter = TryCast(value, ViewModel.ClsIppDMSFeaturePresenter)
                                If CSVFeature IsNot Nothing Then
                                    If CSVFeature.IPEGroupList IsNot Nothing Then
                                        ' An existing but empty list returns Collapsed here; a
                                        ' Nothing list falls through to the Collapsed below.
                                        If CSVFeature.IPEGroupList.Count > 0 Then
                                            returnValue = Visibility.Visible
                                        Else
                                            returnValue = Visibility.Collapsed
                                        End If
                                        Return returnValue
                                    End If
                                End If
                            End If
                            ' Also covers a value of any other type, since TryCast then gives
                            ' Nothing.
                            returnValue = Visibility.Collapsed
                            Return returnValue

                        ' Same pattern as IPEGroups, but counting QCSinglesListCollectionView.
                        Case "QCSingles"
                            If value IsNot Nothing Then
                                Dim CSVFeature As ViewModel.ClsIppDMSFeaturePresenter = TryCast(value, ViewModel.ClsIppDMSFeaturePresenter)
                                If CSVFeature IsNot Nothing Then
                                    If CSVFeature.QCSinglesListCollectionView IsNot Nothing Then
                                        ' A count of 0 collapses; a missing view ends in the
                                        ' Collapsed return after this block.
                                        If CSVFeature.QCSinglesListCollectionView.Count > 0 Then
                                            returnValue = Visibility.Visible
                                        Else
                                            returnValue = Visibility.Collapsed
                                        End If
                                        Return returnValue
                                    End If
                                End If
                            End If
                            returnValue = Visibility.Collapsed
                            Return returnValue

                    End Select
                End If

                ' Only parameters not handled above reach this point, including a Nothing
                ' parameter. For them a Nothing value always collapses, so every case in the next
                ' Select sees a non-null value.
                If value Is Nothing Then
                    returnValue = Visibility.Collapsed
                    Return returnValue
                End If

                ' This second Select refines the result for non-null values; a parameter it does
                ' not list keeps Visible.
                If parameter IsNot Nothing Then
                    ParameterWithoutScheme = parameter.ToString
                    Select Case ParameterWithoutScheme
                        ' value is already known to be non-null here, so these two names always
                        ' give Visible.
                        Case "VM_RmeasFeature", "VM_SectionCutPlane"
                            If value IsNot Nothing Then
                                returnValue = Visibility.Visible
                            End If


                        ' Inverted rule: the feature shows only for a ViewModel_CSVFeature whose
                        ' VM_BMWIppProperties is Nothing. Any other type, or a feature that has
                        ' those properties, collapses.
                        Case "ucCSVFeature"
                            Dim CSV_Feature As ViewModel.ViewModel_CSVFeature = TryCast(value, ViewModel.ViewModel_CSVFeature)
                            If CSV_Feature IsNot Nothing Then
                                ' Returns directly, unlike the StandardPart cases, which fall
                                ' through to the final Return.
                                If CSV_Feature.VM_BMWIppProperties Is Nothing Then
                                    Return Visibility.Visible
                                End If
                            End If
                            Return Visibility.Collapsed

                        ' The StandardPart cases keep the default Visible when the value is the
                        ' named view-model type and collapse otherwise. A
                        ' ViewModel_StandartPart_Kugel bound with "VM_StandartPart_Kegel"
                        ' collapses. TypeOf also accepts derived types.
                        Case "VM_StandartPart_Gewinde"
                            If TypeOf value Is ViewModel.ViewModel_StandartPart_Gewinde Then
                            Else
                                returnValue = Visibility.Collapsed
                            End If

                        Case "VM_StandartPart_Gewindestift"
                            If TypeOf value Is ViewModel.ViewModel_StandartPart_Gewindestift Then
                            Else
                                returnValue = Visibility.Collapsed
                            End If

                        Case "VM_StandartPart_Kegel"
                            If TypeOf value Is ViewModel.ViewModel_StandartPart_Kegel Then
                            Else
                                returnValue = Visibility.Collapsed
                            End If

                        Case "VM_StandartPart_Kugel"
                            If TypeOf value Is ViewModel.ViewModel_StandartPart_Kugel Then
                            Else
                                returnValue = Visibility.Collapsed
                            End If

                        Case "VM_StandartPart_Zylinder"
                            If TypeOf value Is ViewModel.ViewModel_StandartPart_Zylinder Then
                            Else
                                returnValue = Visibility.Collapsed
                            End If

                        Case "VM_StandardPart"
                            If TypeOf value Is ViewModel.ViewModel_StandardPart Then
                            Else
                                returnValue = Visibility.Collapsed
                            End If

                        ' The default is already Visible, so a non-null value of any type shows
                        ' here.
                        Case "MeasurementRoutine"
                            If TypeOf value Is ViewModel.ViewModel_FileInfo Then
                                returnValue = Visibility.Visible
                            End If

                    End Select
                End If
            Catch ex As Exception
                ' After an exception the value set before the failure is returned. If the throw
                ' came before any rule decided, that value is Visible.
                CustomMessageBox.Show(ex.Message, "Converter_NothingToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            ' Parameters that the second Select does not name end here with Visible, because
            ' Nothing values were already collapsed.
            Return returnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            ' The exception object is handed back as the converted value instead of being thrown.
            Return New NotImplementedException("Converter_NothingToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
