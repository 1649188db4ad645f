' Builds a bindable view model for one FUM row. The constructor copies fields from a ClsFumData,
' derives FumDateiType and an icon from the type text, then appends itself to the shared
' collection passed in and records its position there. Option Compare Text makes string
' comparisons in this file ignore case, including the Select Case on Type, so "ebene" matches
' "Ebene". Every property setter raises PropertyChanged with its own property name.
Option Compare Text

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib


Namespace ViewModel
Public Class ViewModel_FumElementView
    Implements INotifyPropertyChanged

    Private CSVFeaturesView As ViewModel_CSVFeatures

    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal value As String)
            _Type = value
            OnPropertyChanged("Type")
        End Set
    End Property
    Private _Type As String

    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
            OnPropertyChanged("ID")
        End Set
    End Property
    Private _ID As String

    Public Property Element1() As String
        Get
            Return _Element1
        End Get
        Set(ByVal value As String)
            _Element1 = value
            OnPropertyChanged("Element1")
        End Set
    End Property
    Private _Element1 As String

    Public Property Element2() As String
        Get
            Return _Element2
        End Get
        Set(ByVal value As String)
            _Element2 = value
            OnPropertyChanged("Element2")
        End Set
    End Property
    Private _Element2 As String

    Public Property Element3() As String
        Get
            Return _Element3
        End Get
        Set(ByVal value As String)
            _Element3 = value
            OnPropertyChanged("Element3")
        End Set
    End Property
    Private _Element3 As String

    Public Property Element4() As String
        Get
            Return _Element4
        End Get
        Set(ByVal value As String)
            _Element4 = value
            OnPropertyChanged("Element4")
        End Set
    End Property
    Private _Element4 As String

    Public Property Kommentar() As String
        Get
            Return _Kommentar
        End Get
        Set(ByVal value As String)
            _Kommentar = value
            OnPropertyChanged("Kommentar")
        End Set
    End Property
    Private _Kommentar As String

    ''' <summary>
    ''' Set from the type text in the constructor. The Type string and this enum are not kept in
    ''' step by their setters, so changing one later leaves the other as it was.
    ''' </summary>
    Public Property FumDateiType() As ENUM_FUMDATEI_TYP
        Get
            Return _FumDateiType
        End Get
        Set(ByVal value As ENUM_FUMDATEI_TYP)
            _FumDateiType = value
            OnPropertyChanged("FumDateiType")
        End Set
    End Property
    Private _FumDateiType As ENUM_FUMDATEI_TYP

    Public Property Bezug() As String
        Get
            Return _Bezug
        End Get
        Set(ByVal value As String)
            _Bezug = value
            OnPropertyChanged("Bezug")
        End Set
    End Property
    Private _Bezug As String

    Public Property ImageSource() As ImageSource
        Get
            Return _ImageSource
        End Get
        Set(ByVal value As ImageSource)
            _ImageSource = value
            OnPropertyChanged("ImageSource")
        End Set
    End Property
    Private _ImageSource As ImageSource

    Public Property Opr() As CSV_OPR
        Get
            Return _Opr
        End Get
        Set(ByVal value As CSV_OPR)
            _Opr = value
            OnPropertyChanged("Opr")
        End Set
    End Property
    Private _Opr As CSV_OPR

    ''' <summary>
    ''' Position of this element in the collection it added itself to; -1 means the constructor
    ''' never reached the Add, for example because the type was unsupported.
    ''' </summary>
    Public Property IndexInFumFile() As Integer
        Get
            Return _IndexInFumFile
        End Get
        Set(ByVal value As Integer)
            _IndexInFumFile = value
            OnPropertyChanged("IndexInFumFile")
        End Set
    End Property
    Private _IndexInFumFile As Integer = -1

#Region "INotifyPropertyChanged Members"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region



    Public Sub New()
    End Sub
    ''' <summary>
    ''' Exceptions are caught and shown in a message box, so one failing row does not stop the
    ''' caller's loop. The failing element is then not added, and the indexes of later elements are
    ''' counted without it.
    ''' </summary>
    Public Sub New(ByVal _FumData As ClsFumData, ByVal _CSVFeaturesView As ViewModel_CSVFeatures, ByRef _FumElementsView As MTObservableCollection(Of ViewModel_FumElementView))
        MyBase.New()

        Dim sMethodeName As String = $"{NameOf(ViewModel_FumElementView)} - Sub New()"

        Try
            CSVFeaturesView = _CSVFeaturesView
            ' Column0 holds the type text, Column2 the ID and Column10 the comment; Column1 and
            ' Columns 7 to 9 are not read here.
            Type = _FumData.Column0
            ID = _FumData.Column2
            Me.Kommentar = _FumData.Column10

            ' Worked case: Column0 "linie" compares equal to "Linie" under Option Compare Text,
            ' which gives LINIE and the line icon.
            Select Case Type
                Case "Ebene"
                    Me.FumDateiType = ENUM_FUMDATEI_TYP.EBENE
                    ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/ConstPlane.png"))
                Case "Linie"
                    Me.FumDateiType = ENUM_FUMDATEI_TYP.LINIE
                    ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/ConstLine.png"))
                Case "Bezug"
                    Me.FumDateiType = ENUM_FUMDATEI_TYP.BEZUG
                    ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/CoordinateSystem.png"))
                Case "Distanz"
                    Me.FumDateiType = ENUM_FUMDATEI_TYP.DISTANZ
                    ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Dimension_Distance.png"))
                ' Versatz gets its enum value but no icon, so ImageSource stays Nothing for these
                ' rows.
                Case "Versatz"
                    Me.FumDateiType = ENUM_FUMDATEI_TYP.VERSATZ
                Case "Symmetrie"
                    Me.FumDateiType = ENUM_FUMDATEI_TYP.SYMMETRIE
                    ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Dimension_Symmetry.png"))
                Case "Position"
                    Me.FumDateiType = ENUM_FUMDATEI_TYP.POSITION
                    ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Dimension_Position.png"))
                Case Else
                    ' The throw comes before Element1 and the Add, so an unsupported type leaves
                    ' the element out of the collection.
                    Throw New NotSupportedException($"Not supported - Type : {Type}")
            End Select

            Me.Element1 = _FumData.Column3
            Me.Element2 = _FumData.Column4
            ' Column5 decides where Column6 goes. If Column5 is empty or Nothing, Column6 goes to
            ' Bezug and Element3 and Element4 stay Nothing; otherwise Column5 and Column6 become
            ' Element3 and Element4 and Bezug stays Nothing. Example: columns 3 to 6 holding "E1",
            ' "E2", "", "A" give Element1 E1, Element2 E2 and Bezug A.
            If String.IsNullOrEmpty(_FumData.Column5) Then
                Bezug = _FumData.Column6
            Else
                Me.Element3 = _FumData.Column5
                Me.Element4 = _FumData.Column6
            End If

            _FumElementsView.Add(Me)
            ' IndexOf finds this instance by reference because Equals is not overridden; if two
            ' elements are already in the collection and Add appends, this element gets 2.
            Me.IndexInFumFile = _FumElementsView.IndexOf(Me)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub


End Class
End Namespace
