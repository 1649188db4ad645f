' Holds two converters that map enum-driven view-model state to display values.
' Converter_MappenCaseToLocalizedString turns the mapping case of a feature-and-operation into the
' matching localized tool-tip text, taken from that object's own Localize member.
' Converter_EnumToAnyValue dispatches on the runtime type of the value and returns a different
' kind of result per enum: an AvalonDock theme, a Visibility, a Boolean or a brush. In both, an
' unrecognized value type yields Binding.DoNothing, and ConvertBack passes Integer values through
' and returns DoNothing for everything else.
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports AvalonDock.Themes
Imports System.Windows.Media
Imports Common.CADAccessLibrary.Enumerations
Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter

    Public Class Converter_MappenCaseToLocalizedString
        Implements IValueConverter

        ''' <summary>
        ''' Converter to show the localized mapping case of a FAO in the Treeview. 
        ''' </summary>
        ''' <param name="value"></param>
        ''' <param name="targetType"></param>
        ''' <param name="parameter"></param>
        ''' <param name="culture"></param>
        ''' <returns></returns>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
            Implements IValueConverter.Convert

            Dim retObjekt As Object

            ' The TypeOf check guarantees that the TryCast below succeeds, so fao is never Nothing
            ' inside this branch.
            If TypeOf value Is ViewModel_FeatureAndOperation Then
                Dim fao As ViewModel_FeatureAndOperation = TryCast(value, ViewModel_FeatureAndOperation)
                Select Case fao.MappenCase
                    Case ENUM_MAPPEN.NOT_MAPPED : retObjekt = fao.Localize.ToolTip.Mappen_NotMapped
                    Case ENUM_MAPPEN.MULTIPLE_COORDINATE : retObjekt = fao.Localize.ToolTip.Mappen_ByMultipleKoordinate
                    Case ENUM_MAPPEN.MULTIPLE_POINTID : retObjekt = fao.Localize.ToolTip.Mappen_ByMultiplePointID
                    Case ENUM_MAPPEN.UNIQUE_COORDINATE : retObjekt = fao.Localize.ToolTip.Mappen_ByUniqueKoordinate
                    Case ENUM_MAPPEN.UNIQUE_POINTID : retObjekt = fao.Localize.ToolTip.Mappen_ByUniquePointID
                    ' An unlisted mapping case returns the view model itself, so the target
                    ' receives the object rather than a localized string.
                    Case Else : retObjekt = value
                End Select
            Else
                ' Binding.DoNothing leaves the target's current content as it is when the value is
                ' not a ViewModel_FeatureAndOperation.
                retObjekt = System.Windows.Data.Binding.DoNothing

            End If

            Return retObjekt
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
            As Object Implements IValueConverter.ConvertBack
            Dim retValue As Object
            ' Only a boxed Integer goes back to the source; any other value, Nothing included,
            ' produces DoNothing, so the source is not updated.
            If (TypeOf value Is Integer) Then
                retValue = value
            Else
                retValue = System.Windows.Data.Binding.DoNothing
            End If
            Return retValue
        End Function
    End Class

    ''' <summary>
    ''' Converter
    ''' </summary>
    Public Class Converter_EnumToAnyValue
        Implements IValueConverter

        ''' <summary>
        ''' Converter for Visibility of Elements.
        ''' </summary>
        ''' <param name="value"></param>
        ''' <param name="targetType"></param>
        ''' <param name="parameter"></param>
        ''' <param name="culture"></param>
        ''' <returns></returns>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
            Implements IValueConverter.Convert

            Dim retObjekt As Object

            ' Return false if the key for disabling this feature is present.
            If Not parameter Is Nothing Then
                Dim sParameter As String = CStr(parameter)
                ' This key overrides every value type: with parameter IsEnabled_ESFMatchCAD the
                ' result is False even for a value that would otherwise map to a Visibility or a
                ' theme. String.Equals is ordinal, so the key must match in letter case.
                If String.Equals("IsEnabled_ESFMatchCAD", sParameter) Then
                    retObjekt = False
                    Return retObjekt
                End If
            End If

            ' The branches test the exact enum type of the boxed value, so a plain Integer with
            ' the same number matches none of them and gets DoNothing.
            If TypeOf value Is ENUM_AVALONTHEME Then
                Dim enum_theme As ENUM_AVALONTHEME = CType(value, ENUM_AVALONTHEME)

                Select Case enum_theme
                    ' Each call creates a new theme object, so the bound target receives a fresh
                    ' instance on every update.
                    Case ENUM_AVALONTHEME.AERO : retObjekt = New AeroTheme
                    Case ENUM_AVALONTHEME.VS2010 : retObjekt = New VS2010Theme
                    Case ENUM_AVALONTHEME.METRO : retObjekt = New MetroTheme
                    Case ENUM_AVALONTHEME.EXPRESSION_DARK : retObjekt = New ExpressionDarkTheme
                    Case ENUM_AVALONTHEME.EXPRESSION_LIGHT : retObjekt = New ExpressionLightTheme
                    Case Else : retObjekt = value
                End Select

            ElseIf TypeOf value Is ViewModel_AlignmentFeatures.ENUM_VECTORAXIS Then
                Dim enum_hideAxesPresenter As ViewModel_AlignmentFeatures.ENUM_VECTORAXIS = CType(value, ViewModel_AlignmentFeatures.ENUM_VECTORAXIS)

                Select Case enum_hideAxesPresenter
                    ' Only FEATUREWISE shows the axes presenter; every other axis mode collapses
                    ' it.
                    Case ViewModel_AlignmentFeatures.ENUM_VECTORAXIS.FEATUREWISE : retObjekt = Visibility.Visible
                    Case Else : retObjekt = Visibility.Collapsed
                End Select

            ElseIf TypeOf value Is ENUM_CHANGE_CASE Then
                Dim enum_changecase As ENUM_CHANGE_CASE = CType(value, ENUM_CHANGE_CASE)

                Select Case enum_changecase
                    ' Only IsFeatureNotFound gives True; every other change case gives False.
                    Case ENUM_CHANGE_CASE.IsFeatureNotFound : retObjekt = True
                    Case Else : retObjekt = False
                End Select

            ElseIf TypeOf value Is ENUM_UPDATE_STATUS Then
                Dim enum_changecase As ENUM_UPDATE_STATUS = CType(value, ENUM_UPDATE_STATUS)

                Select Case enum_changecase
                    ' UPDATE_EMPTY counts as success together with UPDATE_OK, and all other
                    ' statuses give False.
                    Case ENUM_UPDATE_STATUS.UPDATE_OK : retObjekt = True
                    Case ENUM_UPDATE_STATUS.UPDATE_EMPTY : retObjekt = True
                    Case Else : retObjekt = False
                End Select

            ElseIf TypeOf value Is ENUM_FILTER_ESFMATCHCAD Then
                Dim enum_changecase As ENUM_FILTER_ESFMATCHCAD = CType(value, ENUM_FILTER_ESFMATCHCAD)

                Select Case enum_changecase
                    ' AUS (no filter) hides the element. Any active filter value shows it.
                    Case ENUM_FILTER_ESFMATCHCAD.AUS : retObjekt = Visibility.Collapsed
                    Case Else : retObjekt = Visibility.Visible
                End Select

            ElseIf TypeOf value Is ENUM_STATUS_RUNOUTPOINT Then
                Dim enum_ZeroPointCase As ENUM_STATUS_RUNOUTPOINT = CType(value, ENUM_STATUS_RUNOUTPOINT)

                Select Case enum_ZeroPointCase

                    Case ENUM_STATUS_RUNOUTPOINT.ZeroPointCloudCenter
                        ' Each call returns a new brush. Unlisted run-out point states give
                        ' DoNothing, so the binding engine does not pass a new brush to the
                        ' target.
                        retObjekt = New SolidColorBrush(Colors.Orange)
                    Case ENUM_STATUS_RUNOUTPOINT.ZeroPointPartnerScan
                        retObjekt = New SolidColorBrush(Colors.LightBlue)
                    Case Else
                        retObjekt = Binding.DoNothing
                End Select

            Else
                retObjekt = System.Windows.Data.Binding.DoNothing

            End If

            Return retObjekt
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
            As Object Implements IValueConverter.ConvertBack
            Dim retValue As Object
            If (TypeOf value Is Integer) Then
                retValue = value
            Else
                retValue = System.Windows.Data.Binding.DoNothing
            End If
            Return retValue
        End Function
    End Class
End Namespace
