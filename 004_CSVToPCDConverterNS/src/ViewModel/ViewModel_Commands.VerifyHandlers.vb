' View-model command handlers for checking the features and operations of the measurement program
' against the wrapped PP commands, resetting those check results, building the measurement program
' view, and writing commands or CSV output. Most handlers read the feature/operation list in
' execution order from CSVFeaturesPresenter, do the per-item work inside Task.Run, and report
' failures through CustomMessageBox with the handler name as caption. The background wrappers log
' to Trace and rethrow instead, so their callers decide how to show the error.
' OnClickExecute_ResetAllAsync clears the presence flags, and OnClickExecute_VerifyFromWCommand
' only ever sets them, so a fresh verification depends on a reset first.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Data

Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.PP
Imports Common.WpfCustomControlLib

Imports CSVConverter.Common

Namespace ViewModel
Partial Public Class ViewModel_Commands

    ''' <summary>
    ''' Always returns True, so a command bound to it is never disabled.
    ''' </summary>
    Private Function ER_Sortieren_CanExecute(ByVal obj As Object) As Boolean
        Return True
    End Function
    Private Function ObjClone_Execute(ByVal obj As Object) As Boolean
        Return True
    End Function
    Private Function Command_CreateExcel_CanExecute(ByVal obj As Object) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Logs the message to Trace and rethrows, so the awaiting caller still gets the original
    ''' exception.
    ''' </summary>
    Private Async Function WritePCDCommands_TaskAsync(ByVal WritePCDCommands As ClsWritePCDCommands) As Task
        Try
            Await WritePCDCommands.WritePCDCommandsAsync(True)
        Catch ex As Exception
            Trace.WriteLine(String.Format("Error in WritePCDCommandsAsync: {0}", ex.Message))
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Shows only the exception message, not the stack trace, in a warning box titled with the
    ''' caller-supplied method name.
    ''' </summary>
    Private Sub ShowErrorMessage1(ByVal ex As Exception, ByVal LastMethod As String)
        CustomMessageBox.Show(ex.Message, LastMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Sub

    Private Sub ShowErrorMessage2(ByVal ex As Exception, ByVal LastMethod As String)
        CustomMessageBox.Show(ex.Message, LastMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Sub

    Private Sub ShowErrorMessage3(ByVal ex As Exception, ByVal LastMethod As String)
        CustomMessageBox.Show(ex.Message, LastMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Sub

    ''' <summary>
    ''' Reads the new measurement program into the presenter.
    ''' </summary>
    Private Async Sub Command_ErstelleMessprogramm(ByVal obj As Object)
        ' Used as the caption of the warning box if any step below throws.
        Dim LastMethod As String = "Command_ErstelleMessprogramm"
        Try
            Dim ErstelleMessprogrammPresenter As New ClsErstelleMessprogrammPresenter(CSVFeaturesPresenter)

            ' The program is read only on the first run or when the active view reports changes;
            ' otherwise the existing view is reused and only the pane is shown.
            If IsFirstRead OrElse ActiveMessprogammView.HasChange Then
                Dim rMP As ClsMessprogramm = Await NeuesMessprogrammEinlesenAsync(True, True, Nothing)
                ' On a Nothing result the command stops before IsFirstRead is cleared, so the next
                ' run tries to read again.
                If rMP Is Nothing Then
                    Exit Sub
                End If
                CSVFeaturesPresenter.Messprogramm = rMP
                ' Cleared only after a successful read, so later runs skip reading unless the view
                ' has changes.
                IsFirstRead = False
                Await ErstelleMessprogrammPresenter.ErstelleMessprogrammViewAsync()
            End If

            ' Runs whether or not a read happened above, and shows the pane only if a view exists.
            If CSVFeaturesPresenter.MessprogammeView IsNot Nothing Then
                Await ErstelleMessprogrammPresenter.ZeigeMessprogrammPane()
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, LastMethod,
                                  MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private Async Function VerifyAll_FromTask(ByVal VerifyAll As ClsVerifyAll,
                                              ByVal FoAs As List(Of ViewModel_FeatureAndOperation),
                                              ByVal cts As CancellationTokenSource) As Task
        Try
            ' Passes the token from the caller's CancellationTokenSource, so cancelling that
            ' source is the way to stop the verification.
            Await VerifyAll.VerifyAll_FromTaskAsync(CSVFeaturesPresenter, FoAs, ENUM_OPERATION.VerifyAll, True, cts.Token)
        Catch ex As Exception
            Trace.WriteLine(String.Format("Error in VerifyAll_FromTaskAsync: {0}", ex.Message))
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Resets the presence flags of all features and operations in execution order.
    ''' </summary>
    ''' <remarks></remarks>
    Private Async Function OnClickExecute_ResetAllAsync() As Task

        Dim LastMethod As String = "Command_VerifyAll"
        Trace.WriteLine("Command_VerifyAll")
        Try
            Dim dtStart As DateTime = Now
            Dim TiT As ClsTimeItTakes = New ClsTimeItTakes With {
                    .Operation = "Command_ResetAll",
                    .StartAt = DateHelper.GetFormattedTime()
                }

            ' ToList copies the items of the collection view's source into a new list, so the
            ' background loop enumerates that copy rather than the live collection.
            Dim FoAs As List(Of ViewModel_FeatureAndOperation) = CType(CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation, CollectionView).SourceCollection.Cast(Of ViewModel_FeatureAndOperation)().ToList

            ' The three flags are cleared for every item off the UI thread; an exception is
            ' logged, rethrown, and ends up in the catch below.
            Await Task.Run(Function()
                               Try
                                   For Each vm_FoA As ViewModel_FeatureAndOperation In FoAs
                                       vm_FoA.IsAlreadyPresentInPP = False
                                       vm_FoA.IsVectorPointAlreadyPresentInPP = False
                                       vm_FoA.IsAlreadyPresentPartially = False
                                   Next
                                   Return True
                               Catch ex As Exception
                                   Trace.WriteLine(String.Format("Error in VerifyAll_FromTaskAsync: {0}", ex.Message))
                                   Throw
                               End Try
                           End Function)

            ' Timing is recorded only when the reset finished without an exception, because a
            ' throw skips these lines.
            TiT.EndAt = DateHelper.GetFormattedTime()
            TiT.TimeItTake = DateHelper.GetFormattedTimeSpan(dtStart)
            CSVFeaturesPresenter.TimeItTakesList.Add(TiT)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, LastMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Function

    Private Async Function OnClickExecute_VerifyFromWCommand() As Task ' Um das Messprogramm zu überprüfen.
        Trace.WriteLine("Command_VerifyFromWCmds")
        Dim LastMethod As String = "Command_VerifyFromWCmds"
        Try
            ' Same snapshot as in the reset, so the checks see the list in execution order.
            Dim FoAs As List(Of ViewModel_FeatureAndOperation) = CType(CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation, CollectionView).SourceCollection.Cast(Of ViewModel_FeatureAndOperation)().ToList

            Await Task.Run(Function()
                               Try
                                   For Each vm_FoA As ViewModel_FeatureAndOperation In FoAs

                                       ' The first check is a direct lookup by the item's own ID;
                                       ' a hit marks it present and skips the vector point check.
                                       Dim F As Common.PCDWrapper.ClsCommandWrapper = CSVFeaturesPresenter.WrappedPPs.FindFeatureByID(vm_FoA.ID)
                                       Dim VectorPointID As String = String.Empty

                                       If F IsNot Nothing Then
                                           vm_FoA.IsAlreadyPresentInPP = True
                                           Continue For
                                       Else
                                           ' The vector point ID depends on the configured
                                           ' company: for the companies in the first Case, ID
                                           ' "F12" becomes "F12_PO", and for all others it becomes
                                           ' "_F12".
                                           Select Case SettingsPresenter.Firma
                                               Case ENUM_COMPANIES.Solmenix, ENUM_COMPANIES.Zalvimex, ENUM_COMPANIES.BMW
                                                   VectorPointID += String.Format("{0}_PO", vm_FoA.ID)
                                               Case Else
                                                   VectorPointID = String.Format("_{0}", vm_FoA.ID)
                                           End Select

                                           If Not String.IsNullOrEmpty(VectorPointID) Then
                                               ' A match under the derived ID marks only the vector
                                               ' point flag; IsAlreadyPresentInPP stays as it was.
                                               F = CSVFeaturesPresenter.WrappedPPs.FindFeatureByID(VectorPointID)
                                               If F IsNot Nothing Then
                                                   vm_FoA.IsVectorPointAlreadyPresentInPP = True
                                                   Continue For
                                               End If
                                           End If

                                       End If

                                   Next
                                   ' Flags are only ever set to True here, so results from an
                                   ' earlier run stay until OnClickExecute_ResetAllAsync clears
                                   ' them.
                                   Return True
                               Catch ex As Exception
                                   Trace.WriteLine(String.Format("Error in Command_VerifyFromWCmds: {0}", ex.Message))
                                   Throw
                               End Try
                           End Function)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, LastMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Function

#Region "ReadWPP_Command Part (Programm is offline)"

#End Region ' ReadWPP_Command Part  (Programm is offline)


#Region "WriteExcel Part"

#Region "WriteExcel_Command Part"

    ''' <summary>
    ''' The caller supplies the caption for the warning box, and Nothing is passed as the second
    ''' argument to the write call.
    ''' </summary>
    Private Async Function Command_WriteSelectedToCSVFile(ByVal LastMethod As String) As Task
        Try
            Await CSVFeaturesPresenter.WriteSelectedToCSVFile.WriteSelectedToCSVFileAsync(CSVFeaturesPresenter, Nothing)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, LastMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

#End Region ' WriteExcel_Command Part

#End Region 'WriteExcel Part

End Class
End Namespace
