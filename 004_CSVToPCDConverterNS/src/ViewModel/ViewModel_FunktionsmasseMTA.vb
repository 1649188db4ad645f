Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports AvalonDock.Layout
Imports Common.BasisKlassen.RelayCommand
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib

Namespace ViewModel

    ''' <summary>
    ''' Holds a collection of MTA function-measure view models and also serves as a dockable
    ''' AvalonDock pane. The constructor that takes a CSV features presenter does the setup. It
    ''' takes the workspace from the presenter, wraps this collection in a ListCollectionView, and
    ''' creates the marked-items collection and a filter view model. It also loads header defaults
    ''' from an XML file in the user's application-data folder. The header properties pass straight
    ''' through to that loaded header object. FindByID and Find_MesspunktByID search by ID; the
    ''' verify command runs a writability check on every item; the close command removes
    ''' ViewModel_Funktionsmasse panes from the workspace and then empties this collection.
    ''' VM_Commands, Localize and Close_AllPanes all reach through CSVFeaturesPresenter, so they
    ''' need that presenter to be set.
    ''' </summary>
    <Browsable(True)>
    Public Class ViewModel_FunktionsmasseMTA
        Inherits MTObservableCollection(Of ViewModel_FunktionsmassMTA)
        Implements AvalonDock.Presentation.ViewModel.IAvalonPane
#Region "Fields"
        ''' <summary>
        ''' Header defaults behind Teilename, Teilenummer, Ersteller, FuMaKat and Datum. It starts
        ''' as a fresh instance. The main constructor replaces it with the contents of the XML file,
        ''' or with new defaults when that file is missing or unreadable.
        ''' </summary>
        Public _HeaderInfo As New Class_FUMHeader_Defaults
        ''' <summary>
        ''' Reference to the central view model manages interaction of all view models with the views and other classes.
        ''' </summary>
        ''' <remarks></remarks>
        Private _i_VM_Workspace As ViewModel_Workspace
        ''' <summary>
        ''' Folder under the per-user ApplicationData path, named from the WinForms application's
        ''' company and product names. It is evaluated at field initialisation, before any
        ''' constructor body runs. Nothing here creates the folder; it is only used to build the
        ''' header file path.
        ''' </summary>
        Protected DI As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\" +
                                              System.Windows.Forms.Application.CompanyName + "\" + System.Windows.Forms.Application.ProductName)
        ''' <summary>
        ''' Set by the main constructor to DefaultFUMHeaderInfo.xml inside DI. With the
        ''' parameterless constructor it stays Nothing.
        ''' </summary>
        Protected FI As FileInfo
#End Region ' Fields
#Region "Public Properties"


#Region "Property i_VM_Workspace"

        ''' <summary>
        ''' Gets or sets the reference to the central view model manages interaction of all view models with the views and other classes.
        ''' </summary>
        Protected Property i_VM_Workspace() As ViewModel_Workspace
            Get
                Return _i_VM_Workspace
            End Get
            Set(ByVal value As ViewModel_Workspace)
                _i_VM_Workspace = value
            End Set
        End Property
#End Region ' Property i_VM_Workspace


#Region "Property CSVFeaturesPresenter"

        ''' <summary>
        ''' Gets or sets the reference to the central view model for CSV Features manages interaction of all view models with the views and other classes.
        ''' </summary>
        Public Property CSVFeaturesPresenter() As ViewModel_CSVFeatures

#End Region ' CSVFeaturesPresenter

#End Region ' Public Properties
#Region "Constuctors"
        ''' <summary>
        ''' Only runs the base constructor. The presenter, workspace, list view, marked items and
        ''' filter all stay Nothing, and the header keeps its field default.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            'Dummy Constructor for the MEF to work 
        End Sub
        ''' <summary>
        ''' The order matters: the presenter must be assigned before the workspace is read from it.
        ''' The ByRef parameter is never reassigned here. An exception, for example from a Nothing
        ''' presenter, skips every remaining step and only shows a warning. In that case the object
        ''' may be left partly set up.
        ''' </summary>
        Public Sub New(ByRef _CSVFeaturesPresenter As ViewModel_CSVFeatures)
            MyBase.New()
            ' Caption for the warning box, built from the class name plus the text "Sub New()".
            Dim MyName As String = $"{NameOf(ViewModel_FunktionsmasseMTA)} - {"Sub New()"}"
            Try
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
                Me.i_VM_Workspace = Me.CSVFeaturesPresenter.VM_AvalonWorkspace
                ' The view is built over this collection itself, so items added or removed here
                ' show up in bound controls through collection-change notifications.
                Me._ListCollectionView_FunktionsmasseMTA = New ListCollectionView(Me)
                Me._MarkedItems = New MTObservableCollection(Of ViewModel_FunktionsmassMTA)
                ' The filter view model receives this collection so it can work on the same items.
                Me._VM_FmMTAFilter = New ViewModel_FunktionsmassMTAFilters(Me)
                'Header-Informationen laden ...
                Me.FI = New FileInfo(DI.FullName + "\DefaultFUMHeaderInfo.xml")
                ' On first run there is no file yet, so fresh defaults are written to create it.
                ' Later runs read from it.
                If Not FI.Exists Then
                    Me._HeaderInfo = New Class_FUMHeader_Defaults
                    Me._HeaderInfo.XMLSerialize(Me.FI.FullName)
                Else
                    ' The following check treats a Nothing result as an unreadable file. The file
                    ' is then deleted and rewritten with defaults, so the next start finds a file
                    ' that can be read.
                    Me._HeaderInfo = Class_FUMHeader_Defaults.XmlDeserialize(Me.FI.FullName)
                    If Me._HeaderInfo Is Nothing Then
                        FI.Delete()
                        Me._HeaderInfo = New Class_FUMHeader_Defaults
                        Me._HeaderInfo.XMLSerialize(Me.FI.FullName)
                    End If
                End If
            Catch ex As Exception
                ' Catches any failure during setup, including file I/O errors, so construction
                ' itself never throws to the caller.
                CustomMessageBox.Show(ex.Message, MyName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


#End Region
#Region "Properties"
        ''' <summary>
        ''' Setting this always raises PropertyChanged, even when the value does not change.
        ''' </summary>
        Public Property IsImportFromCSVFile() As Boolean
            Get
                Return Me._IsImportFromCSVFile
            End Get
            Set(ByVal value As Boolean)
                Me._IsImportFromCSVFile = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.IsImportFromCSVFile)))
            End Set
        End Property


        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsImportFromCSVFile As Boolean

        ''' <summary>
        ''' Assigned in the constructor. Replacing the view raises a notification so bindings switch
        ''' to the new view.
        ''' </summary>
        Public Property ListCollectionView_FunktionsmasseMTA() As ListCollectionView
            Get
                Return Me._ListCollectionView_FunktionsmasseMTA
            End Get
            Set(ByVal value As ListCollectionView)
                Me._ListCollectionView_FunktionsmasseMTA = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.ListCollectionView_FunktionsmasseMTA)))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _ListCollectionView_FunktionsmasseMTA As ListCollectionView

        ''' <summary>
        ''' The single item currently chosen in the UI. It is independent of MarkedItems.
        ''' </summary>
        <Browsable(True)>
        <Bindable(True)>
        Public Property SelectedFunktionsmass() As ViewModel_FunktionsmassMTA
            Get
                Return Me._SelectedFunktionsmass
            End Get
            Set(ByVal value As ViewModel_FunktionsmassMTA)
                Me._SelectedFunktionsmass = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.SelectedFunktionsmass)))
            End Set
        End Property
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _SelectedFunktionsmass As ViewModel_FunktionsmassMTA

        ''' <summary>
        ''' A separate reference of this same collection type. It has no link to
        ''' SelectedFunktionsmass or to the items held here.
        ''' </summary>
        Public Property SelectedFunktionsmasse() As ViewModel_FunktionsmasseMTA
            Get
                Return Me._SelectedFunktionsmasse
            End Get
            Set(ByVal value As ViewModel_FunktionsmasseMTA)
                Me._SelectedFunktionsmasse = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.SelectedFunktionsmasse)))
            End Set
        End Property
        Protected _SelectedFunktionsmasse As ViewModel_FunktionsmasseMTA

        ''' <summary>
        ''' A collection distinct from this one, created in the constructor. Adding an item here
        ''' does not remove it from the main collection.
        ''' </summary>
        Public Property MarkedItems() As MTObservableCollection(Of ViewModel_FunktionsmassMTA)
            Get
                Return Me._MarkedItems
            End Get
            Set(ByVal value As MTObservableCollection(Of ViewModel_FunktionsmassMTA))
                Me._MarkedItems = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.MarkedItems)))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _MarkedItems As MTObservableCollection(Of ViewModel_FunktionsmassMTA)

#Region "Property VM_AttachPPs"
        Public Property VM_AttachPPs() As ViewModel_AttachPPs
            Get
                Return Me._VM_AttachPPs
            End Get
            Set(ByVal value As ViewModel_AttachPPs)
                Me._VM_AttachPPs = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.VM_AttachPPs)))
            End Set
        End Property

        ''' <summary>
        ''' Created at field initialisation, so it exists even with the parameterless constructor.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_AttachPPs As New ViewModel_AttachPPs

#End Region ' Property VM_AttachPPs


#Region "Property VM_Commands "
        <Bindable(True)>
        <Browsable(True)>
        <EditorBrowsable(EditorBrowsableState.Always)>
        Public ReadOnly Property VM_Commands() As ViewModel_Commands
            Get
                ' Has no backing field; it always reads through CSVFeaturesPresenter. It raises no
                ' change notification of its own, and it fails when the presenter is Nothing.
                Return Me.CSVFeaturesPresenter.VM_Commands
            End Get
        End Property


#End Region ' Property VM_Commands 


#Region "Property VM_CSVFeatures "


        ''' <summary>
        ''' Alias for CSVFeaturesPresenter. Setting it through this property raises PropertyChanged.
        ''' Setting CSVFeaturesPresenter directly does not, and it also does not update
        ''' i_VM_Workspace.
        ''' </summary>
        Public Property VM_CSVFeatures() As ViewModel_CSVFeatures
            Get
                Return Me.CSVFeaturesPresenter
            End Get
            Set(ByVal value As ViewModel_CSVFeatures)
                Me.CSVFeaturesPresenter = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.VM_CSVFeatures)))
            End Set
        End Property
#End Region ' Property VM_CSVFeatures 


#Region "Property VM_Messpunkte"
        ''' <summary>
        ''' The measurement points that Find_MesspunktByID searches. It starts empty and is filled
        ''' from outside.
        ''' </summary>
        Public Property VM_Messpunkte() As MTObservableCollection(Of ViewModel_CSVFeature)
            Get
                Return Me._VM_Messpunkte
            End Get
            Set(ByVal value As MTObservableCollection(Of ViewModel_CSVFeature))
                Me._VM_Messpunkte = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.VM_Messpunkte)))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_Messpunkte As New MTObservableCollection(Of ViewModel_CSVFeature)

#End Region ' Property VM_Messpunkte

#Region "Property VM_FmMTAFilter"
        Public Property VM_FmMTAFilter() As ViewModel_FunktionsmassMTAFilters
            Get
                Return Me._VM_FmMTAFilter
            End Get
            Set(ByVal value As ViewModel_FunktionsmassMTAFilters)
                Me._VM_FmMTAFilter = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.VM_FmMTAFilter)))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_FmMTAFilter As ViewModel_FunktionsmassMTAFilters

#End Region ' Property VM_FmMTAFilter


#Region "Property CollectionView_ByFZStrukturKz"


        ''' <summary>
        ''' Never assigned here, so it stays Nothing until outside code sets it.
        ''' </summary>
        Public Property CollectionView_ByFZStrukturKz() As ComponentModel.ICollectionView
            Get
                Return Me._CollectionView_ByFZStrukturKz
            End Get
            Set(ByVal value As ComponentModel.ICollectionView)
                Me._CollectionView_ByFZStrukturKz = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.CollectionView_ByFZStrukturKz)))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CollectionView_ByFZStrukturKz As ComponentModel.ICollectionView

#End Region ' Property CollectionView_ByFZStrukturKz


#Region "Property Localize"

        ''' <summary>
        ''' Reads and writes the Localize of VM_CSVFeatures directly, with no change notification
        ''' from this class.
        ''' </summary>
        Public Property Localize() As LocalizeCSV
            Get
                Return VM_CSVFeatures.Localize
            End Get
            Set
                VM_CSVFeatures.Localize = Value
            End Set
        End Property


#End Region ' Property Localize

#End Region
#Region "Funktionsmasse MTA Infos"
        ''' <summary>
        ''' Pass-through to _HeaderInfo. Setting it changes only the in-memory header; within this
        ''' class, only the constructor writes the XML file.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property Teilename() As String
            Get
                Return Me._HeaderInfo.Teilename
            End Get
            Set(ByVal value As String)
                Me._HeaderInfo.Teilename = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Teilename)))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property Teilenummer() As String
            Get
                Return Me._HeaderInfo.Teilenummer
            End Get
            Set(ByVal value As String)
                Me._HeaderInfo.Teilenummer = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Teilenummer)))
            End Set
        End Property


        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property Ersteller() As String
            Get
                Return Me._HeaderInfo.Ersteller
            End Get
            Set(ByVal value As String)
                Me._HeaderInfo.Ersteller = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Ersteller)))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property FuMaKat() As String
            Get
                Return Me._HeaderInfo.FuMaKat
            End Get
            Set(ByVal value As String)
                Me._HeaderInfo.FuMaKat = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.FuMaKat)))
            End Set
        End Property


        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property Datum() As String
            Get
                Return Me._HeaderInfo.Datum
            End Get
            Set(ByVal value As String)
                Me._HeaderInfo.Datum = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Datum)))
            End Set
        End Property
#End Region ' Funktionsmasse MTA Infos
#Region "Public Methods"
        ''' <summary>
        ''' Linear scan in collection order that returns the first item whose ID matches exactly,
        ''' using a case-sensitive ordinal compare. If nothing matches it returns Nothing. Because
        ''' the shared String.Equals treats two Nothing values as equal, a Nothing ID matches the
        ''' first item that also has a Nothing ID. The ByRef argument is never modified.
        ''' </summary>
        Public Function FindByID(ByRef ID As String) As ViewModel_FunktionsmassMTA
            Dim myRetValue As ViewModel_FunktionsmassMTA = Nothing
            Try
                For Each FunktionsmassMTA As ViewModel_FunktionsmassMTA In Me
                    If String.Equals(FunktionsmassMTA.ID, ID) Then
                        myRetValue = FunktionsmassMTA
                        Exit For
                    End If
                Next
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmasse - FindByID()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return myRetValue
        End Function
        ''' <summary>
        ''' Calls Verify_IsWritable on every item and returns True only if all of them finish. The
        ''' first exception ends the loop, so later items go unchecked; it shows a warning and the
        ''' method returns False.
        ''' </summary>
        Public Function Update_ViewModel() As Boolean
            Dim myRetValue As Boolean = False
            Try
                For Each FunktionsmassMTA As ViewModel_FunktionsmassMTA In Me
                    FunktionsmassMTA.Verify_IsWritable()
                Next
                myRetValue = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FunktionsmasseMTA - Update_ViewModel()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return myRetValue
        End Function


        ''' <summary>
        ''' Matches on part of each item's ID. For example, with ID "123", startIndex 2 and length
        ''' 3, an item ID "AB12345" passes the length check (7 ≥ 5), and its substring "123"
        ''' matches. A shorter item ID is skipped before Substring is called. A negative startIndex,
        ''' or an item with a Nothing ID, throws inside the loop; this shows a warning and returns
        ''' Nothing.
        ''' </summary>
        Public Function FindByID(ByRef ID As String, startIndex As Integer, length As Integer) As ViewModel_FunktionsmassMTA
            Dim myRetValue As ViewModel_FunktionsmassMTA = Nothing
            Try
                For Each FunktionsmassMTA As ViewModel_FunktionsmassMTA In Me
                    If FunktionsmassMTA.ID.Length >= startIndex + length AndAlso String.Equals(FunktionsmassMTA.ID.Substring(startIndex, length), ID) Then
                        myRetValue = FunktionsmassMTA
                        Exit For
                    End If
                Next
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmasse - FindByID()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return myRetValue
        End Function
        ''' <summary>
        ''' Works in two passes. The first collects the matching panes and the second removes them,
        ''' because removing from _files while enumerating it with For Each would invalidate the
        ''' enumerator. Only items of type ViewModel_Funktionsmasse are removed; other panes stay in
        ''' the workspace. Returns False, after showing a warning, if either pass throws.
        ''' </summary>
        Public Function Close_AllPanes() As Boolean
            Dim myRetValue = False
            Try
                Dim vmList As List(Of ViewModel_Funktionsmasse) = New List(Of ViewModel_Funktionsmasse)
                For Each item As Object In VM_CSVFeatures.VM_AvalonWorkspace._files
                    If TypeOf item Is ViewModel_Funktionsmasse Then
                        vmList.Add(DirectCast(item, ViewModel_Funktionsmasse))
                    End If
                Next

                For Each item As Object In vmList
                    VM_CSVFeatures.VM_AvalonWorkspace._files.Remove(item)
                Next
                myRetValue = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmasse - Close_AllPanes()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return myRetValue
        End Function


        ''' <summary>
        ''' Extracts a plain point ID from a qualified reference, then searches VM_Messpunkte. "P1"
        ''' gives "P1". "X:P1" gives "P1". "X:GROUP.ITEM(P1)" splits into "GROUP" and "P1", which
        ''' gives "P1". Three or more colon-separated parts, or three or more pieces after the
        ''' second split, leave the ID empty, and the method returns Nothing. A Nothing argument
        ''' throws; the exception is caught, an error box is shown, and Nothing is returned.
        ''' </summary>
        Public Function Find_MesspunktByID(ByRef ID As String) As IViewModel_CSVFeature
            Dim myRetValue As IViewModel_CSVFeature = Nothing
            Try
                Dim strID As String = String.Empty
                Dim strList = ID.Split(":"c)
                Select Case strList.Length()
                    Case 1
                        strID = strList(0)
                    Case 2
                        Dim strList2 = strList(1).Split({".ITEM(", ")"}, StringSplitOptions.RemoveEmptyEntries)
                        Select Case strList2.Length
                            Case 1
                                strID = strList2(0)
                            Case 2
                                strID = strList2(1)
                        End Select
                End Select
                ' When the ID cannot be parsed, the method returns quietly without a message box.
                ' The loop below would match nothing useful for an empty ID anyway.
                If String.IsNullOrEmpty(strID) Then
                    Return Nothing
                End If
                ' Every entry is treated as ViewModel_CSVFeature, and the first exact,
                ' case-sensitive ID match wins.
                For Each CSVFeature As ViewModel_CSVFeature In Me.VM_Messpunkte
                    If String.Equals(CSVFeature.ID, strID) Then
                        myRetValue = CSVFeature
                        Exit For
                    End If
                Next
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmasse - Find_MesspunktByID()", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
            Return myRetValue
        End Function

#End Region
#Region "Commands "

#Region "Command_VerifyFunktionsmasseMTA "

        ''' <summary>
        ''' Built lazily on first access and cached in the backing field. CanExecute always returns
        ''' True, so the command is never disabled.
        ''' </summary>
        Public ReadOnly Property Command_VerifyFunktionsmasseMTA() As RelayCommand
            Get
                If Me._Command_VerifyFunktionsMasseMTA Is Nothing Then
                    Me._Command_VerifyFunktionsMasseMTA = New RelayCommand(AddressOf Execute_VerifyFunktionsmasseMTA, Function() True)
                End If
                Return Me._Command_VerifyFunktionsMasseMTA
            End Get

        End Property
        Protected _Command_VerifyFunktionsMasseMTA As RelayCommand

        ''' <summary>
        ''' Writes a trace line and then runs Update_ViewModel. Its Boolean result is ignored,
        ''' because Update_ViewModel already shows its own warning when it fails.
        ''' </summary>
        Private Sub Execute_VerifyFunktionsmasseMTA()
            Try
                System.Diagnostics.Trace.WriteLine("Command_VerifyFunktionsmasseMTA")
                Me.Update_ViewModel()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FunktionsmasseMTA - Command_VerifyFunktionsmasseMTA()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region ' Command_VerifyFunktionsmasseMTA 


#End Region ' Commands 
#Region "IAvalonPane Implementation"
        ''' <summary>
        ''' Gets or sets the Identifier of the member.
        ''' </summary>
        ''' <returns>
        ''' The Identifier.
        ''' </returns>
        Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId

        ''' <summary>
        ''' An auto-property like ContentId, so changing it raises no PropertyChanged.
        ''' </summary>
        Property IconSource As ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource

        ''' <summary>
        ''' Gets or sets if the member must be shown in an AvalonDock.Layout.ILayoutDocumentPane.
        ''' </summary>
        ''' <returns>
        ''' <c>True</c> if the member must be shown in an AvalonDock.Layout.ILayoutDocumentPane; otherwise, <c>false</c>.
        ''' </returns>
        Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
            Get
                Return Me._IsSelected
            End Get
            Set(ByVal value As Boolean)
                Me._IsSelected = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.IsSelected)))
            End Set
        End Property
        ''' <summary>
        ''' Backing value for IsSelected, which raises a notification on every set.
        ''' </summary>
        Private _IsSelected As Boolean

        ''' <summary>
        ''' Gets or sets if the member must be focued in an AvalonDock.Layout.ILayoutDocumentPane.
        ''' </summary>
        ''' <returns>
        ''' <c>True</c> if the member must be focued in an AvalonDock.Layout.ILayoutDocumentPane; otherwise, <c>false</c>.
        ''' </returns>
        Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
            Get
                Return Me._IsActive
            End Get
            Set(ByVal value As Boolean)
                Me._IsActive = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.IsActive)))
            End Set
        End Property
        ''' <summary>
        ''' Backing value for IsActive, which also raises a notification on every set.
        ''' </summary>
        Private _IsActive As Boolean

        ''' <summary>
        ''' Gets or sets the text rendered in the tab header or in the title header.
        ''' </summary>
        ''' <returns>
        ''' The text.
        ''' </returns>
        Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
            Get
                Return Me._Title
            End Get
            Set(ByVal value As String)
                Me._Title = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Title)))
            End Set
        End Property
        ''' <summary>
        ''' Default tab text until the Title property is set.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Title As String = "Funktionsmasse MTA"

        ''' <summary>
        ''' Gets or sets a value that indicates whether the document can be closed
        ''' </summary>
        ''' <returns>
        ''' <c>True</c> if the document can be closed; otherwise, <c>false</c>.
        ''' </returns>
        Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
            Get
                Return Me._CanClose
            End Get
            Set(ByVal value As Boolean)
                Me._CanClose = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.CanClose)))
            End Set
        End Property
        ''' <summary>
        ''' Panes start closable unless this is set to False.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanClose As Boolean = True

        Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
            Get
                Return Me._IsVisible
            End Get
            Set(ByVal value As Boolean)
                Me._IsVisible = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.IsVisible)))
            End Set
        End Property
        ''' <summary>
        ''' Panes start hidden; IsVisible must be set to True before the pane is shown.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVisible As Boolean = False
#End Region ' IAvalonPane Implementation 
#Region "Command Close Document "
        ''' <summary>
        '''CloseDocumentCommand   ''' </summary>
        Public ReadOnly Property Command_CloseDocument() As relaycommand
            Get
                ' Created lazily like the verify command. Its CanExecute also always returns True.
                If Me._Command_CloseDocument Is Nothing Then
                    Me._Command_CloseDocument = New RelayCommand(AddressOf Execute_CloseDocument, Function() True)
                End If
                Return Me._Command_CloseDocument
            End Get
        End Property
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Command_CloseDocument As RelayCommand
#End Region ' Command Close Document
#Region "Command_CloseDocument"

        ''' <summary>
        ''' Removes the workspace panes first and then empties this collection. Close_AllPanes
        ''' catches its own errors, so Clear still runs even if the pane removal failed.
        ''' </summary>
        Private Sub Execute_CloseDocument()

            Try
                Close_AllPanes()
                ' Empties only the main items. The list view sees the reset through change
                ' notification, but MarkedItems, the selections and the header stay as they are.
                MyBase.Clear()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Commands - Command_CloseDocument()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region ' Command_CloseDocument

    End Class

End Namespace
