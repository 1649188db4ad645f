' Adapts a Kugel record for data binding with three dimensions, D, DA and T. Each is read from and
' written to the same-named member of the held record and announced afterwards through
' PropertyChanged. Editability comes from the parent view model, and unlike several sibling view
' models, this one supplies no localized caption.
Imports System.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Namespace ViewModel

    Public Class ViewModel_StandartPart_Kugel
        Inherits ViewModel_Base
        Implements IViewModel_StandardPart
#Region "Construcotor"
        ''' <summary>
        ''' Leaves both fields unset, so IsReadOnly reports True unless a subclass assigns _Parent.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Keeps the supplied record and parent; ByRef adds nothing because neither parameter is
        ''' reassigned.
        ''' </summary>
        Public Sub New(ByRef Kugel As Kugel, ByRef Parent As ViewModel_StandardPart)
            _Parent = Parent
            _Kugel = Kugel
        End Sub
#End Region 'Construcotor

#Region "Properties"
        Protected _Kugel As Kugel
        Protected _Parent As ViewModel_StandardPart

        Public Property Kugel As Kugel
            Get
                Return _Kugel
            End Get
            Set(value As Kugel)
                ' Swapping the record raises only "Kugel", not D, DA or T.
                _Kugel = value
                OnPropertyChanged("Kugel")
            End Set
        End Property

        Public ReadOnly Property Parent As ViewModel_StandardPart Implements IViewModel_StandardPart.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements IViewModel_StandardPart.IsReadOnly
            Get
                ' No parent means read-only; otherwise the parent's IsReadOnly is returned as is.
                If Parent IsNot Nothing Then
                    Return Parent.IsReadOnly
                Else
                    Return True
                End If
            End Get
        End Property

        ''' <summary>
        ''' Nominal diameter of ball
        ''' </summary>
        Public Property D As Double
            Get
                Return _Kugel.D
            End Get
            Set(value As Double)
                ' Writes before notifying, so handlers see the new diameter; the string must equal
                ' the property name or the binding will not refresh.
                _Kugel.D = value
                OnPropertyChanged("D")
            End Set
        End Property

        ''' <summary>
        ''' Smaller external diameter of ball
        ''' </summary>
        Public Property DA As Double
            Get
                Return _Kugel.DA
            End Get
            Set(value As Double)
                _Kugel.DA = value
                OnPropertyChanged("DA")
            End Set
        End Property

        ''' <summary>
        ''' Height of ball
        ''' </summary>
        Public Property T As Double
            Get
                Return _Kugel.T
            End Get
            Set(value As Double)
                _Kugel.T = value
                OnPropertyChanged("T")
            End Set
        End Property
#End Region 'Properties
    End Class

End Namespace 'CSVToPCDConverter_NS.ViewModel
