Imports CommunityToolkit.Mvvm.ComponentModel
Imports PCDLRN
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.Messages
Imports System.Collections.ObjectModel
Imports System.Windows.Data
Imports Common.Helper
Imports Common.WpfCustomControlLib
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CommunityToolkit.Mvvm.Input
Imports CommunityToolkit.Mvvm.Messaging
Imports System.Collections.Generic
Imports Common.PCDWrapper
Imports System.Windows

Namespace ViewModel

	Public Class ClsListCollectionViewPresenter
		Inherits ObservableObject

#Region "Private Constants"
		Private Const ConstClassName As String = "ClsListCollectionViewPresenter"
#End Region ' Private Constants
#Region "Events"
		Public Delegate Sub IsSentKeysFromCodeDelegate(ByVal _IsSentKeysFromCode As Boolean, ByVal _WCmd As ClsCommandWrapper)
		Public Delegate Sub SelectedItemChangedDelegate(ByVal sender As ClsListCollectionViewPresenter, ByVal selected As ClsWrappedCommandPresenter)
		''' <summary>
		''' These events are Shared, so every instance raises the same event. Handlers tell the
		''' lists apart by sender or by the wrapper.
		''' </summary>
		Public Shared Event IsSentKeysFromCode As IsSentKeysFromCodeDelegate
		Public Shared Event SelectedItemChanged As SelectedItemChangedDelegate
#End Region

#Region "Private Properties"
		Private ObservableCollectionWrappedCommandPresenter As ObservableCollection(Of ClsWrappedCommandPresenter)
		Private ReadOnly MessageListener As ClsMessageListener
		Private ReadOnly MessprogrammPresenter As ClsAktivesMessprogrammPresenter
		Private ReadOnly WorkspacePresenter As ViewModel_Workspace
#End Region ' Private Properties

#Region "Properties"
		Private _IsInTestViewConfiguration As Boolean
		Public ReadOnly Property IsInTestViewConfiguration As Boolean
			Get
				Return _IsInTestViewConfiguration
			End Get

		End Property
		Private _LCV As ListCollectionView
		Property LCV As ListCollectionView
			Get
				Return _LCV
			End Get
			Set(ByVal value As ListCollectionView)
				_LCV = value
				OnPropertyChanged("LCV")
			End Set

		End Property

		Private _SelectedItems As IList(Of ClsWrappedCommandPresenter)

		Public Property SelectedItems As IList(Of ClsWrappedCommandPresenter)
			Get
				Return _SelectedItems
			End Get
			Set(ByVal value As IList(Of ClsWrappedCommandPresenter))
				_SelectedItems = value
			End Set
		End Property

		Private _SelectedItem As ClsWrappedCommandPresenter
		Property SelectedItem As ClsWrappedCommandPresenter
			Get
				Return _SelectedItem
			End Get
			Set(ByVal value As ClsWrappedCommandPresenter)
				Dim MethodenName As String = String.Format("{0} - {1} (Set)", ConstClassName, "SelectedItem")
				' Wenn das Item auf Nothing gesetzt wird, ist die Collection leer
				' Das KoWi_ResetView wurde bereit zweimal durchlaufen
				' Daher sollte auch das SelectedItemChangedEvent nicht mehr ausgelöst werden.
				' denn das solle Event führt zu einem KoWi_ResetView, das Event wird bei der Änderung
				' der Selektion in der Liste ausgelöst
				If value Is Nothing Then
					' Nothing raises the events only on a real change from an item to Nothing. A
					' second reset on an empty list then stays silent and cannot start the reset
					' again through SelectedItemChanged.
					If Not _SelectedItem Is Nothing Then
						_SelectedItem = Nothing
						RaiseEvent SelectedItemChanged(Me, Nothing)
						OnPropertyChanged("SelectedItem")
					End If
				Else
					Try
						' The wrapper is rebuilt from the command behind its UID so the details
						' show current data. On failure the old wrapper stays and the error is
						' only traced.
						Dim refreshedWrapper As ClsCommandWrapper = TryBuildRefreshedWrapper(value.WrappedCommand)
						If refreshedWrapper IsNot Nothing Then
							value.WrappedCommand = refreshedWrapper
						End If
					Catch ex As Exception
						Trace.WriteLine(String.Format("{0}: Snapshot-Refresh fehlgeschlagen: {1}", MethodenName, ex.Message))
					End Try
					_SelectedItem = value
					' Ein Selected Item wurde neu zugewiesen
					If IsInSyncWithCursorInMeasurementRoutine Then
						Dim wCmd As ClsCommandWrapper = value.WrappedCommand
						If wCmd IsNot Nothing Then
							With wCmd
								' The order matters: the insertion point moves first, then the
								' cursor. ReDraw runs only when SetCurrentCommand accepted the
								' command.
								.Commands.InsertionPointAfter(.Command)
								If .Commands.SetCurrentCommand(.Command) Then
									.Commands.CurrentCommand.ReDraw()
								End If
								' Keys are sent only by lists of type Features, and only when both
								' flags are on.
								If IsSentKeysForPathLinesFromCursor AndAlso CommandType = ENUM_COMMAND_TYPES.Features Then
									RaiseEvent IsSentKeysFromCode(True, wCmd)
								End If
								' Start and end are the same command, so the execution block
								' covers only the selected command.
								wCmd.Commands.Parent.SetExecutionBlock(.Command, .Command)
							End With
						End If

					End If
					' Raised on every non-Nothing assignment, even the same item again. This
					' repeats the refresh and the cursor sync, and listeners see the cursor
					' already moved.
					RaiseEvent SelectedItemChanged(Me, _SelectedItem)
					OnPropertyChanged("SelectedItem")
				End If
			End Set
		End Property

		''' <summary>
		''' Returns Nothing when there is no UID or no command, or when building fails; callers then
		''' keep the old wrapper. The command comes from Uid.Cmd and not from the old wrapper.
		''' </summary>
		Private Function TryBuildRefreshedWrapper(ByVal oldWrapper As ClsCommandWrapper) As ClsCommandWrapper
			Dim MethodenName As String = String.Format("{0} - {1}", ConstClassName, "TryBuildRefreshedWrapper")

			Try
				If oldWrapper Is Nothing Then
					Return Nothing
				End If
				If oldWrapper.Uid Is Nothing Then
					Return Nothing
				End If
				If oldWrapper.Uid.Cmd Is Nothing Then
					Return Nothing
				End If

				Dim cmd As Command = oldWrapper.Uid.Cmd
				Dim cmds As Commands = oldWrapper.Commands
				Dim oldPP As ClsPPWrapper = oldWrapper.WPP
				Dim uid As ClsUID = oldWrapper.Uid
				Dim idx As Integer = oldWrapper.I

				Dim newWrapper As ClsCommandWrapper
				' The constructor is chosen by which parts exist: program wrapper with command
				' list, command list only, or UID only.
				If oldPP IsNot Nothing AndAlso cmds IsNot Nothing Then
					newWrapper = New ClsCommandWrapper(oldPP, cmd, cmds, idx, uid, Nothing)
				ElseIf cmds IsNot Nothing Then
					newWrapper = New ClsCommandWrapper(cmd, cmds, idx, uid)
				Else
					newWrapper = New ClsCommandWrapper(cmd, uid)
				End If

				' Copied back when the chosen constructor left WPP unset, so the refreshed wrapper
				' keeps its program.
				If newWrapper.WPP Is Nothing AndAlso oldPP IsNot Nothing Then
					newWrapper.WPP = oldPP
				End If

				' Copied because these values are held on the wrapper and not taken from the
				' command.
				newWrapper.AlignmentIDFromWrappedCommands = oldWrapper.AlignmentIDFromWrappedCommands
				newWrapper.BelongingGroup = oldWrapper.BelongingGroup

				Return newWrapper
			Catch ex As Exception
				Trace.WriteLine(String.Format("{0}: {1}", MethodenName, ex.Message))
				Return Nothing
			End Try
		End Function
		Private _IsVisible As Boolean = True
		Property IsVisible As Boolean
			Get
				Return _IsVisible
			End Get
			Set(ByVal value As Boolean)
				' Raised only on a real change, so toggling to the same value does not trigger
				' bindings.
				If (_IsVisible <> value) Then
					_IsVisible = value
					OnPropertyChanged("IsVisible")
				End If
			End Set
		End Property
		Private _DataGridSelectionMode As DataGridSelectionMode
		Public Property DataGridSelectionMode() As System.Windows.Controls.DataGridSelectionMode
			Get
				Return _DataGridSelectionMode
			End Get
			Set(value As System.Windows.Controls.DataGridSelectionMode)
				_DataGridSelectionMode = value
				OnPropertyChanged("DataGridSelectionMode")
			End Set
		End Property

		Private _IsInSyncWithCursorInMeasurementRoutine As Boolean

		''' <summary>
		''' Zyklus für die Folge des Meßcursors bekommen
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property IsInSyncWithCursorInMeasurementRoutine As Boolean
			Get
				Return _IsInSyncWithCursorInMeasurementRoutine
			End Get
			Set(ByVal value As Boolean)
				_IsInSyncWithCursorInMeasurementRoutine = value
				OnPropertyChanged("IsInSyncWithCursorInMeasurementRoutine")
			End Set
		End Property

		Private _IsSentKeysForPathLinesFromCursor As Boolean

		''' <summary>
		''' Tastendrücke aus dem Programm an das Measurement-Routine senden, wenn in den Melßplatz umgeschaltet wird
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Property IsSentKeysForPathLinesFromCursor As Boolean
			Get
				Return _IsSentKeysForPathLinesFromCursor
			End Get
			Set(ByVal value As Boolean)
				_IsSentKeysForPathLinesFromCursor = value
				OnPropertyChanged("IsSentKeysForPathLinesFromCursor")
			End Set
		End Property

		Private _CommandType As ENUM_COMMAND_TYPES
		Public Property CommandType As ENUM_COMMAND_TYPES
			Get
				Return _CommandType
			End Get
			Set(ByVal value As ENUM_COMMAND_TYPES)
				' The setter raises no change notification. Set it before the selection is used,
				' because SelectedItem checks it for Features.
				_CommandType = value
			End Set
		End Property 'CommandType
#End Region

#Region "COMMANDS"

#Region "New Wrapped Item"
		Private _Command_GotFocus As RelayCommand(Of RoutedEventArgs)
		Public ReadOnly Property Command_GotFocus As RelayCommand(Of RoutedEventArgs)
			Get
				If _Command_GotFocus Is Nothing Then
					_Command_GotFocus = New RelayCommand(Of RoutedEventArgs)(
					Sub(e As RoutedEventArgs)
					End Sub, Function() True)
				End If
				Return _Command_GotFocus
			End Get

		End Property
#End Region ' New Wrapped Item

#Region "KoWi_ToggleVisibility"
		''' <summary>
		''' Blendet CheckBox Spalten ein und aus
		''' </summary>
		''' <remarks></remarks>
		Private _Command_ToggleVisibility As RelayCommand
		Public ReadOnly Property Command_ToggleVisibility() As RelayCommand
			Get
				If _Command_ToggleVisibility Is Nothing Then
					_Command_ToggleVisibility = New RelayCommand(
					Sub()
						IsVisible = Not IsVisible
					End Sub)
				End If

				Return _Command_ToggleVisibility
			End Get

		End Property
#End Region ' KoWi_ToggleVisibility

#Region "Command_RemoveItem"
		''' <summary>
		''' Entfernt das selektierte Item aus dem Messprogramm und aus der Liste
		''' </summary>
		Protected _Command_RemoveItem As nRelayCommand.RelayCommand
		Public ReadOnly Property Command_RemoveItem() As nRelayCommand.RelayCommand
			Get
				Dim MethodenName As String = String.Format("{0}- {1}", "ClsWrappedCommandPresenter", "Command_RemoveItem")
				If _Command_RemoveItem Is Nothing Then
					_Command_RemoveItem = New nRelayCommand.RelayCommand(
					Sub()
						Try
							Trace.WriteLine(String.Format("{0} - {1}", "Command_RemoveItem", "ClsWrappedCommandPresenter"))
							' Das Löschen eines Selektierten Items wird nur zugelassen, wenn es sich um
							' ein Item handelt
							SelectedItem.WrappedCommand.Remove()
							' Runs only if removing the command from the program did not throw, so
							' a failed delete leaves the row in place. The collection is the same
							' instance passed to the constructor, so the owner's list loses the
							' row as well.
							ObservableCollectionWrappedCommandPresenter.Remove(SelectedItem)

						Catch ex As Exception
							CustomMessageBox.Show(ex.Message, MethodenName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
						End Try

					End Sub, Function() SelectedItems.Count = 1)
				End If
				Return _Command_RemoveItem
			End Get
		End Property
#End Region ' Command_RemoveItem

#Region "Sigle Access"
		''' <summary>
		''' Aus Tests entstanden, mann sollte die Funkionalität nicht löschen
		''' </summary>
		Public Sub SwitchTheCursor(ByVal _Cursor As Cursor)
			Dim MethodenName As String = String.Format("{0} - {1}", ConstClassName, "SwitchTheCursor")

			Try
				Dim msg As SwitchCursor = New SwitchCursor(_Cursor)
				' WeakReferenceMessenger holds its recipients weakly. If nobody is registered for
				' SwitchCursor, the send does nothing.
				WeakReferenceMessenger.Default.Send(msg)
			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, MethodenName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
			End Try
		End Sub


#End Region 'Single Access

#End Region 'COMMANDS

#Region "Constructor"

		''' <summary>
		''' Leaves the collection, LCV and SelectedItems unset. Removal and selection sync need the
		''' other constructor.
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' Erzeugt eine Instanz sie funktionert nur mit Klassen die vom Typ BasisKlasse sind.
		''' Da nur diese über die Eigenschaft ValueProperty verfügen.
		''' </summary>
		''' <param name="_MessprogrammPresenter">Die aktuelle Presenterinstanz aktives Messprogramm</param>
		''' <param name="_CommandType">Enum Datentyp EnUM_COMMAND_TYPES (hiermit wird der Observable Collection "Vergrössert"</param>
		''' <remarks></remarks>
		Sub New(ByVal _MessprogrammPresenter As ClsAktivesMessprogrammPresenter, ByVal _ObservableCollectionWrappedCommandPresenter As ObservableCollection(Of ClsWrappedCommandPresenter), ByVal _CommandType As ENUM_COMMAND_TYPES)
			Dim MethodenName As String = String.Format("{0} - Sub New()", ConstClassName)
			Try
				MessprogrammPresenter = _MessprogrammPresenter
				WorkspacePresenter = MessprogrammPresenter.WorkspacePresenter
				' Read once here; later changes in the workspace are not reflected.
				_IsInTestViewConfiguration = WorkspacePresenter.IsTestView
				Me.ObservableCollectionWrappedCommandPresenter = _ObservableCollectionWrappedCommandPresenter
				' The view wraps the caller's collection, so changes in either one show in both.
				Me.LCV = New ListCollectionView(Me.ObservableCollectionWrappedCommandPresenter)
				CommandType = _CommandType
				SelectedItems = New ObservableCollection(Of ClsWrappedCommandPresenter)

				' Wenn die DataGridSelectionMode über die Settings geändert wird.
				' Wird ein Message gefeuert, die von dieser Collection empfangen wird und auf den neuen Modus reagiert
				' Instanzen kann bereits die Listen InfoView angezeigt werden (Test-Design08)
				AddHandler ClsAktivesMessprogrammPresenter.SelectionModeChanged, AddressOf SelectionModeHasChanged

				' Wenn die InSyncMit Achse Verhalten über die Settings geändert wird.
				' Wird ein Message gefeuert, die von dieser Collection empfangen wird
				' Instanzen kann bereits die Listen InfoView angezeigt werden (Test-Design08)
				AddHandler ClsAktivesMessprogrammPresenter.IsInSyncWithCursorInMeasurementRoutineChanged, AddressOf IsInSyncWithCursorInMeasurementRoutineHasChanged

				' Wenn das Messprgramm von der Achse aus segementweise abgearbeitet wird, können
				' Kommandos und der PPStep gesendet werden. Hierüber kann der Besitzstand gehalten werden.
				AddHandler ClsAktivesMessprogrammPresenter.IsSentKeysPathLinesFromCursorChanged, AddressOf IsSentKeysPathLinesFromCursorHasChanged

			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, MethodenName, MessageBoxButton.OK, MessageBoxImage.Exclamation)

			End Try
		End Sub

		''' <summary>
		''' ' Wenn die DataGridSelectionMode über die Settings geändert wird.
		''' ' Wird ein Message gefeuert, die von dieser Collection empfangen wird
		''' ' Instanzen kann bereits die Listen InfoView angezeigt werden (Test-Design08)
		''' </summary>
		''' <param name="_SelectionMode"></param>
		''' <remarks></remarks>
		Private Sub SelectionModeHasChanged(ByVal _SelectionMode As DataGridSelectionMode)
			Dim MethodenName As String = String.Format("{0} - {1}", ConstClassName, "SelectionModeHasChanged")
			Try

				DataGridSelectionMode = _SelectionMode

			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, MethodenName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
			End Try
		End Sub
		''' <summary>
		''' ' Wenn die Synchronität der Achse über die Settings geändert wird.
		''' ' Wird ein Message gefeuert, die von dieser Collection empfangen wird
		''' ' die Inprozess cmds werden nach unten durchgereicht
		''' </summary>
		''' <param name="_IsInSyncWithCursorInMeasurementRoutine"></param>
		''' <remarks></remarks>
		Private Sub IsInSyncWithCursorInMeasurementRoutineHasChanged(ByVal _IsInSyncWithCursorInMeasurementRoutine As Boolean)
			Dim MethodenName As String = String.Format("{0} - {1}", ConstClassName, "IsInSyncWithCursorInMeasurementRoutineHasChanged")
			Try

				Me.IsInSyncWithCursorInMeasurementRoutine = _IsInSyncWithCursorInMeasurementRoutine

			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, MethodenName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
			End Try
		End Sub
		''' <summary>
		''' Tastendrücke aus dem Programm an das Measurement-Routine senden, wenn in den Melßplatz umgeschaltet wird
		''' die Inprozess cmds werden nach unten durchgereicht
		''' </summary>
		''' <param name="_IsSentKeysForPathLinesFromCursor"></param>
		''' <remarks></remarks>
		Private Sub IsSentKeysPathLinesFromCursorHasChanged(ByVal _IsSentKeysForPathLinesFromCursor As Boolean)
			Dim MethodenName As String = String.Format("{0} - {1}", ConstClassName, "IsSentKeysPathLinesFromCursorHasChanged")
			Try
				Me.IsSentKeysForPathLinesFromCursor = _IsSentKeysForPathLinesFromCursor
			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, MethodenName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
			End Try
		End Sub

#End Region ' Constructor
	End Class

End Namespace
