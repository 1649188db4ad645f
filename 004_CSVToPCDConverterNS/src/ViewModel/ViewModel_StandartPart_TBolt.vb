' Adapts a TBolt record for data binding. D, DA, H and T each read the same-named member of the
' held record, store new values into it and then raise PropertyChanged with their own name. The
' parent view model decides editability, and the base-plane caption is looked up by key through
' StandardPartsLocalization.
Imports System.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Namespace ViewModel

    Public Class ViewModel_StandartPart_TBolt
        Inherits ViewModel_Base
        Implements IViewModel_StandardPart
        ''' <summary>
        ''' Leaves the record and parent unset; IsReadOnly then reports True.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Neither parameter is reassigned, so ByRef behaves like ByVal here.
        ''' </summary>
        Public Sub New(ByRef curTBolt As TBolt, ByRef Parent As ViewModel_StandardPart)
            _TBolt = curTBolt
            _Parent = Parent
        End Sub

        Protected _Parent As ViewModel_StandardPart
        Protected _TBolt As TBolt
        Public Property TBolt As TBolt
            Get
                Return _TBolt
            End Get
            Set(value As TBolt)
                ' Only "TBolt" is raised on replacement; bindings on D, DA, H and T re-read when
                ' their own names are announced.
                _TBolt = value
                OnPropertyChanged("TBolt")
            End Set
        End Property

        Public ReadOnly Property Parent As ViewModel_StandardPart Implements IViewModel_StandardPart.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements IViewModel_StandardPart.IsReadOnly
            Get
                ' A Nothing parent yields True; otherwise the parent's flag decides.
                If Parent IsNot Nothing Then
                    Return Parent.IsReadOnly
                Else
                    Return True
                End If
            End Get
        End Property


        ''' <summary>
        ''' Nominal diameter of T-Bolt
        ''' </summary>
        Public Property D As Double
            Get
                Return _TBolt.D
            End Get
            Set(value As Double)
                _TBolt.D = value
                OnPropertyChanged("D")
            End Set
        End Property

        ''' <summary>
        ''' Smaller external diameter of T-Bolt 
        ''' </summary>
        Public Property DA As Double
            Get
                Return _TBolt.DA
            End Get
            Set(value As Double)
                _TBolt.DA = value
                OnPropertyChanged("DA")
            End Set
        End Property

        Public Property H As Double
            Get
                Return _TBolt.H
            End Get
            Set(value As Double)
                ' Like every setter here, this stores first and notifies second, and it fires even
                ' if the number is unchanged.
                _TBolt.H = value
                OnPropertyChanged("H")
            End Set
        End Property

        ''' <summary>
        ''' Height of T_Bolt
        ''' </summary>
        Public Property T As Double
            Get
                Return _TBolt.T
            End Get
            Set(value As Double)
                _TBolt.T = value
                OnPropertyChanged("T")
            End Set
        End Property

        Public ReadOnly Property Checkbox_IsBasePlane_Content As String
            Get
                ' Uses the same resource key as the other base-plane captions, so the wording
                ' stays the same across part types.
                Return StandardPartsLocalization.GetString("Checkbox_IsBasePlane_Content")
            End Get
        End Property

    End Class

End Namespace 'CSVToPCDConverter_NS.ViewModel
