' Adapts a Gewindestift record for data binding in the same way as the thread view model, but
' without the S dimension. Each dimension property reads and writes the same-named member of the
' held record and then raises PropertyChanged with its own name. Replacing the record through
' Gewindestift raises only "Gewindestift", so bindings on D, DA, T, H and Pitch re-read when their
' own names are raised. Editability comes from the parent view model, and the pitch caption comes
' from StandardPartsLocalization.
Imports System.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Namespace ViewModel

    Public Class ViewModel_StandartPart_Gewindestift
        Inherits ViewModel_Base
        Implements IViewModel_StandardPart
#Region "Construcotor"
        ''' <summary>
        ''' Leaves both fields unset, so IsReadOnly returns True; Parent cannot be assigned
        ''' afterwards from outside the class.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Stores the record and parent as given; ByRef has no extra effect because neither
        ''' parameter is reassigned.
        ''' </summary>
        Public Sub New(ByRef Gewindestift As Gewindestift, ByRef Parent As ViewModel_StandardPart)
            _Gewindestift = Gewindestift
            _Parent = Parent
        End Sub
#End Region 'Construcotor
#Region "Properties"
        Protected _Gewindestift As Gewindestift
        Protected _Parent As ViewModel_StandardPart
        Public ReadOnly Property Parent As ViewModel_StandardPart Implements IViewModel_StandardPart.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public Property Gewindestift As Gewindestift
            Get
                Return _Gewindestift
            End Get
            Set(value As Gewindestift)
                _Gewindestift = value
                OnPropertyChanged("Gewindestift")
            End Set
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements IViewModel_StandardPart.IsReadOnly
            Get
                ' No parent means read-only; with a parent, its IsReadOnly decides.
                If Parent IsNot Nothing Then
                    Return Parent.IsReadOnly
                Else
                    Return True
                End If
            End Get
        End Property


        ''' <summary>
        ''' Nominal diameter of thread
        ''' </summary>
        Public Property D As Double
            Get
                Return _Gewindestift.D
            End Get
            Set(value As Double)
                ' Writes and then notifies, so handlers of the event read the stored value; the
                ' notification is unconditional, even for an unchanged number.
                _Gewindestift.D = value
                OnPropertyChanged("D")
            End Set
        End Property

        ''' <summary>
        ''' external diameter of thread
        ''' </summary>
        Public Property DA As Double
            Get
                Return _Gewindestift.DA
            End Get
            Set(value As Double)
                _Gewindestift.DA = value
                OnPropertyChanged("DA")
            End Set
        End Property

        ''' <summary>
        ''' Insertion depth of thread
        ''' </summary>
        Public Property T As Double
            Get
                Return _Gewindestift.T
            End Get
            Set(value As Double)
                _Gewindestift.T = value
                OnPropertyChanged("T")
            End Set
        End Property

        ''' <summary>
        ''' Height of drill hole
        ''' </summary>
        Public Property H As Double
            Get
                Return _Gewindestift.H
            End Get
            Set(value As Double)
                _Gewindestift.H = value
                OnPropertyChanged("H")
            End Set
        End Property

        ''' <summary>
        ''' pitch of thread
        ''' </summary>
        Public Property Pitch As Double
            Get
                Return _Gewindestift.Pitch
            End Get
            Set(value As Double)
                _Gewindestift.Pitch = value
                OnPropertyChanged("Pitch")
            End Set
        End Property

        Public ReadOnly Property Label_Pitch_Content As String
            Get
                ' Uses the same key as the thread view model, so both show the same localized
                ' pitch caption.
                Return StandardPartsLocalization.GetString("Label_Pitch_Content")
            End Get
        End Property
#End Region 'Properties
    End Class

End Namespace 'CSVToPCDConverter_NS.ViewModel
