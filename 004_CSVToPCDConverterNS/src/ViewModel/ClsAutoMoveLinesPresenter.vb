' Holds the auto-move line presenters as an observable collection and wraps it in a
' ListCollectionView that a WPF view can bind to. The bulk commands pass the work on to each
' line's own write or delete command. Clearing empties the collection and then refreshes the view.
' Every command is bracketed by a wait cursor and an arrow cursor, each sent as a SwitchCursor
' message. Errors in the list constructor, the cursor switch and ClearAll are caught and shown in
' a warning message box instead of propagating.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports AvalonDock.Layout
Imports Common.BasisKlassen.DateHelper
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.Messages
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel

    Public Class ClsAutoMoveLinesPresenter
        Inherits ObservableCollection(Of ClsAutoMoveLinePresenter)

        Private Const ConstClassName As String = "ClsAutoMoveLinesPresenter"

        Private WrittenPoints As New List(Of Common.PCDWrapper.ClsUID)

        Private MessageListener As Object = New ClsMessageListener


        ''' <summary>
        ''' Only the list constructor assigns this, so an instance built with the parameterless
        ''' constructor has no view and the property returns Nothing.
        ''' </summary>
        Private _LCVAutoMoveLines As ListCollectionView
        Public ReadOnly Property LCVAutoMoveLines As ListCollectionView
            Get
                Return _LCVAutoMoveLines
            End Get
        End Property

        ''' <summary>
        ''' Leaves the collection empty and the view unset.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(_Lines As List(Of ClsAutoMoveLinePresenter))

            Dim MethodeName As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")

            Try

                For Each NextLine In _Lines

                    Add(NextLine)
                    ' Numbering is one-based, so the third line of the input gets IndexInList 3.
                    ' IndexOf returns the first match, so a presenter instance listed twice gets
                    ' the position of its first occurrence both times.
                    NextLine.IndexInList = _Lines.IndexOf(NextLine) + 1

                Next

                ' The view is created only after all lines are added. If adding throws, the
                ' collection keeps the lines added so far and the view stays Nothing.
                _LCVAutoMoveLines = New ListCollectionView(Me)

            Catch ex As Exception

                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

        End Sub


        Public Function FindHighestPoint(_Richtung As Vektor3) As ClsAutoMoveVectorPointPresenter

            Dim MethodeName As String = String.Format("{0} - {1}", ConstClassName, "FindHighestPoint")

            Dim FoundPoint As ClsAutoMoveVectorPointPresenter = Nothing

            Return FoundPoint

        End Function


#Region "Commands"


        'ClearAll
        Private _Command_ClearListWithLines As Common.Helper.nRelayCommand.RelayCommand

        Public ReadOnly Property Command_ClearListWithLines As Common.Helper.nRelayCommand.RelayCommand
            Get

                ' The command is created lazily on first access, so every binding receives the
                ' same instance.
                If _Command_ClearListWithLines Is Nothing Then
                    _Command_ClearListWithLines = New Common.Helper.nRelayCommand.RelayCommand(AddressOf Execute_Command_ClearListWithLines, AddressOf CanExecute_Command_ClearListWithLines)
                End If

                Return _Command_ClearListWithLines

            End Get
        End Property

        Private Sub Execute_Command_ClearListWithLines()
            SwitchTheCursor(Cursors.Wait)
            Trace.WriteLine($"{NameOf(Command_ClearListWithLines)} : {GetFormattedTime()}")

            ' Clear removes the line presenters themselves, not just their contents. The
            ' null-conditional refresh covers instances built without a view.
            Me.Clear()
            LCVAutoMoveLines?.Refresh()
            Trace.WriteLine($"{NameOf(Command_ClearListWithLines)} Done at : {GetFormattedTime()}")
            SwitchTheCursor(Cursors.Arrow)
        End Sub

        Private Function CanExecute_Command_ClearListWithLines() As Boolean

            ' The command is enabled only while at least one line is present, so an empty list
            ' disables the clear button.
            Dim ReturnValue As Boolean = Me.Count > 0

            Return ReturnValue

        End Function


        'WriteMoveVectors
        Private _Command_WriteMoveLines As Common.Helper.nRelayCommand.RelayCommand

        Public ReadOnly Property Command_WriteMoveLines As Common.Helper.nRelayCommand.RelayCommand
            Get

                If _Command_WriteMoveLines Is Nothing Then
                    _Command_WriteMoveLines = New Common.Helper.nRelayCommand.RelayCommand(AddressOf Execute_Command_WriteMoveLines, AddressOf CanExecute_Command_WriteMoveLines)
                End If

                Return _Command_WriteMoveLines

            End Get
        End Property

        Private Sub Execute_Command_WriteMoveLines()
            SwitchTheCursor(Cursors.Wait)
            Trace.WriteLine($"{NameOf(Command_WriteMoveLines)} : {GetFormattedTime()}")

            For Each NextLine In Me
                ' Each line's command is run with a Nothing parameter, and its CanExecute is not
                ' consulted first.
                NextLine.Command_WriteMoveLine.Execute(Nothing)
            Next

            Trace.WriteLine($"{NameOf(Command_WriteMoveLines)} Done at : {GetFormattedTime()}")
            SwitchTheCursor(Cursors.Arrow)
        End Sub

        Private Function CanExecute_Command_WriteMoveLines() As Boolean

            Return Me.Count > 0

        End Function


        'DeleteMoveLines
        Private _Command_DeleteMoveLines As Common.Helper.nRelayCommand.RelayCommand

        Public ReadOnly Property Command_DeleteMoveLines As Common.Helper.nRelayCommand.RelayCommand
            Get

                If _Command_DeleteMoveLines Is Nothing Then
                    _Command_DeleteMoveLines = New Common.Helper.nRelayCommand.RelayCommand(AddressOf Execute_Command_DeleteMoveLines, AddressOf CanExecute_Command_DeleteMoveLines)
                End If

                Return _Command_DeleteMoveLines

            End Get
        End Property

        Private Sub Execute_Command_DeleteMoveLines()
            SwitchTheCursor(Cursors.Wait)
            Trace.WriteLine($"{NameOf(Command_DeleteMoveLines)} : {GetFormattedTime()}")

            For Each NextLine In Me
                ' The lines are processed in collection order, one after another, all inside the
                ' same wait-cursor bracket.
                NextLine.Command_DeleteMoveLine.Execute(Nothing)
            Next

            Trace.WriteLine($"{NameOf(Command_DeleteMoveLines)} Done at : {GetFormattedTime()}")
            SwitchTheCursor(Cursors.Arrow)
        End Sub

        Private Function CanExecute_Command_DeleteMoveLines() As Boolean

            Return Me.Count > 0

        End Function


#End Region

        ''' <summary>
        ''' The message goes through the shared weak-reference messenger, so this class holds no
        ''' reference to whatever changes the cursor. PumpEvents runs straight after sending, before
        ''' control returns to the caller's work.
        ''' </summary>
        Public Sub SwitchTheCursor(_Cursor As Cursor)
            Dim MethodeName As String = String.Format("{0} - {1}", ConstClassName, "SwitchTheCursor")
            Try
                Dim LocalMessage As New SwitchCursor(_Cursor)
                WeakReferenceMessenger.Default.Send(LocalMessage)
                PumpEvents()
            Catch ex As Exception

                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try
        End Sub

        ''' <summary>
        ''' Unlike the clear command, this keeps every line in the collection and empties only each
        ''' line's WCommands.
        ''' </summary>
        Public Sub ClearAll()

            Dim MethodeName As String = String.Format("{0} - {1}", ConstClassName, "ClearAll")

            Try

                For Each NextLine In Me
                    NextLine.WCommands.Clear()
                Next

            Catch ex As Exception

                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

        End Sub

    End Class

End Namespace
