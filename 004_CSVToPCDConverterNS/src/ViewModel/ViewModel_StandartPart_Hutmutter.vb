' Adapts a Hutmutter record for data binding. The dimension properties DA, D1, D2, T, H1, H2 and H
' and the IsMeasureBasePlane flag each read the same-named member of the held record. Each writes
' new values straight into that record and then raises PropertyChanged with its own name.
' Editability is taken from the parent ViewModel_StandardPart, and the caption for the base-plane
' option comes from StandardPartsLocalization.
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Namespace ViewModel

    Public Class ViewModel_StandartPart_Hutmutter
        Inherits ViewModel_Base
        Implements IViewModel_StandardPart
        ''' <summary>
        ''' This is the only constructor, so every instance starts with the record and parent the
        ''' caller supplies; neither is reassigned, so ByRef acts like ByVal.
        ''' </summary>
        Public Sub New(ByRef curHutmutter As Hutmutter, ByRef Parent As ViewModel_StandardPart)
            _Hutmutter = curHutmutter
            _Parent = Parent
        End Sub

        Protected _Parent As ViewModel_StandardPart
        ''' <summary>
        ''' Backing record behind all the dimension and flag properties below; the Hutmutter setter
        ''' swaps it out and announces only "Hutmutter".
        ''' </summary>
        Protected _Hutmutter As Hutmutter
        Public Property Hutmutter As Hutmutter
            Get
                Return _Hutmutter
            End Get
            Set(value As Hutmutter)
                _Hutmutter = value
                OnPropertyChanged("Hutmutter")
            End Set
        End Property

        Public ReadOnly Property Parent As ViewModel_StandardPart Implements IViewModel_StandardPart.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements IViewModel_StandardPart.IsReadOnly
            Get
                ' A parent of Nothing yields True, so a part without a parent reports read-only;
                ' otherwise the parent's flag decides.
                If Parent IsNot Nothing Then
                    Return Parent.IsReadOnly
                Else
                    Return True
                End If
            End Get
        End Property

        Public Property IsMeasureBasePlane As Boolean
            Get
                Return _Hutmutter.IsMeasureBasePlane
            End Get
            Set(value As Boolean)
                ' The Boolean passes through like the dimensions: it is stored on the record
                ' first, then announced under its own name.
                _Hutmutter.IsMeasureBasePlane = value
                OnPropertyChanged("IsMeasureBasePlane")
            End Set
        End Property

        ''' <summary>
        ''' External diameter of ring
        ''' </summary>
        Public Property DA As Double
            Get
                Return _Hutmutter.DA
            End Get
            Set(value As Double)
                _Hutmutter.DA = value
                OnPropertyChanged("DA")
            End Set
        End Property

        ''' <summary>
        ''' Internal diameter of ring
        ''' </summary>
        Public Property D1 As Double
            Get
                Return _Hutmutter.D1
            End Get
            Set(value As Double)
                _Hutmutter.D1 = value
                OnPropertyChanged("D1")
            End Set
        End Property

        ''' <summary>
        ''' Diameter of drill hole
        ''' </summary>
        Public Property D2 As Double
            Get
                Return _Hutmutter.D2
            End Get
            Set(value As Double)
                _Hutmutter.D2 = value
                OnPropertyChanged("D2")
            End Set
        End Property

        ''' <summary>
        ''' Height of drill hole
        ''' </summary>
        Public Property T As Double
            Get
                Return _Hutmutter.T
            End Get
            Set(value As Double)
                _Hutmutter.T = value
                OnPropertyChanged("T")
            End Set
        End Property

        ''' <summary>
        ''' H1, H2 and H carry no description here; each forwards to the record member of the same
        ''' name.
        ''' </summary>
        Public Property H1 As Double
            Get
                Return _Hutmutter.H1
            End Get
            Set(value As Double)
                _Hutmutter.H1 = value
                OnPropertyChanged("H1")
            End Set
        End Property

        Public Property H2 As Double
            Get
                Return _Hutmutter.H2
            End Get
            Set(value As Double)
                _Hutmutter.H2 = value
                OnPropertyChanged("H2")
            End Set
        End Property

        Public Property H As Double
            Get
                Return _Hutmutter.H
            End Get
            Set(value As Double)
                ' As in every setter here, the notification is raised after the store and even
                ' when the value is unchanged. Its string must match the property name exactly for
                ' bindings to refresh.
                _Hutmutter.H = value
                OnPropertyChanged("H")
            End Set
        End Property

        Public ReadOnly Property Checkbox_IsBasePlane_Content As String
            Get
                ' The key equals the property name, and the text is looked up on every read.
                Return StandardPartsLocalization.GetString("Checkbox_IsBasePlane_Content")
            End Get
        End Property
    End Class

End Namespace 'CSVToPCDConverter_NS.ViewModel
