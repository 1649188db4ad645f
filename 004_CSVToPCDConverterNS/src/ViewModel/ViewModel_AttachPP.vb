' Wraps an AttachPP object for WPF binding. ID, FileName and Name read and write straight through
' to the wrapped object, and each setter raises PropertyChanged afterwards so bound views re-read
' the new value. FileInfo passes the wrapped object's FI through without any notification.
Imports System.ComponentModel
Imports System.IO
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel
Public Class ViewModel_AttachPP
    Implements INotifyPropertyChanged

    Private Const ConstClassName As String = "ViewModel_AttachPP"
    Private ReadOnly _AttachPP As AttachPP

    Public ReadOnly Property AttachPP() As AttachPP
        Get
            Return _AttachPP
        End Get
    End Property


    ''' <summary>
    ''' Leaves _AttachPP unset, so every property except AttachPP fails on access; only the other
    ''' constructor gives a usable instance.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByRef AttachPP As AttachPP)
        Me._AttachPP = AttachPP
    End Sub

    Public Property ID() As String
        Get
            Return _AttachPP.ID
        End Get
        Set(ByVal value As String)
            Me._AttachPP.ID = value
            OnPropertyChanged("ID")
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return _AttachPP.FileName
        End Get
        Set(ByVal value As String)
            Me._AttachPP.FileName = value
            OnPropertyChanged("FileName")
        End Set
    End Property

    Public ReadOnly Property FileInfo() As FileInfo
        Get
            ' Read-only and never announced through PropertyChanged, so bindings see FI only as it
            ' was when they first read it.
            Return AttachPP.FI
        End Get
    End Property

    Public Property Name() As String
        Get
            Return _AttachPP.Name
        End Get
        Set(ByVal value As String)
            Me._AttachPP.Name = value
            OnPropertyChanged("Name")
        End Set
    End Property


    ''' <summary>
    ''' Lets list controls show the file name; with a null or empty FileName it falls back to
    ''' Object.ToString, which gives the type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Not String.IsNullOrEmpty(Me.FileName) Then
            Return Me.FileName
        Else
            Return MyBase.ToString()
        End If
    End Function

#Region "INotifyPropertyChanged Members"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region


End Class
End Namespace
