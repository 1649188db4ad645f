' Adapts a Kegel record for data binding, covering D1, D2, DA, H, R, T and the IsMeasureBasePlane
' flag. Each property reads the same-named member of the held record, writes new values into it
' and then raises PropertyChanged with its own name. The parent view model decides whether the
' part is editable. The base-plane caption is looked up through StandardPartsLocalization.
Imports System.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Namespace ViewModel

    Public Class ViewModel_StandartPart_Kegel
        Inherits ViewModel_Base
        Implements IViewModel_StandardPart
#Region "Construcotor"
        ''' <summary>
        ''' Leaves the record and parent unset; without a parent, IsReadOnly reports True.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Assignment order does not matter here, and ByRef is inert because neither parameter is
        ''' reassigned.
        ''' </summary>
        Public Sub New(ByRef Kegel As Kegel, ByRef Parent As ViewModel_StandardPart)
            _Parent = Parent
            _Kegel = Kegel
        End Sub
#End Region 'Construcotor

#Region "Properties"
        Protected _Kegel As Kegel
        Protected _Parent As ViewModel_StandardPart

        Public Property Kegel As Kegel
            Get
                Return _Kegel
            End Get
            Set(value As Kegel)
                ' Replacing the record announces only "Kegel", so the dimension bindings are not
                ' told to re-read.
                _Kegel = value
                OnPropertyChanged("Kegel")
            End Set
        End Property

        Public ReadOnly Property Parent As ViewModel_StandardPart Implements IViewModel_StandardPart.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements IViewModel_StandardPart.IsReadOnly
            Get
                ' Defers to the parent when there is one; a Nothing parent makes the part
                ' read-only.
                If Parent IsNot Nothing Then
                    Return Parent.IsReadOnly
                Else
                    Return True
                End If
            End Get
        End Property

        ''' <summary>
        ''' Internal diameter of ring
        ''' </summary>
        Public Property D1 As Double
            Get
                Return _Kegel.D1
            End Get
            Set(value As Double)
                _Kegel.D1 = value
                OnPropertyChanged("D1")
            End Set
        End Property

        ''' <summary>
        ''' Larger external diameter of ring
        ''' </summary>
        Public Property D2 As Double
            Get
                Return _Kegel.D2
            End Get
            Set(value As Double)
                _Kegel.D2 = value
                OnPropertyChanged("D2")
            End Set
        End Property

        ''' <summary>
        ''' Smaller diameter of ring
        ''' </summary>
        Public Property DA As Double
            Get
                Return _Kegel.DA
            End Get
            Set(value As Double)
                _Kegel.DA = value
                OnPropertyChanged("DA")
            End Set
        End Property

        Public Property H As Double
            Get
                Return _Kegel.H
            End Get
            Set(value As Double)
                ' H and T have no description. Like the rest, they forward to the record and
                ' notify after the store, even for an unchanged value.
                _Kegel.H = value
                OnPropertyChanged("H")
            End Set
        End Property

        ''' <summary>
        ''' Radius of ring
        ''' </summary>
        Public Property R As Double
            Get
                Return _Kegel.R
            End Get
            Set(value As Double)
                _Kegel.R = value
                OnPropertyChanged("R")
            End Set
        End Property

        Public Property T As Double
            Get
                Return _Kegel.T
            End Get
            Set(value As Double)
                _Kegel.T = value
                OnPropertyChanged("T")
            End Set
        End Property

        Public Property IsMeasureBasePlane As Boolean
            Get
                Return _Kegel.IsMeasureBasePlane
            End Get
            Set(value As Boolean)
                ' The flag is stored on the record before notifying, so a handler reading
                ' IsMeasureBasePlane sees the new flag.
                _Kegel.IsMeasureBasePlane = value
                OnPropertyChanged("IsMeasureBasePlane")
            End Set
        End Property

        Public ReadOnly Property Checkbox_IsBasePlane_Content As String
            Get
                ' This key is shared with the other part view models that offer the base-plane
                ' option, so they all display the same localized text.
                Return StandardPartsLocalization.GetString("Checkbox_IsBasePlane_Content")
            End Get
        End Property
#End Region 'Properties
    End Class

End Namespace 'CSVToPCDConverter_NS.ViewModel
