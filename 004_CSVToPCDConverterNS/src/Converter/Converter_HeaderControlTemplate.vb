' Feeds the parts of a grouped list's header template. It takes a CollectionViewGroup as value and
' a string parameter naming the header part, and returns an image, a Visibility or a brush for
' that part. The group's Name carries a status, either an ENUM_UPDATECOLOR or an
' ENUM_UPDATE_STATUS name. The group's first item supplies the part presenter or the feature view
' model whose settings decide the image. One instance can serve several bindings in a template,
' each with its own parameter, and Option Compare Text makes the parameter match case-insensitive.
Option Compare Text

Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Common.Helper
Imports Common.Math.WAI
Imports Common.PCDCommandsMVVM.Commands
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVConverter.Viewmodel.Base
Imports CommunityToolkit.Mvvm.ComponentModel

Namespace Converter
    Public Class Converter_HeaderControlTemplate
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim result As Object = Visibility.Visible

            Try
                ' Any value that is not a group becomes Nothing here and is caught by the guard
                ' below.
                Dim _collectionViewGroup As CollectionViewGroup = TryCast(value, CollectionViewGroup)

                Dim s As String = CType(parameter, String)
                ' DoNothing keeps the target's current or fallback value instead of forcing the
                ' Visible default onto it.
                If _collectionViewGroup Is Nothing OrElse _collectionViewGroup.Name Is Nothing OrElse String.IsNullOrEmpty(s) = True Then
                    Return Binding.DoNothing
                End If

                Dim name As String = _collectionViewGroup.Name.ToString()
                Dim isPresentInEnum As Boolean = False
                ' The group name is checked against the ENUM_UPDATECOLOR member names before the
                ' Select, so that BackgroundColor can parse it without throwing.
                Dim updateColorValues As Array = [Enum].GetValues(GetType(ENUM_UPDATECOLOR))

                For Each v As Object In updateColorValues
                    ' String.Equals is ordinal and case-sensitive, so a group named RED matches
                    ' but Red does not; a numeric name such as 1 never matches here, even though
                    ' Enum.Parse would accept it.
                    If String.Equals(v.ToString(), name) Then
                        isPresentInEnum = True

                        Exit For
                    End If
                Next

                Select Case s
                    Case "PartType"
                        ' Only the first item decides the icon; the other items of the group are
                        ' not examined.
                        If _collectionViewGroup.ItemCount > 0 Then
                            Dim _ClsIppDMSPartPresenter As ViewModel.ClsIppDMSPartPresenter = TryCast(_collectionViewGroup.Items(0), ViewModel.ClsIppDMSPartPresenter)
                            If _ClsIppDMSPartPresenter Is Nothing Then
                                Return result
                            End If

                            ' A PartType other than single or assembly, like an empty group, falls
                            ' out of both Selects and returns the Visible default instead of an
                            ' image.
                            Select Case _ClsIppDMSPartPresenter.PartType
                                Case ViewModel.ClsIppDMSProductStructurePresenter.ENUM_PARTTYPE.PART_SINGLE
                                    ' The pack URI refers to an image resource compiled into the
                                    ' CSVToPCDConverter assembly.
                                    Return New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Part_Single.png"))

                                Case ViewModel.ClsIppDMSProductStructurePresenter.ENUM_PARTTYPE.PART_ASSEMBLY
                                    Return New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Part_Assembly.png"))

                            End Select
                        End If

                    Case "TextVisibility"
                        Try
                            ' Parsing either succeeds or throws, and both paths return Visible, so
                            ' the header text is shown for every group name.
                            Dim filter As ENUM_UPDATECOLOR = [Enum].Parse(GetType(ENUM_UPDATECOLOR), _collectionViewGroup.Name.ToString())

                            Return Visibility.Visible

                        Catch _ex As Exception
                            Return Visibility.Visible

                        End Try

                    ' The feature-type icon is shown only when the grouping filter selected for
                    ' the company in the first item's settings is PCDFEATURETYPE, or MP for the
                    ' first company case below.
                    Case "PCDFeatureTypeImageVisibility"
                        If _collectionViewGroup.ItemCount > 0 Then
                            Dim _ViewModel_FeatureAndOperation As ViewModel_FeatureAndOperation = TryCast(_collectionViewGroup.Items(0), ViewModel_FeatureAndOperation)
                            If _ViewModel_FeatureAndOperation IsNot Nothing AndAlso _ViewModel_FeatureAndOperation.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                                Dim vm As ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder = _ViewModel_FeatureAndOperation.VM_FeaturesAndOperationsInExecutionOrder

                                Select Case vm.VM_Settings.Firma
                                    ' Toyota and Honda use the same SelectedGroupFilterTELRILIN setting
                                    ' as VW.
                                    Case Common.CommonEnumerations.ENUM_COMPANIES.Toyota, Common.CommonEnumerations.ENUM_COMPANIES.Honda, Common.CommonEnumerations.ENUM_COMPANIES.VW
                                        If vm.SelectedGroupFilterTELRILIN = ENUM_FILTER_TELRILIN.MP OrElse vm.SelectedGroupFilterTELRILIN = ENUM_FILTER_TELRILIN.PCDFEATURETYPE Then
                                            Return Visibility.Visible
                                        End If

                                    ' Each remaining company reads its own filter property and
                                    ' enum; in each of them, only the PCDFEATURETYPE value shows
                                    ' the icon.
                                    Case Common.CommonEnumerations.ENUM_COMPANIES.Lanromex
                                        If vm.SelectedGroupFilterLanromex = ENUM_FILTER_LANROMEX.PCDFEATURETYPE Then
                                            Return Visibility.Visible
                                        End If

                                    Case Common.CommonEnumerations.ENUM_COMPANIES.Evlelix
                                        If vm.SelectedGroupFilterEvlelix = ENUM_FILTER_EVLELIX.PCDFEATURETYPE Then
                                            Return Visibility.Visible
                                        End If

                                    Case Common.CommonEnumerations.ENUM_COMPANIES.GM
                                        If vm.SelectedGroupFilterGM = ENUM_FILTER_GM.PCDFEATURETYPE Then
                                            Return Visibility.Visible
                                        End If

                                    Case Common.CommonEnumerations.ENUM_COMPANIES.BMW
                                        If vm.SelectedGroupFilterBMW = ENUM_FILTER_BMW.PCDFEATURETYPE Then
                                            Return Visibility.Visible
                                        End If

                                End Select
                            End If
                        End If

                        ' Any other company or filter, an empty group, a foreign item type or a
                        ' missing execution-order view model collapses the icon.
                        Return Visibility.Collapsed

                    ' This case mirrors PCDFeatureTypeImageVisibility condition for condition but
                    ' returns the first item's Image; a change to one case needs the same change
                    ' in the other, or an icon slot can show without an image or hide one.
                    Case "PCDFeatureTypeImage"
                        If _collectionViewGroup.ItemCount > 0 Then
                            Dim _ViewModel_FeatureAndOperation As ViewModel_FeatureAndOperation = TryCast(_collectionViewGroup.Items(0), ViewModel_FeatureAndOperation)
                            If _ViewModel_FeatureAndOperation IsNot Nothing AndAlso _ViewModel_FeatureAndOperation.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                                Dim vm As ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder = _ViewModel_FeatureAndOperation.VM_FeaturesAndOperationsInExecutionOrder

                                Select Case vm.VM_Settings.Firma
                                    Case Common.CommonEnumerations.ENUM_COMPANIES.Toyota, Common.CommonEnumerations.ENUM_COMPANIES.Honda, Common.CommonEnumerations.ENUM_COMPANIES.VW
                                        If vm.SelectedGroupFilterTELRILIN = ENUM_FILTER_TELRILIN.MP OrElse vm.SelectedGroupFilterTELRILIN = ENUM_FILTER_TELRILIN.PCDFEATURETYPE Then
                                            Return _ViewModel_FeatureAndOperation.Image
                                        End If

                                    Case Common.CommonEnumerations.ENUM_COMPANIES.Lanromex
                                        If vm.SelectedGroupFilterLanromex = ENUM_FILTER_LANROMEX.PCDFEATURETYPE Then
                                            Return _ViewModel_FeatureAndOperation.Image
                                        End If

                                    Case Common.CommonEnumerations.ENUM_COMPANIES.Evlelix
                                        If vm.SelectedGroupFilterEvlelix = ENUM_FILTER_EVLELIX.PCDFEATURETYPE Then
                                            Return _ViewModel_FeatureAndOperation.Image
                                        End If

                                    Case Common.CommonEnumerations.ENUM_COMPANIES.GM
                                        If vm.SelectedGroupFilterGM = ENUM_FILTER_GM.PCDFEATURETYPE Then
                                            Return _ViewModel_FeatureAndOperation.Image
                                        End If

                                    Case Common.CommonEnumerations.ENUM_COMPANIES.BMW
                                        If vm.SelectedGroupFilterBMW = ENUM_FILTER_BMW.PCDFEATURETYPE Then
                                            Return _ViewModel_FeatureAndOperation.Image
                                        End If

                                End Select
                            End If
                        End If

                        ' When no condition holds, DoNothing leaves the image target as it is.
                        Return Binding.DoNothing

                    Case "ColorVisibility"
                        Try
                            ' Unlike TextVisibility, a name that cannot be parsed collapses the
                            ' color marker here; Enum.Parse also accepts numeric strings, so a
                            ' group named 1 still shows.
                            Dim filter As ENUM_UPDATECOLOR = [Enum].Parse(GetType(ENUM_UPDATECOLOR), _collectionViewGroup.Name.ToString())

                            Return Visibility.Visible

                        Catch _ex As Exception
                            Return Visibility.Collapsed

                        End Try

                    Case "GroupItem.Name"
                        ' For the name part, the target is left unchanged.
                        Return Binding.DoNothing

                    Case "BackgroundColor"
                        If _collectionViewGroup.ItemCount > 0 Then
                            Dim presenter As Object = _collectionViewGroup.Items(0)
                        End If

                        ' Because of the exact-name check above, the Parse below cannot throw; a
                        ' numeric or differently cased name returns DoNothing at this point.
                        If isPresentInEnum = False Then
                            Return Binding.DoNothing
                        End If

                        Dim filter As ENUM_UPDATECOLOR = [Enum].Parse(GetType(ENUM_UPDATECOLOR), _collectionViewGroup.Name.ToString())
                        Dim brush As SolidColorBrush = Nothing

                        ' Each status gets a fixed brush; for example, a group named ORANGE gets
                        ' Orange and a group named RED gets Tomato.
                        Select Case filter
                            Case ENUM_UPDATECOLOR.BLUE
                                Return New SolidColorBrush(Colors.CornflowerBlue)

                            Case ENUM_UPDATECOLOR.DARKGRAY
                                Return New SolidColorBrush(Colors.SlateGray)

                            Case ENUM_UPDATECOLOR.GREEN
                                Return New SolidColorBrush(Colors.PaleGreen)

                            Case ENUM_UPDATECOLOR.ORANGE
                                Return New SolidColorBrush(Colors.Orange)

                            Case ENUM_UPDATECOLOR.RED
                                Return New SolidColorBrush(Colors.Tomato)

                            Case ENUM_UPDATECOLOR.WHITE
                                Return New SolidColorBrush(Colors.White)

                            Case ENUM_UPDATECOLOR.PARTIALLY_PRESENT
                                Return New SolidColorBrush(Colors.Fuchsia)

                            Case ENUM_UPDATECOLOR.NORMTEIL_MISSING
                                ' This status takes its brush from a named resource through
                                ' Helper.Get; if that yields Nothing, the method returns
                                ' DoNothing, as it does for any status without a case.
                                brush = Helper.Get(Of SolidColorBrush)("Color_NormteilMissing")
                                If brush IsNot Nothing Then
                                    Return brush
                                End If
                        End Select

                        Return Binding.DoNothing

                    Case "TextVisibilityESFMatchCAD"
                        Try
                            ' As with TextVisibility, both a successful and a failed parse return
                            ' Visible.
                            Dim filter As Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS = [Enum].Parse(GetType(Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS), _collectionViewGroup.Name.ToString())

                            Return Visibility.Visible

                        Catch _ex As Exception
                            Return Visibility.Visible

                        End Try
                    Case "BackgroundColorESFMatchCAD"
                        If _collectionViewGroup.ItemCount > 0 Then
                            Dim presenter As Object = _collectionViewGroup.Items(0)
                        End If

                        Try
                            ' A failed parse is caught locally and gives a Transparent brush, so
                            ' an unknown status never reaches the outer message box.
                            Dim filter As Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS = [Enum].Parse(GetType(Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS), _collectionViewGroup.Name.ToString())

                            Select Case filter
                                Case Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS.PROPERIES_CAN_UPDATE,
                                     Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS.CAD_IS_GEPLANT_LEVEL_NEEDS_REPLACE
                                    ' TryFindResource returns Nothing for a missing key, and
                                    ' TryCast gives Nothing for a resource that is not a
                                    ' SolidColorBrush; both cases fall back to Transparent.
                                    Dim brush As SolidColorBrush = TryCast(Application.Current.TryFindResource("Color_CanUpdate"), SolidColorBrush)
                                    If brush IsNot Nothing Then
                                        Return brush
                                    Else
                                        Return New SolidColorBrush(Colors.Transparent)
                                    End If

                                Case Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS.PROPERIES_UPDATE_PLANNED
                                    Dim brush As SolidColorBrush = TryCast(Application.Current.TryFindResource("Color_ShouldUpdate"), SolidColorBrush)
                                    If brush IsNot Nothing Then
                                        Return brush
                                    Else
                                        Return New SolidColorBrush(Colors.Transparent)
                                    End If

                                ' These statuses use a fixed MediumPurple brush rather than a
                                ' theme resource.
                                Case Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS.NOT_SPECIFIED,
                                     Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS.ESF_WAS_NOT_FOLLOWED_NO_SPECIFICATION_GIVEN,
                                     Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS.CAD_NOT_FOUND
                                    Return New SolidColorBrush(Colors.MediumPurple)

                                Case Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS.PROPERIES_CANNOT_UPDATE
                                    Dim brush As SolidColorBrush = TryCast(Application.Current.TryFindResource("Color_CannotUpdate"), SolidColorBrush)
                                    If brush IsNot Nothing Then
                                        Return brush
                                    Else
                                        Return New SolidColorBrush(Colors.Transparent)
                                    End If


                            End Select

                        Catch _ex As Exception
                            Return New SolidColorBrush(Colors.Transparent)

                        End Try

                End Select

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_CounterToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            ' Several paths end here with Visible: unknown parameters, PartType without a matching
            ' image, an ESF status with no case in the inner Select, and any exception shown in
            ' the message box.
            Return result
        End Function

        Public Function ConvertBack(ByVal value As Object, targetType As System.Type, ByVal parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_CounterToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
