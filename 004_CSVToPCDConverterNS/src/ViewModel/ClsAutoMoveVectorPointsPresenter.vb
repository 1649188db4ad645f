' Keeps an observable list of vector point presenters and runs bulk actions over them: flagging
' the item whose point lies highest along a direction, writing every unwritten point and removing
' every written one. Both commands are built lazily on first access and then cached. The delete
' command relies on its can-execute check having run first, since that check fills the
' WrittenPoints list the delete loop reads. Errors in the plain methods end in a warning message
' box, not a rethrow.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports MessageBoxButton = System.Windows.MessageBoxButton
Imports MessageBoxImage = System.Windows.MessageBoxImage
Imports Common.BasisKlassen.DateHelper
Imports Common.Helper.nRelayCommand
Imports Common.Math.WAI
Imports Common.Math.WAI.Structures
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.Messages
Imports System.Runtime.CompilerServices
Imports CommunityToolkit.Mvvm.Messaging

Namespace ViewModel
  Public Class ClsAutoMoveVectorPointsPresenter : Inherits ObservableCollection(Of ClsAutoMoveVectorPointPresenter)

    ''' <summary>
    ''' Used as the prefix of the captions of the warning message boxes shown by this class.
    ''' </summary>
    Const ConstClassName As String = NameOf(ClsAutoMoveVectorPointsPresenter)


    ''' <summary>
    ''' Holds the UIDs of written commands; it is rebuilt on each can-execute check of the delete
    ''' command and read by that command's execute action.
    ''' </summary>
    Private WrittenPoints As New List(Of ClsUID)
    Private MessageListener = New ClsMessageListener
    Private _LabelComment As String
    Private _Command_WriteVectorPoints As RelayCommand
    Private _Command_DeleteVectorPoints As RelayCommand
    Public ReadOnly Property LabelComment As String
      Get
        Return _LabelComment
      End Get
    End Property

    Public Sub New()
    End Sub
    Public Sub New(_LabelComment As String)

      Dim CurrentMethodName As String = $"{ConstClassName} - Sub New()"

      Try
        ' Me. is needed because the parameter has the same name as the field.
        Me._LabelComment = _LabelComment

      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, CurrentMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try


    End Sub

    Public Function FindHighestPoint(_Richtung As Vektor3) As ClsAutoMoveVectorPointPresenter

      Dim retVal As ClsAutoMoveVectorPointPresenter = Nothing
      Dim CurrentMethodName As String = $"{ConstClassName} - {NameOf(FindHighestPoint)}"

      Try

        ' Points are taken in collection order, so an index into this list is also an index into
        ' the collection.
        Dim PointsArray() As Point = Me.Select(Function(x) x.VectorPoint.Point).ToArray
        Dim PointsList = PointsArray.ToList
        ' IndexOf matches by equality, so if several items share the highest point the first is
        ' chosen; if nothing matches it returns -1, Item throws, and the method shows the error
        ' and returns Nothing, as it also does for an empty collection.
        Dim hp = PointsList.IndexOf(Point3.HoechsterPunkt(PointsArray, _Richtung))

        retVal = Me.Item(hp)
        retVal.IsHoechsterPunkt = True

      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, CurrentMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

      Return retVal

    End Function


    Public ReadOnly Property Command_WriteVectorPoints As RelayCommand
      Get
        If _Command_WriteVectorPoints Is Nothing Then
          _Command_WriteVectorPoints = New RelayCommand(
            Sub(VectorPoint As VectorPoint)

              Trace.WriteLine($"{NameOf(Command_WriteVectorPoints)} : {GetFormattedTime()}")

              SwitchTheCursor(Cursors.Wait)

              ' ToList takes a snapshot, so items that become written during the loop do not
              ' change what is iterated.
              Dim AllItems = Me.Where(Function(x) x.UidWrittenCommand Is Nothing).ToList

              For Each Point In AllItems
                Point.Command_WriteVectorPoint.Execute(Point.VectorPoint)
              Next

              SwitchTheCursor(Cursors.Arrow)
              Trace.WriteLine($"{NameOf(Command_WriteVectorPoints)} Done at : {GetFormattedTime()}")

            End Sub,
            Function()

              ' Evaluated from the current item state.
              If Me.All(Function(x) x.UidWrittenCommand IsNot Nothing) Then
                ' Also reached for an empty collection, since All is true when there are no items.
                Return False
              Else
                Return True
              End If
            End Function)
        End If
        Return _Command_WriteVectorPoints
      End Get
    End Property

    Public ReadOnly Property Command_DeleteVectorPoints As RelayCommand
      Get
        If _Command_DeleteVectorPoints Is Nothing Then
          _Command_DeleteVectorPoints = New RelayCommand(
            Sub(VectorPoint As VectorPoint)

              Trace.WriteLine($"{NameOf(Command_DeleteVectorPoints)} : {GetFormattedTime()}")

              SwitchTheCursor(Cursors.Wait)

              ' Uses the list captured by the can-execute check that enabled this command.
              ' A point whose command is already gone is skipped.
              For Each Point In WrittenPoints
                Point.FindCommandFromUid?.Remove()
              Next

              SwitchTheCursor(Cursors.Arrow)
              Trace.WriteLine($"{NameOf(Command_DeleteVectorPoints)} Done at : {GetFormattedTime()}")

            End Sub,
            Function()

              ' Side effect: this refreshes WrittenPoints, which the delete command reads.
              WrittenPoints = (From m In Me Where m.UidWrittenCommand IsNot Nothing Select m.UidWrittenCommand).ToList

              If WrittenPoints.Count > 0 Then
                Return True
              Else
                Return False
              End If
            End Function)
        End If
        Return _Command_DeleteVectorPoints
      End Get
    End Property

    Public Sub SwitchTheCursor(_Cursor As Cursor)

      Dim CurrentMethodName As String = $"{ConstClassName} - {NameOf(SwitchTheCursor)}"

      Try

        ' The cursor is not set here; any recipient registered for SwitchCursor on the default
        ' messenger applies it, and with none registered the send does nothing.
        Dim c = New SwitchCursor(_Cursor)

        WeakReferenceMessenger.Default.Send(c)

      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, CurrentMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

    End Sub


  End Class


End Namespace
