' Adapts a Gewinde record for data binding. Each dimension property reads the matching member of
' the held record, writes new values straight into it and then raises PropertyChanged with its own
' name, so the view and the record never hold separate copies. Whether the inputs are editable
' comes from the parent ViewModel_StandardPart. The pitch caption is fetched from
' StandardPartsLocalization on each read.
Imports System.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Namespace ViewModel

    Public Class ViewModel_StandartPart_Gewinde
        Inherits ViewModel_Base
        Implements IViewModel_StandardPart
#Region "Construcotor"
        ''' <summary>
        ''' Leaves _Gewinde and _Parent unset. Parent has no setter, so an instance built this way
        ''' reports IsReadOnly as True unless a subclass assigns _Parent.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Neither parameter is reassigned here, so passing them ByRef behaves the same as ByVal.
        ''' </summary>
        Public Sub New(ByRef Gewinde As Gewinde, ByRef Parent As ViewModel_StandardPart)
            _Gewinde = Gewinde
            _Parent = Parent
        End Sub
#End Region 'Construcotor
#Region "Properties"
        ''' <summary>
        ''' Single source of the dimension values: every getter and setter below goes through this
        ''' field.
        ''' </summary>
        Protected _Gewinde As Gewinde
        Protected _Parent As ViewModel_StandardPart
        Public ReadOnly Property Parent As ViewModel_StandardPart Implements IViewModel_StandardPart.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public Property Gewinde As Gewinde
            Get
                Return _Gewinde
            End Get
            Set(value As Gewinde)
                _Gewinde = value
                ' "Gewinde" and every dimension read from it are announced, so bindings to D, DA,
                ' T, S, Pitch and H show the replacement's values.
                OnPropertyChanged("Gewinde")
                OnPropertyChanged("D")
                OnPropertyChanged("DA")
                OnPropertyChanged("T")
                OnPropertyChanged("S")
                OnPropertyChanged("Pitch")
                OnPropertyChanged("H")
            End Set
        End Property

        ''' <summary>
        ''' A missing parent means read-only (True); otherwise the parent's flag is passed through
        ''' unchanged. The setters below do not consult this value.
        ''' </summary>
        Public ReadOnly Property IsReadOnly As Boolean Implements IViewModel_StandardPart.IsReadOnly
            Get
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
                Return _Gewinde.D
            End Get
            Set(value As Double)
                ' Stores first and then notifies, so a handler that reads D already sees the new
                ' value; the event is raised even when the value did not change.
                _Gewinde.D = value
                OnPropertyChanged("D")
            End Set
        End Property

        ''' <summary>
        ''' external diameter of thread
        ''' </summary>
        Public Property DA As Double
            Get
                Return _Gewinde.DA
            End Get
            Set(value As Double)
                _Gewinde.DA = value
                ' The name passed must match the property name letter for letter, or bound
                ' controls will not refresh after this setter runs.
                OnPropertyChanged("DA")
            End Set
        End Property

        ''' <summary>
        ''' Insertion depth of thread
        ''' </summary>
        Public Property T As Double
            Get
                Return _Gewinde.T
            End Get
            Set(value As Double)
                _Gewinde.T = value
                OnPropertyChanged("T")
            End Set
        End Property

        ''' <summary>
        ''' Size of drill hole: Referred to surface that shall be measured.
        ''' Drill hole above thread surface is positive otherwise negative.
        ''' </summary>
        Public Property S As Double
            Get
                Return _Gewinde.S
            End Get
            Set(value As Double)
                _Gewinde.S = value
                OnPropertyChanged("S")
            End Set
        End Property

        ''' <summary>
        ''' pitch of thread
        ''' </summary>
        Public Property Pitch As Double
            Get
                Return _Gewinde.Pitch
            End Get
            Set(value As Double)
                _Gewinde.Pitch = value
                OnPropertyChanged("Pitch")
            End Set
        End Property

        ''' <summary>
        ''' Height of drill hole
        ''' </summary>
        Public Property H As Double
            Get
                Return _Gewinde.H
            End Get
            Set(value As Double)
                _Gewinde.H = value
                OnPropertyChanged("H")
            End Set
        End Property



        Public ReadOnly Property Label_Pitch_Content As String
            Get
                ' The lookup key equals this property's name, and the text is fetched on every
                ' read, so nothing is cached here.
                Return StandardPartsLocalization.GetString("Label_Pitch_Content")
            End Get
        End Property
#End Region 'Properties
    End Class

End Namespace 'CSVToPCDConverter_NS.ViewModel
