' Tracks whether a feature has comment changes and, dependent on that, BMW IPP changes, and
' collects reason text for display. Turning on the comment flag turns on the IPP flag, which in
' turn marks the shared ViewModel_CSVFeature as changed. The feature view model given to the
' constructor must therefore be set before either flag is set to True. Each setter raises
' PropertyChanged only for its own property.
Imports System.ComponentModel
Imports System.Windows
Imports CSVToPCDConverter_NS.Model
Imports Common.WpfCustomControlLib
Namespace ViewModel
Public Class ViewModel_BMWIppChanges    
    Implements INotifyPropertyChanged
    Protected _IsChangeOn_BMWIppChanges As Boolean
    Public Property IsChangeOn_BMWIppChanges As Boolean
        Get
            ' The IPP flag reads as False while comments are off, even if its stored value is
            ' True.
            If Not IsChangeOn_FeatureComments Then Return False

            Return _IsChangeOn_BMWIppChanges
        End Get
        Set
            _IsChangeOn_BMWIppChanges = Value
            ' Only True is passed on; clearing this flag leaves the feature's IsChangeFeature
            ' unchanged.
            If Value Then VM_CSVFeature.IsChangeFeature = True
            OnPropertyChanged(NameOf(IsChangeOn_BMWIppChanges))
        End Set
    End Property
    Protected _IsChangeOn_FeatureComments As Boolean
    Public Property IsChangeOn_FeatureComments As Boolean
        Get
            Return _IsChangeOn_FeatureComments
        End Get
        Set
            _IsChangeOn_FeatureComments = Value
            ' Goes through the property setter so the feature is also flagged and the IPP change
            ' event fires.
            If Value Then IsChangeOn_BMWIppChanges = True
            OnPropertyChanged(NameOf(IsChangeOn_FeatureComments))
        End Set
    End Property

    Private _VM_CSVFeature As ViewModel_CSVFeature
    Public Property VM_CSVFeature As ViewModel_CSVFeature
        Get
            Return _VM_CSVFeature
        End Get
        Set
            _VM_CSVFeature = Value
            OnPropertyChanged(NameOf(VM_CSVFeature))
        End Set
    End Property
    Private ReadOnly _IsChangeOn_FeatureComments_Reason As New List(Of String)
    Public Property IsChangeOn_FeatureComments_Reason As String
        Get
            ' Each reason becomes one line; for example, setting "a" then "b" reads back as "a" &
            ' vbCrLf & "b".
            Return String.Join(vbCrLf, _IsChangeOn_FeatureComments_Reason)
        End Get
        Set
            ' Assigning Nothing or "" empties the list; any other value is appended rather than
            ' replacing earlier ones.
            If String.IsNullOrEmpty(value) Then
                _IsChangeOn_FeatureComments_Reason.Clear()
            Else
                _IsChangeOn_FeatureComments_Reason.Add(value)
            End If
            OnPropertyChanged(NameOf(IsChangeOn_FeatureComments_Reason))
        End Set
    End Property


    Public Sub New(ByRef _ViewModel_CSVFeature As ViewModel_CSVFeature)
        Try
            _VM_CSVFeature = _ViewModel_CSVFeature

        Catch ex As Exception
            CustomMessageBox.Show($"{ex.Message}",
                                  "ViewModel_BMWIppChanges - Sub New()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Warning)
        End Try

    End Sub

#Region "DefEvent_PropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class
End Namespace
