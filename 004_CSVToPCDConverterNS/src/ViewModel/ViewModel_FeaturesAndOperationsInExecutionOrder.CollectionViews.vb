' Holds the feature and operation view models in execution order, along with the WPF collection
' views that show filtered parts of them. Update_ViewModel fills the collection from a list of
' ICSVFeature items. CreateAllDependentPresenters must run after that, because it links the
' calculation operand presenters to these items, sets title and icon, and builds the main view and
' the derived views over the collection. UpdateAll_ListCollectionViews or the lighter UpdateView
' then re-run the filters after flags on the items change. The filter predicates below decide each
' view's membership from those flags, and Reset clears them. Under Option Compare Text, string
' comparisons here ignore case, including the type-name Select Case in Update_ViewModel.
Option Compare Text

Imports System.ComponentModel
Imports System.Drawing
Imports System.Threading
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media.Imaging
Imports AvalonDock.Layout
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVConverter
Imports CSVConverter.Viewmodel
Imports Common.CommonEnumerations
Imports Common.Localization
Imports Common.LambdaExpressionBuilder
Imports Common.PCDConnect.ViewModel
Imports Common.PCDCommandsMVVM
Imports Common.PCDmis
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.ProcessIPDFile.ProcessIPDFiles
Imports Common.SerializableCommentClasses.IPP_DMS
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports IppDMSServiceLibrary

Namespace ViewModel
    Partial Public Class ViewModel_FeaturesAndOperationsInExecutionOrder
        Inherits Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)

#Region "Methods"

        ''' <summary>
        ''' Gemeinsamerversuch Zerlegung in Partial Klassen um bei Shared Memory damit keine Klasse zu groß wird.
        ''' </summary>
        ''' <returns></returns>
        Public Function UpdateAll_ListCollectionViews() As Boolean
            ' blnRetVal stays False unless every refresh and rebuild step completes; an exception
            ' is shown through the dialog service and reaches the caller only as False.
            Dim blnRetVal As Boolean = False
            Dim mn As String = $"{ConstClassName} - {NameOf(UpdateAll_ListCollectionViews)}"

            Try

                Trace.WriteLine(mn)

                ' The existing views are refreshed first, so the snapshot taken below reflects the
                ' current filter, sort order and item flags of the main view.
                CollectionView_FeatureAndOperation.Refresh()
                ListCollectionView_IsAlreadyPresent.Refresh()
                ListCollectionView_MarkedUpdateCandidates.Refresh()
                ListCollectionView_UpdateCandidates.Refresh()
                CollectionView_POPointFeatures.Refresh()

                ' Enumerating a ListCollectionView yields only the items that pass its filter, in
                ' its sort order. LCVAll is therefore a plain List copy of what the main view
                ' shows right now, which is the whole collection only when the main view has no
                ' filter.
                Dim LCVAll = CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).ToList
                ' CreateListCollectionViews receives the snapshot here, whereas
                ' CreateAllDependentPresenters passes the observable collection itself.
                CreateListCollectionViews(LCVAll)
                ' These three views are replaced by new instances over the snapshot, and each
                ' property setter raises PropertyChanged so bindings pick up the new view. A plain
                ' List raises no change notifications, so these views do not follow later
                ' additions or removals until this method runs again.
                ListCollectionView_MarkedUpdateCandidates = New ListCollectionView(LCVAll) With {
                    .Filter = AddressOf IsMarkedChangeFeatureFilter
                    }
                ListCollectionView_UpdateCandidates = New ListCollectionView(LCVAll) With {
                      .Filter = AddressOf IsFeatureHasChangeFilter
                      }
                ListCollectionView_HasFeatureOrVectorPointCommandsInPP = New ListCollectionView(LCVAll) With {
                     .Filter = AddressOf IsFeatureOrVectorPointPresenFilter
                     }

                ' This view is only refreshed, not rebuilt, so it keeps the source it was created
                ' with.
                ListCollectionView_RecognizedUpdateCandidates.Refresh()

                ' The null-conditional skips the refresh when no error and warning message view
                ' model exists; LCV itself is not checked for Nothing.
                VM_CSVFeatures.VM_ErrorWarningMessages?.LCV.Refresh()
                blnRetVal = True

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, mn)
            End Try
            Return blnRetVal
        End Function

        ''' <summary>
        ''' Expects the collection to be filled already, because it looks items up by IppDMSSystemID
        ''' and builds views over Me. An exception ends all remaining steps at that point and is
        ''' only shown through the dialog service, so a failure in the linking loop leaves title,
        ''' icon, views and handlers unset.
        ''' </summary>
        Public Sub CreateAllDependentPresenters()

            Dim mn As String = $"{ConstClassName} - {NameOf(CreateAllDependentPresenters)}"

            Try
                If CalculationNominalElementViewList IsNot Nothing Then
                    For Each CalculationNominalElementPresenter In CalculationNominalElementViewList
                        If CalculationNominalElementPresenter.LCVOperandsView IsNot Nothing Then
                            ' SourceCollection is the underlying collection, so operands hidden by
                            ' the operand view's own filter are linked as well.
                            For Each OperandPresenter As ClsOperandPresenter In CalculationNominalElementPresenter.LCVOperandsView.SourceCollection
                                Dim _ID = OperandPresenter.uuid

                                Dim FeatureAndOperationPresenter As ClsIppDMSFeaturePresenter = Nothing
                                ' An operand whose uuid has no entry in the dictionary keeps
                                ' whatever IppDMSFeatureView, Image and ReferencedFeatureView it
                                ' had before.
                                If IppDMSFeatureViewDictionary.TryGetValue(_ID, FeatureAndOperationPresenter) Then
                                    OperandPresenter.IppDMSFeatureView = FeatureAndOperationPresenter
                                    OperandPresenter.Image = FeatureAndOperationPresenter.Image

                                    ' SingleOrDefault returns Nothing when no item carries this ID
                                    ' but throws when two or more do, which jumps to the outer
                                    ' Catch and ends the whole method. The lookup scans the
                                    ' collection once for every matched operand.
                                    Dim VM_FeatureAndOperationX As ViewModel_FeatureAndOperation =
                                        Me.Where(Function(c) c.IppDMSSystemID = _ID).SingleOrDefault

                                    If VM_FeatureAndOperationX IsNot Nothing Then
                                        OperandPresenter.ReferencedFeatureView = VM_FeatureAndOperationX
                                    End If
                                End If

                            Next
                        End If
                    Next

                End If

                ' Assigned to the field _Title directly rather than through a property setter.
                _Title = s_localizationService.GetString("DocumentContent_FeaturesAndOperation_Title")
                ' The icon follows the last import: when IsLastImportIPPDms is set, one fixed
                ' image is used. Otherwise the company setting picks the image, with the CSV image
                ' as the fallback for every company value without its own case.
                If VM_Settings.IsLastImportIPPDms Then
                    Dim bi As New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/I++.png"))
                    IconSource = bi
                Else
                    Select Case VM_Settings.Firma

                        Case ENUM_COMPANIES.BMW
                            IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/BMWIpp.png"))
                        Case Else
                            IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/CSV.png"))
                    End Select
                End If

                ' The sorted-lists object receives the collection itself and is assigned through
                ' its field, so the VM_SortedLists setter is bypassed.
                _VM_SortedLists = New ClsSortedFeaturesAndOperationsView(Me)

                ' Unlike the snapshot views built in UpdateAll_ListCollectionViews, this view
                ' wraps the observable collection directly and so follows additions and removals.
                CollectionView_FeatureAndOperation = New ListCollectionView(Me)
                CreateListCollectionViews(Me)

                SelectedCarSide = VM_CSVSettings.SelectedCarSide
                ' The handler is attached on every call of this method, and nothing here detaches
                ' an earlier one.
                AddHandler MarkedItems.CollectionChanged, AddressOf MarkedCollectionChanged

                ' The saved group filter selections are read back from the application settings
                ' and cast to their enum types. CType does not check that the stored number is a
                ' defined member of the enum.
                SelectedGroupFilterTELRILIN = CType(My.Settings.SelectedGroupFilterTELRILIN, ENUM_FILTER_TELRILIN)
                SelectedGroupFilterLanromex = CType(My.Settings.SelectedGroupFilterLanromex, ENUM_FILTER_LANROMEX)
                SelectedGroupFilterEvlelix = CType(My.Settings.SelectedGroupFilterEvlelix, ENUM_FILTER_EVLELIX)
                SelectedGroupFilterNorralor = CType(My.Settings.SelectedGroupFilterNorralor, ENUM_FILTER_NORRALOR)
                SelectedGroupFilterGeneric = CType(My.Settings.SelectedGroupFilterGeneric, ENUM_FILTER_GENERIC)
                SelectedGroupFilterGM = CType(My.Settings.SelectedGroupFilterGM, ENUM_FILTER_GM)
                SelectedGroupFilterBMW = CType(My.Settings.SelectedGroupFilterBMW, ENUM_FILTER_BMW)

                ' Sorting runs only after the main view exists and the group filters have been
                ' restored.
                CollectionView_FeatureAndOperation_UpdateSorting()


                IsActive = True
                IsVisible = True
                ' Only in this presenter mode is CanClose set to True; in any other mode it keeps
                ' its earlier value.
                If VM_CSVFeatures.CreatePresentersMode = ENUM_CREATE_PRESENTERS_MODE.FeaturesAndOperationList_ExecutionOrder = True Then
                    CanClose = True
                End If

                ' Because a lambda is attached, the handler cannot later be removed by naming
                ' MeasurementRoutineCloses in RemoveHandler.
                AddHandler VM_PCD.ClosePartProgramEvent, Sub() MeasurementRoutineCloses()

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, mn)
            End Try


        End Sub

        ''' <summary>
        ''' Re-runs filter and sort on only two views and rebuilds nothing, so views built over an
        ''' earlier snapshot keep that snapshot. If either view is Nothing, the resulting exception
        ''' is shown and False is returned.
        ''' </summary>
        Public Function UpdateView() As Boolean
            Dim blnRetVal As Boolean = False
            Dim mn As String = $"{ConstClassName} - {NameOf(UpdateView)}"

            Try
                CollectionView_POPointFeatures.Refresh()
                ListCollectionView_HasFeatureOrVectorPointCommandsInPP.Refresh()

                blnRetVal = True


            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, mn)
            End Try

            Return blnRetVal
        End Function

        ''' <summary>
        ''' Referenz Typ wird über REF weitergegeben auch wenn im wiederholten Methodenaufruf die unterste
        ''' Methode aufgerufen wird. und sich hier im Object Browser der Wert ändert.
        ''' </summary>
        ''' <param name="FeaturesAndOperations"></param>
        ''' <returns></returns>
        Function Update_ViewModel(ByRef FeaturesAndOperations As List(Of ICSVFeature)) As Boolean

            Dim blnRetVal As Boolean = False
            ' tmp starts as an empty placeholder and is then reused as the loop variable. The
            ' error text in the Catch therefore names the item being processed when the exception
            ' arose, or the placeholder's ID if the failure came before the loop.
            Dim tmp As ICSVFeature = New ClsCSVFeature

            Dim mn As String = $"{ConstClassName} - {NameOf(Update_ViewModel)}"

            Try

                Dim BMWIPPInsertFeaturesAndOperationsList As New List(Of ViewModel_FeatureAndOperation)

                ' Clearing first makes each call replace the whole content rather than append to
                ' it.
                Me.Clear()

                Dim FeaturesAndOperationsListIndex As Integer = 0
                For Each tmp In FeaturesAndOperations
                    ' The index is raised before the type check, so it is the 1-based position in
                    ' the input list and counts skipped items too. For an input of CSV_OPR, an
                    ' item of another type and ClsCSVFeature, the two added view models get 1 and
                    ' 3.
                    FeaturesAndOperationsListIndex += 1

                    ' Dispatch uses the exact runtime type name without namespace. A subclass of
                    ' either type has a different name and falls through both cases, and items of
                    ' any other type are left out without any message.
                    Dim Enumtype As String = DirectCast(tmp, Object).GetType.Name

                    Select Case Enumtype
                        Case "CSV_OPR"

                            ' Both kinds of item are wrapped the same way: with Me as owner, their
                            ' list position, and False as the last argument.
                            Dim _VM_FeatureAndOperation As New ViewModel_FeatureAndOperation(
                                                            TryCast(tmp, CSV_OPR),
                                                            Me,
                                                            FeaturesAndOperationsListIndex,
                                                            False)

                            Me.Add(_VM_FeatureAndOperation)

                        Case "ClsCSVFeature"

                            Dim _VM_FeatureAndOperation As New ViewModel_FeatureAndOperation(
                                                            TryCast(tmp, ClsCSVFeature),
                                                            Me,
                                                            FeaturesAndOperationsListIndex,
                                                            False)

                            Me.Add(_VM_FeatureAndOperation)
                    End Select

                Next

                For Each ViewModel_FeatureAndOperation In BMWIPPInsertFeaturesAndOperationsList
                    Add(ViewModel_FeatureAndOperation)
                Next

                blnRetVal = True

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{mn}: {tmp.ID}")
            End Try

            Return blnRetVal
        End Function

        ''' <summary>
        ''' Kommt von einer Selection und geht mit den Sortierungen bzw. Handlingn in eine
        ''' zentrale Settings Objekt aus dem ein View SchichtObjekt wird.
        ''' </summary>
        ''' <param name="ItemFeatOrOPR"></param>
        Public Sub Add_FeatureOrOperation_ToAlignment(ByRef ItemFeatOrOPR As ViewModel_FeatureAndOperation)

            ' Forwards to the shared helper with the alignment list as target. Any exception is
            ' shown and swallowed, so the caller gets no signal of failure.
            Try
                Add_FeatureAndOperation_ToFeatureAndOperationsList(ItemFeatOrOPR, VM_AlignmentFeatures)

            Catch ex As Exception
                Dim mn As String = $"{ConstClassName} - {NameOf(Add_FeatureOrOperation_ToAlignment)}"
                s_dialogService.ShowError(ex.Message, mn)
            End Try

        End Sub

        Public Sub Add_FeatureOrOperation_ToEinstellpunkten(ByRef ItemFeatOrOPR As ViewModel_FeatureAndOperation)

            Try
                ' Same path as Add_FeatureOrOperation_ToAlignment, but with VM_Einstellpunkte as
                ' the target list.
                Add_FeatureAndOperation_ToFeatureAndOperationsList(ItemFeatOrOPR, VM_Einstellpunkte)

            Catch ex As Exception
                Dim mn As String = $"{ConstClassName} - {NameOf(Add_FeatureOrOperation_ToEinstellpunkten)}"
                s_dialogService.ShowError(ex.Message, mn)
            End Try

        End Sub

#End Region ' Methods

#Region "Filter"

        ''' <summary>
        ''' The Shared filters only read one or two flags of the item and have no side effects, so
        ''' any view can use them.
        ''' </summary>
        Public Shared Function IsMarkedForWriteItFilter(de As ViewModel_FeatureAndOperation) As Boolean
            Return de.IsMarkedForWriteIt
        End Function

        Public Shared Function IsPOPointFilterMarked(de As ViewModel_FeatureAndOperation) As Boolean
            ' Passes only items that are both marked for writing and already present as vector
            ' points in the routine.
            Return de.IsVectorPointAlreadyPresentInPP AndAlso de.IsMarkedForWriteIt
        End Function

        Public Shared Function IsPOPointFilter(de As ViewModel_FeatureAndOperation) As Boolean
            Return de.IsVectorPointAlreadyPresentInPP
        End Function
        'Wird nicht für die Graphik Windows Darstellung verwendet ##32
        Public Shared Function IsAlreadyPresenFilter(de As ViewModel_FeatureAndOperation) As Boolean
            Return de.IsAlreadyPresentInPP
        End Function

        ''' <summary>
        ''' AlreadyPreset muss negativ abgefragt werden !!! ##32
        ''' </summary>
        ''' <param name="de"></param>
        ''' <returns></returns>
        Public Shared Function IsCanBeWrittenToMeasurementRoutineFilter(de As ViewModel_FeatureAndOperation) As Boolean
            ' An item qualifies only when it is marked and neither presence flag is set; for
            ' example, a marked item with IsVectorPointAlreadyPresentInPP True is excluded.
            Return de.IsMarkedForWriteIt AndAlso Not de.IsAlreadyPresentInPP AndAlso Not de.IsVectorPointAlreadyPresentInPP
        End Function

        Public Shared Function IsFeatureOrVectorPointPresenFilter(de As ViewModel_FeatureAndOperation) As Boolean
            ' Passes an item when either presence flag is set, whether or not it is marked for
            ' writing.
            Return de.IsAlreadyPresentInPP OrElse de.IsVectorPointAlreadyPresentInPP
        End Function

        ''' <summary>
        ''' Unlike the Shared filters, the instance filters raise PropertyChanged every time they
        ''' are evaluated, so refreshing a view over N items raises it N times.
        ''' </summary>
        Public Function IsMarkedChangeFeatureFilter(de As ViewModel_FeatureAndOperation) As Boolean

            Dim blnRetVal As Boolean = de.IsChangeFeature AndAlso de.IsMarkedForWriteIt
            OnPropertyChanged(NameOf(IsMarkedChangeFeatureFilter))
            Return blnRetVal
        End Function

        Public Function IsFeatureHasChangeFilter(de As ViewModel_FeatureAndOperation) As Boolean

            Dim blnRetVal As Boolean = de.IsChangeFeature
            OnPropertyChanged(NameOf(IsFeatureHasChangeFilter))
            Return blnRetVal
        End Function

        Public Shared Function IsUpdateTypeRecognized(de As ViewModel_FeatureAndOperation) As Boolean

            Dim blnRetVal As Boolean
            ' Every UpdateCase other than Undefiniert counts as recognized, so a newly added enum
            ' member would pass this filter.
            If de.UpdateCase = ENUM_UPDATE_CASE.Undefiniert Then
                blnRetVal = False
            Else
                blnRetVal = True
            End If

            Return blnRetVal
        End Function

        Public Function IsFeatureSelectedFilter(de As ViewModel_FeatureAndOperation) As Boolean

            Dim blnRetVal As Boolean = de.IsSelected
            OnPropertyChanged(NameOf(IsFeatureSelectedFilter))
            Return blnRetVal
        End Function

        Public Shared Function IsNormteilMissingFilter(de As ViewModel_FeatureAndOperation) As Boolean
            Return de.IsNormteilMissing
        End Function

        ''' <summary>
        ''' Shows a warning task dialog listing UnsupportedFeatureTypesForFlipOperationList and
        ''' records the user's choice in UnsupportedFeaturesMode. The parameter hides the property
        ''' of the same name, so the window title and the callback data come from the passed object.
        ''' </summary>
        Public Sub UnsupportedFeaturesForFlipOperationTaskDialog(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)

            Dim mn As String = $"{ConstClassName} - {NameOf(UnsupportedFeaturesForFlipOperationTaskDialog)}"

            Try

                Dim VM_PROBEList As New List(Of String)

                Dim UnsupportedFeaturesForFlipOperationInfo = String.Empty

                Dim GefundeneWerkzeuge As New List(Of String)

                ' String.Join gives "A, B" for two names and an empty string for an empty list; in
                ' the empty case the dialog content ends with the colon and two line breaks.
                UnsupportedFeaturesForFlipOperationInfo = String.Join(", ", UnsupportedFeatureTypesForFlipOperationList)

                Dim TDOptions As New TaskDialogInterop.TaskDialogOptions()
                Dim slang = VM_CSVFeatures.VM_CSVSettings.SelectedLanguage

                Dim MainInstruction = s_localizationService.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_MainInstruction")
                Dim Content = s_localizationService.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_Content_1")
                Dim Content2 = " :" & vbCrLf & vbCrLf & UnsupportedFeaturesForFlipOperationInfo

                Dim ButtonName_Unselected = s_localizationService.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_CommandButtons_UnmarkFeatures")
                Dim ButtonName_Skipped = s_localizationService.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_CommandButtons_WriteFeatures")

                Dim ShowDetails = s_localizationService.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_ShowDetails")
                Dim CollapseDetails = s_localizationService.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_HideDetails")

                Dim ExpandedInfo = s_localizationService.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_ExpandedInfo")
                With TDOptions
                    ' Lets the user close the dialog without pressing a command button, which
                    ' yields the Cancel result handled below.
                    .AllowDialogCancellation = True
                    .Owner = Application.Current.MainWindow
                    .Title = VM_CSVFeatures.VM_MainWindow.Title
                    .MainInstruction = MainInstruction
                    .Content = Content & Content2
                    .CommandButtons = New String() {ButtonName_Unselected, ButtonName_Skipped}
                    .MainIcon = TaskDialogInterop.VistaTaskDialogIcon.Warning
                    .ExpandedInfo = ExpandedInfo
                    .ExpandedByDefault = True
                    .CallbackData = VM_CSVFeatures
                End With

                ' Resetting before Show means a throw inside Show leaves Nothing in the field
                ' rather than the previous dialog's result.
                TaskDialogResult = Nothing
                TaskDialogResult = TaskDialogInterop.TaskDialog.Show(TDOptions)

                ' Cancelling sets the unselect mode but, unlike the first command button, removes
                ' nothing from SelectedFeatAndOPR.
                If TaskDialogResult.Result = TaskDialogInterop.TaskDialogSimpleResult.Cancel Then
                    UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.ONLY_UNSELECT_UNSUPPORTED_FEATURES
                Else
                    ' CommandButtonResult is the zero-based index into CommandButtons, so 0 is the
                    ' unmark button and 1 the write button.
                    Dim x = TaskDialogResult.CommandButtonResult
                    Select Case x

                        ' Both buttons remove every unsupported item from SelectedFeatAndOPR; they
                        ' differ only in the mode they set.
                        Case 0
                            UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.ONLY_UNSELECT_UNSUPPORTED_FEATURES

                            For Each ViewModel_FeatureAndOperation In VM_UnsupportedFeaturesForFlipOperation
                                SelectedFeatAndOPR.Remove(ViewModel_FeatureAndOperation)
                            Next

                        Case 1
                            UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.SKIP_UNSUPPORTED_FEATURES
                            For Each ViewModel_FeatureAndOperation In VM_UnsupportedFeaturesForFlipOperation
                                SelectedFeatAndOPR.Remove(ViewModel_FeatureAndOperation)
                            Next
                    End Select
                End If


            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, mn)
            End Try


        End Sub

        ''' <summary>
        ''' Clears the routine status of every item. With _OnClosePP set, it also clears the flip,
        ''' auto-feature and DCC flags, the update case, the tool tip and the position. If an item
        ''' throws, False is returned and the items after it stay unchanged.
        ''' </summary>
        Public Function Reset(Optional _OnClosePP As Boolean = False) As Boolean

            Dim blnRetVal As Boolean = False
            Dim mn As String = $"{ConstClassName} - {NameOf(Reset)}"

            Try

                For Each VM_FeatureAndOperationItem In Me

                    VM_FeatureAndOperationItem.ResetFeatureInRoutineStatus()
                    If _OnClosePP Then
                        VM_FeatureAndOperationItem.IsMarkedForFlipVector = False
                        VM_FeatureAndOperationItem.UpdateCase = ENUM_UPDATE_CASE.Undefiniert
                        VM_FeatureAndOperationItem.IsPCDAutoFeatureByUser = False
                        VM_FeatureAndOperationItem.IsCmdIsDCCFeature = False
                        VM_FeatureAndOperationItem.ToolTipPCDAutoFeature = String.Empty
                        ' Integer.MaxValue is larger than any real position, so an ascending sort
                        ' by IndexInPP places reset items after every item that still has a
                        ' position.
                        VM_FeatureAndOperationItem.IndexInPP = Integer.MaxValue
                    End If

                Next

                blnRetVal = True
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, mn)
            End Try

            Return blnRetVal
        End Function

#End Region ' Filter

#Region "Properties"

        Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
            Get
                Return VM_CSVFeatures
            End Get
        End Property

        ''' <summary>
        ''' Stores the dictionary reference as given and raises no change notification.
        ''' </summary>
        Public Property DictionaryWhereKeyIsIppDMSSystemID As Dictionary(Of String, ViewModel_FeatureAndOperation)
            Get
                Return _DictionaryWhereKeyIsIppDMSSystemID
            End Get
            Set(value As Dictionary(Of String, ViewModel_FeatureAndOperation))
                _DictionaryWhereKeyIsIppDMSSystemID = value
            End Set
        End Property

        Public Property Thread As System.Threading.Thread
            Get
                Return _Thread
            End Get
            Set(value As System.Threading.Thread)
                _Thread = value
            End Set
        End Property

        ''' <summary>
        ''' Private and not null-safe, unlike VM_Workspace below, which returns Nothing when
        ''' VM_CSVFeatures or its workspace is missing.
        ''' </summary>
        Private ReadOnly Property WorkspacePresenter As ViewModel_Workspace
            Get
                Return VM_CSVFeatures.VM_AvalonWorkspace
            End Get
        End Property

        Public Property IPEUidMappen As ClsIPEMappenItem
            Get
                Return _IPEUidMappen
            End Get
            Set(value As ClsIPEMappenItem)
                _IPEUidMappen = value
                OnPropertyChanged(NameOf(IPEUidMappen))
            End Set
        End Property

        Public Property ExpanderStateStore As IDictionary(Of Object, Boolean)
            Get
                Return _ExpanderStateStore
            End Get
            Set(value As IDictionary(Of Object, Boolean))
                ' A Nothing value is replaced by a new empty dictionary, so after any set the
                ' getter never returns Nothing.
                _ExpanderStateStore = If(value, New Dictionary(Of Object, Boolean))
                OnPropertyChanged(NameOf(ExpanderStateStore))
            End Set
        End Property

        Public ReadOnly Property VM_CSVSettings As ViewModel_Settings
            Get
                ' Returns Nothing instead of throwing when VM_CSVFeatures is Nothing; VM_Settings
                ' below reads the same object without this check.
                Return If(VM_CSVFeatures IsNot Nothing, VM_CSVFeatures.VM_CSVSettings, Nothing)
            End Get
        End Property

        Public Property CalculationNominalElementViewList As List(Of ClsIPECalculationNominalElementPresenter)
            Get
                Return _CalculationNominalElementViewList
            End Get
            Set(value As List(Of ClsIPECalculationNominalElementPresenter))
                _CalculationNominalElementViewList = value
            End Set
        End Property

        ''' <summary>
        ''' A ConcurrentDictionary, so TryGetValue in CreateAllDependentPresenters may run while
        ''' other threads add entries.
        ''' </summary>
        Public Property IppDMSFeatureViewDictionary As ConcurrentDictionary(Of String, ClsIppDMSFeaturePresenter)
            Get
                Return _IppDMSFeatureViewDictionary
            End Get
            Set(value As ConcurrentDictionary(Of String, ClsIppDMSFeaturePresenter))
                _IppDMSFeatureViewDictionary = value
            End Set
        End Property

        Public Property FeaturesAndOperationsInExecutionOrder As ICSVFeatures
            Get
                Return _FeaturesAndOperationsInExecutionOrder
            End Get
            Set(value As ICSVFeatures)
                _FeaturesAndOperationsInExecutionOrder = value
                OnPropertyChanged(NameOf(FeaturesAndOperationsInExecutionOrder))
            End Set
        End Property

        ''' <summary>
        ''' Created over the collection in CreateAllDependentPresenters and read in
        ''' UpdateAll_ListCollectionViews to take the snapshot.
        ''' </summary>
        Public Property CollectionView_FeatureAndOperation As ListCollectionView
            Get
                Return _CollectionView_FeatureAndOperation
            End Get
            Set(value As ListCollectionView)
                _CollectionView_FeatureAndOperation = value
                OnPropertyChanged(NameOf(CollectionView_FeatureAndOperation))
            End Set
        End Property

        Public Property CollectionView_MarkedFeatureAndOperation As ListCollectionView
            Get
                Return _CollectionView_MarkedFeatureAndOperation
            End Get
            Set(value As ListCollectionView)
                _CollectionView_MarkedFeatureAndOperation = value
                OnPropertyChanged(NameOf(CollectionView_MarkedFeatureAndOperation))
            End Set
        End Property

        Public Property CollectionView_POPointFeatures As ListCollectionView
            Get
                Return _CollectionView_POPointFeatures
            End Get
            Set(value As ListCollectionView)
                _CollectionView_POPointFeatures = value
                OnPropertyChanged(NameOf(CollectionView_POPointFeatures))
            End Set
        End Property

        Public Property CollectionView_POPointFeaturesMarked As ListCollectionView
            Get
                Return _CollectionView_POPointFeaturesMarked
            End Get
            Set(value As ListCollectionView)
                _CollectionView_POPointFeaturesMarked = value
                OnPropertyChanged(NameOf(CollectionView_POPointFeaturesMarked))
            End Set
        End Property

        ''' <summary>
        ''' Replaced in UpdateAll_ListCollectionViews by a snapshot view filtered with
        ''' IsFeatureOrVectorPointPresenFilter, and refreshed by UpdateView.
        ''' </summary>
        Public Property ListCollectionView_HasFeatureOrVectorPointCommandsInPP As ListCollectionView
            Get
                Return _ListCollectionView_HasFeatureOrVectorPointCommandsInPP
            End Get
            Set(value As ListCollectionView)
                _ListCollectionView_HasFeatureOrVectorPointCommandsInPP = value
                OnPropertyChanged(NameOf(ListCollectionView_HasFeatureOrVectorPointCommandsInPP))
            End Set
        End Property

        Public Property ListCollectionView_IsAlreadyPresent As ListCollectionView
            Get
                Return _ListCollectionView_IsAlreadyPresent
            End Get
            Set(value As ListCollectionView)
                _ListCollectionView_IsAlreadyPresent = value
                OnPropertyChanged(NameOf(ListCollectionView_IsAlreadyPresent))
            End Set
        End Property

        Public Property ListCollectionView_CanBeWrittenToMR As ListCollectionView
            Get
                Return _ListCollectionView_CanBeWrittenToMR
            End Get
            Set(value As ListCollectionView)
                _ListCollectionView_CanBeWrittenToMR = value
                OnPropertyChanged(NameOf(ListCollectionView_CanBeWrittenToMR))
            End Set
        End Property

        ''' <summary>
        ''' Rebuilt in UpdateAll_ListCollectionViews over the snapshot with
        ''' IsMarkedChangeFeatureFilter.
        ''' </summary>
        Public Property ListCollectionView_MarkedUpdateCandidates As ListCollectionView
            Get
                Return _ListCollectionView_MarkedUpdateCandidates
            End Get
            Set(value As ListCollectionView)
                _ListCollectionView_MarkedUpdateCandidates = value
                OnPropertyChanged(NameOf(ListCollectionView_MarkedUpdateCandidates))
            End Set
        End Property

        ''' <summary>
        ''' Rebuilt in UpdateAll_ListCollectionViews over the snapshot with
        ''' IsFeatureHasChangeFilter.
        ''' </summary>
        Public Property ListCollectionView_UpdateCandidates As ListCollectionView
            Get
                Return _ListCollectionView_UpdateCandidates
            End Get
            Set(value As ListCollectionView)
                _ListCollectionView_UpdateCandidates = value
                OnPropertyChanged(NameOf(ListCollectionView_UpdateCandidates))
            End Set
        End Property

        Public Property ListCollectionView_RecognizedUpdateCandidates As ListCollectionView
            Get
                Return _ListCollectionView_RecognizedUpdateCandidates
            End Get
            Set(value As ListCollectionView)
                _ListCollectionView_RecognizedUpdateCandidates = value
                OnPropertyChanged(NameOf(ListCollectionView_RecognizedUpdateCandidates))
            End Set
        End Property

        Public Property ListCollectionView_SelectedItems As ListCollectionView
            Get
                Return _ListCollectionView_SelectedItems
            End Get
            Set(value As ListCollectionView)
                _ListCollectionView_SelectedItems = value
                OnPropertyChanged(NameOf(ListCollectionView_SelectedItems))
            End Set
        End Property

        Public Property SelectedItemSearchBox As ViewModel_CSVFeature
            Get
                Return _SelectedItemSearchBox
            End Get
            Set(value As ViewModel_CSVFeature)
                ' The field is set and the search command runs before PropertyChanged is raised,
                ' so bound controls see the new value only after the selection has finished.
                ' Setting Nothing stores Nothing and leaves i_LastSelectedSearchID unchanged.
                _SelectedItemSearchBox = value
                If value IsNot Nothing Then
                    i_LastSelectedSearchID = value.ID
                    ' This setter passes the whole view model to the command, whereas
                    ' SelectedItemSearchBoxComments passes only its ID string.
                    Command_SelectByLikeOperator.Execute(value)
                End If
                OnPropertyChanged(NameOf(SelectedItemSearchBox))
            End Set
        End Property

        Public Property SelectedItemSearchBoxComments As ViewModel_CSVFeature
            Get
                Return _SelectedItemSearchBoxComments
            End Get
            Set(value As ViewModel_CSVFeature)
                _SelectedItemSearchBoxComments = value
                If value IsNot Nothing Then
                    i_LastSelectedSearchID = value.ID
                    ' An empty or Nothing ID is still recorded in i_LastSelectedSearchID but does
                    ' not run the command.
                    If Not String.IsNullOrEmpty(value.ID) Then
                        Command_SelectByLikeOperator.Execute(value.ID)
                    End If
                End If
                OnPropertyChanged(NameOf(SelectedItemSearchBoxComments))
            End Set
        End Property

        ''' <summary>
        ''' No PropertyChanged is raised, so a binding sees a new value only when it reads the
        ''' property again.
        ''' </summary>
        Public Property F9Visibility As Visibility
            Get
                Return _F9Visibility
            End Get
            Set(value As Visibility)
                _F9Visibility = value
            End Set
        End Property

        ''' <summary>
        ''' Hidden from property grids by Browsable(False). Throws a NullReferenceException when
        ''' VM_CSVFeatures is Nothing, unlike VM_CSVSettings above.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property VM_Settings As ViewModel_Settings
            Get
                Return VM_CSVFeatures.VM_CSVSettings
            End Get
        End Property

        ''' <summary>
        ''' CreateAllDependentPresenters assigns the field directly, so this setter and its lack of
        ''' notification are bypassed there.
        ''' </summary>
        Public Property VM_SortedLists As ClsSortedFeaturesAndOperationsView
            Get
                Return _VM_SortedLists
            End Get
            Set(value As ClsSortedFeaturesAndOperationsView)
                _VM_SortedLists = value
            End Set
        End Property

        Public Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return _VM_CSVFeatures
            End Get
            Set(value As ViewModel_CSVFeatures)
                _VM_CSVFeatures = value
            End Set
        End Property

        Public ReadOnly Property DatagridSettingsView As DatagridSettingsView
            Get
                If VM_CSVFeatures IsNot Nothing AndAlso VM_CSVFeatures.DatagridSettingsView IsNot Nothing Then
                    Return VM_CSVFeatures.DatagridSettingsView
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Like F9Visibility, setting this raises no change notification.
        ''' </summary>
        Public Property DictionaryExpandedGroups As Dictionary(Of String, Boolean)
            Get
                Return _DictionaryExpandedGroups
            End Get
            Set(value As Dictionary(Of String, Boolean))
                _DictionaryExpandedGroups = value
            End Set
        End Property

        Public ReadOnly Property VM_Workspace As ViewModel_Workspace
            Get
                If VM_CSVFeatures IsNot Nothing AndAlso VM_CSVFeatures.VM_AvalonWorkspace IsNot Nothing Then
                    Return VM_CSVFeatures.VM_AvalonWorkspace
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property VM_AttachPPs As ViewModel_AttachPPs
            Get
                ' Every object in this chain must be non-Nothing, otherwise the getter throws.
                Return VM_CSVFeatures.VM_Funktionsmasse.VM_AttachPPs
            End Get
        End Property

        Public Property VWFeaturesInPP As PCDCommandClass
            Get
                Return _VWFeaturesInPP
            End Get
            Set(value As PCDCommandClass)
                _VWFeaturesInPP = value
                OnPropertyChanged(NameOf(VWFeaturesInPP))
            End Set
        End Property

#End Region ' Properties

    End Class

End Namespace
