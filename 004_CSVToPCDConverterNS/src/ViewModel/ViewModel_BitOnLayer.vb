' Exposes, read-only for WPF binding, one CSV feature's layer number, the flags Bit0 to Bit22 and
' two combined bit values from that feature's layer extensions object. The constructor captures
' the feature and its extensions object once. Each property then reads the current value on every
' access, with no conversion beyond CInt for the layer. No property here has a setter or raises
' PropertyChanged, so bound views see changed values only when they re-read the properties.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Linq.Expressions
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports Common.ProcessINSFile
Imports Common.CommonEnumerations.CSVSettings

Namespace ViewModel

    Public Class ViewModel_BitOnLayer
        Implements INotifyPropertyChanged

#Region "Memberfields"
        Const ConstMaxBitCount = 22
        ''' <summary>
        ''' Cached in the constructor. All Bit and WertBits properties read through this reference
        ''' rather than through CSVFeature.
        ''' </summary>
        ReadOnly LayerValviviaExtensions As ProcessINSFile.ClsLayerValviviaExtensions
        ''' <summary>
        ''' Only Layer reads through this field directly, so Layer follows the feature's current
        ''' value while the bits follow the cached extensions object.
        ''' </summary>
        ReadOnly CSVFeature As ProcessINSFile.ClsCSVFeature
#End Region ' Memberfields

        Public Sub New(ByRef _CSVFeature As ProcessINSFile.ClsCSVFeature)
            ' If _CSVFeature is Nothing, reading LayerValviviaExtensions throws and the error is
            ' shown in a message box. Construction still completes with that field Nothing, so
            ' every Bit and Wert property then throws when read.
            Try
                ' The reference is taken once, so if the feature later gets a different
                ' LayerValviviaExtensions object, this view keeps the old one.
                CSVFeature = _CSVFeature
                ' Initialisierung der Bit-Werte von/auf Layer
                LayerValviviaExtensions = CSVFeature.LayerValviviaExtensions
            Catch ex As Exception
                ' The caption joins the class name and the failing member, giving
                ' "ViewModel_BitOnLayer - Sub New()".
                Dim Caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - Sub New()", "ViewModel_BitOnLayer")
                ' The user sees only ex.Message. The exception type and stack trace are not kept
                ' anywhere in this class.
                CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#Region "Properties"

        ''' <summary>
        ''' The value is passed through unchanged, and which bits it combines is decided by
        ''' LayerValviviaExtensions.
        ''' </summary>
        Public ReadOnly Property WertBits17Bis21 As Integer
            Get
                Return LayerValviviaExtensions.WertBits17Bis21
            End Get
        End Property

        ''' <summary>
        ''' Same pass-through as WertBits17Bis21 for another bit range; any masking or shifting is
        ''' done by LayerValviviaExtensions.
        ''' </summary>
        Public ReadOnly Property WertBits4Bis6 As Integer
            Get
                Return LayerValviviaExtensions.WertBits4Bis6
            End Get
        End Property

        Public ReadOnly Property Layer As Integer
            Get
                ' If Layer is a floating or decimal type, CInt rounds half to even (2.5 gives 2,
                ' 3.5 gives 4) and throws OverflowException outside the Integer range. This read
                ' also fails if the feature passed in was Nothing, because CSVFeature then holds
                ' Nothing.
                Return CInt(CSVFeature.Layer)
            End Get
        End Property

        ''' <summary>
        ''' Bit0 to Bit22 are 23 flags, each returned unchanged from the cached extensions object on
        ''' every read. Which layer bit each one maps to is decided there.
        ''' </summary>
        Public ReadOnly Property Bit0 As Boolean
            Get
                Return LayerValviviaExtensions.Bit0
            End Get
        End Property

        Public ReadOnly Property Bit1 As Boolean
            Get
                Return LayerValviviaExtensions.Bit1
            End Get
        End Property

        Public ReadOnly Property Bit2 As Boolean
            Get
                Return LayerValviviaExtensions.Bit2
            End Get
        End Property

        Public ReadOnly Property Bit3 As Boolean
            Get
                Return LayerValviviaExtensions.Bit3
            End Get
        End Property

        Public ReadOnly Property Bit4 As Boolean
            Get
                Return LayerValviviaExtensions.Bit4
            End Get
        End Property

        Public ReadOnly Property Bit5 As Boolean
            Get
                Return LayerValviviaExtensions.Bit5
            End Get
        End Property

        Public ReadOnly Property Bit6 As Boolean
            Get
                Return LayerValviviaExtensions.Bit6
            End Get
        End Property
        ''' <summary>
        ''' Same live pass-through as Bit0 to Bit6; no value is copied or stored in this class.
        ''' </summary>
        Public ReadOnly Property Bit7 As Boolean
            Get
                Return LayerValviviaExtensions.Bit7
            End Get
        End Property

        Public ReadOnly Property Bit8 As Boolean
            Get
                Return LayerValviviaExtensions.Bit8
            End Get
        End Property

        Public ReadOnly Property Bit9 As Boolean
            Get
                Return LayerValviviaExtensions.Bit9
            End Get
        End Property

        Public ReadOnly Property Bit10 As Boolean
            Get
                Return LayerValviviaExtensions.Bit10
            End Get
        End Property

        Public ReadOnly Property Bit11 As Boolean
            Get
                Return LayerValviviaExtensions.Bit11
            End Get
        End Property

        Public ReadOnly Property Bit12 As Boolean
            Get
                Return LayerValviviaExtensions.Bit12
            End Get
        End Property

        Public ReadOnly Property Bit13 As Boolean
            Get
                Return LayerValviviaExtensions.Bit13
            End Get
        End Property

        Public ReadOnly Property Bit14 As Boolean
            Get
                Return LayerValviviaExtensions.Bit14
            End Get
        End Property

        ''' <summary>
        ''' Bits 15 to 22 follow the same pattern; a binding refreshes these only when it re-reads
        ''' the property.
        ''' </summary>
        Public ReadOnly Property Bit15 As Boolean
            Get
                Return LayerValviviaExtensions.Bit15
            End Get
        End Property

        Public ReadOnly Property Bit16 As Boolean
            Get
                Return LayerValviviaExtensions.Bit16
            End Get
        End Property

        Public ReadOnly Property Bit17 As Boolean
            Get
                Return LayerValviviaExtensions.Bit17
            End Get
        End Property

        Public ReadOnly Property Bit18 As Boolean
            Get
                Return LayerValviviaExtensions.Bit18
            End Get
        End Property

        Public ReadOnly Property Bit19 As Boolean
            Get
                Return LayerValviviaExtensions.Bit19
            End Get
        End Property

        Public ReadOnly Property Bit20 As Boolean
            Get
                Return LayerValviviaExtensions.Bit20
            End Get
        End Property

        Public ReadOnly Property Bit21 As Boolean
            Get
                Return LayerValviviaExtensions.Bit21
            End Get
        End Property

        ''' <summary>
        ''' Highest flag exposed. Adding another bit means adding a property here as well as on the
        ''' extensions type, since nothing enumerates the bits.
        ''' </summary>
        Public ReadOnly Property Bit22 As Boolean
            Get
                Return LayerValviviaExtensions.Bit22
            End Get
        End Property

#End Region 'Properties 

        ''' <summary>
        ''' Implements INotifyPropertyChanged so WPF bindings subscribe. Every property here is
        ''' read-only, so the event is raised only when OnPropertyChanged is called.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#Region "INPC"
        ''' <summary>
        ''' Raises the event with Me as sender. Passing Nothing as the name makes WPF re-read every
        ''' bound property of this object.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
#End Region
    End Class
End Namespace
