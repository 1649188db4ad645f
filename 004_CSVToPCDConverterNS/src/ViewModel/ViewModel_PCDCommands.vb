' Keeps ViewModel_PCDCommand wrappers in an observable collection and offers two views of it. Add
' stamps each wrapper with its command's ID and its position. Create_CollectionView then builds
' one view sorted by ID and one grouped by PPName, both over this same collection, and Find_ByID
' searches it one item at a time. The ConcurrentBag is only stored and exposed here.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports Common.MTObservableCollection
Imports Common.WpfCustomControlLib.CustomMessageBox
Imports PCDLRN

Namespace ViewModel

#Region "PCD Commands"

    Public Class ViewModel_PCDCommands
        Inherits MTObservableCollection(Of ViewModel_PCDCommand)

#Region "Construktor"

        ''' <summary>
        ''' With this constructor VM_CSVFeatures stays Nothing until the property is set.
        ''' </summary>
        Public Sub New()
            MyBase.New()

        End Sub

        Public Sub New(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)
            MyBase.New()

            _VM_CSVFeatures = VM_CSVFeatures

        End Sub

#End Region 'Construktor

#Region "Properties"

        Protected _VM_CSVFeatures As ViewModel_CSVFeatures
        Protected _CollectionView_PCDCommands As ICollectionView
        Protected _CollectionView_PCDCommands_ByPPname As ICollectionView
        Protected _SelectedItem As ViewModel_PCDCommand
        ''' <summary>
        ''' Starts empty, and its setter raises no change notice.
        ''' </summary>
        Protected _ConcurrentBag_VM_PCDCommands As New ConcurrentBag(Of ViewModel_PCDCommand)

        <Browsable(True)>
        Public Property CollectionView_PCDCommands As ICollectionView
            Get
                Return _CollectionView_PCDCommands
            End Get
            Set(value As ICollectionView)
                _CollectionView_PCDCommands = value
                OnPropertyChanged(New PropertyChangedEventArgs("CollectionView_PCDCommands"))
            End Set
        End Property
        <Browsable(True)>
        Public Property CollectionView_PCDCommands_ByPPname As ICollectionView
            Get
                Return _CollectionView_PCDCommands_ByPPname
            End Get
            Set(value As ICollectionView)
                _CollectionView_PCDCommands_ByPPname = value
                OnPropertyChanged(New PropertyChangedEventArgs("CollectionView_PCDCommands_ByPPname"))
            End Set
        End Property
        <Browsable(True)>
        Public Property SelectedItem As ViewModel_PCDCommand
            Get
                Return _SelectedItem
            End Get
            Set(value As ViewModel_PCDCommand)
                _SelectedItem = value
                OnPropertyChanged(New PropertyChangedEventArgs("SelectedItem"))
            End Set
        End Property
        Public Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return _VM_CSVFeatures
            End Get
            Set(value As ViewModel_CSVFeatures)
                _VM_CSVFeatures = value
                OnPropertyChanged(New PropertyChangedEventArgs("VM_CSVFeatures"))
            End Set
        End Property
        Public Property ConcurrentBag_VM_PCDCommands As ConcurrentBag(Of ViewModel_PCDCommand)
            Get
                Return _ConcurrentBag_VM_PCDCommands
            End Get
            Set(value As ConcurrentBag(Of ViewModel_PCDCommand))
                _ConcurrentBag_VM_PCDCommands = value
            End Set
        End Property

#End Region 'Properties

#Region "Methodes"

        Public Overloads Sub Add(ByVal item As ViewModel_PCDCommand)

            ' The item is in the collection before ID and Index are set, so a Nothing PCDCommand
            ' throws with the item already added.
            MyBase.Add(item)

            item.ID = item.PCDCommand.ID

            ' Count already includes the new item, so numbering starts at 1, and the third item
            ' added gets Index 3.
            item.Index = MyBase.Count

        End Sub

        ''' <summary>
        ''' Collectionview erzeugen.
        ''' </summary>
        Public Function Create_CollectionView() As Boolean

            ' Stays False if either view fails. Calling again replaces both views with new ones
            ' and raises their change notices.
            Create_CollectionView = False

            Try

                'Kollektionsview erstellen
                CollectionView_PCDCommands = New ListCollectionView(Me)

                'Collection sortieren
                CollectionView_PCDCommands.SortDescriptions.Add(New SortDescription("ID", ListSortDirection.Ascending))

                'Kollektionsview erstellen
                CollectionView_PCDCommands_ByPPname = New ListCollectionView(Me)

                ' Groups by each command's PPName, the Name of its VM_AttachPP.
                Dim groupDescription As New PropertyGroupDescription("PPName")

                CollectionView_PCDCommands_ByPPname.GroupDescriptions.Add(groupDescription)

                Create_CollectionView = True
            Catch ex As Exception
                Show(ex.Message, "ViewModel_PCDCommands - Create_CollectionView()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Viewmodel PCDComands Command By ID in einer Collection suchen.
        ''' </summary>
        Public Function Find_ByID(ByVal sID As String) As ViewModel_PCDCommand
            ' Returns Nothing when no ID matches, and with duplicate IDs the first in collection
            ' order wins.
            Dim RetCommand As ViewModel_PCDCommand = Nothing
            Dim vmpcdCommand As ViewModel_PCDCommand = Nothing

            Try
                For Each vmpcdCommand In Me

                    ' Entries that are Nothing are skipped. The comparison is ordinal and
                    ' case-sensitive, and a Nothing sID matches a command whose ID is still
                    ' Nothing.
                    If Not vmpcdCommand Is Nothing AndAlso String.Equals(sID, vmpcdCommand.ID) Then
                        RetCommand = vmpcdCommand
                        Exit For
                    End If
                Next

            Catch ex As Exception
                Show(ex.Message, "ViewModel_PCDCommands - Find_ByID()" & vmpcdCommand.ID, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            ' After a failure in the loop a warning is shown and Nothing is returned, since the
            ' loop exits as soon as a match is found.
            Return RetCommand

        End Function

#End Region 'Methodes

    End Class

#End Region 'PCD Commands

End Namespace
