' Holds the feature-and-operation items chosen as setting points and shows them as a docked
' AvalonDock pane, with change notification on each pane and selection property. The InsertItem
' and RemoveItem overrides keep each item's StatusEinstellpunktView and the HasItems,
' HasMarkedItems and HasSelectedItems flags in step with the list contents. The PCD application,
' part program and command collection fields are handed to ClsWritePCDCommands.InitializePCD in
' the constructor and again on every removal; removal and the double-click command then read
' i_Cmds to find part program commands for an item. Exceptions in the constructor, the overrides
' and the commands are shown in a CustomMessageBox instead of being rethrown.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input

Imports Common.BasisKlassen.RelayCommand
Imports Common.WpfCustomControlLib
Imports System.Runtime.CompilerServices
Imports System.ComponentModel.Design
Imports System.Globalization
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Common.MTObservableCollection

Namespace ViewModel

  <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Bindable(True)>
  Public Class ViewModel_Einstellpunkte : Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Implements AvalonDock.Presentation.ViewModel.IAvalonPane

#Region "Fields"

    ''' <summary>
    ''' Workspace presenter; its VM_AvalonWorkspace._files collection is where the close command
    ''' removes this pane.
    ''' </summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    ''' <summary>
    ''' Created in the parameterized constructor from the same presenter and used by RemoveItem to
    ''' call InitializePCD again.
    ''' </summary>
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands

    ''' <summary>
    ''' PCD handles shared by the constructor, RemoveItem and the double-click handler; they are
    ''' always passed to InitializePCD, and code that reads i_Cmds first checks it for Nothing.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    Private i_Cmd As PCDLRN.Command

#End Region

#Region "C'tors"
    Public Sub New()
      ' Nur für den Designer
    End Sub

    ''' <summary>
    ''' Stores the presenter, sets the localized title and icon, then creates WritePCDCommands with
    ''' that presenter before calling InitializePCD. If any step throws, the message is shown and
    ''' the later steps are skipped, so the readonly fields can stay Nothing.
    ''' </summary>
    Public Sub New(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)
      Try
        Me.CSVFeaturesPresenter = VM_CSVFeatures
        _Title = ViewModel.Services.MiscViewModelLocalization.GetString("DocumentContent_Einstellpunkte_Title")
        IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Einstellpunkt.png"))

        WritePCDCommands = New ClsWritePCDCommands(VM_CSVFeatures)
        WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, Me.CSVFeaturesPresenter)
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message,
        "ViewModel_Einstellpunkte - New()",
        MessageBoxButton.OK,
        MessageBoxImage.Warning)
      End Try
    End Sub

#End Region

#Region "Properties"

    Public Enum ENUM_VECTORAXIS
      X = 0
      Y = 1
      Z = 2
      FEATUREWISE = 3
    End Enum

    Public Enum ENUM_ALIGNMENTTYPE
      VECTORBESTFIT = 0
      RPS = 1
    End Enum

    ''' <summary>
    ''' Raises PropertyChanged on every set, even when the same item is assigned again.
    ''' </summary>
    Private _SelectedItem As ViewModel_FeatureAndOperation
    Property SelectedItem As ViewModel_FeatureAndOperation
      Get
        Return _SelectedItem
      End Get
      Set(ByVal value As ViewModel_FeatureAndOperation)
        _SelectedItem = value
        OnPropertyChanged(New PropertyChangedEventArgs("SelectedItem"))
      End Set
    End Property

    ''' <summary>
    ''' Recomputed only by InsertItem and RemoveItem; setting it directly does not change the list.
    ''' </summary>
    Protected _HasItems As Boolean
    Public Overloads Property HasItems As Boolean
      Get
        Return _HasItems
      End Get
      Set(ByVal value As Boolean)
        _HasItems = value
        OnPropertyChanged(New PropertyChangedEventArgs("HasItems"))
      End Set
    End Property

    Protected _HasSelectedItems As Boolean
    Public Overloads Property HasSelectedItems As Boolean
      Get
        Return _HasSelectedItems
      End Get
      Set(ByVal value As Boolean)
        _HasSelectedItems = value
        OnPropertyChanged(New PropertyChangedEventArgs("HasSelectedItems"))
      End Set
    End Property

    Protected _HasMarkedItems As Boolean
    Public Overloads Property HasMarkedItems As Boolean
      Get
        Return _HasMarkedItems
      End Get
      Set(ByVal value As Boolean)
        _HasMarkedItems = value
        OnPropertyChanged(New PropertyChangedEventArgs("HasMarkedItems"))
      End Set
    End Property

    ''' <summary>
    ''' Starts as an empty collection; replacing it through the setter raises PropertyChanged for
    ''' bindings.
    ''' </summary>
    Protected _SelectedFixturingItems As New MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Property SelectedFixturingItems As MTObservableCollection(Of ViewModel_FeatureAndOperation)
      Get
        Return _SelectedFixturingItems
      End Get
      Set(ByVal value As MTObservableCollection(Of ViewModel_FeatureAndOperation))
        _SelectedFixturingItems = value
        OnPropertyChanged(New PropertyChangedEventArgs("SelectedFixturingItems"))
      End Set
    End Property
#End Region

#Region "Befehle der View-Controls"

    ''' <summary>
    ''' An item whose alignment status view is selected for creating an alignment is dropped without
    ''' error or notification, so one feature cannot sit in both lists at once. A Nothing item
    ''' throws on this check, and the outer Catch reports it.
    ''' </summary>
    Protected Overrides Sub InsertItem(index As Integer, item As ViewModel_FeatureAndOperation)
      Try
        If item.StatusAlignmentFeatureView IsNot Nothing AndAlso item.StatusAlignmentFeatureView.IsSelectedToCreateAnAlignment Then
          Return
        End If

        Try
          MyBase.InsertItem(index, item)
          ' A new status view is attached after the base insert, so it replaces any earlier view
          ' the item carried.
          item.StatusEinstellpunktView = New ViewModel_StatusEinstellpunkt(item)
          item.StatusEinstellpunktView.IsSelectedInEinstellpunkte = True

          ' The base insert has just succeeded, so Count is at least 1 here and HasItems ends up
          ' True.
          If MyBase.Count > 0 Then
            Me.HasItems = True
          Else
            Me.HasItems = False
          End If

          ' The flag becomes True at the first marked item and stops there; each unmarked item
          ' before it sets False. For example, [unmarked, marked] gives False and then True, and a
          ' list with no marked item ends False.
          For Each itm In Me
            If itm.IsMarkedForWriteIt Then
              Me.HasMarkedItems = True
              Exit For
            End If
            Me.HasMarkedItems = False
          Next

        Catch ex As Exception
          Dim strMethodeName As String = String.Format("{0} - {1}()", "ViewModel_Einstellpunkte", "InsertItem")

          CustomMessageBox.Show(ex.Message, strMethodeName, System.Windows.MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
      Catch ex As Exception
        Dim strMethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}",
                                                   "ViewModel_Einstellpunkte",
                                                   "InsertItem")

        CustomMessageBox.Show(ex.Message, strMethodeName, System.Windows.MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
      Dim item As ViewModel_FeatureAndOperation

      Try
        ' The item is read before the base removal, because the index is no longer valid for it
        ' afterwards.
        item = Me.Items(index)
        MyBase.RemoveItem(index)
        item.StatusEinstellpunktView.IsSelectedInEinstellpunkte = False

        WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter)

        If i_Cmds IsNot Nothing Then
          ' The command is looked up by the item ID plus "PO_N", so ID "P12" gives the key
          ' "P12PO_N". When that command is found, the item's IsVectorPointAlreadyPresentInPP is
          ' set to False.
          i_Cmd = i_Cmds.Item(item.ID & "PO_N")
          If i_Cmd IsNot Nothing Then
            item.IsVectorPointAlreadyPresentInPP = False
          End If
        End If

        ' An empty list resets all three flags here, because the two loops below do not run on an
        ' empty collection and would leave the old values.
        If MyBase.Count > 0 Then
          Me.HasItems = True
        Else
          Me.HasItems = False
          Me.HasMarkedItems = False
          Me.HasSelectedItems = False
        End If

        ' Reuses the local item as the loop variable, so the removed item is no longer referenced
        ' after this point.
        For Each item In Me

          If item.IsMarkedForWriteIt Then
            Me.HasMarkedItems = True
            Exit For
          End If

          Me.HasMarkedItems = False

        Next

        For Each item In Me

          ' HasSelectedItems is True if any remaining item has at least one of IsAln_fx, IsAln_fy
          ' or IsAln_fz set. It uses the same first-match exit as the marked-item loop.
          If item.IsAln_fx = True Or item.IsAln_fy = True Or item.IsAln_fz = True Then
            Me.HasSelectedItems = True
            Exit For
          End If

          Me.HasSelectedItems = False

        Next


      Catch ex As Exception
        Dim strMethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}",
                                                     "ViewModel_Einstellpunkte",
                                                     "RemoveItem")

        CustomMessageBox.Show(ex.Message, strMethodeName, System.Windows.MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

    End Sub

    Protected _CommandMouseDoubleClick As RelayCommand
    Public ReadOnly Property CommandMouseDoubleClick As RelayCommand
      Get
        ' The command is created lazily on first access and then reused; CanExecute always returns
        ' True.
        If _CommandMouseDoubleClick Is Nothing Then
          _CommandMouseDoubleClick = New RelayCommand(AddressOf OnCommandMouseDoubleClick,
                                                      Function() True)
        End If
        Return _CommandMouseDoubleClick
      End Get
    End Property
    ''' <summary>
    ''' The parameter is the item that was double-clicked, passed in as the command parameter.
    ''' </summary>
    Private Sub OnCommandMouseDoubleClick(ByVal FeatAndOprPresenter As ViewModel_FeatureAndOperation)
      Dim strMethodeName As String = String.Format("{0} - {1}",
                                                   "ViewModel_Einstellpunkte",
                                                   "CommandMouseDoubleClick")
      Try

        ' This local hides the i_Cmd field, so the field keeps the value RemoveItem last gave it.
        Dim i_Cmd As PCDLRN.ICommand


        ' With no command collection, nothing can be looked up, so the handler returns silently.
        If i_Cmds Is Nothing Then
          Return
        End If

        i_Cmd = ClsGiveMe.VectorPointCommandFromPP(i_Cmds, FeatAndOprPresenter)

        ' The null-conditional call skips the dialog when the lookup returns Nothing.
        i_Cmd?.Dialog()

      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

    Protected _Command_CloseDocument As RelayCommand
    Public ReadOnly Property Command_CloseDocument As RelayCommand
      Get
        If _Command_CloseDocument Is Nothing Then
          _Command_CloseDocument = New RelayCommand(AddressOf OnCommand_CloseDocument,
                                                Function() True)
        End If
        Return _Command_CloseDocument
      End Get
    End Property
    Private Sub OnCommand_CloseDocument()
      Try
        ' Clears each item's status view before the pane leaves the workspace, so items no longer
        ' point to this pane's status.
        For Each innerItem As ViewModel_FeatureAndOperation In Me
          innerItem.StatusEinstellpunktView = Nothing
        Next
        CSVFeaturesPresenter.VM_AvalonWorkspace._files.Remove(Me)
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message,
                              "ViewModel_AlignmentFeatures - Command_CloseDocument()",
                              MessageBoxButton.OK,
                              MessageBoxImage.Warning)
      End Try
    End Sub

#End Region

#Region "Implementation of AvalonDock_Presentation.ViewModel"
    ''' <summary>
    ''' Plain auto-properties with no change notification, unlike the properties below.
    ''' </summary>
    Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId
    Public Property IconSource As ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource

    Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
      Get
        Return _IsSelected
      End Get
      Set(ByVal value As Boolean)
        _IsSelected = value
        OnPropertyChanged(New PropertyChangedEventArgs("IsSelected"))
      End Set
    End Property
    Private _IsSelected As Boolean
    Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
      Get
        Return _IsActive
      End Get
      Set(ByVal value As Boolean)
        _IsActive = value
        OnPropertyChanged(New PropertyChangedEventArgs("IsActive"))
      End Set
    End Property
    Private _IsActive As Boolean

    ''' <summary>
    ''' "Funktionsmasse" is kept only by the designer constructor; the other constructor replaces it
    ''' with the localized title.
    ''' </summary>
    Protected _Title As String = "Funktionsmasse"
    Public Overloads Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
      Get
        Return _Title
      End Get
      Set(ByVal value As String)
        _Title = value
        OnPropertyChanged(New PropertyChangedEventArgs("Title"))
      End Set
    End Property

    ''' <summary>
    ''' The pane can be closed by default; Command_CloseDocument does the actual removal from the
    ''' workspace.
    ''' </summary>
    Protected _CanClose As Boolean = True
    Public Overloads Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
      Get
        Return _CanClose
      End Get
      Set(ByVal value As Boolean)
        _CanClose = value
        OnPropertyChanged(New PropertyChangedEventArgs("CanClose"))
      End Set
    End Property

    ''' <summary>
    ''' The pane starts hidden until the workspace sets IsVisible.
    ''' </summary>
    Protected _IsVisible As Boolean = False
    Public Overloads Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
      Get
        Return _IsVisible
      End Get
      Set(value As Boolean)
        _IsVisible = value

        OnPropertyChanged(New PropertyChangedEventArgs("IsVisible"))
      End Set
    End Property
#End Region

  End Class

End Namespace
