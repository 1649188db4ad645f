' Constructs the CSV feature view model, reports cancellation, provides localized menu headers and
' debug visibility, and builds the ordered feature set used for export. Both working constructors
' call InitProperties before InitView. Any exception is shown through the dialog service instead
' of being rethrown. Marked rows are read from the execution-order collection view and reordered
' so that each item's referenced items come before it. The result is then wrapped in an
' ICSVFeatures object. Cancellation goes through the shared _importCts token source.
Imports System.ComponentModel
Imports System.IO
Imports Common.CommonEnumerations
Imports System.Windows.Threading

Imports AvalonDock.Layout
Imports Common.Presentation
Imports Common.Presentation.ViewModel

Imports CSVConverter.Viewmodel

Imports Common.Localization.CSVConverterView.ViewModel
Imports System.Threading
Imports Common.QuavoRio

Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile.ProcessINSFile
Imports AvalonDock.Presentation.ViewModel
Imports Common.CADAccessLibrary.ImportToCAD


Namespace ViewModel
    Partial Public Class ViewModel_CSVFeatures
        Inherits ViewModelBaseCommon
        Implements INotifyPropertyChanged
        Implements IDisposable

#Region "Properties"
        Private _FeatureAndOprPresenterDictionary As New Dictionary(Of String, ViewModel_FeatureAndOperation)

        Protected _IsIppDMSVisibility As System.Windows.Visibility = System.Windows.Visibility.Collapsed

        ''' <summary>
        '''Ist das ausgewählte Messprogramm INS-kompatibel? -> kalkulierte Elemente möglich
        ''' </summary>
        Protected _IsINSSupported As Boolean = False
        Protected _IsVWMPInActive As Boolean = True

        Protected _SelectedContentIndex_LayoutDocument As Integer = 0

        Private _IsVerifyAllNecessary As Boolean = True
        Private _IsReadMessprogrammNecessary As Boolean = True
        Private _IstLesenAngehängteMessprogrammeNotwendig As Boolean = True
        Private _IsAnalysiereMessprogrammNotwendig As Boolean = True
        Protected _IsIterativeWKSAlignmentNotPresent As Boolean = True
        Protected _IsBothSidesSelected As Boolean = True
        Private _IsAttachedWrappedPPsHaveBeenVerified As Boolean = False

        ' Modern cancellation support using CancellationTokenSource


#End Region ' Properties

#Region "Fields"

        ''' <summary>
        ''' Only builds the path ApplicationData\CompanyName\ProductName from the WinForms
        ''' application metadata; creating a DirectoryInfo does not create the folder on disk.
        ''' </summary>
        Public DI As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & System.Windows.Forms.Application.CompanyName & "\" & System.Windows.Forms.Application.ProductName)

#End Region ' Fields

#Region "Public Methods"

        ' Start: Ersetze lokale Services durch injizierte Dienste
        ' Ende: Ersetzung
#End Region ' Public Methods

        Public Sub CancelCurrentOperation()
            ' The field is copied to a local first, so a concurrent reset of _importCts between
            ' the null check and Cancel cannot cause a null reference. When no operation is
            ' running this is a no-op.
            Dim cts As CancellationTokenSource = _importCts
            If cts IsNot Nothing Then
                Try
                    If Not cts.IsCancellationRequested Then
                        cts.Cancel()
                    End If
                Catch ex As ObjectDisposedException
                End Try
            End If
        End Sub ' CancelCurrentOperation

        Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
            Get
                ' Returns Nothing while no workspace is attached, via the null-conditional access.
                Return VM_AvalonWorkspace?.VM_CSVFeatures
            End Get
        End Property ' CSVFeaturesPresenter

        ''' <summary>
        ''' Runs neither InitProperties nor InitView, so no initialization happens.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(_AvalonWorkspaceView As ViewModel_Workspace)
            ' Frame 0 is this constructor, so the method name is ".ctor"; the text serves only as
            ' the caption of the error dialog.
            Dim msg As String = String.Format("{0} - {1}()", ConstClassName, New System.Diagnostics.StackTrace().GetFrame(0).GetMethod().Name)
            Try
                InitProperties()
                ' No feature set and no worker are passed, so InitView receives only the
                ' workspace.
                Dim _allCSVFeatures As ClsCSVFeatures = Nothing
                InitView(_allCSVFeatures, Nothing, _AvalonWorkspaceView)
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, msg)
            End Try
        End Sub

        Public Sub New(ByRef _allCSVFeatures As ClsCSVFeatures, Optional _AsyncWorker As BackgroundWorker = Nothing, Optional _AvalonWorkspaceView As ViewModel_Workspace = Nothing)
            Dim msg As String = String.Format("{0} - {1}()", ConstClassName, New System.Diagnostics.StackTrace().GetFrame(0).GetMethod().Name)
            Try
                InitProperties()
                InitView(_allCSVFeatures, _AsyncWorker, _AvalonWorkspaceView)
            Catch ex As Exception
                ' The exception is shown, not rethrown, so the caller still gets the instance even
                ' if InitView failed partway.
                s_dialogService.ShowError(ex.Message, msg)
            End Try
        End Sub

        Public Property Localize As LocalizeCSV
            Get
                ' Looks up "AppLocalize" lazily on first read. TryCast gives Nothing when the
                ' resource is missing or of another type, and the lookup repeats on later reads
                ' while the field stays Nothing. Setting Nothing re-enables the lookup.
                If _Localize Is Nothing AndAlso System.Windows.Application.Current IsNot Nothing Then
                    _Localize = TryCast(System.Windows.Application.Current.TryFindResource("AppLocalize"), LocalizeCSV)
                End If
                Return _Localize
            End Get
            Set(value As LocalizeCSV)
                _Localize = value
            End Set
        End Property ' Localize

        Public ReadOnly Property MenuItem_MarkAll_Header As String
            Get
                ' Each read asks the localization service again; nothing is cached here.
                Return s_localizationService.GetString("MenuItem_MarkAll_Header")
            End Get
        End Property

        Public ReadOnly Property MenuItem_UnmarkAll_Header As String
            Get
                Return s_localizationService.GetString("MenuItem_UnmarkAll_Header")
            End Get
        End Property

        Public ReadOnly Property MenuItem_View_Header As Object
            Get
                Return s_localizationService.GetString("MenuItem_View_Header")
            End Get
        End Property

        Public ReadOnly Property MenuItem_ExportToIP_Header As Object
            Get
                Return s_localizationService.GetString("MenuItem_ExportToIP_Header")
            End Get
        End Property

        Public ReadOnly Property MenuItem_ExportMarkedToIP_Header As Object
            Get
                Return s_localizationService.GetString("MenuItem_ExportMarkedToIP_Header")
            End Get
        End Property

        Public Property HullLicensePresenter As HullLicenseViewModel
            Get
                Return _HullLicensePresenter
            End Get
            Set(value As HullLicenseViewModel)
                _HullLicensePresenter = value
                ' The notification fires on every set, even when the same instance is assigned
                ' again.
                OnPropertyChanged("HullLicensePresenter")
            End Set
        End Property ' HullLicensePresenter

        Public Sub UpdateVisibility(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

            ' Only reacts to a DebugSettingsPresenter sender. e.PropertyName is ignored, so any
            ' property change re-copies ShowDebugControls to all three visibility flags.
            Dim pres As DebugSettingsPresenter = TryCast(sender, DebugSettingsPresenter)
            If pres IsNot Nothing Then

                VM_CSVSettingsTest.IsVisible = pres.ShowDebugControls
                DatagridSettingsView.IsVisible = pres.ShowDebugControls
                pres.IsVisible = pres.ShowDebugControls

            End If

        End Sub ' UpdateVisibility

        ''' <summary>
        ''' Shared so it needs no instance. Returns Nothing after showing the message if anything
        ''' throws, for example when the input list is Nothing.
        ''' </summary>
        Public Shared Function CreateRmeasOrderedList(_MarkedFeaturesList As List(Of ViewModel_FeatureAndOperation)) As List(Of ViewModel_FeatureAndOperation)

            Dim _RmeasOrderedList As List(Of ViewModel_FeatureAndOperation) = Nothing

            Try
                Dim _OrderedList As New List(Of ViewModel_FeatureAndOperation)
                ' Sorting first makes the output follow IndexInMarkedItems. The sort is stable, so
                ' items with equal indexes keep their incoming order.
                Dim _FeatureAndOprPresenterList = _MarkedFeaturesList.OrderBy(Function(x) x.IndexInMarkedItems).ToList
                For Each _featureAndOpr As ViewModel_FeatureAndOperation In _FeatureAndOprPresenterList
                    If _featureAndOpr.ReferencedFeatAndOpr Is Nothing Then
                        ' IndexOf keeps each item at most once across main items and references
                        ' alike.
                        If _OrderedList.IndexOf(_featureAndOpr) <= -1 Then
                            _OrderedList.Add(_featureAndOpr)
                        End If
                    Else
                        ' Referenced items are added even if they were not marked themselves. They
                        ' go in before the item that references them. Example: A (index 0,
                        ' references B), B (index 1), C (index 2) gives B, A, C. B's own turn is
                        ' skipped because it is already present.
                        Dim refAnd = _featureAndOpr.ReferencedFeatAndOpr
                        refAnd.Reverse()
                        For Each itm In refAnd
                            If _OrderedList.IndexOf(itm) <= -1 Then
                                _OrderedList.Add(itm)
                            End If
                        Next

                        If _OrderedList.IndexOf(_featureAndOpr) <= -1 Then
                            _OrderedList.Add(_featureAndOpr)
                        End If
                    End If
                Next

                _RmeasOrderedList = _OrderedList

            Catch ex As Exception
                Dim msg As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOf(CreateRmeasOrderedList))
                s_dialogService.ShowInformation(ex.Message, msg)
            End Try

            Return _RmeasOrderedList

        End Function ' CreateRmeasOrderedList(ByVal _MarkedFeaturesList As List(Of ViewModel_FeatureAndOperation)) As List(Of ViewModel_FeatureAndOperation)

        ''' <summary>
        ''' Ermittelt das Dictionary der aktuell im DataGrid markierten Features.
        ''' </summary>
        Public Function GetOrderedICSVFeaturesList(ByRef _OrderedFeatureAndOprPresenterList As List(Of ViewModel_FeatureAndOperation)) As ICSVFeatures

            Dim _MarkedICSVFeatures As ICSVFeatures = Nothing

            Try

                ' The sort by CSVFeatureIndex only decides ties, because CreateRmeasOrderedList
                ' re-sorts by IndexInMarkedItems with a stable sort.
                Dim _FeatureAndOprPresenterList = VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).Where(Function(y) y.IsMarked).OrderBy(Function(x) x.CSVFeatureIndex).ToList

                ' In die Reihenfolge, wie sie in den RMEAS-Objekten auftaucht (verknüpfte Objekte, Hauptobjekt)
                Dim _FeatureAndOprPresenterOrderedList = CreateRmeasOrderedList(_FeatureAndOprPresenterList)

                ' Receives Nothing when CreateRmeasOrderedList failed. The Select below then
                ' throws, and that error is shown a second time in the catch.
                _OrderedFeatureAndOprPresenterList = _FeatureAndOprPresenterOrderedList

                ' An item that does not implement ICSVFeature becomes Nothing in the list rather
                ' than being dropped.
                Dim _ICSVFeatureList As List(Of ICSVFeature) = _FeatureAndOprPresenterOrderedList.Select(Function(x) TryCast(x, ICSVFeature)).ToList
                _MarkedICSVFeatures = New ICSVFeatures(_ICSVFeatureList)

            Catch ex As Exception
                Dim msg As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOf(GetOrderedICSVFeaturesList))
                s_dialogService.ShowInformation(ex.Message, msg)
            End Try

            ' Nothing on any failure; the ByRef list keeps the caller's value only if the failure
            ' happened before the assignment above.
            Return _MarkedICSVFeatures

        End Function ' GetOrderedICSVFeaturesList(ByRef _OrderedFeatureAndOprPresenterList As List(Of ViewModel_FeatureAndOperation)) As ICSVFeatures

    End Class ' ViewModel_CSVFeatures

End Namespace ' CSVToPCDConverter_NS.ViewModel
