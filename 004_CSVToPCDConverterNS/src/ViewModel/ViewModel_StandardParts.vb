' Holds the standard parts used in inspection planning as an observable list of
' ViewModel_StandardPart wrappers, built from a Normteile collection in the constructor. After the
' list is filled, Refresh_OrderedLists builds a sorted and grouped ListCollectionView over it,
' exposed as StandardParts_Grouped for binding. The Normteile property rebuilds a model collection
' from the current items on every read. SelectedItem and SelectedItems track the user's choice,
' with SelectedItems hidden in single-selection mode. FindByID looks up an entry by its ID, and
' the IAvalonPane members let the list be docked as an AvalonDock pane.
#Region "Imports"

Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Interop
Imports AvalonDock.Layout
Imports CSVToPCDConverter_NS.CSVFeatureView
Imports CSVToPCDConverter_NS.Messages
Imports CSVToPCDConverter_NS.ViewModel.ViewModel_StandardParts
Imports Common
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary.CAD.CATIA
Imports Common.CADAccessLibrary.CAD
Imports Common.MTObservableCollection
Imports Common.PCDInfo.PCDInfo
Imports Common.Presentation.ViewModel
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib.CustomMessageBoxXaml
Imports CSVToPCDConverter_NS.ViewModel
Imports System.Windows.Data
Imports AvalonDock.Presentation.ViewModel
Imports System.Windows.Media

#End Region

' Liste der bei der Messplanung verwendeten Normteile für Vorhandene Teppichabweiser, Schraubenbohrungen, ...
' in der Prüfpanung

Namespace ViewModel
    Public Class ViewModel_StandardParts
        Inherits MTObservableCollection(Of ViewModel_StandardPart)
        Implements IAvalonPane


#Region "Properties (with OnPropertyChanged)"

        Public Property StandardParts As ICollectionView

#End Region

#Region "Properties (without OnPropertyChanged)"

        ''' <summary>
        ''' Set directly by the constructor, so no change notification is raised there.
        ''' Browsable(False) keeps it out of property grids.
        ''' </summary>
        <Browsable(False)>
        Protected _VM_CSVFeatures As ViewModel_CSVFeatures


        Public Property VM_AvalonWorkspace As CSVToPCDConverter_NS.ViewModel.ViewModel_Workspace

#End Region

#Region "Properties (without OnPropertyChanged) Dependent"

        ' Normteile
        <Browsable(False)>
        Protected _Normteile As Common.ProcessINSFile.ProcessINSFile.Normteile

#End Region

#Region "Properties (with OnPropertyChanged) Dependent"

        ''' <summary>
        ''' Backing field for SelectedItem. The assign dialog's OK command checks this value for
        ''' Nothing.
        ''' </summary>
        <Browsable(False)>
        Protected _SelectedItem As ViewModel_StandardPart

        ''' <summary>
        ''' MultiSelect
        ''' </summary>
        <Browsable(False)>
        Protected _SelectedItems As New MTObservableCollection(Of ViewModel_StandardPart)


        ''' <summary>
        ''' Extended is the default, so SelectedItems returns a collection unless the mode is
        ''' switched to Single.
        ''' </summary>
        Private _SelectionMode As SelectionMode = SelectionMode.Extended

        <Browsable(False)>
        Protected _StandardParts_Grouped As ICollectionView


        ''' <summary>
        ''' Empty form: it has no items, StandardParts_Grouped stays Nothing, and VM_CSVFeatures is
        ''' not set.
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Each Normteil is wrapped with a back-reference to this list and to the features view
        ''' model. A Nothing Normteile gives an empty list, but the grouped view is still built.
        ''' </summary>
        Public Sub New(Normteile As Common.ProcessINSFile.ProcessINSFile.Normteile, _ViewModel_CSVFeatures As ViewModel_CSVFeatures)

            _VM_CSVFeatures = _ViewModel_CSVFeatures
            ' Reads through the VM_CSVFeatures property, so the field must be assigned on the line
            ' above first. A Nothing view model throws here, and this constructor has no catch.
            VM_AvalonWorkspace = VM_CSVFeatures.VM_AvalonWorkspace

            If Not Normteile Is Nothing Then
                For Each Normteil As Common.ProcessINSFile.ProcessINSFile.Normteil In Normteile
                    Me.Add(New ViewModel_StandardPart(Normteil, Me, VM_CSVFeatures))

                Next
            End If

            ' The grouped view is created once the items exist, so bindings get sorting and
            ' grouping from the start.
            Refresh_OrderedLists()

        End Sub '(Normteile As ProcessINSFile.Normteile, _ViewModel_CSVFeatures As ViewModel_CSVFeatures)

#End Region

#Region "Public Properties (with OnPropertyChanged)"

        Public Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return _VM_CSVFeatures
            End Get
            Set(value As ViewModel_CSVFeatures)
                _VM_CSVFeatures = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(VM_CSVFeatures)))
            End Set
        End Property

#End Region

#Region "Public Properties (with OnPropertyChanged) Dependent"

        ''' <summary>
        ''' Each read discards _Normteile and fills a new collection with the current items'
        ''' Normteil objects in list order. For example, three wrappers yield a new three-element
        ''' collection. A value assigned through the setter is therefore replaced on the next read
        ''' and does not change the items.
        ''' </summary>
        Public Property Normteile As Normteile
            Get

                _Normteile = New Common.ProcessINSFile.ProcessINSFile.Normteile
                For Each StandardPart As ViewModel_StandardPart In Me
                    _Normteile.Add(StandardPart.Normteil)

                Next
                Return _Normteile
            End Get
            Set(value As Normteile)
                _Normteile = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Normteile)))
            End Set
        End Property

        Public Property SelectedItem As ViewModel_StandardPart
            Get
                Return _SelectedItem
            End Get
            Set(value As ViewModel_StandardPart)
                _SelectedItem = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedItem)))
            End Set
        End Property


        ''' <summary>
        ''' Returns Nothing in Single mode, so consumers must handle a null collection. In other
        ''' modes every read returns the same shared collection.
        ''' </summary>
        Public ReadOnly Property SelectedItems As MTObservableCollection(Of ViewModel_StandardPart)
            Get
                If SelectionMode = SelectionMode.Single Then
                    Return Nothing
                End If

                Return _SelectedItems
            End Get
        End Property

        Public Property SelectionMode As SelectionMode
            Get
                Return _SelectionMode
            End Get
            Set(value As SelectionMode)
                _SelectionMode = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectionMode)))
            End Set
        End Property

        Public Property StandardParts_Grouped As ICollectionView
            Get
                Return _StandardParts_Grouped
            End Get
            Set(value As ICollectionView)
                _StandardParts_Grouped = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(StandardParts_Grouped)))
            End Set
        End Property

#End Region

#Region "Functions (180 LOC)"

        ''' <summary>
        ''' String.Equals compares ordinally and case-sensitively. SingleOrDefault returns Nothing
        ''' when no entry matches. If two entries share the ID, it throws; the catch then shows a
        ''' warning and the function returns Nothing.
        ''' </summary>
        Public Function FindByID(ID As String) As ViewModel_StandardPart
            Dim result As ViewModel_StandardPart = Nothing

            Try
                result = Me.Where(Function(x) String.Equals(x.ID, ID)).SingleOrDefault

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message,
                                      "ViewModel_StandardParts - FindByID()",
                                      Windows.MessageBoxButton.OK,
                                      Windows.MessageBoxImage.Warning)

            End Try

            Return result

        End Function '(ID As String) As ViewModel_StandardPart

        ''' <summary>
        ''' Setzt Me für <see cref="StandardParts_Grouped">StandardPartsGroupedBy</see>
        ''' </summary>
        Public Function Refresh_OrderedLists() As Boolean
            ' Stays False if any step below throws.
            Dim result As Boolean = False

            Try
                ' Each call replaces the view and raises a change notification, so bindings switch
                ' to the new view. Earlier sort and group settings are discarded rather than
                ' stacked.
                StandardParts_Grouped = New ListCollectionView(Me)

                ' Sort keys apply in the order they are added: Typ first, then ID within equal
                ' Typ, then FuerCSVFeature within equal ID. The names are resolved against the
                ' item properties at run time.
                StandardParts_Grouped.SortDescriptions.Add(
                                    New System.ComponentModel.SortDescription(
                                                            "Typ",
                                                            System.ComponentModel.ListSortDirection.Ascending))

                StandardParts_Grouped.SortDescriptions.Add(
                                    New System.ComponentModel.SortDescription(
                                                            "ID",
                                                            System.ComponentModel.ListSortDirection.Ascending))

                StandardParts_Grouped.SortDescriptions.Add(
                                    New System.ComponentModel.SortDescription(
                                                            "FuerCSVFeature",
                                                            System.ComponentModel.ListSortDirection.Ascending))

                ' Groups by Typ. Because Typ is also the first sort key, the groups appear in
                ' ascending Typ order.
                Dim groupDescriptionTyp As New PropertyGroupDescription("Typ")
                StandardParts_Grouped.GroupDescriptions.Add(groupDescriptionTyp)

                ' True means the view was rebuilt completely.
                result = True

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message,
                                      "ViewModel_StandardParts - Refresh_OrderedLists()",
                                      Windows.MessageBoxButton.OK,
                                      Windows.MessageBoxImage.Warning)
            End Try

            Return result

        End Function '() As Boolean

#End Region

#Region "IpaneViewModel"

        Public Property ContentId As String Implements IAvalonPane.ContentId
        Public Property IconSource As ImageSource Implements IAvalonPane.IconSource

        ''' <summary>
        ''' Backed by _IsPaneSelected, the same name that the change notification uses.
        ''' </summary>
        Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
            Get
                Return _IsPaneSelected
            End Get
            Set(value As Boolean)
                _IsPaneSelected = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsPaneSelected"))
            End Set
        End Property

        Public Property IsActive As Boolean Implements IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsActive)))
            End Set
        End Property

        Public Property Title As String Implements IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Title)))
            End Set
        End Property

        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanClose)))
            End Set
        End Property

        Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsVisible)))
            End Set
        End Property

        Protected _IsPaneSelected As Boolean
        Protected _IsActive As Boolean
        ''' <summary>
        ''' Default pane title. The constructors shown never change it.
        ''' </summary>
        Protected _Title As String = "Prüfplan"
        ''' <summary>
        ''' The docking host cannot close this pane by default.
        ''' </summary>
        Protected _CanClose As Boolean = False
        ''' <summary>
        ''' Starts hidden until IsVisible is set.
        ''' </summary>
        Protected _IsVisible As Boolean = False


#End Region

    End Class

End Namespace
