' Supplies WPF value converters for this project's views. The first maps a bound view model and a
' string key in the ConverterParameter to a Visibility. That choice rests mostly on the Firma
' company setting in VM_CSVSettings, reached directly or through VM_CSVFeatures, and a few keys
' use the workspace core-view flag or per-feature K-field values instead. The second reformats a
' numeric string to the number of decimals given in the parameter, and the third enables a control
' once every measuring point of a view model is already recorded. Option Compare Text makes the
' Select Case on the key strings case-insensitive, so "menuitem_settings" still matches
' "MenuItem_SETTINGS".
Option Compare Text

Imports Common.CommonEnumerations
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter


    ''' <summary>
    ''' Treats the ConverterParameter as a key naming the element being shown or hidden, and each
    ''' key applies its own rule to the bound value. The value must be the view model type that key
    ''' expects, usually ViewModel_CSVFeatures or ViewModel_CSVFeature. Keys that are not listed
    ''' collapse the element.
    ''' </summary>
    Public Class Converter_FirmaToVisibility
        Implements IValueConverter

        ''' <summary>
        ''' Starts from Collapsed, so a branch that leaves by Exit Select, or falls out of its inner
        ''' Select Case without returning, ends as Collapsed at the final Return unless it preset
        ''' retVal. On an exception the Catch shows a message box naming the key and returns
        ''' whatever retVal held at that moment.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
        As Object Implements IValueConverter.Convert
            Dim retVal As Object = Visibility.Collapsed
            ' Keeps the key text so the error message can say which element's rule failed.
            Dim sErrorText As String = String.Empty

            Try
                ' A Nothing value collapses the element for every key before the parameter is
                ' read, so even the keys that otherwise default to Visible stay collapsed while
                ' the binding source is empty.
                If value Is Nothing Then
                    retVal = Visibility.Collapsed
                    Return retVal
                End If

                sErrorText = parameter.ToString
                Select Case sErrorText
                    Case "LanromexKFields_2005"
                        ' The Lanromex K-field keys return Hidden rather than Collapsed for a missing
                        ' view model or missing Lanromex attributes, so the element keeps its layout
                        ' space. Visible needs at least one entry with a non-empty K2005 value.
                        ' Non-Lanromex companies, missing settings and all-empty values fall through
                        ' to Collapsed.
                        Dim vm = TryCast(value, ViewModel_CSVFeature)
                        If vm Is Nothing Then
                            retVal = Visibility.Hidden
                            Return retVal
                        Else
                            ' The null-conditional operator guards against a missing
                            ' VM_CSVFeatures as well as missing settings, and either case leaves
                            ' retVal at Collapsed.
                            If vm.VM_CSVFeatures?.VM_CSVSettings IsNot Nothing Then
                                Select Case vm.VM_CSVFeatures.VM_CSVSettings.Firma
                                    Case ENUM_COMPANIES.LANROMEX
                                        Dim oFeature = vm.CSVFeature
                                        If oFeature.LanromexIDAttributes Is Nothing Then
                                            retVal = Visibility.Hidden
                                            Return retVal
                                        Else
                                            ' Returns at the first entry whose K2005 holds text.
                                            ' An empty KFieldsPerFeature, or entries whose values
                                            ' are all Nothing or empty, finish the loop and fall
                                            ' through to Collapsed. Example: entries with values
                                            ' "", Nothing and "x" give Visible when the third one
                                            ' is reached.
                                            For Each item In oFeature.LanromexIDAttributes.KFieldsPerFeature
                                                If item.K2005 IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.K2005.sValue) Then
                                                    retVal = Visibility.Visible
                                                    Return retVal
                                                End If
                                            Next
                                        End If
                                End Select
                            End If
                        End If


                    ' Same rule as LanromexKFields_2005, tested on K2006.
                    Case "LanromexKFields_2006"
                        Dim vm = TryCast(value, ViewModel_CSVFeature)
                        If vm Is Nothing Then
                            retVal = Visibility.Hidden
                            Return retVal
                        Else
                            If vm.VM_CSVFeatures?.VM_CSVSettings IsNot Nothing Then
                                Select Case vm.VM_CSVFeatures.VM_CSVSettings.Firma
                                    Case ENUM_COMPANIES.LANROMEX
                                        Dim oFeature = vm.CSVFeature
                                        If oFeature.LanromexIDAttributes Is Nothing Then
                                            retVal = Visibility.Hidden
                                            Return retVal
                                        Else
                                            For Each item In oFeature.LanromexIDAttributes.KFieldsPerFeature
                                                If item.K2006 IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.K2006.sValue) Then
                                                    retVal = Visibility.Visible
                                                    Return retVal
                                                End If
                                            Next
                                        End If
                                End Select
                            End If
                        End If

                    ' Same rule as LanromexKFields_2005, tested on K2434.
                    Case "LanromexKFields_2434"
                        Dim vm = TryCast(value, ViewModel_CSVFeature)
                        If vm Is Nothing Then
                            retVal = Visibility.Hidden
                            Return retVal
                        Else
                            If vm.VM_CSVFeatures?.VM_CSVSettings IsNot Nothing Then
                                Select Case vm.VM_CSVFeatures.VM_CSVSettings.Firma
                                    Case ENUM_COMPANIES.LANROMEX
                                        Dim oFeature = vm.CSVFeature
                                        If oFeature.LanromexIDAttributes Is Nothing Then
                                            retVal = Visibility.Hidden
                                            Return retVal
                                        Else
                                            For Each item In oFeature.LanromexIDAttributes.KFieldsPerFeature
                                                If item.K2434 IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.K2434.sValue) Then
                                                    retVal = Visibility.Visible
                                                    Return retVal
                                                End If
                                            Next
                                        End If
                                End Select
                            End If
                        End If
                    ' Shown for every company as soon as settings exist; only the presence of
                    ' VM_CSVSettings matters here.
                    Case "MenuItem_SETTINGS"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select

                        retVal = Visibility.Visible
                        Return retVal
                    Case "MenuItem_IPDFILE"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        If vm.VM_AvalonWorkspace.IsCoreView Then 'Hide Menu-Eintrag in den Application-Modus, weil ja eh jeder Doodle-Lauf zuerst einmal eine IPP-Datei wird 
                            retVal = Visibility.Collapsed
                            Return retVal
                        End If
                        retVal = Visibility.Visible
                        Return retVal

                    ' Once the view model and settings exist, the item is Collapsed for every
                    ' company, which is the same result as when they are missing.
                    Case "MenuItem_ProbeFile"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Dim nF = vm.VM_CSVSettings.Firma
                        retVal = Visibility.Collapsed
                        Return retVal
                    ' Both keys share one rule and are visible only for LANROMEX.
                    Case "ToleranzSpalte", "ComboBox_Filter_LANROMEX"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.LANROMEX
                                retVal = Visibility.Visible
                                Return retVal
                        End Select
                    ' Each single-company filter ComboBox key shows its control for exactly one
                    ' ENUM_COMPANIES member. Any other company exits the inner Select and ends
                    ' Collapsed.
                    Case "ComboBox_Filter_EVLELIX"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.EVLELIX
                                retVal = Visibility.Visible
                                Return retVal
                        End Select
                    Case "ComboBox_Filter_GM"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.GM
                                retVal = Visibility.Visible
                                Return retVal
                        End Select
                    ' This key binds to a ViewModel_BMWIppProperties rather than the features view
                    ' model, and the element is visible only for the one company listed.
                    Case "UserControl_BMWIppFeature"
                        Dim vm = TryCast(value, ViewModel_BMWIppProperties)
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.BMW
                                retVal = Visibility.Visible
                                Return retVal
                        End Select
                    Case "ucCSVFeature" 'Zeigt die Eigenschaften des CSVFeatures BMW-like an, aber zusätzlich noch das Label
                        Dim vm = TryCast(value, ViewModel_CSVFeature)
                        If vm.VM_CSVFeatures.VM_CSVSettings Is Nothing Then Exit Select
                        ' Works as the inverse of the UserControl_BMWIppFeature key: the listed
                        ' company collapses this control and every other Firma value shows it, so
                        ' when settings exist the two controls appear for complementary sets of
                        ' companies.
                        Select Case vm.VM_CSVFeatures.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.BMW
                                retVal = Visibility.Collapsed
                                Return retVal
                            Case Else
                                retVal = Visibility.Visible
                                Return retVal
                        End Select
                    ' Once settings exist, the result is Collapsed for every company, the same as
                    ' on the missing-settings path.
                    Case "UcCSVFeature_Norralor"
                        Dim vm = TryCast(value, ViewModel_CSVFeature)
                        If vm.VM_CSVFeatures.VM_CSVSettings Is Nothing Then Exit Select
                        Dim Firma = vm.VM_CSVFeatures.VM_CSVSettings.Firma
                        retVal = Visibility.Collapsed
                        Return retVal
                    ' Only the listed company returns Collapsed explicitly. Other companies fall
                    ' out of the inner Select and also end Collapsed through the final Return.
                    Case "VM_SectionCutPlane"
                        Dim vm = TryCast(value, ViewModel_CSVFeature)
                        If vm.VM_CSVFeatures.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVFeatures.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.BMW
                                retVal = Visibility.Collapsed
                                Return retVal
                        End Select
                    Case "ComboBox_FSelectedCarSide"
                        Dim i = CInt(value)

                    ' Follows the single-company rule of the filter ComboBox keys and applies it
                    ' to both a filter ComboBox and a menu item.
                    Case "ComboBox_Filter_BMW", "MenuItem_BMWIpp"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.BMW
                                retVal = Visibility.Visible
                                Return retVal
                        End Select

                    ' VDA, TELRILIN and STELLANTIS are treated as one group here and in the other
                    ' branches that list them together.
                    Case "ComboBox_Filter_TELRILIN", "MenuItem_STANDARDPARTS"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.VDA, ENUM_COMPANIES.TELRILIN, ENUM_COMPANIES.STELLANTIS
                                retVal = Visibility.Visible
                                Return retVal
                        End Select
                    ' Visible only in core view once settings exist. Outside core view it ends
                    ' Collapsed, whatever the company.
                    Case "StandardpartFile_Header"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        If vm.VM_AvalonWorkspace.IsCoreView Then
                            retVal = Visibility.Visible
                            Return retVal
                        End If
                    ' The core-view check runs before the settings check, so in core view these
                    ' items are collapsed even when VM_CSVSettings is Nothing. Outside core view,
                    ' or when there is no workspace, the company group decides.
                    Case "MenuItem_ALIGNMENTS", "MenuItem_VWMPs", "MenuItem_FUNKTIONSMASSKATALOG"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_AvalonWorkspace IsNot Nothing Then
                            If vm.VM_AvalonWorkspace.IsCoreView Then
                                retVal = Visibility.Collapsed
                                Return retVal
                            End If
                        End If
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.VDA, ENUM_COMPANIES.TELRILIN, ENUM_COMPANIES.STELLANTIS
                                retVal = Visibility.Visible
                                Return retVal
                        End Select
                    ' The company list is inverted here: Collapsed for LANROMEX, EVLELIX, GM and BMW,
                    ' and Visible for every other company, including Zallevia.
                    Case "MenuItem_AddGroupCommands", "MenuItem_DeleteGroupCommands", "MenuItem_MessProgrammEinlesen"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.LANROMEX, ENUM_COMPANIES.EVLELIX, ENUM_COMPANIES.GM, ENUM_COMPANIES.BMW
                                retVal = Visibility.Collapsed
                                Return retVal
                            Case Else
                                retVal = Visibility.Visible
                                Return retVal
                        End Select

                    ' Visible only for TELRILIN. Every other case, including a missing view model or
                    ' missing settings, returns Collapsed directly.
                    Case "MenuItem_LabelCommands"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm IsNot Nothing Then
                            If vm.VM_CSVSettings IsNot Nothing Then
                                Select Case vm.VM_CSVSettings.Firma
                                    Case ENUM_COMPANIES.TELRILIN
                                        retVal = Visibility.Visible
                                        Return retVal
                                End Select
                            End If
                        End If
                        retVal = Visibility.Collapsed
                        Return retVal
                    ' Lists every company named in this file except Zallevia. Zallevia and any other
                    ' value end Collapsed.
                    Case "MenuItem_XYZEXPORT"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.BMW, ENUM_COMPANIES.GM, ENUM_COMPANIES.LANROMEX, ENUM_COMPANIES.EVLELIX, ENUM_COMPANIES.VDA, ENUM_COMPANIES.TELRILIN, ENUM_COMPANIES.STELLANTIS
                                retVal = Visibility.Visible
                                Return retVal
                        End Select
                    ' LANROMEX is collapsed explicitly. Companies outside the VDA/TELRILIN/STELLANTIS group
                    ' get the same result by falling through.
                    Case "MenuItem_XYZIMPORT"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.VDA, ENUM_COMPANIES.TELRILIN, ENUM_COMPANIES.STELLANTIS
                                retVal = Visibility.Visible
                                Return retVal
                            Case ENUM_COMPANIES.LANROMEX
                                retVal = Visibility.Collapsed
                                Return retVal
                        End Select
                    ' Collapsed unconditionally; the bound value is not examined.
                    Case "MenuItem_ImportBFC"
                        retVal = Visibility.Collapsed
                        Return retVal
                    ' Visible only for the one company listed. Every other company falls through
                    ' to Collapsed.
                    Case "MenuItem_CompareFiles"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.BMW
                                retVal = Visibility.Visible
                                Return retVal
                        End Select
                    ' Visible for the VDA/TELRILIN/STELLANTIS group and collapsed for BMW. Other
                    ' companies fall through to Collapsed.
                    Case "DockPanel_IJK2"
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.VDA, ENUM_COMPANIES.TELRILIN, ENUM_COMPANIES.STELLANTIS
                                retVal = Visibility.Visible
                                Return retVal
                            Case ENUM_COMPANIES.BMW
                                retVal = Visibility.Collapsed
                                Return retVal
                        End Select
                    ' Here the bound value is the company itself rather than a view model. CType
                    ' converts a boxed ENUM_COMPANIES value, or an integer equal to a member's
                    ' value, and a value that cannot convert reaches the Catch while retVal is
                    ' still Collapsed.
                    Case "CSVInputLine"
                        Dim caller = CType(value, ENUM_COMPANIES)
                        Select Case caller
                            Case ENUM_COMPANIES.LANROMEX
                                retVal = Visibility.Visible
                                Return retVal
                        End Select
                    ' This key defaults to Visible, so a missing view model or missing settings
                    ' shows the element. Only LANROMEX, EVLELIX and GM hide it.
                    Case "DieTKommentare"
                        retVal = Visibility.Visible
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm IsNot Nothing Then
                            If vm.VM_CSVSettings IsNot Nothing Then
                                Select Case vm.VM_CSVSettings.Firma
                                    Case ENUM_COMPANIES.LANROMEX, ENUM_COMPANIES.EVLELIX, ENUM_COMPANIES.GM
                                        retVal = Visibility.Collapsed
                                        Return retVal
                                    Case ENUM_COMPANIES.BMW
                                        retVal = Visibility.Visible
                                        Return retVal
                                End Select
                            End If
                        End If
                        retVal = Visibility.Visible
                        Return retVal
                    ' Also defaults to Visible. BMW collapses it. Zallevia with an SDRC import
                    ' hides it while keeping its space.
                    Case "T2_Kommentar", "T3_Kommentar"
                        retVal = Visibility.Visible
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm IsNot Nothing Then
                            If vm.VM_CSVSettings IsNot Nothing Then
                                Select Case vm.VM_CSVSettings.Firma
                                    Case ENUM_COMPANIES.BMW
                                        retVal = Visibility.Collapsed
                                        Return retVal
                                    Case ENUM_COMPANIES.Zallevia
                                        ' Compares ImportedFileFormat with the eSDRC member of the
                                        ' settings' import-format enum. Other formats for this
                                        ' company fall through to the trailing Visible.
                                        If vm.VM_CSVSettings.ImportedFileFormat = Global.Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_IMPORT_FILEFORMAT.eSDRC Then
                                            retVal = Visibility.Hidden
                                            Return retVal
                                        End If
                                End Select
                            End If
                        End If
                        retVal = Visibility.Visible
                        Return retVal
                    ' retVal is preset, so every Exit Select path here yields Collapsed. Only LANROMEX
                    ' shows the item.
                    Case "MenuItem_TWOCSVFILES"
                        retVal = Visibility.Collapsed
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.LANROMEX
                                retVal = Visibility.Visible
                                Return retVal
                        End Select

                    ' Visible only for Zallevia. Every other path yields the preset Collapsed.
                    Case "ImportEMB"
                        retVal = Visibility.Collapsed
                        Dim vm = TryCast(value, ViewModel_CSVFeatures)
                        If vm Is Nothing Then Exit Select
                        If vm.VM_CSVSettings Is Nothing Then Exit Select
                        Select Case vm.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.Zallevia
                                retVal = Visibility.Visible
                                Return retVal
                        End Select

                    ' Any key that is not listed collapses the element. Matching is
                    ' case-insensitive under Option Compare Text.
                    Case Else
                        retVal = Visibility.Collapsed
                End Select
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message & vbNewLine & sErrorText, "Converter_FirmaToVisibility - Convert()", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
            End Try
            Return retVal
        End Function

        ''' <summary>
        ''' There is no reverse mapping from a Visibility back to a view model.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
        As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_FirmaToVisibility - ConvertBack()")
        End Function
    End Class

    ''' <summary>
    ''' Formats a numeric string to the number of decimals given in the ConverterParameter,
    ''' right-aligned in a field ten characters wide. An empty or non-numeric value, or a missing or
    ''' non-numeric parameter, passes the original value through unchanged.
    ''' </summary>
    Public Class Converter_FormatStringNumber
        Implements IValueConverter
        '==========================================================================================================================================
        ' Konvertiert einen String in einen als String formattierten Zahlenwert
        '   - siehe -> http://msdn.microsoft.com/en-us/library/upsfa8hd.aspx
        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
            Implements IValueConverter.Convert
            ' Starts empty, but every path overwrites it before returning.
            Dim retVal As Object = String.Empty
            Try
                ' The Object value is converted implicitly to String, so a non-string value is
                ' turned into its text before the checks below.
                Dim number As String = value
                Dim db_Number As Double

                If String.IsNullOrEmpty(number) Then 'wenn der String leer ist zurück
                    retVal = value
                    Return retVal
                End If

                ' IsNumeric and CDbl use the current culture rather than the culture argument, so
                ' the accepted decimal and group separators follow the machine's settings.
                If IsNumeric(number) = False Then 'wenn es keine Zahl ist zurück
                    retVal = value
                    Return retVal
                Else
                    db_Number = CDbl(number)
                End If

                'Nachkommastellen des Zahlenwertes an Hand des Parameters ermitteln
                If parameter Is Nothing Then 'wenn es keinen Parameter gibt zurück
                    retVal = value
                    Return retVal
                End If

                Dim sDeciPlaces As String = parameter.ToString
                If IsNumeric(sDeciPlaces) = False Then 'wenn der Parameter keine Zahl ist zurück
                    retVal = value
                    Return retVal
                End If

                ' CInt rounds a fractional parameter to a whole number, so a parameter of 2.6
                ' becomes 3 decimal places.
                Dim i_DeciPlaces As Integer = CInt(sDeciPlaces)
                ' Math.Round accepts only 0 to 15 digits. A parameter outside that range throws,
                ' and the Catch then returns Binding.DoNothing.
                Dim s_db_Number As String = Math.Round(db_Number, i_DeciPlaces)

                If String.Equals(s_db_Number, "0") AndAlso i_DeciPlaces > 0 Then
                    s_db_Number = s_db_Number & "."
                End If
                s_db_Number = s_db_Number.PadRight(4, "0"c)

                ' The result is built from the original db_Number, not from the rounded text
                ' above. Format F rounds to i_DeciPlaces and width 10 pads on the left, so
                ' "3.14159" with parameter 2 gives six spaces followed by 3.14 in current-culture
                ' notation. Results longer than ten characters are not cut short.
                retVal = String.Format("{0,10:F" & i_DeciPlaces & "}", db_Number)

            Catch ex As Exception
                ' Binding.DoNothing tells WPF to leave the target property unchanged instead of
                ' showing an error value.
                retVal = Binding.DoNothing
            End Try

            Return retVal
        End Function


        ' Konvertierung zurück wird nicht gebraucht 
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As _
            Object _
            Implements IValueConverter.ConvertBack
            ' An Integer is handed back to the source unchanged. Any other value returns
            ' Binding.DoNothing, so the source is not updated.
            Return If(TypeOf value Is Integer, value, Binding.DoNothing)
        End Function

    End Class

    ''' <summary>
    ''' Produces a Boolean for IsEnabled from a ViewModel_Funktionsmass. A missing or wrongly typed
    ''' value gives False.
    ''' </summary>
    Public Class Converter_FunktionsmassToIsEnabled
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
            As Object Implements IValueConverter.Convert
            ' Starts as False, so both a missing view model and any exception leave the control
            ' disabled.
            Dim retVal As Object = False
            Try
                Dim vm As ViewModel_Funktionsmass = TryCast(value, ViewModel_Funktionsmass)

                ' IsEnabled = True, wenn alle Messpunkte bereits in die Liste der Messwerte aufgenommen sind (IsAlreadyPresentInPP = true)
                If vm Is Nothing Then
                    retVal = False
                    Return retVal
                End If

                ' Stops at the first measuring point that is not yet present. An empty Messpunkte
                ' collection skips the loop and gives True, while a Nothing collection throws, so
                ' the Catch shows a message and False is returned.
                For Each vm_Messpunkt In vm.Messpunkte
                    If vm_Messpunkt.IsAlreadyPresentInPP = False Then
                        retVal = False
                        Return retVal
                    End If
                Next

                retVal = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_FunktionsmassToIsEnabled - Convert()",
                                      Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
            End Try
            Return retVal
        End Function


        'Konvertierung zurück wird nicht gebraucht 
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
            As Object Implements IValueConverter.ConvertBack
            ' There is no reverse mapping from a Boolean back to the view model.
            Return New NotImplementedException("Converter_FunktionsmassToIsEnabled - ConvertBack()")
        End Function
    End Class

End Namespace
