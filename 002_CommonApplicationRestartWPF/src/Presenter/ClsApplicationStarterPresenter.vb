' Holds the state shared by ApplicationStarter and the wait window: the file to launch, the wait
' in milliseconds and the files to delete. Each setter raises PropertyChanged through
' ObservableObject, so bindings on the window see values set after it is shown.
Imports CommunityToolkit.Mvvm.ComponentModel
Imports System.IO

Namespace Presenter


Public Class ClsApplicationStarterPresenter
    Inherits ObservableObject

    Public Sub New()


    End Sub
    Private Const ConstClassName As String = "ClsApplicationStarterPresenter"
    Private _FIListOfFilesToDelete As New List(Of FileInfo)
    Public Property FIListOfFilesToDelete() As List(Of FileInfo)
        Get
            Return Me._FIListOfFilesToDelete
        End Get
        Set(ByVal value As List(Of FileInfo))
            Me._FIListOfFilesToDelete = value
            OnPropertyChanged(NameOf(FIListOfFilesToDelete))
        End Set
    End Property
    ''' <summary>
    ''' Default wait used when no second argument is given; ApplicationStarter reads it as
    ''' milliseconds.
    ''' </summary>
    Private _SleepInterval As Integer = 3000
    Public Property SleepInterval() As Integer
        Get
            Return Me._SleepInterval
        End Get
        Set(ByVal value As Integer)
            Me._SleepInterval = value
            OnPropertyChanged(NameOf(SleepInterval))
        End Set
    End Property
    Private _FIFileToLaunch As FileInfo = Nothing
    Public Property FIFileToLaunch() As FileInfo
        Get
            Return Me._FIFileToLaunch
        End Get
        Set(ByVal value As FileInfo)
            Me._FIFileToLaunch = value
            OnPropertyChanged(NameOf(FIFileToLaunch))
        End Set
    End Property


End Class


End Namespace
