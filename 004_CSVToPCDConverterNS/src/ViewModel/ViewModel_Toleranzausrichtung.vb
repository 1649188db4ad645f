' Holds a tolerance direction, given as an ENUM_MERKMALACHSE axis, with its upper and lower
' tolerance and a flag for errors met during import, for binding in the UI. Every setter raises
' PropertyChanged. One constructor only links the object to its ViewModel_Funktionsmass, leaving
' the axis NONE and both tolerances 0. The other sets axis and tolerances and leaves the link
' Nothing.
Imports System.ComponentModel
Imports Common.CommonEnumerations
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib.CustomMessageBox

Namespace ViewModel

#Region "Toleranzausrichtung"

    Public Class ViewModel_Toleranzausrichtung
        Implements INotifyPropertyChanged

#Region "Construktor"

        ''' <summary>
        ''' The ByRef parameter is only read, and the caller's variable is not changed.
        ''' </summary>
        Public Sub New(ByRef ViewModel_Funktionsmass As ViewModel_Funktionsmass)

            _VM_Funktionsmass = ViewModel_Funktionsmass

        End Sub

        ''' <summary>
        ''' Values are stored as given, and nothing here requires ObereToleranz to be at least
        ''' UntereToleranz.
        ''' </summary>
        Public Sub New(ByVal Toleranzausrichtung As ENUM_MERKMALACHSE, ByVal ObereToleranz As Double, ByVal UntereToleranz As Double)

            _Ausrichtung = Toleranzausrichtung
            _OTol = ObereToleranz
            _UTol = UntereToleranz

        End Sub

#End Region 'Construktor

#Region "Properties"

        Protected _VM_Funktionsmass As ViewModel_Funktionsmass
        ''' <summary>
        ''' NONE until a constructor or the setter assigns an axis.
        ''' </summary>
        Protected _Ausrichtung As ENUM_MERKMALACHSE = ENUM_MERKMALACHSE.NONE
        Protected _OTol As Double
        Protected _UTol As Double
        ''' <summary>
        ''' False until set through IsErrorFoundDuringImport.
        ''' </summary>
        Protected _IsErrorFoundDuringImport As Boolean

        Public Property VM_Funktionsmass As ViewModel_Funktionsmass
            Get
                Return _VM_Funktionsmass
            End Get
            Set(value As ViewModel_Funktionsmass)
                _VM_Funktionsmass = value
                OnPropertyChanged("VM_Funktionsmass")
            End Set
        End Property

        Public Property Ausrichtung As ENUM_MERKMALACHSE
            Get
                Return _Ausrichtung
            End Get
            Set(value As ENUM_MERKMALACHSE)
                _Ausrichtung = value
                OnPropertyChanged("Ausrichtung")
            End Set
        End Property
        Public Property OTol As Double
            Get
                Return _OTol
            End Get
            Set(value As Double)
                _OTol = value
                OnPropertyChanged("OTol")
            End Set
        End Property
        Public Property UTol As Double
            Get
                Return _UTol
            End Get
            Set(value As Double)
                _UTol = value
                OnPropertyChanged("UTol")
            End Set
        End Property
        ''' <summary>
        ''' Raises a change notice on every set, even when the value is unchanged.
        ''' </summary>
        Public Property IsErrorFoundDuringImport As Boolean
            Get
                Return _IsErrorFoundDuringImport
            End Get
            Set(value As Boolean)
                _IsErrorFoundDuringImport = value
                OnPropertyChanged("IsErrorFoundDuringImport")
            End Set
        End Property

#End Region 'Properties

#Region "Methodes"

#End Region 'Methodes

#Region "INotifyPropertyChanged"

        ' INotifyPropertyChanged
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ' This method is called by the Set accessor of each property.
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            ' Handlers run synchronously on the thread that calls the setter.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#End Region 'INotifyPropertyChanged

    End Class

#End Region 'Toleranzausrichtung

End Namespace
