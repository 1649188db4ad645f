Imports System.Windows
Imports Common.CommonEnumerations
Imports Common.WpfCustomControlLib

Namespace ViewModel

    ''' <summary>
    ''' Handlers and helpers of the commands in ViewModel_Commands.vb, .FumAndFileCommands.vb and
    ''' .ImportExportHandlers.vb. Writing and verifying go to the worker classes.
    ''' </summary>
    Partial Public Class ViewModel_Commands

#Region "Command_ShowMessprogramm / Command_MarkAll"

        ''' <summary>
        ''' Like the can-execute check of Command_EinlesenMessprogrammNeu, this keeps the first
        ''' program view in ActiveMessprogammView, which Command_ErstelleMessprogramm reads.
        ''' </summary>
        Private Function CanExecuteCommand_ShowMessprogramm() As Boolean
            If CSVFeaturesPresenter.VM_PCD IsNot Nothing AndAlso CSVFeaturesPresenter.VM_PCD.IsPPAccessible Then
                ActiveMessprogammView = CSVFeaturesPresenter.VM_PCD.MessprogrammeView.FirstOrDefault
                Return ActiveMessprogammView IsNot Nothing
            End If
            Return False
        End Function

        Private Function CanMarkAllExecute() As Boolean
            Return FeaturesAndOperationsPresenter IsNot Nothing AndAlso FeaturesAndOperationsPresenter.Count > 0
        End Function

#End Region

#Region "Funktionsmaße (FUM): mark, verify, type, write"

        ''' <summary>
        ''' The items of the function-dimension list in the order of its view, or none while no
        ''' FUM file has been imported.
        ''' </summary>
        Private Function FunktionsmasseItems() As List(Of ViewModel_Funktionsmass)
            Dim fum As ViewModel_Funktionsmasse = CSVFeaturesPresenter.VM_Funktionsmasse
            If fum Is Nothing Then Return New List(Of ViewModel_Funktionsmass)
            If fum.ListCollectionView_Funktionsmasse IsNot Nothing Then
                Return fum.ListCollectionView_Funktionsmasse.Cast(Of ViewModel_Funktionsmass)().ToList()
            End If
            Return fum.ToList()
        End Function

        Private Function SelectedFunktionsmasse() As List(Of ViewModel_Funktionsmass)
            Return FunktionsmasseItems().Where(Function(x) x.IsSelected).ToList()
        End Function

        Private Sub MarkAllFum()
            For Each item As ViewModel_Funktionsmass In FunktionsmasseItems()
                item.IsMarkedToWriteIt = True
            Next
        End Sub

        Private Sub UnmarkAllFum()
            For Each item As ViewModel_Funktionsmass In FunktionsmasseItems()
                item.IsMarkedToWriteIt = False
            Next
        End Sub

        Private Sub MarkSelectedFum()
            For Each item As ViewModel_Funktionsmass In SelectedFunktionsmasse()
                item.IsMarkedToWriteIt = True
            Next
        End Sub

        Private Sub UnmarkSelectedFum()
            For Each item As ViewModel_Funktionsmass In SelectedFunktionsmasse()
                item.IsMarkedToWriteIt = False
            Next
        End Sub

        ''' <summary>
        ''' Checks the selected function dimensions against the active part program.
        ''' </summary>
        Private Sub VerifySelectedFum()
            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_VerifySelectedFum)}"
            Try
                Dim selected As List(Of ViewModel_Funktionsmass) = SelectedFunktionsmasse()
                If selected.Count = 0 Then Return
                Dim verifier As New ClsVerifySelectedFunktionsmasse(CSVFeaturesPresenter)
                verifier.Sub_VerifyFunktionsmasse_FromBackGroundWorker(selected)
            Catch ex As Exception
                ShowErrorMessage1(ex, methodName)
            End Try
        End Sub

        Private Sub ToggleSelectedTo(art As ENUM_MERKMALART)
            For Each item As ViewModel_Funktionsmass In SelectedFunktionsmasse()
                item.Art = art
            Next
        End Sub

        Private Sub ToggleSelectedToDISTANCE()
            ToggleSelectedTo(ENUM_MERKMALART.DISTANZ)
        End Sub

        Private Sub ToggleSelectedToLAGE()
            ToggleSelectedTo(ENUM_MERKMALART.LAGE)
        End Sub

        Private Sub ToggleSelectedToPOSITION()
            ToggleSelectedTo(ENUM_MERKMALART.POSITION)
        End Sub

        ''' <summary>
        ''' Writes the marked function dimensions into the active part program.
        ''' </summary>
        Private Sub WriteFunktionsmasse()
            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_WriteFunktionsmasse)}"
            Try
                If CSVFeaturesPresenter.VM_Funktionsmasse Is Nothing Then Return
                Dim writer As New ClsWriteFunktionsmasse(CSVFeaturesPresenter)
                writer.Sub_WriteFunktionsmasse_FromBackgroundWorker(WorkspaceView)
            Catch ex As Exception
                ShowErrorMessage2(ex, methodName)
            End Try
        End Sub

#End Region

#Region "Sorted lists"

        ''' <summary>
        ''' Shows the sorted and grouped views of the feature list as a pane; an open one is only
        ''' selected again.
        ''' </summary>
        Private Sub ShowSortedLists()
            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_ShowSortedLists)}"
            Try
                Dim sortedLists As ClsSortedFeaturesAndOperationsView = FeaturesAndOperationsPresenter?.VM_SortedLists
                If sortedLists Is Nothing Then Return
                If Not WorkspaceView._files.Contains(sortedLists) Then
                    WorkspaceView._files.Add(sortedLists)
                End If
                sortedLists.IsSelected = True
            Catch ex As Exception
                ShowErrorMessage3(ex, methodName)
            End Try
        End Sub

#End Region

#Region "Write to the part program"

        ''' <summary>
        ''' Writes the marked features in the order in which they were marked.
        ''' </summary>
        Private Async Sub WritePCDCommandsInMarkedOrder()
            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_WritePCDCommandsInMarkedOrder)}"
            Try
                Await WritePCDCommands_TaskAsync(New ClsWritePCDCommands(CSVFeaturesPresenter))
            Catch ex As Exception
                ShowErrorMessage1(ex, methodName)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the marked features as PO vector points behind the current command.
        ''' </summary>
        Private Sub WritePOVectorPoints()
            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_WritePOVectorPoints)}"
            Try
                Dim writer As New ClsSingleWritePOVectorPointFromCommand(CSVFeaturesPresenter)
                writer.Write_ThePOFeatures_FromBackgroundWorker(CSVFeaturesPresenter, True, ENUM_INSERT_COMMAND_AT.AfterCurrentCmd)
            Catch ex As Exception
                ShowErrorMessage2(ex, methodName)
            End Try
        End Sub

        Private Function CanWritePOVectorPoints() As Boolean
            If CSVFeaturesPresenter.VM_PCD Is Nothing OrElse Not CSVFeaturesPresenter.VM_PCD.IsPPAccessible Then Return False
            Dim marked = FeaturesAndOperationsPresenter?.CollectionView_MarkedFeatureAndOperation
            Return marked IsNot Nothing AndAlso marked.Count > 0
        End Function

        ''' <summary>
        ''' Needs an accessible part program and at least one marked PO point.
        ''' </summary>
        Private Function CanReplaceMarkedPOVectorPoints() As Boolean
            If CSVFeaturesPresenter.VM_PCD Is Nothing OrElse Not CSVFeaturesPresenter.VM_PCD.IsPPAccessible Then Return False
            Dim poPoints = FeaturesAndOperationsPresenter?.CollectionView_POPointFeatures
            If poPoints Is Nothing Then Return False
            Return poPoints.Cast(Of ViewModel_FeatureAndOperation)().Any(Function(x) x.IsMarkedForWriteIt)
        End Function

#End Region

#Region "Licence information"

        ''' <summary>
        ''' The licence pane reads the connection to the measuring software, so it is offered only
        ''' once that view model exists. The licence checks themselves run when the pane is built.
        ''' </summary>
        Private Function CanShowLicenseInformation() As Boolean
            Return CSVFeaturesPresenter IsNot Nothing AndAlso CSVFeaturesPresenter.VM_PCD IsNot Nothing
        End Function

#End Region

    End Class

End Namespace
