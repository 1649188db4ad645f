Imports Common.BasisKlassen.DateHelper

Namespace ViewModel

    ''' <summary>
    ''' Execute and can-execute handlers of some of the commands declared in
    ''' ViewModel_CSVFeatures.ToolCommands.vb.
    ''' </summary>
    Partial Public Class ViewModel_CSVFeatures

#Region "Command_CompareFeatures"

        ''' <summary>
        ''' Compares every feature and operation of the list with the active part program (not only
        ''' the marked ones, unlike Command_CM_VerifyMarked).
        ''' </summary>
        Private Async Function ExecuteCompareAsync() As Task
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_CompareFeatures")
            Try
                Trace.WriteLine(String.Format("{0}{0}{1}", Environment.NewLine, methodName))
                Await ChangeManagerCompare.ChangeManagerCompareAsync(False, False).ConfigureAwait(True)
            Catch ex As OperationCanceledException
                Trace.WriteLine($"{methodName} - Operation abgebrochen")
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
        End Function

        ''' <summary>
        ''' Needs an accessible part program, the compare worker and at least one feature or
        ''' operation in the list.
        ''' </summary>
        Private Function CanExecuteCompare() As Boolean
            If VM_PCD Is Nothing OrElse Not VM_PCD.IsPPAccessible OrElse ChangeManagerCompare Is Nothing Then
                Return False
            End If
            Return VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing AndAlso VM_FeaturesAndOperationsInExecutionOrder.Count > 0
        End Function

#End Region ' Command_CompareFeatures

#Region "Command_ShowVerifyPane"

        ''' <summary>
        ''' Opens the verify pane for the active part program; an open one is only selected again.
        ''' </summary>
        Private Sub Execute_ShowVerifyPane()
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_ShowVerifyPane")
            Try
                Dim verifyPane As ClsShowVerifyPanePresenter = VM_AvalonWorkspace._files.OfType(Of ClsShowVerifyPanePresenter)().FirstOrDefault()
                If verifyPane Is Nothing Then
                    verifyPane = New ClsShowVerifyPanePresenter(Me)
                    VM_AvalonWorkspace._files.Add(verifyPane)
                End If
                verifyPane.IsSelected = True
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
        End Sub

#End Region ' Command_ShowVerifyPane

#Region "Command_AutoInsertMoves"

        ''' <summary>
        ''' Switches the automatic insertion of moves on or off. ClsCommandWasAdded reads
        ''' IsAutoInsertMovesRequested each time a command is added in the part program.
        ''' </summary>
        Private Sub Execute_AutoInsertMoves()
            IsAutoInsertMovesRequested = Not IsAutoInsertMovesRequested
            Trace.WriteLine(String.Format("{0} = {1} : {2}", NameOf(IsAutoInsertMovesRequested), IsAutoInsertMovesRequested, GetFormattedTime()))
        End Sub

        Private Function CanExecute_AutoInsertMoves() As Boolean
            Return VM_PCD IsNot Nothing AndAlso VM_PCD.IsPPAccessible
        End Function

#End Region ' Command_AutoInsertMoves

#Region "Command_ImportRecentCSVDateiNeu"

        ''' <summary>
        ''' Imports the CSV files of the last import again, through Command_ImportRecent.
        ''' </summary>
        Private Sub OnClickExecute_ImportRecentCSV()
            If Command_ImportRecent.CanExecute(Nothing) Then
                Command_ImportRecent.Execute(Nothing)
            End If
        End Sub

#End Region ' Command_ImportRecentCSVDateiNeu

    End Class

End Namespace
