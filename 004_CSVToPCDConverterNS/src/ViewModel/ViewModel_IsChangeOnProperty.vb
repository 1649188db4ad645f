' Holds a change flag and an accumulated list of reasons for it, and both raise PropertyChanged so
' a view can show whether and why something changed.
Imports System.ComponentModel

Namespace ViewModel
Public Class ViewModel_IsChangeOnProperty

    Implements INotifyPropertyChanged

    Protected _IsChangeOn_Property As Boolean = False
    Public Property IsChangeOn_Property As Boolean
        Get
            Return Me._IsChangeOn_Property
        End Get
        Set(value As Boolean)
            Me._IsChangeOn_Property = value
            Me.OnPropertyChanged("IsChangeOn_Property")
        End Set
    End Property

    ''' <summary>
    ''' The getter joins the stored reasons with newlines, so setting "A" and then "B" reads back as
    ''' two lines. Setting Nothing or an empty string clears them all, and repeated values are kept
    ''' as duplicates.
    ''' </summary>
    Private _IsChangeOn_Property_Reason As List(Of String) = New List(Of String)
    Public Property IsChangeOn_Property_Reason As String
        Get
            Return String.Join(vbNewLine, _IsChangeOn_Property_Reason)
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                Me._IsChangeOn_Property_Reason.Clear()
            Else
                Me._IsChangeOn_Property_Reason.Add(value)
            End If
            Me.OnPropertyChanged("IsChangeOn_Property_Reason")
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
End Namespace
