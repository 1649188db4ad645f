Imports System.Collections.ObjectModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports System.Windows.Data
Imports CSVConverter.Viewmodel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.CommonEnumerations
Imports Microsoft.WindowsAPICodePack.Shell.PropertySystem
Imports Common.PCDWrapper
Imports Common.PCDWrapper.ClsCommandsWrapper
Imports CSVConverter.Viewmodel.Base
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports Common.MTObservableCollection
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports Common.Math
Imports Common.CADAccessLibrary
Imports Common.WMFfileIO
Imports Common.BMWExportIpp
Imports Common.ToggleDetails
Imports CommunityToolkit.Mvvm.Input
Imports System.Threading
Imports CSVConverter.MVVM.Viewmodel
Imports CSVToPCDConverter_NS.MVVM.Viewmodel
Imports CSVConverter.DataAccessFromXMLFile
Imports Common.Presentation.ProtocollHosting
Imports Common.Presentation.LocalizedCollectionView
Imports AvalonDock.Presentation.ViewModel
Imports Common.Presentation
Imports Common.Presentation.Enumerations
Imports Common.Presentation.Commands
Imports Common.PCDInfo
Imports Common.SerializableCommentClasses
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.PCDmis
Imports Common.PCDmis.ProbeData
Imports Common.PCDmis.ProbeData.Probe
Imports CSVToPCDConverter_NS.ViewModel.Services.PresenterServices
Imports Common.MTObservableCollection.MTObservableCollection(Of CSVToPCDConverter_NS.ViewModel.ViewModel_FeatureAndOperation)

Namespace ViewModel
    Partial Public Class ViewModel_FeaturesAndOperationsInExecutionOrder
        Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Implements IDisposable, IAvalonPane, INotifyPropertyChanged


#Region "Markierungsmodus: Intern/Extern"

#Region "Methods: Is..."
        ''' <summary>
        ''' Returns True only for Lanromex with an active part program, a non-empty selection, at least
        ''' one entry in the update-candidate view, and at least one selected item flagged
        ''' IsChangeFeature. An exception is shown and the result is False.
        ''' </summary>
        Private Function IsLanromexAndSelectionHasUpdateCandidates() As Boolean
            Dim Ergebnis As Boolean = False
            Try
                If VM_PCD.ActivePartProgramm IsNot Nothing Then
                    Select Case VM_Settings.Firma
                        Case ENUM_COMPANIES.Lanromex
                            If SelectedFeatAndOPR.Count > 0 AndAlso Me.ListCollectionView_UpdateCandidates.Count > 0 Then
                                If SelectedFeatAndOPR.Where(Function(x) x.IsChangeFeature = True).ToList.Count > 0 Then
                                    Ergebnis = True
                                    ' Exit Try skips the reset to False below, so True is kept.
                                    Exit Try
                                End If
                            End If
                    End Select
                End If
                ' Reached on every path that did not leave the Try early.
                Ergebnis = False
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{ConstClassName} - {NameOf(IsLanromexAndSelectionHasUpdateCandidates)}")
            End Try
            Return Ergebnis
        End Function

        ''' <summary>
        ''' Returns True only for VW50129, BMW2010, BMW2012 and GM with an active part program and
        ''' at least one selected item. Every other case returns False.
        ''' </summary>
        Private Function IsChangeMangementEinAusSupported() As Boolean
            Dim Ergebnis As Boolean = False
            Try
                If VM_PCD.ActivePartProgramm IsNot Nothing Then
                    Select Case VM_Settings.Firma
                        Case ENUM_COMPANIES.VW50129, ENUM_COMPANIES.BMW2010, ENUM_COMPANIES.BMW2012, ENUM_COMPANIES.GM
                            If SelectedFeatAndOPR.Count > 0 Then
                                Ergebnis = True
                                Exit Try
                            End If
                    End Select
                Else
                End If
                Ergebnis = False
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{ConstClassName} - {NameOf(IsChangeMangementEinAusSupported)}")
            End Try
            Return Ergebnis
        End Function
#End Region ' Methods: Is...

#End Region ' Markierungsmodus: Intern/Extern

#Region "Workload in the Background"

#Region "ICSVFeature der Liste FeaturesAndOperationsInExecutionOrder in Auftragsfolge"
        Public Sub ThreadWorkCreateICSVFeaturePresenter(ByVal _ThreadWorkObject As ClsThreadWorkObject)

            Dim ReadArea As ClsReadArea = _ThreadWorkObject.ReadArea
            Dim AsyncWorker As BackgroundWorker = _ThreadWorkObject.AsyncWorker
            Dim DoWorkEventArgs As DoWorkEventArgs = _ThreadWorkObject.DoWorkEventArgs

            ' StartIndex and EndIndex are 1-based and inclusive. For example, 1 to 50 reads items
            ' 0 to 49.
            For indexICSVFeature As Integer = ReadArea.StartIndex To ReadArea.EndIndex Step 1
                ' The shared counter is incremented before each call and keeps counting across
                ' ranges. The first item therefore gets 1 and the last one gets Count, which the
                ' last-item check depends on.
                iCntICSVFeature += 1
                Dim _ICSVFeature As ICSVFeature = FeaturesAndOperationsInExecutionOrder.Item(indexICSVFeature - 1)
                CreateICSVFeaturePresenter(_ICSVFeature, FeaturesAndOperationsInExecutionOrder, iCntICSVFeature)
            Next

        End Sub

        ''' <summary>
        ''' Erstellen aller ICSVFeature für die View dieser Daten für die Ansicht 'tvFeaturesAndOperationInExecutionOrder'
        ''' im TreeView.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ThreadWorkCreateBasicICSVFeaturePresenter(ByVal _ThreadWorkObject As ClsThreadWorkObject)

            Dim ReadArea As ClsReadArea = _ThreadWorkObject.ReadArea
            Dim AsyncWorker As BackgroundWorker = _ThreadWorkObject.AsyncWorker
            Dim DoWorkEventArgs As DoWorkEventArgs = _ThreadWorkObject.DoWorkEventArgs

            For indexICSVFeature As Integer = ReadArea.StartIndex To ReadArea.EndIndex Step 1
                iCntICSVFeature += 1
                Dim _ICSVFeature As ICSVFeature = FeaturesAndOperationsInExecutionOrder.Item(indexICSVFeature - 1)
                CreateBasicICSVFeaturePresenter(_ICSVFeature, FeaturesAndOperationsInExecutionOrder, iCntICSVFeature)
            Next

        End Sub

        ''' <summary>
        ''' Stores view models in FeatureAndOprDictionary instead of adding them to this collection.
        ''' This lets the method run off the UI thread and leaves the views to be filled later.
        ''' </summary>
        Private Sub CreateBasicICSVFeaturePresenter(_ICSVFeature As ICSVFeature, _ICSVFeatures As ICSVFeatures, _counterICSVFeature As Integer)
            Dim _ID As String = _ICSVFeature.ID

            ' ''Erstellen der Codefragmente in Abhängigkeit vom Type des Merkmals:
            ' ''Creation of the codefragments depending on the featuretype:
            Try
                Dim bIsLast As Boolean = False

                ' This is the 1-based position of the first occurrence. An item that is not found
                ' gives IndexOf -1, so the index becomes 0.
                Dim _Index As Integer = _ICSVFeatures.IndexOf(_ICSVFeature) + 1
                ' The last item is detected from the running counter reaching Count, not from the
                ' item's position.
                If _counterICSVFeature = _ICSVFeatures.Count Then
                    bIsLast = True
                End If

                Dim _Feature As ViewModel_FeatureAndOperation = Nothing
                ' Types are compared exactly. A subclass of CSV_OPR or ClsCSVFeature falls through
                ' to Case Else.
                Select Case _ICSVFeature.GetType
                    Case GetType(CSV_OPR)
                        _Feature = New ViewModel_FeatureAndOperation(TryCast(_ICSVFeature, CSV_OPR), Me, _Index, False)
                    Case GetType(ClsCSVFeature)
                        _Feature = New ViewModel_FeatureAndOperation(TryCast(_ICSVFeature, ClsCSVFeature), Me, _Index, False)
                    Case Else
                        ' This is caught below and shown together with the ID, and the caller's
                        ' loop then continues with the next item.
                        Throw New Exception($"Unsupporteyd type : {_ICSVFeature.GetType}")
                End Select

                'Im CompletedEventHandler kann auch auf die Elemente der Collection zugegriffen werden, aber nicht auf die Ansicht,
                'also die TreeViewItmes. Ursache : Die erzeugten TreeViewItmes können nicht per Thread erzeugt werden.
                If _Feature IsNot Nothing Then
                    ' Keyed by the 1-based index. If an index is already present, TryAdd keeps the
                    ' first entry and returns False.
                    FeatureAndOprDictionary.TryAdd(_Index, _Feature)
                End If

                If updateStatusbar Then
                    ' Progress is reported every UpdateIntervalValue items and always on the last
                    ' one. For example, with interval 25 and 60 items it reports at 25, 50 and 60.
                    If _counterICSVFeature Mod UpdateIntervalValue = 0 OrElse bIsLast Then
                        If (AsyncWorker IsNot Nothing) AndAlso AsyncWorker.IsBusy = True Then
                            Dim _CreateView As String = s_localizationService.GetString("Activity_ErstellenDerAnsicht")
                            StatusBarInfo.Value = _counterICSVFeature
                            StatusBarInfo.Text = $"{_CreateView} - {_Feature.ID}..."
                            AsyncWorker.ReportProgress(_counterICSVFeature, StatusBarInfo)
                        End If
                    End If
                End If
            Catch ex As Exception
                s_dialogService.ShowError($"{ex.Message}{Environment.NewLine}{Environment.NewLine}{_ID}", $"{ConstClassName} - {NameOf(CreateBasicICSVFeaturePresenter)}")
            End Try

        End Sub

        ''' <summary>
        ''' Adds view models directly to this collection and writes the status bar itself rather
        ''' than reporting through the worker.
        ''' </summary>
        Private Sub CreateICSVFeaturePresenter(_ICSVFeature As ICSVFeature, _ICSVFeatures As ICSVFeatures, _counterICSVFeature As Integer)
            ' ''Erstellen der Codefragmente in Abhängigkeit vom Type des Merkmals:
            ' ''Creation of the codefragments depending on the featuretype:
            Try
                Dim bIsLast As Boolean = False

                Dim _Index As Integer = _ICSVFeatures.IndexOf(_ICSVFeature) + 1
                If _counterICSVFeature = _ICSVFeatures.Count Then
                    bIsLast = True
                End If

                ' The status bar is updated before the measured-feature check, so skipped items
                ' still move the progress display.
                If updateStatusbar Then
                    If _counterICSVFeature Mod UpdateIntervalValue = 0 OrElse bIsLast Then
                        Dim _CreateView As String = s_localizationService.GetString("Activity_ErstellenDerAnsicht")
                        Dim _Of As String = s_localizationService.GetString("Message_Of")
                        StatusBarPresenter.Hauptaktivität.Text = $"{_CreateView} - {_ICSVFeature.ID}..."
                        StatusBarPresenter.Progress.Text = $"{_Index} {_Of} {StatusBarInfo.PGBMaximum}"
                        StatusBarPresenter.ProgressBar.Maximum = StatusBarInfo.PGBMaximum
                        StatusBarPresenter.ProgressBar.Value = CStr(_Index)
                        Trace.WriteLine("StatusBarPresenter.Hauptaktivität.Text - StatusBarPresenter.Progress.Text")
                        PresenterServices.PumpEvents()
                    End If
                End If

                ' Measured features get no view model and are not added.
                If _ICSVFeature.IsMeasuredFeature = True Then
                    Exit Sub
                End If

                Dim _Feature As ViewModel_FeatureAndOperation = Nothing
                Dim _CSVFeatureOpr As CSV_OPR = TryCast(_ICSVFeature, CSV_OPR)
                If _CSVFeatureOpr IsNot Nothing Then
                    _Feature = New ViewModel_FeatureAndOperation(_CSVFeatureOpr, Me, _Index, False)
                    ''Die Funktionsmaße werden in einer separaten Ansicht verwaltet, um dort eintragungen vorzunehmen. other solution:
                    '' - Die Liste dieser ViewModels enthält auch jene, die keine Funktionsmaße sind. Die Ansicht enthält aber nur die FM. 
                    ''   Das ist in der ObserverCollection unseres CS-Lib nicht abbildbar, -> PCDLibCS1010
                    Select Case VM_CSVFeatures.VM_CSVSettings.Firma
                        Case ENUM_COMPANIES.BMW2010, ENUM_COMPANIES.BMW2012, ENUM_COMPANIES.VW50129
                            ' A functional dimension entry is created only for these standards and
                            ' only when the ID matches the pattern exactly once. It shares the
                            ' same view model instance as this list.
                            If Me.regexVWFunktionsmassCSV.Matches(_ICSVFeature.ID).Count = 1 Then
                                Dim _FunktionsmaßMTA As New ViewModel_FunktionsmassMTA(Me, _ICSVFeature) With {.VM_FeatureAndOperation = _Feature}
                                VM_CSVFeatures.VM_FunktionsmasseMTA.Add(_FunktionsmaßMTA)
                            End If
                    End Select
                    Add(_Feature)
                    ''Das VM verfügt über zusätzlich Eigenschaften, die zur Darstellung und Änderung dienen.
                    _Feature.IsIncompletlyDefined = _CSVFeatureOpr.IsIncompletelyDefined
                End If

                Dim _CSVFeature As ClsCSVFeature = TryCast(_ICSVFeature, ClsCSVFeature)
                If _CSVFeature IsNot Nothing Then
                    _Feature = New ViewModel_FeatureAndOperation(_CSVFeature, Me, _Index, False) With {.CSVFeaturePOPunkt = _CSVFeature}
                    '' Das VM verfügt über zusätzlich Eigenschaften, die zur Darstellung und Änderung dienen.
                    Add(_Feature)
                End If

                Select Case enumOperation
                    Case ENUM_OPERATION.ImportIPP
                        ' Both arguments are the feature ID. The field is overwritten for each
                        ' feature, so afterwards it holds the last feature's mapping.
                        IPEUidMappen = New ClsIPEMappenItem(_ICSVFeature.ID, _ICSVFeature.ID)
                        _Feature.IPEUidMappen = IPEUidMappen
                        _Feature.IppDmsFeatureView = New ClsIppDMSFeaturePresenter(IPEUidMappen, Nothing)

                End Select

                If _ICSVFeature.PCDFeatureBitmapSourceUri IsNot Nothing Then
                    ' ImageSource and Image share the same BitmapImage instance.
                    _Feature.ImageSource = New BitmapImage(_ICSVFeature.PCDFeatureBitmapSourceUri)
                    _Feature.Image = _Feature.ImageSource
                End If

                _Feature.NamePCDFeature = _Feature.ID
                ' From here on, each view model's events reference this collection. Detach the
                ' handlers if the view models must outlive it.
                AddHandler _Feature.EventTrackIsAlreadyPresent, AddressOf TrackStatusOfIsAlreadyPresent
                AddHandler _Feature.EventIsSelectedHasChanged, AddressOf UpdateStatusOfSelectedItems
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{ConstClassName} - {NameOf(CreateICSVFeaturePresenter)}")
            End Try
        End Sub

        Public Sub ThreadWorkCreateFeatureAndOperationPresenter(ByVal _ThreadWorkObject As ClsThreadWorkObject)

            Dim ReadArea As ClsReadArea = _ThreadWorkObject.ReadArea
            Dim AsyncWorker As BackgroundWorker = _ThreadWorkObject.AsyncWorker
            Dim DoWorkEventArgs As DoWorkEventArgs = _ThreadWorkObject.DoWorkEventArgs

            For indexICSVFeature As Integer = ReadArea.StartIndex To ReadArea.EndIndex Step 1
                ' This loop walks the list with the shared iCount, not with the loop variable.
                ' Each pass takes the next unprocessed item, and the guard stops at Count even if
                ' later ranges overlap earlier ones.
                If iCount < FeaturesAndOperationsInExecutionOrder.Count Then
                    iCount += 1
                    ' "/" divides as floating point and the assignment rounds to Integer. For
                    ' example, iCount 1 of 3 gives 33 and iCount 2 of 3 gives 67.
                    Dim _percent As Integer = iCount / FeaturesAndOperationsInExecutionOrder.Count * 100
                    Dim _ICSVFeature As ICSVFeature = FeaturesAndOperationsInExecutionOrder.Item(iCount - 1)
                    ' IndexOf returns the 0-based position of the first occurrence. This equals
                    ' iCount - 1 unless the same instance appears earlier in the list.
                    Dim _IndexInList As Integer = FeaturesAndOperationsInExecutionOrder.IndexOf(_ICSVFeature)

                    ' ''Die Instanzen der ViewModels für den TreeView erzeugen:
                    Application.Current.Dispatcher.Invoke(Sub()
                                                              CreateFeatuerAndOperationPresenter(DoWorkEventArgs, _ICSVFeature, _IndexInList, iCount)
                                                          End Sub)
                End If
            Next

        End Sub


        ''' <summary>
        ''' Create the ListViews for the TreeView 'tvFeaturesAndOperationsInExecutionOrder'
        ''' Only needed once for initialisation. 
        ''' After that these ListViews are updating automatically, because they are DependencyProperty - Bindings.
        ''' </summary>
        Private Function CreateListCollectionViews(List As IList) As Object
            ' The result is boxed Boolean False and becomes True only when every view was created.
            Dim Ergebnis As Object = False
            Dim _Meth As String = $"{ConstClassName} - {NameOf(CreateListCollectionViews)}"
            ' Initialize the ItemsSource for the ListViews of the ViewModels
            ' in the ListView 'lvFeaturesImbschAuftragsfolge'
            Try
                
                ' All views share the same source list. Each view applies its filter when items
                ' are added or removed or on Refresh. A flag changed on an existing item shows up
                ' after Refresh, or when live filtering is on. The views must be created on the
                ' thread that displays them.
                CollectionView_MarkedFeatureAndOperation = New ListCollectionView(List) With {.Filter = Function(x As ViewModel_FeatureAndOperation) x.IsMarked = True OrElse x.IsSelectedPGFeature = True}
                CollectionView_POPointFeatures = New ListCollectionView(List) With {.Filter = Function(x As ViewModel_FeatureAndOperation) x.IsPOFeature = True}
                CollectionView_POPointFeaturesMarked = New ListCollectionView(List) With {.Filter = Function(x As ViewModel_FeatureAndOperation) x.IsPOFeature = True AndAlso x.IsMarked = True}
                ListCollectionView_IsAlreadyPresent = New ListCollectionView(List) With {.Filter = Function(x As ViewModel_FeatureAndOperation) x.IsAlreadyPresentInPP = True}
                ' An item is either in this view or in IsAlreadyPresent, never in both.
                ListCollectionView_CanBeWrittenToMR = New ListCollectionView(List) With {.Filter = Function(x As ViewModel_FeatureAndOperation) x.IsAlreadyPresentInPP = False}
                ListCollectionView_HasFeatureOrVectorPointCommandsInPP = New ListCollectionView(List) With {.Filter = Function(x As ViewModel_FeatureAndOperation) x.HasFeatureOrVectorPointCommandsInPP = True}
                ListCollectionView_RecognizedUpdateCandidates = New ListCollectionView(List) With {.Filter = Function(x As ViewModel_FeatureAndOperation) x.IsRecognized = True}
                ' This view is a subset of the recognized view. The UpdateCandidates view below
                ' takes only unrecognized items, so the two never share an item.
                ListCollectionView_MarkedUpdateCandidates = New ListCollectionView(List) With {.Filter = Function(x As ViewModel_FeatureAndOperation) x.IsMarkedToUpdate = True AndAlso x.IsRecognized = True}
                ' -Features to be placed before the selected OPR, buth OPR already present.
                ListCollectionView_UpdateCandidates = New ListCollectionView(List) With {.Filter = Function(x As ViewModel_FeatureAndOperation) x.IsMerkmalUpdatePflichtigInPCD = True AndAlso x.IsRecognized = False}
                ListCollectionView_SelectedItems = New ListCollectionView(List) With {.Filter = Function(x As ViewModel_FeatureAndOperation) x.IsSelected = True}
                Ergebnis = True
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, _Meth)
            End Try
            Return Ergebnis
        End Function
        ''' <summary>
        ''' PresenterCollektionVBExtendedSmart(Viewmodel), Create ViewModels for all ICSVFeatures
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CreateFeatuerAndOperationPresenter(e As DoWorkEventArgs, ByRef _ICSVFeature As ICSVFeature, _IndexInList As Integer, _Count As Integer)
            Dim _MethodBase As System.Reflection.MethodBase = New StackTrace().GetFrame(0).GetMethod
            Dim _MethodName As String = $"{ConstClassName} - {_MethodBase.Name}()"

            Try
                ' If cancellation has been initiated, we want to cancel - Abbruch erzwingen
                If AsyncWorker.CancellationPending Then
                    ' Setting Cancel makes the worker finish as cancelled. Items created before
                    ' this point stay in the collection.
                    e.Cancel = True
                    Return
                End If

                ''Erstellen der Viewmodels der verschiedenen Elemente/Create ViewModels of different elements

                ' ''Erstellen der Codefragmente in Abhängigkeit vom Type des Merkmals:
                ' ''Creation of the codefragments depending on the featuretype:
                ' Die Liste dieser ViewModels enthält auch jene, die keine Merkmale sind. Die Ansicht enthält aber nur die Merkmale. 
                ' Eine vergleichbare Summe mehrerer ObervableCollections ist prinzipbedingt im PCDLibCS1010 nicht möglich.
                ' The list of ViewModels contains also thoose which contains no features. But the view only contains features. A sum of
                ' numerous ObservableCollections is not possible.

                ' ''Funktionsmaße können direkt als OPR erkannt werden.

                If _ICSVFeature.IsMeasuredFeature = True Then
                    Exit Sub
                End If

                Dim _CSVFeatureOpr As CSV_OPR = TryCast(_ICSVFeature, CSV_OPR)
                If _CSVFeatureOpr IsNot Nothing Then
                    ' The index passed here is the 0-based list position, unlike the 1-based index
                    ' used by the other creators.
                    Dim _Feature As New ViewModel_FeatureAndOperation(_CSVFeatureOpr, Me, _IndexInList, False)
                    ''Die Funktionsmaße werden in einer separaten Ansicht verwaltet, um dort eintragungen vorzunehmen. other solution:
                    '' - Die Liste dieser ViewModels enthält auch jene, die keine Funktionsmaße sind. Die Ansicht enthält aber nur die FM. 
                    ''   Das ist in der ObserverCollection unseres CS-Lib nicht abbildbar, -> PCDLibCS1010
                    Select Case VM_CSVFeatures.VM_CSVSettings.Firma
                        Case ENUM_COMPANIES.BMW2010, ENUM_COMPANIES.BMW2012, ENUM_COMPANIES.VW50129
                            If Me.regexVWFunktionsmassCSV.Matches(_ICSVFeature.ID).Count = 1 Then
                                Dim _FunktionsmaßMTA As New ViewModel_FunktionsmassMTA(Me, _ICSVFeature) With {.VM_FeatureAndOperation = _Feature}
                                VM_CSVFeatures.VM_FunktionsmasseMTA.Add(_FunktionsmaßMTA)
                            End If
                    End Select
                    Add(_Feature)
                    ''Das VM verfügt über zusätzlich Eigenschaften, die zur Darstellung und Änderung dienen.
                    _Feature.IsIncompletlyDefined = _CSVFeatureOpr.IsIncompletelyDefined
                End If

                Dim _CSVFeature As ClsCSVFeature = TryCast(_ICSVFeature, ClsCSVFeature)
                If _CSVFeature IsNot Nothing Then
                    Dim _Feature As New ViewModel_FeatureAndOperation(_CSVFeature, Me, _IndexInList, False) With {.CSVFeaturePOPunkt = _CSVFeature}
                    '' Das VM verfügt über zusätzlich Eigenschaften, die zur Darstellung und Änderung dienen.
                    Add(_Feature)
                    'Überprüfung VM_CSVFeaturemit rFeature, ein zusätzlicher Test zur Sicherheit.
                    Dim bisrfeature As Boolean = _Feature.VM_CSV.VM_RmeasFeature IsNot Nothing
                End If

                If AsyncWorker IsNot Nothing And AsyncWorker.IsBusy = True Then
                    StatusBarInfo.Value = _Count
                    AsyncWorker.ReportProgress(_Count, StatusBarInfo)
                End If

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, _MethodName)
            End Try
        End Sub

        Private Sub MarkedCollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            Dim _MethodName As String = $"{ConstClassName} - {NameOf(MarkedCollectionChanged)}"

            Try
                Select Case e.Action
                    Case Specialized.NotifyCollectionChangedAction.Add
                        Dim _List As List(Of ViewModel_FeatureAndOperation) = e.NewItems.Cast(Of ViewModel_FeatureAndOperation).ToList
                        ' In MARK_SELECTED mode the added batch is numbered in selection order
                        ' rather than in the order the items arrived.
                        If MarkMode = ENUM_MARKMODE.MARK_SELECTED Then
                            _List = _List.OrderBy(Function(x) x.IndexInSelectedItems).ToList
                        End If
                        For Each _Viewmodel As ViewModel_FeatureAndOperation In _List
                            MarkedIndexCollection.Add(_Viewmodel)
                            ' Appended items are numbered from 1. For example, with 3 items
                            ' already marked, the next one gets 4.
                            _Viewmodel.IndexInMarkedItems = MarkedIndexCollection.IndexOf(_Viewmodel) + 1
                        Next
                    Case Specialized.NotifyCollectionChangedAction.Remove
                        For Each _Viewmodel As ViewModel_FeatureAndOperation In (e.OldItems)
                            Dim _index As Integer? = _Viewmodel.IndexInMarkedItems
                            ' Hold or get the index in the marked index collection
                            _Viewmodel.IndexInMarkedItems = -1

                            ' The removed item gets -1, and every later number moves down by one.
                            ' For example, with marks 1 to 5, removing 3 turns 4 and 5 into 3 and
                            ' 4. Replace and Reset actions leave the numbering untouched.
                            MarkedIndexCollection.Remove(_Viewmodel)

                            For Each _vm As ViewModel_FeatureAndOperation In MarkedIndexCollection
                                If _vm.IndexInMarkedItems > _index Then
                                    _vm.IndexInMarkedItems -= 1
                                End If
                            Next
                        Next
                End Select
                ' MarkMode is reset after every change, so ordering by selection applies only to
                ' the first change after the mode was set.
                MarkMode = ENUM_MARKMODE.UNKNOW
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, _MethodName)
            End Try
        End Sub

        Public Sub TrackStatusOfIsAlreadyPresent(sender As ViewModel_FeatureAndOperation, e As EventArgs)
            Try
                ' The command UID is copied to the IPP DMS presenter whenever one exists. It is
                ' copied to its IppDMSFeature only when the UID is set and a part program is
                ' active.
                If sender.IppDmsFeatureView IsNot Nothing Then
                    sender.IppDmsFeatureView.UidPCDCommand = sender.UidPCDCmd
                    If sender.IppDmsFeatureView.IppDMSFeature IsNot Nothing Then
                        If sender.UidPCDCmd IsNot Nothing Then
                            If VM_PCD.ActivePartProgramm IsNot Nothing Then
                                sender.IppDmsFeatureView.IppDMSFeature.UidPCDCommand = sender.UidPCDCmd
                            End If
                        End If
                    End If
                End If
                If sender.IsAlreadyPresentInPP = True Then
                    If VM_CSVFeatures.FeaturesFromImbeddedPlanInExecutionOrderPresenter IsNot Nothing Then
                        ' SingleOrDefault throws when more than one presenter has this UID, and
                        ' the error is shown by the Catch.
                        Dim FeaturePresenter As ViewModel_FeatureAndOperation = VM_CSVFeatures.FeaturesFromImbeddedPlanInExecutionOrderPresenter.Where(Function(x) x.UidPCDCmd = sender.UidPCDCmd).SingleOrDefault
                        If FeaturePresenter IsNot Nothing Then
                        End If
                    End If
                End If
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{ConstClassName} - {NameOf(TrackStatusOfIsAlreadyPresent)}")
            End Try
        End Sub

#End Region ' ICSVFeature der Liste FeaturesAndOperationsInExecutionOrder in Auftragsfolge

#End Region ' Workload in the Background

    End Class


End Namespace
