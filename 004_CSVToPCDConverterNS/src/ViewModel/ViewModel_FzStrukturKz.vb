' Supplies the choices of a menu that sets how the owner ViewModel_Funktionsmasse's
' ListCollectionView is grouped and filtered by FZStrukturKz. Entries 0 (off) and 1 (on) are added
' at construction. Any string added later at index 2 or above is used as a three-character key,
' matched against each item's ID. The owner must be stored before the Add calls, since Localize
' reads through it.
Imports System.ComponentModel
Imports System.Windows.Data
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.MTObservableCollection

Namespace ViewModel

    Public Class ViewModel_FzStrukturKz
        Inherits MTObservableCollection(Of String)

#Region "Construktor"

        Public Sub New(ByRef VM_Funktionsmassse As ViewModel_Funktionsmasse)
            MyBase.New()

            i_VM_Funktionsmassse = VM_Funktionsmassse

            MyBase.Add(Localize.MenuItems.FzStrukturKz_Off)
            MyBase.Add(Localize.MenuItems.FzStrukturKz_On)

            ' Only the backing field is set, so the owner's view is left as it is and no change
            ' notice is raised.
            _SelectedIndex = 0

        End Sub

#End Region

#Region "Properties"

        Protected Property i_VM_Funktionsmassse As ViewModel_Funktionsmasse
        Private i_Filter As String = String.Empty
        Protected _SelectedIndex As Integer

        Public Property SelectedIndex As Integer
            Get
                Return _SelectedIndex
            End Get
            Set(value As Integer)
                _SelectedIndex = value

                If Not i_VM_Funktionsmassse.ListCollectionView_Funktionsmasse Is Nothing Then

                    ' One group description is built per set and used by case 1 and above, while
                    ' case 0 discards it.
                    Dim NewPropertyGroupDescription As New PropertyGroupDescription("FZStrukturKz")

                    i_VM_Funktionsmassse.ListCollectionView_Funktionsmasse.GroupDescriptions.Clear()

                    ' A negative value matches no case, so grouping has just been cleared but any
                    ' earlier filter stays.
                    Select Case value

                        ' Index 0 leaves the view ungrouped and removes any filter set earlier.
                        Case 0

                            i_VM_Funktionsmassse.ListCollectionView_Funktionsmasse.Filter = Nothing

                        Case 1

                            i_VM_Funktionsmassse.ListCollectionView_Funktionsmasse.GroupDescriptions.Add(NewPropertyGroupDescription)

                            i_VM_Funktionsmassse.ListCollectionView_Funktionsmasse.Filter = Nothing

                        Case > 1
                            i_VM_Funktionsmassse.ListCollectionView_Funktionsmasse.GroupDescriptions.Add(NewPropertyGroupDescription)

                            ' For value 2 the filter key is the third entry's text, and a value at
                            ' or past Count throws after grouping was added.
                            i_Filter = Item(value)

                            i_VM_Funktionsmassse.ListCollectionView_Funktionsmasse.Filter = AddressOf FilteredByFZStrukturKz

                    End Select

                End If


                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("SelectedIndex"))
            End Set
        End Property
        Public Property Localize As LocalizeCSV
            Get
                Return i_VM_Funktionsmassse.Localize
            End Get
            Set(value As LocalizeCSV)
                i_VM_Funktionsmassse.Localize = value
            End Set
        End Property

#End Region 'Properties

#Region "Methodes"

        Private Function FilteredByFZStrukturKz(de As Object) As Boolean
            Dim bRet As Boolean = False
            Dim VM_Funktionsmass As ViewModel_Funktionsmass = TryCast(de, ViewModel_Funktionsmass)

            If Not VM_Funktionsmass Is Nothing Then

                ' Substring(2, 3) takes zero-based characters 2 to 4, so ID "XY123Z" gives "123",
                ' compared ordinal and case-sensitive. Items that are not ViewModel_Funktionsmass
                ' are hidden.
                If String.Equals(VM_Funktionsmass.ID.Substring(2, 3), i_Filter) Then
                    bRet = True
                End If

            End If
            Return bRet
        End Function

#End Region 'Methodes


    End Class
End Namespace
