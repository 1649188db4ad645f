' Represents one distance inside a ViewModel_Funktionsmass, defined by two measuring points that
' live in the parent's flat Messpunkte list rather than in this object. A distance at position i
' in the parent's VM_Distanzen owns entries 2*i and 2*i+1. Every access recomputes i with IndexOf,
' so removing or reordering distances shifts which points each one reads. The two assign commands
' open a Window_PCDCommands dialog, and on confirmation they store the selected PCD command as
' point 1 or 2. Setters raise PropertyChanged and call the parent's Verify_IsWritable.
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports System.ComponentModel
Imports System.Windows

Namespace ViewModel
  Public Class ViewModel_Distanz
    Implements INotifyPropertyChanged

#Region "fields"
    Protected _Command_AssignMesspunkt_1 As RelayCommand.RelayCommand
    Protected _Command_AssignMesspunkt_2 As RelayCommand.RelayCommand
    ''' <summary>
    ''' Taken from the parent chain at construction; it supplies the command list shown in the
    ''' assign dialogs.
    ''' </summary>
    Private _VM_CSVFeatures As ViewModel_CSVFeatures
#End Region

#Region "shadowed Properties"
    Protected _VM_Funktionsmass As ViewModel_Funktionsmass
    Protected _ID As String

    Public Property VM_CSVFeatures() As ViewModel_CSVFeatures
      Get
        Return _VM_CSVFeatures
      End Get
      Set
        _VM_CSVFeatures = Value
      End Set
    End Property
#End Region

#Region "Constructers and intializer"

    Public Sub New(ByRef VM_Funktionsmass As ViewModel_Funktionsmass, ByVal ID As String)
      Me._VM_Funktionsmass = VM_Funktionsmass
      _VM_CSVFeatures = VM_Funktionsmass.VM_Funktionsmasse.VM_CSVFeatures
      Me._ID = ID

      ' VM_Distanzen.Count is read while this distance is not yet in that list, so IndexOf(Me) in
      ' the setters returns -1. The two assignments below therefore store nothing in Messpunkte,
      ' but they still call Verify_IsWritable and raise PropertyChanged.
      Dim index As Integer = VM_Funktionsmass.VM_Distanzen.Count
      VM_Messpunkt_1 = VM_Funktionsmass.Messpunkte.Item(index)
      VM_Messpunkt_2 = VM_Funktionsmass.Messpunkte.Item(index + 1)
    End Sub
#End Region


    Public Property VM_Funktionsmass() As ViewModel_Funktionsmass
      Get
        Return _VM_Funktionsmass
      End Get
      Set(ByVal value As ViewModel_Funktionsmass)
        _VM_Funktionsmass = value
        OnPropertyChanged("VM_Funktionsmass")
      End Set
    End Property
    Public Property ID() As String
      Get
        Return _ID
      End Get
      Set(ByVal value As String)
        _ID = value
        OnPropertyChanged("ID")
      End Set
    End Property

    ''' <summary>
    ''' Example: the distance at index 2 of VM_Distanzen reads Messpunkte(4) as point 1 and
    ''' Messpunkte(5) as point 2. The getter does not check for -1, so this distance must be in
    ''' VM_Distanzen.
    ''' </summary>
    Public Property VM_Messpunkt_1() As ViewModel_CSVFeature
      Get
        Dim index As Integer = VM_Funktionsmass.VM_Distanzen.IndexOf(Me)
        Return VM_Funktionsmass.Messpunkte.Item(2 * index)
      End Get
      Set(ByVal value As ViewModel_CSVFeature)
        Dim index As Integer = VM_Funktionsmass.VM_Distanzen.IndexOf(Me)
        ' A distance not yet in VM_Distanzen skips the store, yet the parent check and
        ' notification below still run.
        If index <> -1 Then
          VM_Funktionsmass.Messpunkte.Item(2 * index) = value
        End If
        VM_Funktionsmass.Verify_IsWritable()
        OnPropertyChanged("VM_Messpunkt_1")
      End Set
    End Property
    Public Property VM_Messpunkt_2() As ViewModel_CSVFeature
      Get
        Dim index As Integer = VM_Funktionsmass.VM_Distanzen.IndexOf(Me)
        Return VM_Funktionsmass.Messpunkte.Item(2 * index + 1)
      End Get
      Set(ByVal value As ViewModel_CSVFeature)
        Dim index As Integer = VM_Funktionsmass.VM_Distanzen.IndexOf(Me)
        If index <> -1 Then
          VM_Funktionsmass.Messpunkte.Item(2 * index + 1) = value
        End If
        VM_Funktionsmass.Verify_IsWritable()
        OnPropertyChanged("VM_Messpunkt_2")
      End Set
    End Property

    Public ReadOnly Property Command_AssignMesspunkt_1() As RelayCommand.RelayCommand
      Get
        If _Command_AssignMesspunkt_1 Is Nothing Then
          ' Created once on first read and then kept; it can always execute.
          _Command_AssignMesspunkt_1 = New RelayCommand.RelayCommand(AddressOf Exec_AssignMesspunkt_1, Function() True)
        End If
        Return _Command_AssignMesspunkt_1
      End Get
    End Property
    Public ReadOnly Property Command_AssignMesspunkt_2() As RelayCommand.RelayCommand
      Get
        If _Command_AssignMesspunkt_2 Is Nothing Then
          _Command_AssignMesspunkt_2 = New RelayCommand.RelayCommand(AddressOf Exec_AssignMesspunkt_2, Function() True)
        End If
        Return _Command_AssignMesspunkt_2
      End Get
    End Property


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Overridable Sub OnPropertyChanged(ByVal propertyName As String)
      ' Raised synchronously on the calling thread; RaiseEvent does nothing when no handler is
      ' attached.
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Private Sub Exec_AssignMesspunkt_1()
      Try
        Dim win = New Window_PCDCommands(VM_CSVFeatures.VM_PCDCommands)
        win.ShowDialog()
        ' The point changes only when the dialog closes with DialogResult True and a command is
        ' selected. Cancelling leaves the point as it was.
        If win.DialogResult.HasValue = True Then
          If win.DialogResult.Value = True Then
            If VM_CSVFeatures.VM_PCDCommands.SelectedItem IsNot Nothing Then
              VM_Messpunkt_1 = VM_CSVFeatures.VM_PCDCommands.SelectedItem.Convert_ToViewModel_CSVFeature
              ' Reads back through the getter, so these calls act on the feature just stored at 2
              ' * index.
              VM_Messpunkt_1.IsSelectableByUser = True
              VM_Messpunkt_1.Create_IDFullName()
              Dim index As Integer = 2 * VM_Funktionsmass.VM_Distanzen.IndexOf(Me)
              VM_Funktionsmass.Messpunkte.Item(index) = VM_Messpunkt_1
            End If
          End If
        End If
        ' Written whether or not the dialog was confirmed.
        Trace.WriteLine("Command_AssignMesspunkt_1")
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Command_AssignMesspunkt_1()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
      End Try
    End Sub
    Private Sub Exec_AssignMesspunkt_2()
      Try
        Dim win = New Window_PCDCommands(VM_CSVFeatures.VM_PCDCommands)
        win.ShowDialog()
        If win.DialogResult.HasValue = True Then
          If win.DialogResult.Value = True Then
            If VM_CSVFeatures.VM_PCDCommands.SelectedItem IsNot Nothing Then
              VM_Messpunkt_2 = VM_CSVFeatures.VM_PCDCommands.SelectedItem.Convert_ToViewModel_CSVFeature
              VM_Messpunkt_2.IsSelectableByUser = True
              VM_Messpunkt_2.Create_IDFullName()
              ' The second point sits one slot after the first, for example Messpunkte(3) for the
              ' distance at index 1.
              Dim index As Integer = 2 * VM_Funktionsmass.VM_Distanzen.IndexOf(Me) + 1
              VM_Funktionsmass.Messpunkte.Item(index) = VM_Messpunkt_2
            End If
          End If
        End If
        Trace.WriteLine("Command_AssignMesspunkt_2")
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Command_AssignMesspunkt_2()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
      End Try
    End Sub
  End Class
End Namespace
