' Holds the error, warning and information message view models as a thread-aware observable
' collection, and adds the selection state, localization and default collection view that a bound
' list uses. The constructors can take the CSV features view model, and Localize reads through it.
' The list constructor adds the given items in order before storing that view model. Selection is
' kept in SelectedItem and SelectedItems, whose setters raise change notification.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data

Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.ProcessINSFile
Imports Common.MTObservableCollection


Namespace ViewModel

    Public Class ViewModel_ErrorWarningMessageList
        Inherits MTObservableCollection(Of ViewModel_ErrorWarningMessage)

        ''' <summary>
        ''' Nothing after the parameterless constructor, in which case Localize throws.
        ''' </summary>
        Private _VM_CSVFeatures As ViewModel_CSVFeatures

        ''' <summary>
        ''' Starts as an empty collection, so SelectedItems is never Nothing unless a caller assigns
        ''' Nothing.
        ''' </summary>
        <Browsable(False)>
        Protected _SelectedItems As New ObservableCollection(Of ViewModel_ErrorWarningMessage)

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _SelectedItem As ViewModel_ErrorWarningMessage

        Public Property VM_CSVFeatures() As ViewModel_CSVFeatures
            Get
                Return Me._VM_CSVFeatures
            End Get
            Set(ByVal value As ViewModel_CSVFeatures)
                Me._VM_CSVFeatures = value
            End Set
        End Property


        Public Sub New()

        End Sub

        Public Sub New(ByRef _VM_CSVFeatures As ViewModel_CSVFeatures)
            Try
                Me.VM_CSVFeatures = _VM_CSVFeatures
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_ErrorWarningMessageList - Sub New(1)", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Items are added one by one in list order; if _List is Nothing, the loop throws, the
        ''' catch shows a message box, and VM_CSVFeatures stays unset.
        ''' </summary>
        Public Sub New(ByVal _List As List(Of ViewModel_ErrorWarningMessage), ByRef _VM_CSVFeatures As ViewModel_CSVFeatures)
            Try
                For Each _ErrorWarningMessage As ViewModel_ErrorWarningMessage In _List
                    Me.Add(_ErrorWarningMessage)
                Next
                Me.VM_CSVFeatures = _VM_CSVFeatures
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_ErrorWarningMessageList - Sub New(2)", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Localization
        ''' </summary>
        Public ReadOnly Property Localize As LocalizeCSV
            Get
                Return Me.VM_CSVFeatures.Localize
            End Get
        End Property

        ''' <summary>
        ''' WPF keeps one default view per source collection, so repeated reads return the same view
        ''' with the same sorting, filtering and current item; the result is converted to
        ''' ListCollectionView.
        ''' </summary>
        Public ReadOnly Property ErrorsWarningsMessagesListCollectionView As ListCollectionView
            Get
                Return CollectionViewSource.GetDefaultView(Me)
            End Get
        End Property

        Public Property SelectedItems() As ObservableCollection(Of ViewModel_ErrorWarningMessage)
            Get
                Return _SelectedItems
            End Get
            Set(ByVal value As ObservableCollection(Of ViewModel_ErrorWarningMessage))
                _SelectedItems = value
                ' These setters pass a PropertyChangedEventArgs, so they call an OnPropertyChanged
                ' overload other than the string overload declared below.
                OnPropertyChanged(New PropertyChangedEventArgs("SelectedItems"))
            End Set
        End Property

        Public Property SelectedItem() As ViewModel_ErrorWarningMessage
            Get
                Return _SelectedItem
            End Get
            Set(ByVal value As ViewModel_ErrorWarningMessage)
                _SelectedItem = value
                OnPropertyChanged(New PropertyChangedEventArgs("SelectedItem"))
            End Set
        End Property

        ''' <summary>
        ''' Shadows hides any inherited PropertyChanged event with this name; handlers attached
        ''' through this class's type receive only what the string overload of OnPropertyChanged
        ''' raises.
        ''' </summary>
        Public Shadows Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

        Protected Overloads Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
