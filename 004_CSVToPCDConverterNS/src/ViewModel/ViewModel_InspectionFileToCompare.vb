' Holds the view models for comparing inspection files: one object per loaded file, and one entry
' per feature in that file. The file-level constructor builds a numbered, localized label from how
' many files the shared comparison view already lists. CreateView then walks the file's features,
' wraps each in a per-feature entry keyed by its "IPE.Name" value, and fills a name list in file
' order plus a list sorted by name. Option Compare Text makes string comparisons here
' case-insensitive, including the Select Case on dictionary keys.
Option Compare Text

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports CSVToPCDConverter_NS.ViewModel.Services

Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows.Data

Namespace ViewModel

    ''' <summary>
    ''' Wraps one loaded file in a comparison: its feature data, its FileInfo, the owning feature
    ''' view model, and the per-feature entries that CreateView produces.
    ''' </summary>
    Public Class ViewModel_InspectionFileToCompare
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Shared by every instance of this class, so a replacement set through SetDialogService
        ''' affects all of them; it starts as a message-box implementation.
        ''' </summary>
        Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()
        ''' <summary>
        ''' Rejects Nothing, so s_dialogService can never be Nothing when an error is reported.
        ''' </summary>
        Public Shared Sub SetDialogService(dialogService As IUserDialogService)
            ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
            s_dialogService = dialogService
        End Sub


        Public Sub New()

        End Sub
        ''' <summary>
        ''' Requires _VM_CSVFeatures to be non-null, because its comparison view is read
        ''' immediately. Any exception is shown through the dialog service rather than rethrown, so
        ''' the object can come back only partly initialised.
        ''' </summary>
        Public Sub New(ByRef _VM_CSVFeatures As ViewModel_CSVFeatures, CSVFeatures As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures, FI As System.IO.FileInfo, Operation As ENUM_OPERATION)
            Try
                Me.CSVFeatures = CSVFeatures
                Me.FI = FI

                Me.VM_CSVFeatures = _VM_CSVFeatures
                Me.CompareTwoIppFormattedInspectionFilesView = Me.VM_CSVFeatures.CompareTwoIppFormattedInspectionFilesView

                ' If the comparison view has no list yet, LocalizedFileNumber stays Nothing.
                If Me.CompareTwoIppFormattedInspectionFilesView.InspectionFilesToCompareList IsNot Nothing Then
                    Dim CurrentInspectionFilesCount = Me.CompareTwoIppFormattedInspectionFilesView.InspectionFilesToCompareList.Count
                    ' The number is the count of files already listed plus one, because this
                    ' object is not in the list yet. For example, an empty list gives 1 and a list
                    ' of one file gives 2.
                    Dim InspectionFileNr = CurrentInspectionFilesCount + 1
                    Dim sInternal As String = String.Empty
                    Select Case Operation
                        Case ENUM_OPERATION.OPEN_CSV_FILES_AT_START
                            ' The internal marker is added only for the first file, and only when
                            ' files are opened at start; every other operation or position leaves
                            ' sInternal empty.
                            If InspectionFileNr = 1 Then
                                sInternal = String.Format(Globalization.CultureInfo.InvariantCulture, "({0})", Me.VM_CSVFeatures.Localize.MenuItems.Internal_Header)
                            End If
                    End Select
                    ' The result is built as header, number, marker. For the first file at start
                    ' it reads "<File_Header> 1 (<Internal_Header>)"; for the second it reads
                    ' "<File_Header> 2 " with an empty marker.
                    Me.LocalizedFileNumber = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} {1} {2}", Me.VM_CSVFeatures.Localize.MenuItems.File_Header, InspectionFileNr, sInternal)
                End If

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "ViewModel_CompareTwoCSVFeatureLists - Sub New(1)")
            End Try

        End Sub

        <Browsable(False)>
        Public Property CompareTwoIppFormattedInspectionFilesView As ViewModel_CompareTwoIppFormattedInspectionFiles

        Public Property LocalizedFileNumber As String

        <Browsable(False)>
        Private _SelectedIndex As Integer
        Public Property SelectedIndex As Integer
            Get
                Return _SelectedIndex
            End Get

            Set(value As Integer)
                _SelectedIndex = value
                OnPropertyChanged("SelectedIndex")
            End Set
        End Property

        <Browsable(False)>
        Private _SelectedItem As ViewModel_PropertiesForCompare
        Public Property SelectedItem As ViewModel_PropertiesForCompare
            Get
                Return _SelectedItem
            End Get

            Set(value As ViewModel_PropertiesForCompare)
                _SelectedItem = value
                OnPropertyChanged("SelectedItem")
            End Set
        End Property

        Private _CSVFeatures As ClsCSVFeatures
        Public Property CSVFeatures As ClsCSVFeatures
            Get
                Return _CSVFeatures
            End Get
            Set(value As ClsCSVFeatures)
                _CSVFeatures = value
                OnPropertyChanged("CSVFeatures")
            End Set
        End Property

        ''' <summary>
        ''' Passes straight through to CSVFeatures.AllCSVFeaturesAndOperations, so CSVFeatures must
        ''' be set first or both getter and setter throw NullReferenceException. The setter notifies
        ''' only this property's name, not "CSVFeatures".
        ''' </summary>
        Public Property CSVFeaturesAndOperations As ICSVFeatures
            Get
                Return Me.CSVFeatures.AllCSVFeaturesAndOperations
            End Get
            Set(value As ICSVFeatures)
                Me.CSVFeatures.AllCSVFeaturesAndOperations = value
                OnPropertyChanged("CSVFeaturesAndOperations")
            End Set
        End Property

        Private _PropertiesForCompareListCollectionView As ListCollectionView
        ''' <summary>
        ''' The setter raises no PropertyChanged, so a binding that is already attached keeps
        ''' showing the previous view after a replacement.
        ''' </summary>
        Public Property PropertiesForCompareListCollectionView As ListCollectionView
            Get
                Return Me._PropertiesForCompareListCollectionView
            End Get
            Set(value As ListCollectionView)
                Me._PropertiesForCompareListCollectionView = value
            End Set
        End Property

        Private _PropertiesForCompareObservableCollectionView As ObservableCollection(Of ViewModel_PropertiesForCompare) = New ObservableCollection(Of ViewModel_PropertiesForCompare)
        Public Property PropertiesForCompareObservableCollectionView As ObservableCollection(Of ViewModel_PropertiesForCompare)
            Get
                Return Me._PropertiesForCompareObservableCollectionView
            End Get
            Set(value As ObservableCollection(Of ViewModel_PropertiesForCompare))
                Me._PropertiesForCompareObservableCollectionView = value
                OnPropertyChanged("PropertiesForCompareObservableCollectionView")
            End Set
        End Property

        Private _SortedByFeatureNameList As List(Of ViewModel_PropertiesForCompare) = New List(Of ViewModel_PropertiesForCompare)
        ''' <summary>
        ''' CreateView appends to this list without clearing it, so a second call adds every entry
        ''' again. NamesInFileOneOrder and SortedNames are replaced outright instead.
        ''' </summary>
        Public Property SortedByFeatureNameList As List(Of ViewModel_PropertiesForCompare)
            Get
                Return Me._SortedByFeatureNameList
            End Get
            Set(value As List(Of ViewModel_PropertiesForCompare))
                Me._SortedByFeatureNameList = value
            End Set
        End Property

        Private _SortedNames As List(Of String)
        Public Property SortedNames As List(Of String)
            Get
                Return Me._SortedNames
            End Get
            Set(value As List(Of String))
                Me._SortedNames = value
            End Set
        End Property

        Private _NamesInFileOneOrder As List(Of String)
        ''' <summary>
        ''' Holds feature names in the order the file supplies them, which keeps the original
        ''' sequence alongside the alphabetical SortedNames.
        ''' </summary>
        Public Property NamesInFileOneOrder As List(Of String)
            Get
                Return Me._NamesInFileOneOrder
            End Get
            Set(value As List(Of String))
                Me._NamesInFileOneOrder = value
            End Set
        End Property

        Private _FI As FileInfo
        Public Property FI As FileInfo
            Get
                Return _FI
            End Get
            Set(value As FileInfo)
                _FI = value
                OnPropertyChanged("FI")
            End Set
        End Property
        Private _VM_CSVFeatures As ViewModel_CSVFeatures
        Public Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return Me._VM_CSVFeatures
            End Get
            Set(value As ViewModel_CSVFeatures)
                Me._VM_CSVFeatures = value
            End Set
        End Property

        ''' <summary>
        ''' Both this and Localize read through VM_CSVFeatures, so they throw until that property is
        ''' set.
        ''' </summary>
        Public ReadOnly Property VM_Commands As ViewModel_Commands
            Get
                Return Me.VM_CSVFeatures.VM_Commands
            End Get
        End Property

        Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                Return Me.VM_CSVFeatures.Localize
            End Get
        End Property

        ''' <summary>
        ''' Returns True only when every feature was converted and all three lists were built. On
        ''' any failure it shows the error with ProcName as the caption and returns False.
        ''' </summary>
        Public Function CreateView() As Boolean
            Dim ProcName As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", NameOf(ViewModel_InspectionFileToCompare), NameOf(CreateView))
            Dim bReturnValue As Boolean = False
            Try
                Dim aoPropertiesForCompareObservableCollectionView As ObservableCollection(Of ViewModel_PropertiesForCompare) = New ObservableCollection(Of ViewModel_PropertiesForCompare)

                Dim CSVFeature As ClsCSVFeature
                Dim CSVFeatureAndOperation As CSV_OPR
                ' Each item must be either a ClsCSVFeature itself or a CSV_OPR that carries one;
                ' both TryCasts run so either shape is accepted.
                For Each ICSVFeature In Me.CSVFeaturesAndOperations
                    CSVFeature = TryCast(ICSVFeature, ClsCSVFeature)
                    CSVFeatureAndOperation = TryCast(ICSVFeature, CSV_OPR)
                    ' A CSV_OPR is unwrapped only when the direct cast failed, so an item that is
                    ' already a feature is used as it is.
                    If CSVFeature Is Nothing AndAlso CSVFeatureAndOperation IsNot Nothing Then
                        CSVFeature = CSVFeatureAndOperation.CSVFeature
                    End If
                    If Not CSVFeature Is Nothing Then
                        Dim VMCSVFeature = New ViewModel_PropertiesForCompare(CSVFeature, Me.VM_CSVFeatures)
                        aoPropertiesForCompareObservableCollectionView.Add(VMCSVFeature)
                    Else
                        ' Any other item type aborts the whole loop. Because the lists are only
                        ' filled after the loop, a failure here leaves them unchanged.
                        Throw New Exception("Unknown Feature Type: " + ICSVFeature.ToString)
                    End If
                Next


                ' Example: features named P3, P1, P2 give NamesInFileOneOrder = [P3, P1, P2] and
                ' SortedNames = [P1, P2, P3].
                Me.NamesInFileOneOrder = (From Feature In aoPropertiesForCompareObservableCollectionView
                                          Select Feature.Name).ToList

                ' This query is deferred, so the sort runs again each time it is enumerated, here
                ' once for SortedByFeatureNameList and once for SortedNames. Both see the same
                ' order, because the source collection does not change in between.
                Dim aoSortedPropertiesForCompareObservableCollectionView = From Feature In aoPropertiesForCompareObservableCollectionView
                                                                           Order By Feature.Name
                                                                           Select Feature

                For Each Feature In aoSortedPropertiesForCompareObservableCollectionView
                    Me.SortedByFeatureNameList.Add(Feature)
                Next


                Me.SortedNames = (From Feature In aoSortedPropertiesForCompareObservableCollectionView
                                  Select Feature.Name).ToList
                bReturnValue = True
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, ProcName)
            End Try
            Return bReturnValue
        End Function

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Raises PropertyChanged with whatever name it is given; callers pass literal names, so
        ''' renaming a property means updating those strings too.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Represents one feature of one file in a comparison: its name, its geometry detail, and
    ''' comparison flags such as CompareStatus and the indexes.
    ''' </summary>
    Public Class ViewModel_PropertiesForCompare

        Implements INotifyPropertyChanged

        ''' <summary>
        ''' This class has its own shared dialog service, separate from
        ''' ViewModel_InspectionFileToCompare, so each class needs its own SetDialogService call.
        ''' </summary>
        Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()
        Public Shared Sub SetDialogService(dialogService As IUserDialogService)
            ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
            s_dialogService = dialogService
        End Sub
        ''' <summary>
        ''' Takes the name and geometry detail from the feature's ImportDictionary and ignores every
        ''' other key. If "IPE.Name" is absent, Name and DisplayName stay Nothing, and CompareStatus
        ''' keeps its IS_UNKNOWN default.
        ''' </summary>
        Public Sub New(CSVFeature As ClsCSVFeature, _VM_CSVFeatures As ViewModel_CSVFeatures)
            Dim ProcName As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", NameOf(ViewModel_PropertiesForCompare), "Sub New()")
            Try
                Me.CSVFeaturesView = _VM_CSVFeatures
                Me.Localize = Me.CSVFeaturesView.Localize
                Dim sValues = CSVFeature.ImportDictionary.Values
                For Each Kv As KeyValuePair(Of String, String) In CSVFeature.ImportDictionary
                    Dim VMPI = New ViewModel_PropertyInfo(Kv.Key, Kv.Value)
                    ' Under Option Compare Text these cases match keys regardless of letter case,
                    ' for example "ipe.name".
                    Select Case Kv.Key
                        Case "QC.GeoObjectDetail"
                            Me.GeoObjectDetail = Kv.Value
                        Case "IPE.Name"
                            Me.Name = Kv.Value
                            ' DisplayName starts equal to Name but is a separate field, so later
                            ' changes to Name do not carry over to it.
                            Me.DisplayName = Me.Name
                    End Select
                Next

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, ProcName)
            End Try

        End Sub

        ''' <summary>
        ''' Builds an entry from a bare name, marked IS_MISSING_IN_OTHER_LIST. DisplayName and
        ''' GeoObjectDetail are not set and stay Nothing.
        ''' </summary>
        Public Sub New(Name As String, _VM_CSVFeatures As ViewModel_CSVFeatures)
            Dim ProcName As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", NameOf(ViewModel_PropertiesForCompare), "Sub New(1)")
            Try
                Me.CSVFeaturesView = _VM_CSVFeatures
                Me.Localize = Me.CSVFeaturesView.Localize
                Me.Name = Name
                Me.CompareStatus = ENUM_STATUS_COMPARE_INSPECTIONFILES.IS_MISSING_IN_OTHER_LIST

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, ProcName)
            End Try

        End Sub
        Public Property CSVFeaturesView As ViewModel_CSVFeatures

        Private _Name As String
        <Browsable(False)>
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
                OnPropertyChanged("Name")
            End Set
        End Property

        Public Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV

        ''' <summary>
        ''' This property and CompareStatus, IndexInFile, IndexInFileOneOrder, GeoObjectDetail and
        ''' IsChangeGeoObjectDetail raise no PropertyChanged, so bound views do not refresh when
        ''' they change after binding.
        ''' </summary>
        Private _IsPresentOnlyInOneOfTheTwoLists As Boolean
        <Browsable(False)>
        Public Property IsPresentOnlyInOneOfTheTwoLists As Boolean
            Get
                Return _IsPresentOnlyInOneOfTheTwoLists
            End Get

            Set(value As Boolean)
                _IsPresentOnlyInOneOfTheTwoLists = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as IS_UNKNOWN; only the name-only constructor sets it, to
        ''' IS_MISSING_IN_OTHER_LIST.
        ''' </summary>
        Private _CompareStatus As ENUM_STATUS_COMPARE_INSPECTIONFILES = ENUM_STATUS_COMPARE_INSPECTIONFILES.IS_UNKNOWN
        <Browsable(False)>
        Public Property CompareStatus As ENUM_STATUS_COMPARE_INSPECTIONFILES
            Get
                Return _CompareStatus
            End Get

            Set(value As ENUM_STATUS_COMPARE_INSPECTIONFILES)
                _CompareStatus = value
            End Set
        End Property

        Private _IndexInFile As Integer
        <Browsable(False)>
        Public Property IndexInFile As Integer
            Get
                Return _IndexInFile
            End Get

            Set(value As Integer)
                _IndexInFile = value
            End Set
        End Property

        Private _IndexInFileOneOrder As Integer
        Public Property IndexInFileOneOrder As Integer
            Get
                Return _IndexInFileOneOrder
            End Get

            Set(value As Integer)
                _IndexInFileOneOrder = value
            End Set
        End Property

        Private _DisplayName As String
        Public Property DisplayName As String
            Get
                Return _DisplayName
            End Get
            Set(value As String)
                _DisplayName = value
                OnPropertyChanged("DisplayName")
            End Set
        End Property

        Private _GeoObjectDetail As String
        Public Property GeoObjectDetail As String
            Get
                Return _GeoObjectDetail
            End Get
            Set(value As String)
                _GeoObjectDetail = value
            End Set
        End Property

        Private _IsChangeGeoObjectDetail As Boolean
        <Browsable(False)>
        Public Property IsChangeGeoObjectDetail As Boolean
            Get
                Return _IsChangeGeoObjectDetail
            End Get

            Set(value As Boolean)
                _IsChangeGeoObjectDetail = value
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Exposes one key/value pair as an ItemPropertyInfo that also carries a PropertyChanged event.
    ''' </summary>
    Public Class ViewModel_PropertyInfo
        Inherits ItemPropertyInfo
        Implements INotifyPropertyChanged

        Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()
        Public Shared Sub SetDialogService(dialogService As IUserDialogService)
            ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
            s_dialogService = dialogService
        End Sub

        ''' <summary>
        ''' The key becomes the property name and the value is passed as the descriptor. sID.GetType
        ''' always yields String, and a Nothing sID throws NullReferenceException before the base
        ''' constructor runs.
        ''' </summary>
        Public Sub New(sID As String, sDescription As String)
            MyBase.New(sID, sID.GetType, sDescription)

        End Sub
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
