' Keeps a collection of feature-and-operation view models in step with a presenter's lookup
' dictionary and a HasItems flag, tracks which items are selected, and shapes a shared collection
' view for display. Several private methods each map one family of filter enums to a single
' property-name grouping on CollectionView_FeatureAndOperation, while Get_FilteredCollectionView
' attaches the FilteredFeatures predicate and refreshes the other list views.
' Add_FeatureAndOperation_ToFeatureAndOperationsList builds an alignment list, placing the
' features an operation uses ahead of the operation itself. Every method reports exceptions
' through s_dialogService and does not rethrow them, so callers only see the Boolean result or
' nothing.
Option Compare Text

Imports CommunityToolkit.Mvvm.ComponentModel
Imports CSVConverter.Viewmodel

Imports CSVToPCDConverter_NS.Commands
Imports CSVToPCDConverter_NS.Models
Imports CSVToPCDConverter_NS.ViewModel.Services

Imports AvalonDock.Presentation.ViewModel

Imports Common.BasisKlassen
Imports Common.BMWExportIpp
Imports Common.Helper
Imports Common.MTObservableCollection
Imports Common.PCDWrapper
Imports Common.PCDmis.ProbeData
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessIPDFile
Imports Common.WriteToPCD
Imports Common.PCDInfo
Imports Common.PCDCommandsMVVM


Imports System.ComponentModel
Imports System.Windows.Data

Namespace ViewModel

    ''' <summary>
    ''' ViewMdel for "Messplan"
    ''' </summary>
    Partial Public Class ViewModel_FeaturesAndOperationsInExecutionOrder
        Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)

        Implements IDisposable, IAvalonPane, INotifyPropertyChanged


        ''' <summary>
        ''' Because this is Shadows rather than Overrides, it only runs when called through a
        ''' reference of this type; base-class callers add to the collection without touching the
        ''' presenter dictionary or HasItems.
        ''' </summary>
        Protected Shadows Sub Add(ByVal item As ViewModel_FeatureAndOperation)
            Const MethodName As String = "Add"

            Try

                ' The item enters the collection first, so if the dictionary step below throws,
                ' the item stays in the collection but HasItems is not recomputed.
                MyBase.Add(item)

                ' String.Equals is an ordinal, case-sensitive .NET call, so Option Compare Text
                ' has no effect here: only the exact text "IPE_Group" keeps an item out of the
                ' dictionary.
                If Not String.Equals(item.FeatureType, "IPE_Group") Then
                    If CSVFeaturesPresenter IsNot Nothing Then

                        ' Keys on item.ID, the same key Remove uses, so both methods must see an
                        ' unchanged ID for the entry to be found again.
                        CSVFeaturesPresenter.FeatureAndOprPresenterDictionary.Add(item.ID, item)

                    End If
                End If

                ' HasItems is recomputed from Count after every change instead of being set
                ' directly, so it reflects the collection even when it was changed by other paths.
                If Me.Count > 0 Then

                    Me.HasItems = True

                Else

                    Me.HasItems = False

                End If

            Catch ex As Exception

                ' The caption names the class and method so the error dialog shows where the
                ' failure happened; the exception is swallowed here.
                Dim MEssage = ConstClassName & " - " & MethodName
                s_dialogService.ShowError(ex.Message, MEssage)
            End Try


        End Sub

        ''' <summary>
        ''' Like Add, this only runs when called through this type. It also drops the entry Add
        ''' put in the presenter dictionary under the item's ID.
        ''' </summary>
        Protected Shadows Sub Remove(ByVal item As ViewModel_FeatureAndOperation)
            Const MethodName As String = "Remove()"

            Try

                ' The collection removal happens before the dictionary removal, the mirror of Add,
                ' and the same ordinal "IPE_Group" test below decides whether a dictionary entry
                ' exists to drop.
                MyBase.Remove(item)

                If Not String.Equals(item.FeatureType, "IPE_Group") Then
                    If CSVFeaturesPresenter IsNot Nothing Then

                        CSVFeaturesPresenter.FeatureAndOprPresenterDictionary.Remove(item.ID)

                    End If
                End If

                ' After removing the last item Count is 0, so HasItems turns False.
                If Me.Count > 0 Then

                    Me.HasItems = True

                Else

                    Me.HasItems = False

                End If

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "ViewModel_FeaturesAndOperationsInExecutionOrder" & " - " & MethodName)
            End Try


        End Sub

        ''' <summary>
        ''' Has an event-handler shape so it can be wired to an item's selection change; it keeps
        ''' SelectedFeatAndOPR matching each sender's IsSelected state.
        ''' </summary>
        Public Sub UpdateStatusOfSelectedItems(ByVal sender As ViewModel_FeatureAndOperation, ByVal e As EventArgs)
            Const MethodName As String = "UpdateStatusOfSelectedItems"

            Try

                ' A selected item is added and a deselected one removed, so the list follows the
                ' most recent state of each sender.
                If sender.IsSelected = True Then

                    Me.SelectedFeatAndOPR.Add(sender)

                Else

                    Me.SelectedFeatAndOPR.Remove(sender)

                End If

            Catch ex As Exception
                Dim Message = ConstClassName & " - " & MethodName

                ' Only this handler uses the null-conditional call, so an error here with no
                ' dialog service set is dropped silently instead of raising a second exception.
                s_dialogService?.ShowError(ex.Message, Message)
            End Try


        End Sub

        Public Sub MeasurementRoutineCloses()
            Const MethodName As String = "MeasurementRoutineCloses"
            ' The caption is built before the Try so the catch block can use it.
            Dim Message = ConstClassName & " - " & MethodName

            Try

                Dim PCDVersion = VM_CSVFeatures.CurrentPCDVersion
                'Gehe auf alle CSV_Features und setze die enum Wert "IsFeatureInRoutine" auf false.
                For Each Item As ViewModel_FeatureAndOperation In Me
                    ' Runs over every item in this collection, including group entries, with no
                    ' filter by type.
                    Item.ResetFeatureInRoutineStatus()

                Next



            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, Message)
            End Try

        End Sub
        ''' <param name="Value">Die Auswahl im Filter</param>
        Private Function Get_GroupedCollectionViewFromSelectedGroupFilterTELRILIN(ByVal Value As ENUM_FILTER_TELRILIN) As Boolean
            ' ReturnValue stays False only when an exception reaches the catch; a missing
            ' collection view still yields True.
            Dim ReturnValue = False
            Const MethodName As String = "Get_GroupedCollectionViewFromSelectedGroupFilterTELRILIN"
            Dim Message = ConstClassName & " - " & MethodName

            Try

                If CollectionView_FeatureAndOperation IsNot Nothing Then

                    ' Clearing first means each selection replaces the previous grouping instead
                    ' of stacking on it.
                    CollectionView_FeatureAndOperation.GroupDescriptions.Clear()
                    ' Set to True up front; only the AUS branch turns it back off, so an unmatched
                    ' value in Case Else leaves no groups but the flag still True.
                    Me.IsFilterSelected = True
                    Select Case Value

                        Case ENUM_FILTER_TELRILIN.AUS


                            Me.IsFilterSelected = False


                        Case ENUM_FILTER_TELRILIN.RMEAS
                            ' Each branch adds one PropertyGroupDescription whose string must
                            ' match a property name on the items; for example SETS groups all
                            ' items sharing the same SetID value under one header.
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("RMeas")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case ENUM_FILTER_TELRILIN.SETS
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("SetID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_TELRILIN.LAYER
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("Layer")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case ENUM_FILTER_TELRILIN.MP
                            ' The property names differ per family, so the same kind of choice can
                            ' group by different properties: here the TELRILIN MP choice uses
                            ' Filter_TELRILIN_Messprinzip.
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("Filter_TELRILIN_Messprinzip")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case ENUM_FILTER_TELRILIN.DATEI
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("File_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_TELRILIN.AUSRICHTUNG
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("Alignment_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_TELRILIN.BYCOLOR
                            ' BYCOLOR groups by UpdateStatus, the same property used by every
                            ' filter family's BYCOLOR option.
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("UpdateStatus")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_TELRILIN.PCDFEATURETYPE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PCDFeatureTypeToString")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_TELRILIN.MESSPROGRAMM
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PP_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case Else

                    End Select


                End If
                ' Reached when the view exists and also when it is Nothing, so True means no
                ' exception occurred, not that a grouping was applied.
                ReturnValue = True

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, Message)
            End Try

            Return ReturnValue

        End Function

        ''' <param name="Value">Die Auswahl im Filter</param>
        Private Function Get_GroupedCollectionViewFromSelectedLanromexGroupFilter(ByVal Value As ENUM_FILTER_LANROMEX) As Boolean
            ' Same pattern as the TELRILIN method: clear groups, assume a filter is active, and
            ' add one grouping per enum value except AUS.
            Dim ReturnValue = False
            Const MethodName As String = "Get_GroupedCollectionViewFromSelectedLanromexGroupFilter"
            Dim Message = ConstClassName & " - " & MethodName



            Try

                If CollectionView_FeatureAndOperation IsNot Nothing Then

                    CollectionView_FeatureAndOperation.GroupDescriptions.Clear()
                    Me.IsFilterSelected = True
                    Select Case Value

                        Case ENUM_FILTER_LANROMEX.AUS


                            Me.IsFilterSelected = False


                        ' DATEI groups by File_ID, the same property the TELRILIN, EVLELIX, GM and
                        ' BMW families use for their DATEI option.
                        Case ENUM_FILTER_LANROMEX.DATEI
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("File_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case ENUM_FILTER_LANROMEX.SECTION
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("Section_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case ENUM_FILTER_LANROMEX.DIRECTION_OF_CHECK
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("DirectionOfCheck_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_LANROMEX.MEASURING_TASK
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("MeasuringTask_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        ' TEILENUMMER groups by LastThreeDigitsOfThePartNumber_ID, so items whose
                        ' values in that property match end up in one group.
                        Case ENUM_FILTER_LANROMEX.TEILENUMMER
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("LastThreeDigitsOfThePartNumber_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_LANROMEX.MESSPROGRAMM
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PP_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_LANROMEX.BYCOLOR
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("UpdateStatus")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_LANROMEX.PCDFEATURETYPE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PCDFeatureTypeToString")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case Else

                    End Select


                End If
                ' Returns True even when the collection view is Nothing, as in the other grouping
                ' methods.
                ReturnValue = True

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, Message)
            End Try

            Return ReturnValue

        End Function

        ''' <summary>
        ''' Unlike the grouping methods there is no Nothing check here, so a missing collection view
        ''' throws, ends in the catch, and the method returns False.
        ''' </summary>
        Public Function Get_FilteredCollectionView() As Boolean
            Dim ReturnValue = False
            Const MethodName As String = "Get_FilteredCollectionView"
            Dim Message = ConstClassName & " - " & MethodName

            Try

                ' The predicate wraps FilteredFeatures; the view calls it once per item and keeps
                ' those for which it returns True.
                Dim Value As Predicate(Of Object) = New Predicate(Of Object)(AddressOf FilteredFeatures)

                Me.CollectionView_FeatureAndOperation.Filter = Value
                ' Called after the filter is assigned, so the other list views are updated once
                ' this view's filter is in place.
                UpdateAll_ListCollectionViews()


                ReturnValue = True

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, Message)
            End Try

            Return ReturnValue
        End Function
        ''' <param name="Value">Die Auswahl im Filter.</param>
        Private Function Get_GroupedCollectionViewFromSelectedEvlelixGroupFilter(ByVal Value As ENUM_FILTER_EVLELIX) As Boolean
            ' Same clear-then-group pattern; the EVLELIX family offers DATEI, SETS, FEATURE_TYPE,
            ' MESSPROGRAMM, BYCOLOR and PCDFEATURETYPE.
            Dim ReturnValue = False
            Const MethodName As String = "Get_GroupedCollectionViewFromSelectedEvlelixGroupFilter"
            Dim Message = ConstClassName & " - " & MethodName

            Try

                If CollectionView_FeatureAndOperation IsNot Nothing Then

                    CollectionView_FeatureAndOperation.GroupDescriptions.Clear()
                    Me.IsFilterSelected = True
                    Select Case Value

                        Case ENUM_FILTER_EVLELIX.AUS


                            Me.IsFilterSelected = False


                        Case ENUM_FILTER_EVLELIX.DATEI
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("File_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case ENUM_FILTER_EVLELIX.SETS
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("SetID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        ' FEATURE_TYPE groups by FeatureType, the same property Add and Remove
                        ' test for "IPE_Group", so group entries can form their own group.
                        Case ENUM_FILTER_EVLELIX.FEATURE_TYPE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("FeatureType")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_EVLELIX.MESSPROGRAMM
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PP_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_EVLELIX.BYCOLOR
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("UpdateStatus")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_EVLELIX.PCDFEATURETYPE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PCDFeatureTypeToString")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case Else

                    End Select


                End If
                ' True whenever no exception was thrown, whether or not a grouping was added.
                ReturnValue = True

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, Message)
            End Try

            Return ReturnValue

        End Function
        ''' <param name="Value">Die Auswahl im Filter.</param>
        Private Function Get_GroupedCollectionViewFromSelectedGMGroupFilter(ByVal Value As ENUM_FILTER_GM) As Boolean
            ' Same clear-then-group pattern; the GM family adds groupings by touch direction, car
            ' side and type of check.
            Dim ReturnValue = False
            Const MethodName As String = "Get_GroupedCollectionViewFromSelectedGMGroupFilter"
            Dim Message = ConstClassName & " - " & MethodName

            Try

                If CollectionView_FeatureAndOperation IsNot Nothing Then

                    CollectionView_FeatureAndOperation.GroupDescriptions.Clear()
                    Me.IsFilterSelected = True
                    Select Case Value

                        Case ENUM_FILTER_GM.AUS


                            Me.IsFilterSelected = False


                        Case ENUM_FILTER_GM.DATEI
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("File_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case ENUM_FILTER_GM.FEATURE_TYPE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("FeatureType")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_GM.MESSPROGRAMM
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PP_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_GM.BYCOLOR
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("UpdateStatus")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_GM.PCDFEATURETYPE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PCDFeatureTypeToString")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        ' ANTASTRICHTUNG groups by TouchDirection, the same property the BMW
                        ' family uses for this option.
                        Case ENUM_FILTER_GM.ANTASTRICHTUNG
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("TouchDirection")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        ' CAR_SIDE and TYPE_OF_CHECK below appear only in the GM family.
                        Case ENUM_FILTER_GM.CAR_SIDE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("CarSide")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_GM.TYPE_OF_CHECK
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("TypeOfCheck")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case Else

                    End Select


                End If
                ReturnValue = True

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, Message)
            End Try

            Return ReturnValue

        End Function

        ''' <summary>
        ''' Same clear-then-group pattern as the other families, but this one also calls Refresh on
        ''' the view before returning.
        ''' </summary>
        Private Function Get_GroupedCollectionViewFromSelectedBMWGroupFilter(ByVal Value As ENUM_FILTER_BMW) As Boolean
            Dim ReturnValue = False
            Const MethodName As String = "Get_GroupedCollectionViewFromSelectedBMWGroupFilter"
            Dim Message = ConstClassName & " - " & MethodName

            Try

                If CollectionView_FeatureAndOperation IsNot Nothing Then

                    CollectionView_FeatureAndOperation.GroupDescriptions.Clear()
                    Me.IsFilterSelected = True
                    Select Case Value

                        Case ENUM_FILTER_BMW.AUS


                            Me.IsFilterSelected = False


                        Case ENUM_FILTER_BMW.DATEI
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("File_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case ENUM_FILTER_BMW.FEATURE_TYPE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("FeatureType")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_BMW.MESSPROGRAMM
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PP_ID")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_BMW.ANTASTRICHTUNG
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("TouchDirection")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        ' In this family AUSRICHTUNG groups by AusrichtElement, while the TELRILIN
                        ' family's AUSRICHTUNG groups by Alignment_ID.
                        Case ENUM_FILTER_BMW.AUSRICHTUNG
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("AusrichtElement")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_BMW.BEREICH
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("Bereich")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_BMW.BYCOLOR
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("UpdateStatus")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_BMW.PCDFEATURETYPE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PCDFeatureTypeToString")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case Else

                    End Select


                End If
                ' Only this family calls Refresh explicitly; it sits outside the Nothing check, so
                ' a missing view throws here and the method returns False instead of True.
                CollectionView_FeatureAndOperation.Refresh()
                ReturnValue = True

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, Message)
            End Try

            Return ReturnValue

        End Function


        ''' <param name="Value">Die Auswahl im Filter</param>
        Private Function Get_GroupedCollectionViewFromSelectedNORRALORGroupFilter(ByVal Value As ENUM_FILTER_NORRALOR) As Boolean
            ' Same clear-then-group pattern, with only FEATURE_TYPE, BYCOLOR and PCDFEATURETYPE as
            ' groupings.
            Dim ReturnValue = False
            Const MethodName As String = "Get_GroupedCollectionViewFromSelectedNORRALORGroupFilter"
            Dim Message = ConstClassName & " - " & MethodName


            Try

                If CollectionView_FeatureAndOperation IsNot Nothing Then

                    CollectionView_FeatureAndOperation.GroupDescriptions.Clear()
                    ' Only this family also clears SortDescriptions, so selecting any NORRALOR
                    ' option, AUS included, drops every sort on the shared view.
                    CollectionView_FeatureAndOperation.SortDescriptions.Clear()
                    Me.IsFilterSelected = True
                    Select Case Value

                        Case ENUM_FILTER_NORRALOR.AUS


                            Me.IsFilterSelected = False


                        Case ENUM_FILTER_NORRALOR.FEATURE_TYPE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("FeatureType")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)


                        Case ENUM_FILTER_NORRALOR.BYCOLOR
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("UpdateStatus")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_NORRALOR.PCDFEATURETYPE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PCDFeatureTypeToString")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        Case Else

                    End Select


                End If
                ReturnValue = True

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, Message)
            End Try

            Return ReturnValue

        End Function

        ''' <param name="Value">Die Auswahl im Filter</param>
        Private Function Get_GroupedCollectionViewFromSelectedGENERICGroupFilter(ByVal Value As ENUM_FILTER_GENERIC) As Boolean
            ' The smallest family: besides AUS it can only group by UpdateStatus or
            ' PCDFeatureTypeToString.
            Dim ReturnValue = False
            Const MethodName As String = "Get_GroupedCollectionViewFromSelectedGENERICGroupFilter"
            Dim Message = ConstClassName & " - " & MethodName


            Try

                If CollectionView_FeatureAndOperation IsNot Nothing Then

                    CollectionView_FeatureAndOperation.GroupDescriptions.Clear()

                    Me.IsFilterSelected = True
                    Select Case Value

                        Case ENUM_FILTER_GENERIC.AUS


                            Me.IsFilterSelected = False

                        Case ENUM_FILTER_GENERIC.BYCOLOR
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("UpdateStatus")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)

                        Case ENUM_FILTER_GENERIC.PCDFEATURETYPE
                            Dim groupDescription As PropertyGroupDescription = New PropertyGroupDescription("PCDFeatureTypeToString")
                            CollectionView_FeatureAndOperation.GroupDescriptions.Add(groupDescription)
                        ' Unmatched values leave the view ungrouped while IsFilterSelected stays
                        ' True.
                        Case Else

                    End Select


                End If
                ReturnValue = True

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, Message)
            End Try

            Return ReturnValue

        End Function

        ''' <summary>
        ''' Both parameters are ByRef but neither is reassigned; the list is changed in place. Items
        ''' are appended, so calling order decides the order of the resulting alignment list.
        ''' </summary>
        Private Sub Add_FeatureAndOperation_ToFeatureAndOperationsList(ByRef ItemFeatOrOPR As ViewModel_FeatureAndOperation, ByRef ListOfAlignmentFeatureAndOperationView As MTObservableCollection(Of ViewModel_FeatureAndOperation))
            Const MethodName As String = "Add_FeatureAndOperation_ToFeatureAndOperationsList"
            Dim Message = ConstClassName & " - " & MethodName



            Try


                ' An item already in the list is skipped entirely, so calling this again for the
                ' same item changes neither its flags nor the list.
                Dim currentindex = ListOfAlignmentFeatureAndOperationView.IndexOf(ItemFeatOrOPR)

                If currentindex <> -1 Then

                    Return

                End If
                ' The alignment flags are cleared before the type check, so they are reset even
                ' for an operation type that is not added below.
                If ItemFeatOrOPR.ICSVFeatureItem IsNot Nothing Then
                    If ItemFeatOrOPR.ICSVFeatureItem.AlnAxis IsNot Nothing Then



                        ' All eight flags, fx/fy/fz and H/V/X/Y/Z, go to False whenever the
                        ' feature has an AlnAxis; the feature must have a CSV item for this to
                        ' happen.
                        ItemFeatOrOPR.IsAln_fx = False
                        ItemFeatOrOPR.IsAln_fy = False
                        ItemFeatOrOPR.IsAln_fz = False

                        ItemFeatOrOPR.IsAln_H = False
                        ItemFeatOrOPR.IsAln_V = False
                        ItemFeatOrOPR.IsAln_X = False
                        ItemFeatOrOPR.IsAln_Y = False
                        ItemFeatOrOPR.IsAln_Z = False


                    End If
                End If


                ' Calls GetType on FeatureOrOperation, so a Nothing value there throws and ends in
                ' the catch with nothing added.
                Dim type = ItemFeatOrOPR.FeatureOrOperation.[GetType]()
                Dim opname = type.FullName
                ' The type is matched by its full name string, and with Option Compare Text this
                ' comparison ignores case.
                If opname = "Common.ProcessINSFile.ProcessINSFile.CSV_OPR" Then
                    ' When the full name matched, the cast succeeds, so CsvOperation is not
                    ' Nothing in the Select Case below.
                    Dim CsvOperation As CSV_OPR = TryCast(ItemFeatOrOPR.FeatureOrOperation, CSV_OPR)
                    ' Select Case on a string also follows Option Compare Text, so "sym" matches
                    ' as well. Operation types other than SYM and TELRILIN_EDGE are not added at all.
                    Select Case CsvOperation.OperationType
                        Case "SYM"

                            ' Walks the operation's features in execution order so they are
                            ' appended in that order ahead of the operation.
                            For Each item As ClsCSVFeature In CsvOperation.FeatureInExecutionOrder
                                ' Looks up each feature's view model by its CSV name; a feature
                                ' with no match is skipped without error.
                                Dim SymPar As ViewModel_FeatureAndOperation = FindByID(item.CSVFeatureName)
                                If SymPar IsNot Nothing Then
                                    ' Every matched feature is marked for writing, even one
                                    ' already in the list.
                                    SymPar.IsMarkedForWriteIt = True
                                    ' Keeps each feature once: for features A and B with A already
                                    ' present, only B is appended, and then the SYM operation
                                    ' follows.
                                    If ListOfAlignmentFeatureAndOperationView.IndexOf(SymPar) = -1 Then
                                        ListOfAlignmentFeatureAndOperationView.Add(SymPar)
                                    End If
                                End If
                            Next
                            ' Appended after its features, so a SYM operation always comes later
                            ' in the list than the features it uses.
                            ListOfAlignmentFeatureAndOperationView.Add(ItemFeatOrOPR)
                        ' TELRILIN_EDGE operations are appended alone, without their features.
                        Case "TELRILIN_EDGE"
                            ListOfAlignmentFeatureAndOperationView.Add(ItemFeatOrOPR)
                        Case Else

                    End Select

                ElseIf opname = "Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature" Then
                    ' A plain feature is appended directly; types matching neither name are
                    ' ignored.
                    ListOfAlignmentFeatureAndOperationView.Add(ItemFeatOrOPR)
                End If


            Catch ex As Exception
                ' Anything appended before the exception stays in the list, so an error in the SYM
                ' loop can leave some features added without their operation.
                s_dialogService.ShowError(ex.Message, Message)

            End Try

        End Sub


    End Class

End Namespace
