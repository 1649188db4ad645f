' Holds the Funktionsmass view models shown in one dockable document pane, together with the
' header data for that list and lookups into it. The constructor takes the owning
' ViewModel_CSVFeatures and borrows its workspace. It then creates the FzStrukturKz view model and
' a ListCollectionView over itself, and loads header defaults from an XML file in the user's
' application data folder, creating or rebuilding that file when it is absent or unreadable. The
' header properties read and write straight through to that loaded object. Lookups scan the items
' by ID, or the Messpunkte collection by a composite ID. The close command removes every
' Funktionsmasse pane from the workspace's file list, then empties this collection.
Option Explicit On
Option Strict On

Imports CSVToPCDConverter_NS.ViewModel
Imports Common.CADAccessLibrary
Imports Common.SerializableCommentClasses
Imports Common.MTObservableCollection
Imports Common
Imports Common.BasisKlassen.RelayCommand
Imports System.ComponentModel
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Data
Imports System.IO
Imports Common.ProcessINSFile
Imports System.Windows.Media
Imports Common.Localization.CSVConverterView.ViewModel
Imports AvalonDock.Presentation.ViewModel

Namespace ViewModel
    ''' <summary>
    ''' One object serves as both the observable list of items and the AvalonDock document that
    ''' displays them, so pane state and data live side by side.
    ''' </summary>
    Public Class ViewModel_Funktionsmasse
        Inherits MTObservableCollection(Of ViewModel_Funktionsmass)
        Implements IAvalonPane

        ''' <summary>
        ''' This constructor leaves CSVFeaturesPresenter, VM_FzStrukturKz and
        ''' ListCollectionView_Funktionsmasse unset. VM_CSVFeatures must be assigned before
        ''' VM_Commands, Localize or Close_AllPanes are used, because all three go through it.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' A null presenter throws at the workspace read below, and the handler reports it. In that
        ''' case the header object stays the default from its field initializer, because VB runs
        ''' field initializers right after MyBase.New.
        ''' </summary>
        Public Sub New(ByRef _CSVFeaturesPresenter As ViewModel_CSVFeatures)
            MyBase.New()
            ' Any exception is shown in a message box and swallowed, so the object can be returned
            ' half built. For example, a file error skips the rest of the header setup.
            Try
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
                Me.i_VM_Workspace = Me.CSVFeaturesPresenter.VM_AvalonWorkspace
                ' This is created before the view and the header load, so it exists even when the
                ' header file step fails.
                Me.VM_FzStrukturKz = New ViewModel_FzStrukturKz(Me)
                ' The view wraps this collection itself. It is built before the header load, so a
                ' failed header load does not leave it unset.
                Me._ListCollectionView_Funktionsmasse = New ListCollectionView(Me)
                ' DI comes from the field initializer, so the file path is
                ' <ApplicationData>\<CompanyName>\<ProductName>\DefaultFUMHeaderInfo.xml. FI keeps
                ' pointing at that file after construction.
                FI = New FileInfo(DI.FullName & "\DefaultFUMHeaderInfo.xml")
                ' On a first run no file exists, so fresh defaults are written out and the next
                ' instance loads them instead.
                If Not FI.Exists Then
                    Me._HeaderInfo = New Class_FUMHeader_Defaults()
                    Me._HeaderInfo.XMLSerialize(FI.FullName)
                Else
                    Me._HeaderInfo = Class_FUMHeader_Defaults.XmlDeserialize(FI.FullName)
                    ' A Nothing result is treated as an unreadable file: it is deleted and
                    ' replaced by fresh defaults. If the deserializer throws instead, the handler
                    ' runs and _HeaderInfo keeps the unsaved default from its field initializer.
                    If Me._HeaderInfo Is Nothing Then
                        FI.Delete()
                        Me._HeaderInfo = New Class_FUMHeader_Defaults()
                        Me._HeaderInfo.XMLSerialize(FI.FullName)
                    End If
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmasse - New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' The five header properties below pass straight through to this object. Writing to its
        ''' members through the public field raises no PropertyChanged for Teilename and the others.
        ''' </summary>
        Public _HeaderInfo As New Class_FUMHeader_Defaults
        ''' <summary>
        ''' This is the same reference that VM_CSVFeatures exposes. Assigning the field directly
        ''' skips that property's change notification.
        ''' </summary>
        Public CSVFeaturesPresenter As ViewModel_CSVFeatures
        Private _i_VM_Workspace As ViewModel_Workspace
        Protected Property i_VM_Workspace As ViewModel_Workspace
            Get
                Return Me._i_VM_Workspace
            End Get
            Set(value As ViewModel_Workspace)
                Me._i_VM_Workspace = value
            End Set
        End Property
        ''' <summary>
        ''' The path is evaluated once per instance as fields initialize, and it is the folder used
        ''' for the header defaults file.
        ''' </summary>
        Protected DI As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & System.Windows.Forms.Application.CompanyName & "\" & System.Windows.Forms.Application.ProductName)
        ''' <summary>
        ''' FI is only set by the presenter constructor and stays Nothing after the parameterless
        ''' one.
        ''' </summary>
        Protected FI As FileInfo

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsImportFromCSVFile As Boolean
        Property IsImportFromCSVFile As Boolean
            Get
                Return _IsImportFromCSVFile
            End Get
            Set(value As Boolean)
                _IsImportFromCSVFile = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("IsImportFromCSVFile"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _ListCollectionView_Funktionsmasse As ListCollectionView
        ''' <summary>
        ''' Mit dem int. berechneten ListColectionView kann die Anzeige gestuert werden
        ''' </summary>
        Property ListCollectionView_Funktionsmasse As ListCollectionView
            Get
                Return _ListCollectionView_Funktionsmasse
            End Get
            Set(value As ListCollectionView)
                _ListCollectionView_Funktionsmasse = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("ListCollectionView_Funktionsmasse"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _SelectedFunktionsmass As ViewModel_Funktionsmass
        <System.ComponentModel.BrowsableAttribute(True)>
        <System.ComponentModel.BindableAttribute(True)>
        Property SelectedFunktionsmass As ViewModel_Funktionsmass
            Get
                Return _SelectedFunktionsmass
            End Get
            Set(value As ViewModel_Funktionsmass)
                _SelectedFunktionsmass = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("SelectedFunktionsmass"))
            End Set
        End Property

        Protected _SelectedFunktionsmasse As ViewModel_Funktionsmasse
        Property SelectedFunktionsmasse As ViewModel_Funktionsmasse
            Get
                Return _SelectedFunktionsmasse
            End Get
            Set(value As ViewModel_Funktionsmasse)
                _SelectedFunktionsmasse = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("SelectedFunktionsmasse"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_AttachPPs As New ViewModel_AttachPPs
        ''' <summary>
        ''' Presenter für Attachmentpointssequenzen
        ''' </summary>
        Property VM_AttachPPs As ViewModel_AttachPPs
            Get
                Return _VM_AttachPPs
            End Get
            Set(value As ViewModel_AttachPPs)
                _VM_AttachPPs = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("VM_AttachPPs"))
            End Set
        End Property

        ''' <summary>
        ''' Commandklasse
        ''' </summary>
        <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
        <System.ComponentModel.BrowsableAttribute(True)>
        <System.ComponentModel.BindableAttribute(True)>
        Public ReadOnly Property VM_Commands As ViewModel_Commands
            Get
                ' Nothing is stored here: each read forwards to the presenter's VM_Commands, which
                ' requires CSVFeaturesPresenter to be set.
                Return Me.CSVFeaturesPresenter.VM_Commands
            End Get
        End Property

        ''' <summary>
        ''' Der CSVFeaturePresenter insgesamt
        ''' </summary>
        Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return CSVFeaturesPresenter
            End Get
            Set(value As ViewModel_CSVFeatures)
                ' Only VM_CSVFeatures is announced here, even though VM_Commands and Localize read
                ' through this presenter too.
                CSVFeaturesPresenter = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("VM_CSVFeatures"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_Messpunkte As New MTObservableCollection(Of ViewModel_CSVFeature)
        ''' <summary>
        ''' Collection der Messpunkte (aus der CMM)
        ''' </summary>
        Property VM_Messpunkte As MTObservableCollection(Of ViewModel_CSVFeature)
            Get
                Return _VM_Messpunkte
            End Get
            Set(value As MTObservableCollection(Of ViewModel_CSVFeature))
                _VM_Messpunkte = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("VM_Messpunkte"))
            End Set
        End Property

        Protected _VM_FzStrukturKz As ViewModel_FzStrukturKz
        ''' <summary>
        ''' MTA Filter
        ''' </summary>
        Property VM_FzStrukturKz As ViewModel_FzStrukturKz
            Get
                Return _VM_FzStrukturKz
            End Get
            Set(value As ViewModel_FzStrukturKz)
                _VM_FzStrukturKz = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("VM_FzStrukturKz"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CollectionView_ByFZStrukturKz As ICollectionView
        ''' <summary>
        ''' CollectionView nach FZStrukturKz gruppiert
        ''' </summary>
        Property CollectionView_ByFZStrukturKz As ICollectionView
            Get
                Return _CollectionView_ByFZStrukturKz
            End Get
            Set(value As ICollectionView)
                _CollectionView_ByFZStrukturKz = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("CollectionView_ByFZStrukturKz"))
            End Set
        End Property

        ''' <summary>
        ''' Nothing is stored here: both accessors use the presenter's Localize, and this class
        ''' raises no PropertyChanged for it.
        ''' </summary>
        Property Localize As LocalizeCSV
            Get
                Return VM_CSVFeatures.Localize
            End Get
            Set(value As LocalizeCSV)
                VM_CSVFeatures.Localize = value
            End Set
        End Property


        ''' <summary>
        ''' Direkte Zugriff auf die entsprechenden Eigenschaften
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property Teilename As String
            Get
                Return Me._HeaderInfo.Teilename
            End Get
            Set(value As String)
                Me._HeaderInfo.Teilename = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("Teilename"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property Teilenummer As String
            Get
                Return Me._HeaderInfo.Teilenummer
            End Get
            Set(value As String)
                Me._HeaderInfo.Teilenummer = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("Teilenummer"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property Ersteller As String
            Get
                Return Me._HeaderInfo.Ersteller
            End Get
            Set(value As String)
                Me._HeaderInfo.Ersteller = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("Ersteller"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property FuMaKat As String
            Get
                Return Me._HeaderInfo.FuMaKat
            End Get
            Set(value As String)
                Me._HeaderInfo.FuMaKat = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("FuMaKat"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property Datum As String
            Get
                Return Me._HeaderInfo.Datum
            End Get
            Set(value As String)
                Me._HeaderInfo.Datum = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("Datum"))
            End Set
        End Property


        ''' <summary>
        ''' Gibt den Vergleich der eindeutigen Nummer der Messmittel
        ''' (Mittelungsreihenfolge) zurück.
        ''' </summary>
        Public Overloads Function FindByID(ByRef ID As String) As ViewModel_Funktionsmass
            Dim myResult As ViewModel_Funktionsmass = Nothing
            Try
                For Each fm As ViewModel_Funktionsmass In Me
                    If String.Equals(fm.ID, ID) Then
                        myResult = fm
                        Exit For
                    End If
                Next
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmasse - FindByID()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return myResult
        End Function

        ''' <summary>
        ''' Gibt den Vergleich der eindeutigen Nummer des Messmittels zurück.
        ''' </summary>
        Public Overloads Function FindByID(ByRef ID As String, ByVal startIndex As Integer, ByVal length As Integer) As ViewModel_Funktionsmass
            Dim myResult As ViewModel_Funktionsmass = Nothing
            Try
                For Each fm As ViewModel_Funktionsmass In Me
                    ' Only a slice of each ID is compared. For example, ID "AB0012" with
                    ' startIndex 2 and length 4 compares "0012". An ID that is too short is
                    ' skipped, and the search goes on with the next item.
                    If fm.ID.Length >= startIndex + length AndAlso String.Equals(fm.ID.Substring(startIndex, length), ID) Then
                        myResult = fm
                        Exit For
                    End If
                Next
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmasse - FindByID()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return myResult
        End Function

        ''' <summary>
        ''' Alle offenen Panes einer Funktionsmasse schließen
        ''' </summary>
        Public Function Close_AllPanes() As Boolean
            Dim myResult As Boolean = False
            Dim FMPanes As List(Of ViewModel_Funktionsmasse)
            Try
                FMPanes = New List(Of ViewModel_Funktionsmasse)
                ' Matches are copied into FMPanes first, because removing items from _files while
                ' a For Each runs over it would throw.
                For Each itm As Object In Me.VM_CSVFeatures.VM_AvalonWorkspace._files
                    If TypeOf itm Is ViewModel_Funktionsmasse Then
                        FMPanes.Add(CType(itm, ViewModel_Funktionsmasse))
                    End If
                Next

                For Each FMPane As Object In FMPanes
                    Me.VM_CSVFeatures.VM_AvalonWorkspace._files.Remove(FMPane)
                Next

                myResult = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmasse - Close_AllPanes()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return myResult
        End Function


        ''' <summary>
        ''' Gibt den Vergleich der eindeutigen Nummer des Messpunktes zurück.
        ''' Format des Strings: "Fm.ItemNr:Mp.ItemNr"
        ''' </summary>
        ''' <param name="ID">ID in der kompletten Werten
        '''  "Fm.ItemNr:Mp.ItemNr"</param>
        Public Function Find_MesspunktByID(ByRef ID As String) As IViewModel_CSVFeature
            Dim myresult As IViewModel_CSVFeature = Nothing
            Try
                Dim myID As String = String.Empty
                Dim IDParts = ID.Split(":"c)
                Select Case IDParts.Length

                    ' An empty ID also lands here, because splitting "" yields one empty piece, so
                    ' the search below is skipped and Nothing is returned.
                    Case 1
                        ' es ist nur der Messpunkteanteil drin - unwahrscheinlich
                        ' aber möglich
                        myID = IDParts(0)

                    Case 2
                        ' es sind Fm.ITEM und Mp.ITEM vorhanden
                        Dim ItemNrsParts = IDParts(1).Split(New String() {".ITEM[", "]"}, StringSplitOptions.RemoveEmptyEntries)
                        Select Case ItemNrsParts.Length

                            Case 1
                                ' es existiert nur FORMELEMENTITEMNr, ggf. PKTIDENTITEMNr leer
                                myID = ItemNrsParts(0)

                            Case 2
                                ' es ist ITEMNr vorhanden
                                myID = ItemNrsParts(1)

                            ' Three or more pieces, as with two ".ITEM[" markers, leave myID
                            ' empty, so no search runs.
                            Case Else
                                ' unzulässig
                        End Select

                    ' Two or more ':' characters give three or more parts, which likewise leave
                    ' myID empty. An ID of Nothing throws at Split instead, and the handler
                    ' reports it.
                    Case Else
                        ' unzulässig
                End Select

                If Not String.IsNullOrEmpty(myID) Then
                    ' The comparison is exact and case-sensitive, and the first matching Messpunkt
                    ' in collection order wins.
                    For Each mp As ViewModel_CSVFeature In Me.VM_Messpunkte
                        If String.Equals(mp.ID, myID) Then
                            myresult = mp
                            Exit For
                        End If
                    Next
                Else
                    myresult = Nothing
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmasse - Find_MesspunktByID()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return myresult
        End Function

#Region "Avalon DockingPanes"

        ''' <summary>
        ''' This auto-implemented property raises no PropertyChanged, unlike the pane flags below.
        ''' </summary>
        Public Property ContentId As String Implements IAvalonPane.ContentId

        Public Property IconSource As ImageSource Implements IAvalonPane.IconSource

        ''' <summary>
        ''' IsSelected and IsActive only store the value and announce it, and this class takes no
        ''' other action when they change.
        ''' </summary>
        Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("IsSelected"))
            End Set
        End Property
        Private _IsSelected As Boolean

        Public Property IsActive As Boolean Implements IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("IsActive"))
            End Set
        End Property
        Private _IsActive As Boolean

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Title As String = "Funktionsmasse"
        Public Property Title As String Implements IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("Title"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanClose As Boolean = True
        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("CanClose"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVisible As Boolean = False
        Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("IsVisible"))
            End Set
        End Property

        Protected _Command_CloseDocument As RelayCommand
        ''' <summary>
        ''' The command is created once on first read and then reused. Its can-execute function
        ''' always returns True, so closing is never disabled.
        ''' </summary>
        Public ReadOnly Property Command_CloseDocument As RelayCommand
            Get
                If (_Command_CloseDocument Is Nothing) Then
                    _Command_CloseDocument = New RelayCommand(AddressOf Do_Command_CloseDocument, Function(parameter As Object) True)
                End If
                Return _Command_CloseDocument
            End Get
        End Property

        ''' <summary>
        ''' Panes are removed from the workspace first, and then the items are cleared.
        ''' Close_AllPanes reports its own errors and returns False instead of throwing, so Clear
        ''' still runs after a failed removal.
        ''' </summary>
        Private Sub Do_Command_CloseDocument(ByVal parameter As Object)
            Try
                Me.Close_AllPanes()
                Me.Clear()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Commands - Command_CloseDocument()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub
#End Region
    End Class
End Namespace
