' Adapts a Zylinder record for data binding with two dimensions, D and H, plus the
' IsMeasureBasePlane flag. Each reads the same-named member of the held record, stores new values
' into it and then raises PropertyChanged with its own name. Editability is taken from the parent
' view model, and the base-plane caption is looked up through StandardPartsLocalization.
Imports System.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Namespace ViewModel

    Public Class ViewModel_StandartPart_Zylinder
        Inherits ViewModel_Base
        Implements IViewModel_StandardPart
#Region "Construcotor"
        ''' <summary>
        ''' Leaves both fields unset, so IsReadOnly reports True.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' ByRef has no effect beyond ByVal because neither parameter is reassigned.
        ''' </summary>
        Public Sub New(ByRef Zylinder As Zylinder, ByRef Parent As ViewModel_StandardPart)
            _Zylinder = Zylinder
            _Parent = Parent
        End Sub
#End Region 'Construcotor
#Region "Properties"
        Protected _Zylinder As Zylinder
        Protected _Parent As ViewModel_StandardPart

        Public Property Zylinder As Zylinder
            Get
                Return _Zylinder
            End Get
            Set(value As Zylinder)
                ' Replacing the record announces only "Zylinder".
                _Zylinder = value
                OnPropertyChanged("Zylinder")
            End Set
        End Property

        Public ReadOnly Property Parent As ViewModel_StandardPart Implements IViewModel_StandardPart.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements IViewModel_StandardPart.IsReadOnly
            Get
                ' Without a parent the part counts as read-only; with one, the parent's flag is
                ' returned.
                If Parent IsNot Nothing Then
                    Return Parent.IsReadOnly
                Else
                    Return True
                End If
            End Get
        End Property

        Public Property D As Double
            Get
                Return _Zylinder.D
            End Get
            Set(value As Double)
                _Zylinder.D = value
                OnPropertyChanged("D")
            End Set
        End Property

        Public Property H As Double
            Get
                Return _Zylinder.H
            End Get
            Set(value As Double)
                _Zylinder.H = value
                OnPropertyChanged("H")
            End Set
        End Property

        Public Property IsMeasureBasePlane As Boolean
            Get
                Return _Zylinder.IsMeasureBasePlane
            End Get
            Set(value As Boolean)
                ' The flag is stored before the notification, so handlers read the new state; the
                ' event fires even if the flag did not change.
                _Zylinder.IsMeasureBasePlane = value
                OnPropertyChanged("IsMeasureBasePlane")
            End Set
        End Property

        Public ReadOnly Property Checkbox_IsBasePlane_Content As String
            Get
                ' The key equals the property name, and the text is looked up on every read.
                Return StandardPartsLocalization.GetString("Checkbox_IsBasePlane_Content")
            End Get
        End Property
#End Region 'Properties
    End Class

End Namespace 'CSVToPCDConverter_NS.ViewModel
