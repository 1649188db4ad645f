' Supplies the choices of a filter menu for the functional-dimension list of a
' ViewModel_FunktionsmasseMTA and applies the chosen one to that owner's ListCollectionView. Entry
' 0 (off) and entry 1 (group by Typ) are added at construction. Any string added later at index 2
' or above becomes a three-character key, matched against each item's ID. Localize reads through
' the owner, so the owner must be set before anything localized is read.
Imports System.ComponentModel
Imports System.Windows.Data
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel

    Public Class ViewModel_FunktionsmassMTAFilters
        Inherits MTObservableCollection(Of String)

#Region "Construktor"

        Public Sub New(ByRef VM_FunktionsmassseMTA As ViewModel_FunktionsmasseMTA)
            MyBase.New()

            i_VM_FunktionsmassseMTA = VM_FunktionsmassseMTA

            MyBase.Add(Localize.MenuItems.FzStrukturKz_Off)
            MyBase.Add(Localize.MenuItems.Filter_Typ)

            ' Sets the backing field directly, so construction neither touches the owner's view
            ' nor raises a change notice.
            _SelectedIndex = 0

        End Sub

#End Region

#Region "Properties"

        Protected Property i_VM_FunktionsmassseMTA As ViewModel_FunktionsmasseMTA
        Private i_Filter As String = String.Empty
        Protected _SelectedIndex As Integer

        Public Property SelectedIndex As Integer
            Get
                Return _SelectedIndex
            End Get
            Set(value As Integer)
                _SelectedIndex = value

                ' Without a view only the index is stored and the notice raised, and grouping and
                ' filtering are applied only on a later set.
                If Not i_VM_FunktionsmassseMTA.ListCollectionView_FunktionsmasseMTA Is Nothing Then

                    i_VM_FunktionsmassseMTA.ListCollectionView_FunktionsmasseMTA.GroupDescriptions.Clear()

                    ' Values below 0 match no case, leaving the view ungrouped while any earlier
                    ' filter stays in place.
                    Select Case value

                        ' Index 0 leaves the view ungrouped and removes any filter.
                        Case 0
                            i_VM_FunktionsmassseMTA.ListCollectionView_FunktionsmasseMTA.Filter = Nothing

                        Case 1

                            Dim NewPropertyGroupDescription As New PropertyGroupDescription("Typ")

                            i_VM_FunktionsmassseMTA.ListCollectionView_FunktionsmasseMTA.GroupDescriptions.Add(NewPropertyGroupDescription)
                            i_VM_FunktionsmassseMTA.ListCollectionView_FunktionsmasseMTA.Filter = Nothing

                        ' Item(value) throws ArgumentOutOfRangeException when value is at or past
                        ' Count, after grouping by Typ has already been added.
                        Case > 1
                            Dim NewPropertyGroupDescription As New PropertyGroupDescription("Typ")

                            i_VM_FunktionsmassseMTA.ListCollectionView_FunktionsmasseMTA.GroupDescriptions.Add(NewPropertyGroupDescription)
                            i_Filter = Item(value)

                            i_VM_FunktionsmassseMTA.ListCollectionView_FunktionsmasseMTA.Filter = AddressOf FilteredByFZStrukturKz

                    End Select

                End If


                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("SelectedIndex"))
            End Set
        End Property
        Public Property Localize As LocalizeCSV
            Get
                Return i_VM_FunktionsmassseMTA.Localize
            End Get
            Set(value As LocalizeCSV)
                i_VM_FunktionsmassseMTA.Localize = value
            End Set
        End Property

#End Region 'Properties

#Region "Methodes"

        Private Function FilteredByFZStrukturKz(de As Object) As Boolean
            Dim bRet As Boolean = False
            Dim VM_Funktionsmass As ViewModel_Funktionsmass = TryCast(de, ViewModel_Funktionsmass)

            If Not VM_Funktionsmass Is Nothing Then

                ' Compares zero-based characters 2 to 4 of the ID, ordinal and case-sensitive, so
                ' ID "ABC123X" yields "C12". An ID shorter than five characters makes Substring
                ' throw.
                If String.Equals(VM_Funktionsmass.ID.Substring(2, 3), i_Filter) Then
                    bRet = True
                End If

            End If
            Return bRet
        End Function

#End Region 'Methodes


    End Class
End Namespace
