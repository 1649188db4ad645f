Option Compare Text
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Common
Imports Common.BasisKlassen.RelayCommand
Imports Common.CommonEnumerations
Imports Common.MTObservableCollection
Imports Common.PCDWrapper.SharedClasses
Imports CSVConverter.Common
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.PCDConnect.ViewModel

Namespace ViewModel

    ''' <summary>
    ''' The instance is itself the list that views bind to, because it derives from
    ''' MTObservableCollection of the feature view models. The IAvalonPane members let the docking
    ''' layout show it as a document, select it and close it.
    ''' </summary>
    Public Class ViewModel_AlignmentFeatures
        Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Implements AvalonDock.Presentation.ViewModel.IAvalonPane

        ''' <summary>
        ''' AlignmentType takes these values from Verify_IsValid321Selection and from the
        ''' IsOnlyVectorBestFitWriteable setter. RPS is the starting value and the fallback whenever
        ''' the current selection is not a valid alignment.
        ''' </summary>
        Public Enum ENUM_ALIGNMENTTYPE As Integer
            VECTORBESTFIT = 0
            RPS = 1
        End Enum

        ''' <summary>
        ''' Chooses which axis flag the AlignmentVectorAxis setter copies into each item's IsAln_V.
        ''' With FEATUREWISE the setter clears IsAln_V on every item instead of copying a flag.
        ''' </summary>
        Public Enum ENUM_VECTORAXIS As Integer
            X = 0
            Y = 1
            Z = 2
            FEATUREWISE = 3
        End Enum

        ''' <summary>
        ''' Used as the prefix of message box captions and trace text, in the form
        ''' "ViewModel_AlignmentFeatures - &lt;method name&gt;".
        ''' </summary>
        Private Const ConstClassName As String = "ViewModel_AlignmentFeatures"

        Private _CSVFeaturesPresenter As ViewModel_CSVFeatures
        ''' <summary>
        ''' Created only in the constructor that takes a presenter, so it stays Nothing on the
        ''' designer instance. Command_SchreibeStrukturUndInfoGruppeFkt writes the alignment
        ''' structure through it.
        ''' </summary>
        Private ReadOnly WritePOAlignmentFromCSVFile As ClsWritePOAlignmentFromCSVFile
        ''' <summary>
        ''' When this field is Nothing, every label property below falls back to a fixed default
        ''' name that begins with "WKS".
        ''' </summary>
        Public AlignmentLabel As ClsAlignmentLabel
        Private _DebugSettingsPresenter As DebugSettingsPresenter
        Private _ListOfFeatureAndOprInAlignmentView As ObservableCollection(Of ClsFeatureAndOprInAlignmentView)
        Private _ALGCommandFromAlignmentPaneView As ClsALGCommandPresenter
        Private _AlignmentFeaturesListCollectionView As ListCollectionView
        Private _AlignmentFeaturesPOPointsListCollectionView As ListCollectionView
        Private _AlignmentFeaturesFromCSVFileCollectionView As ListCollectionView
        ''' <summary>
        ''' Created only when the constructor receives an ALGCommandView. MarkAll enumerates it, and
        ''' Command_CloseDocumentFkt clears it only when it exists.
        ''' </summary>
        Private _AlignmentFeaturesFromCSVFileListView As MTObservableCollection(Of ClsFeatureAndOprInAlignmentView)
        Private _CSVFeaturesInAlignmentListView As MTObservableCollection(Of ClsFeatureAndOprInAlignmentView)
        Private _ALGCommandView As ClsALGCommandPresenter
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _SelectedItem As ViewModel_FeatureAndOperation
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsPresentPartially As Boolean = False
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsPresentFully As Boolean = False
        ''' <summary>
        ''' Set to False by the removal command and at the start of
        ''' CreateAlignmentFromMeasurementRoutine. It becomes True only when every listed item
        ''' matches a PO-style ID from the routine.
        ''' </summary>
        Private _IsPOWrittenAlignmentPresent As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _HasItems As Boolean
        ''' <summary>
        ''' InsertItem appends each item whose VWMP is "AA", and RemoveItem takes it out again. Its
        ''' count decides IsVectorBestFitPossible.
        ''' </summary>
        Private _VectorPointList As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _EinstellpunkteSchreiben As ENUM_EINSTELLPUNKTE_SCHREIBEN = CType(0, ENUM_EINSTELLPUNKTE_SCHREIBEN)
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVectorBestFitPossible As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsRPSAlignmentPossible As Boolean
        Protected _IsVectorBestFitWriteable As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsOnlyVectorBestFitWriteable As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsRPSOrVectorBestFitWriteable As Boolean = False
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _FixturingItems As MTObservableCollection(Of ViewModel_FeatureAndOperation) = New MTObservableCollection(Of ViewModel_FeatureAndOperation)
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _AlignmentType As ENUM_ALIGNMENTTYPE = ENUM_ALIGNMENTTYPE.RPS
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _AlignmentVectorAxis As ENUM_VECTORAXIS = ENUM_VECTORAXIS.X
        Private _IsSelected As Boolean
        Private _IsActive As Boolean
        Private _Title As String = "Alignment Features"
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanClose As Boolean = True
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVisible As Boolean = False

        <CodeAnalysis.SuppressMessage("Security", "GlobalSuppress0", Justification:="<Ausstehend>")>
        Protected Shadows _Command_LeftMouseDoubleClick As RelayCommand
        ''' <summary>
        ''' The command is built on the first read and cached in the field, so every binding gets
        ''' the same instance. Its can-execute predicate always returns True.
        ''' </summary>
        Public ReadOnly Property Command_LeftMouseDoubleClick As RelayCommand
            Get
                If _Command_LeftMouseDoubleClick Is Nothing Then
                    _Command_LeftMouseDoubleClick = New RelayCommand(New Action(Of Object)(AddressOf Command_LeftMouseDoubleClickFkt), New Predicate(Of Object)(Function(a0) True))
                End If
                Return _Command_LeftMouseDoubleClick
            End Get
        End Property

        ''' <summary>
        ''' Handles a double-click on a row. When the feature itself is in the part program, it is
        ''' looked up by its ID. When only its vector point is there, the command is found under the
        ''' two PO names, and the part program cursor is then placed behind it and the command is
        ''' marked.
        ''' </summary>
        Private Sub Command_LeftMouseDoubleClickFkt(Obj As Object)
            Const ConstMethName As String = "Command_LeftMouseDoubleClick"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"

            Try

                ' A Nothing parameter, or one that is not a ViewModel_FeatureAndOperation, ends
                ' the handler without any effect.
                If Obj Is Nothing Then Exit Sub

                Dim ViewModel_FeatureAndOperation As ViewModel_FeatureAndOperation = TryCast(Obj, ViewModel_FeatureAndOperation)
                If ViewModel_FeatureAndOperation Is Nothing Then Exit Sub

                Dim lPCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect = Me.CSVFeaturesPresenter.VM_PCD

                ' All part program work is skipped when the connection reports the program as not
                ' accessible. No message is shown in that case.
                If lPCD.IsPCDAccessible Then

                    Dim cmds As PCDLRN.Commands
                    cmds = lPCD.PCD.ActivePartProgram.Commands

                    Dim mCommand As PCDLRN.Command = Nothing

                    If ViewModel_FeatureAndOperation.IsAlreadyPresentInPP Then

                        mCommand = ClsGiveMe.FeatureCmdFromAnyAttachedPP(ViewModel_FeatureAndOperation, ViewModel_FeatureAndOperation.ID, lPCD.PCD)
                    ElseIf ViewModel_FeatureAndOperation.IsVectorPointAlreadyPresentInPP Then
                        Dim FeatureNamePO() As String
                        ' Both name variants are passed so either one can match. For the ID
                        ' "NRFKA0001_R_AA" the names are "NRFKA0001_R_AA_PO" and
                        ' "NRFKA0001_R_AA_PO_N".
                        FeatureNamePO = {$"{ViewModel_FeatureAndOperation.ID}_PO", $"{ViewModel_FeatureAndOperation.ID}_PO_N"}
                        mCommand = ClsGiveMe.FeatureCmdFromAnyAttachedPP(ViewModel_FeatureAndOperation, FeatureNamePO, lPCD.PCD)

                        ' When neither name is found, the handler returns and leaves the cursor
                        ' where it is.
                        If mCommand Is Nothing Then Exit Sub

                        ' ClsUID wraps the found command. The calls run in this order: first the
                        ' cursor is placed behind the command, then the command is marked.
                        Dim UID As New Common.PCDWrapper.ClsUID(mCommand)
                        UID.FindCommandAndPositionCursorBehindIt()
                        UID.MarkCommand()
                    End If

                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected Shadows _Command_CloseDocument As RelayCommand
        ''' <summary>
        ''' Uses the same lazy, always-executable pattern as the other RelayCommand properties. The
        ''' Shadows field and this Overloads property stand as declared.
        ''' </summary>
        Public Overloads ReadOnly Property Command_CloseDocument As RelayCommand
            Get
                If _Command_CloseDocument Is Nothing Then
                    _Command_CloseDocument = New RelayCommand(New Action(Of Object)(AddressOf Command_CloseDocumentFkt), New Predicate(Of Object)(Function(a0) True))
                End If
                Return _Command_CloseDocument
            End Get
        End Property

        ''' <summary>
        ''' The command parameter is ignored. This overload exists only so the method fits the
        ''' Action(Of Object) that RelayCommand requires.
        ''' </summary>
        Private Overloads Sub Command_CloseDocumentFkt(a0 As Object)
            Command_CloseDocumentFkt()
        End Sub

        ''' <summary>
        ''' CloseView View
        ''' </summary>
        Private Overloads Sub Command_CloseDocumentFkt()
            Const ConstMethName As String = "Command_CloseDocument"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"

            Try

                ' The wait cursor is set, and PresenterServices.PumpEvents is called, before the
                ' items are reset. The same pair runs again with the arrow cursor after the pane
                ' is removed.
                Me.CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Wait
                PresenterServices.PumpEvents()

                ' Each feature loses its selection for an alignment and its PO vector point flag,
                ' and its status object is detached before the list is cleared. Features shared
                ' with other views therefore keep no alignment state after the pane closes.
                For Each item As ViewModel_FeatureAndOperation In Me
                    item.IsSelectedToCreateAnAlignment = False
                    If item.StatusAlignmentFeatureView IsNot Nothing Then
                        item.StatusAlignmentFeatureView.IsWrittenToPPAsPOVektorpunkt = False
                        item.StatusAlignmentFeatureView = Nothing
                    End If
                Next

                ' Clear empties this collection. The CSV-file list is cleared only when it was
                ' created, which the null-conditional operator checks.
                Clear()
                AlignmentFeaturesFromCSVFileListView?.Clear()

                ' Removing the pane from the workspace's _files collection is what takes the
                ' document out of the docking layout.
                CSVFeaturesPresenter.VM_AvalonWorkspace._files.Remove(Me)
                Me.CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Arrow
                PresenterServices.PumpEvents()
                Trace.WriteLine(ConstProcName)

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _Command_RemoveAlignmentFromPCD As AsyncRelayCommand
        ''' <summary>
        ''' Can-execute comes from CommandDeleteAlignmentCanExecuteFkt, so the command is disabled
        ''' while no active part program is reachable.
        ''' </summary>
        Public ReadOnly Property Command_RemoveAlignmentFromPCD As AsyncRelayCommand
            Get
                If _Command_RemoveAlignmentFromPCD Is Nothing Then
                    _Command_RemoveAlignmentFromPCD = New AsyncRelayCommand(Function(o) Command_RemoveAlignmentFromPCDFkt(), Function(o) CommandDeleteAlignmentCanExecuteFkt())
                End If
                Return _Command_RemoveAlignmentFromPCD
            End Get
        End Property

        ''' <summary>
        ''' Finds the start and end label commands and widens the range when the group label exists.
        ''' It removes the range with RemoveCommandRange and resets the alignment state of every
        ''' listed feature. It then re-reads the attached programs and re-verifies all features, so
        ''' the views show the program as it now stands.
        ''' </summary>
        Private Async Function Command_RemoveAlignmentFromPCDFkt() As Task
            Const ConstMethName As String = "Command_RemoveAlignmentFromPCD"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"

            Try
                ' Repeats the can-execute check, because the command may run after the connection
                ' has changed. Without an active part program the method returns quietly.
                If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing OrElse VM_PCD.PCD.ActivePartProgram Is Nothing Then Exit Function

                Dim cmds As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands
                Me.CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Wait
                Dim AlignmentName As String = Alignment_Name

                Dim Item1 As PCDLRN.Command = cmds.Item(AlignmentName)

                ' Task.Yield completes the first await at once. This gives the dispatcher a turn,
                ' and the lookups below continue on the captured context.
                Await Task.Yield() ' UI-nah: Kommando-Vorbereitung

                ' The three labels come from AlignmentLabel, or from the defaults
                ' "WKS_ALIGNMENT_S", "WKS_ALIGNMENT_E" and "WKS_ALIGNMENT_TELRILIN" when that
                ' field is Nothing.
                Dim lbl_S As String = Label_Alignment_S
                Dim lbl_E As String = Label_Alignment_E
                Dim lbl_G As String = Label_Group

                Dim ItemStart As PCDLRN.Command = cmds.Item(lbl_S)
                Dim ItemEnd As PCDLRN.Command = cmds.Item(lbl_E)
                Dim ItemGroup As PCDLRN.Command = cmds.Item(lbl_G)

                Dim isSuccess As Boolean = False

                ' Both the start and the end label are required. If either is missing, nothing is
                ' removed and isSuccess stays False, but the program is still re-read and
                ' re-verified below.
                If ItemStart IsNot Nothing AndAlso ItemEnd IsNot Nothing Then

                    ' ① Topologie-Block innerhalb Start...Ende (inkl. KOP)
                    If ItemGroup IsNot Nothing Then
                        ' When the group label exists, the range grows at both ends. It starts at
                        ' the group command and ends at the first command of Type 753 at or after
                        ' the end label, or at the end label when none follows. The loop relies on
                        ' Next() moving ItemEnd itself.
                        Dim UID As New Common.PCDWrapper.ClsUID(ItemEnd)
                        ' hier muss der letzte Befehl vor dem KOPF gelöscht werden
                        Do Until CInt(ItemEnd.Type) = 753
                            If Not ItemEnd.Next() Then
                                ' Re-fetching by label is needed because Next() has already walked
                                ' ItemEnd up to the last command of the program.
                                ItemEnd = cmds.Item(lbl_E)
                                Exit Do
                            End If
                        Loop
                        ItemStart = ItemGroup
                    End If

                    ' ② Alignment-Commands entfernen
                    cmds.RemoveCommandRange(ItemStart, ItemEnd)
                    ' Here success means that RemoveCommandRange returned without an exception.
                    isSuccess = True
                End If

                If isSuccess Then

                    ' The features still listed in the pane are reset so none of them claims a
                    ' place in the program. IndexInPP gets the class's INDEX_Int32MaxValue marker
                    ' in place of a real position.
                    For Each itm As ViewModel_FeatureAndOperation In Me
                        itm.ResetFeatureInRoutineStatus()
                        itm.IsMarkedForWriteIt = False
                        itm.IndexInPP = ViewModel_FeatureAndOperation.INDEX_Int32MaxValue
                    Next
                    ' The pane-level presence flags are cleared together with the item states, so
                    ' bindings no longer show an alignment as present.
                    IsPresentPartially = False
                    IsPresentFully = False
                    IsPOWrittenAlignmentPresent = False
                End If
                ' The arrow cursor is restored before the long re-read, and again in Finally in
                ' case an exception is thrown.
                Me.CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Arrow

                ' ConfigureAwait(True) keeps the continuation on the captured context, so the
                ' verification call and Finally run there. The programs are re-read whether or not
                ' anything was removed, with no cancellation.
                Await Me.CSVFeaturesPresenter.EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(Me.CSVFeaturesPresenter, False, System.Threading.CancellationToken.None).ConfigureAwait(True)
                ' The verification receives a copy of the execution-order view, made by ToList.
                ' Changes to that view during verification therefore cannot disturb the list being
                ' checked.
                Await Me.CSVFeaturesPresenter.VerifyAll.VerifyAll_FromTaskAsync(Me.CSVFeaturesPresenter, CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).ToList(), ENUM_OPERATION.HAUPT_CSV_EINLESEN, True, System.Threading.CancellationToken.None).ConfigureAwait(True)

            Catch ex As Exception
                ' The message box is shown through the dispatcher because the exception can
                ' surface in a continuation after an await.
                Application.Current.Dispatcher.Invoke(Sub()
                                                          Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                      End Sub)
            Finally
                Me.CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Arrow
            End Try

        End Function

        ''' <summary>
        ''' Mirrors the guard at the start of the removal method. It decides whether the bound
        ''' button is enabled.
        ''' </summary>
        Private Function CommandDeleteAlignmentCanExecuteFkt() As Boolean
            Return VM_PCD IsNot Nothing AndAlso VM_PCD.PCD IsNot Nothing AndAlso VM_PCD.PCD.ActivePartProgram IsNot Nothing
        End Function

        ''' <summary>
        ''' Setzt einen Ausführungsblock (START ... ENDE) mit dem Label_Alignment_S und dem Label_Alignment_E
        ''' Wenn es vorher einen Topologieblock gegeben hat,
        ''' wird auch der Topologieblock mit ausgeführt (inkl. KOP und KOPF),
        ''' bis zur ALIGNMENT_E
        ''' </summary>
        Private Sub Command_SetExecutionBlockFkt()
            ' Uses the same range rule as Command_RemoveAlignmentFromPCDFkt: from the start label
            ' to the end label, widened when the group label exists. The range is made the
            ' execution block instead of being removed. Without both labels nothing happens and no
            ' message is shown.
            Const ConstMethName As String = "Command_SetExecutionBlock"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"
            Try
                ' Returns quietly when no active part program is reachable.
                If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing OrElse VM_PCD.PCD.ActivePartProgram Is Nothing Then Exit Sub
                Dim cmds As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands
                Me.CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Wait
                PresenterServices.PumpEvents()

                ' SetExecutionBlock is a member of the part program, so its parent is taken from
                ' the command list.
                Dim parent As PCDLRN.PartProgram = cmds.Parent
                Dim Eigene_Label_Alignment_S As String = Me.Label_Alignment_S
                Dim Eigene_Label_Alignment_E As String = Me.Label_Alignment_E
                Dim Eigene_Label_TELRILIN As String = Me.Label_Group

                Dim ItemStart As PCDLRN.Command = cmds.Item(Eigene_Label_Alignment_S)
                Dim ItemEnde As PCDLRN.Command = cmds.Item(Eigene_Label_Alignment_E)
                Dim ItemGruppe As PCDLRN.Command = cmds.Item(Eigene_Label_TELRILIN)

                ' Both labels must be found. Otherwise the block is left unchanged and only the
                ' cursor is reset.
                If ItemStart IsNot Nothing AndAlso ItemEnde IsNot Nothing Then

                    Dim UID As Common.PCDWrapper.ClsUID

                    If ItemGruppe IsNot Nothing Then
                        UID = New Common.PCDWrapper.ClsUID(ItemEnde)

                        ' This walk matches the one in the removal command, so both commands act
                        ' on the same commands. Changing one loop without the other would make the
                        ' removed range and the executed range differ.
                        Do Until CInt(ItemEnde.Type) = 753
                            If Not ItemEnde.Next() Then
                                ItemEnde = cmds.Item(Eigene_Label_Alignment_E)
                                Exit Do
                            End If
                        Loop
                        ItemStart = ItemGruppe
                    End If

                    ' setzt die CursorPosition auf ItemStart
                    cmds.InsertionPointAfter(ItemStart)
                    ' auch innerhalb einer Gruppe ...
                    parent.SetExecutionBlock(ItemStart, ItemEnde)
                End If
                Me.CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Arrow
                PresenterServices.PumpEvents()

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        Private _Command_SetExecutionBlock As RelayCommand
        Public ReadOnly Property Command_SetExecutionBlock As RelayCommand
            Get
                If _Command_SetExecutionBlock Is Nothing Then
                    ' The lambda drops the command parameter. The command can always execute and
                    ' relies on the method's own checks.
                    _Command_SetExecutionBlock = New RelayCommand(New Action(Of Object)(Sub(o) Command_SetExecutionBlockFkt()), New Predicate(Of Object)(Function(a0) True))
                End If
                Return _Command_SetExecutionBlock
            End Get
        End Property

        ''' <summary>
        ''' Filter for the PO points view built in the constructor. An item passes when its ID ends
        ''' in "_PO" or "_PO_N". For example "A_PO" and "A_PO_N" pass, while "A_POS" does not.
        ''' </summary>
        Public Function IsPOPointFilter(de As ViewModel_FeatureAndOperation) As Boolean

            Dim isPassed As Boolean = False

            Try

                ' EndsWith does its own comparison and is not affected by Option Compare Text. If
                ' the item or its ID is Nothing, the exception is caught, a message is shown and
                ' the filter returns False.
                If de.ID.EndsWith("_PO") OrElse de.ID.EndsWith("_PO_N") Then
                    isPassed = True
                End If

            Catch ex As Exception
                Dim ConstMethName As String = "IsPOPointFilter"
                Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName }"
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return isPassed
        End Function

        Protected _Command_ReplacePOAlignment As AsyncRelayCommand
        ''' <summary>
        ''' Löscht und schreibt die Vektorpunkte neu (Only RPS)
        ''' Erzeuge und schreibe 3-2-1-Ausrichtung aus ausgewählten Merkmalen neu (Only RPS)
        ''' </summary>
        Public ReadOnly Property Command_ReplacePOAlignment As AsyncRelayCommand
            Get
                If _Command_ReplacePOAlignment Is Nothing Then
                    ' This can-execute overload takes no parameter. The command stays disabled
                    ' until the presenter and its ReplacePOVectorPoints helper exist.
                    _Command_ReplacePOAlignment = New AsyncRelayCommand(Function(o) Command_ReplacePOAlignmentFkt(), Function() CSVFeaturesPresenter IsNot Nothing AndAlso CSVFeaturesPresenter.ReplacePOVectorPoints IsNot Nothing)
                End If
                Return _Command_ReplacePOAlignment
            End Get
        End Property

        Private Async Function Command_ReplacePOAlignmentFkt() As Task
            ' All the work is handed to ReplacePOFeaturesAsync with the
            ' HAUPT_FEATURE_REPLACE_BESTFIT operation, a False flag and no cancellation. The await
            ' resumes on the captured context.
            Const ConstMethName As String = "Command_ReplacePOAlignment"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"
            Try
                ' hier muss der ausgewählte Align ausgewertet werden und die Punkte
                ' festgelegt werden, welche Punkte im Alignment erhalten bleiben ...
                Await CSVFeaturesPresenter.ReplacePOVectorPoints.ReplacePOFeaturesAsync(CSVFeaturesPresenter, ENUM_OPERATION.HAUPT_FEATURE_REPLACE_BESTFIT, False, System.Threading.CancellationToken.None)
            Catch ex As Exception
                ' Exceptions from the awaited task reach this catch, and the message box is shown
                ' through the dispatcher.
                Application.Current.Dispatcher.Invoke(Sub()
                                                          Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                      End Sub)
            End Try
        End Function

        Protected _Command_WritePOAlignment As AsyncRelayCommand
        ''' <summary>
        ''' Ergänzt fehlende Features und schreibt das ausgewählte Alignment
        ''' </summary>
        Public ReadOnly Property Command_WritePOAlignment As AsyncRelayCommand
            Get
                If _Command_WritePOAlignment Is Nothing Then
                    ' Enabled only once the presenter and its WritePOAlignment helper exist.
                    _Command_WritePOAlignment = New AsyncRelayCommand(Function(o) Command_WritePOAlignmentFkt(), Function() CSVFeaturesPresenter IsNot Nothing AndAlso CSVFeaturesPresenter.WritePOAlignment IsNot Nothing)
                End If
                Return _Command_WritePOAlignment
            End Get
        End Property

        Private Async Function Command_WritePOAlignmentFkt() As Task
            Const ConstMethName As String = "Command_WritePOAlignment"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"
            Try
                ' Because of ConfigureAwait(False), the code after the await, including the catch
                ' block, may run off the UI thread. That is why the message box below is shown
                ' through the dispatcher.
                Await CSVFeaturesPresenter.WritePOAlignment.WriteAlignmentAsync(CType(0, ENUM_EINSTELLPUNKTE_SCHREIBEN)).ConfigureAwait(False)
            Catch ex As Exception
                Application.Current.Dispatcher.Invoke(Sub()
                                                          Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                      End Sub)
            End Try
        End Function

        ''' <summary> Schreibe Alignment - Struktur </summary>
        Protected _Command_SchreibeStrukturUndInfoGruppe As RelayCommand
        Public ReadOnly Property Command_SchreibeStrukturUndInfoGruppe As RelayCommand
            <CodeAnalysis.SuppressMessage("Performance", "CA1823:Avoid unused private fields", Justification:="<Ausstehend>")>
            Get
                Const ConstMethName As String = "Command_SchreibeStrukturUndInfoGruppe"
                Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"
                ' Lazily created and cached like the other commands, and it can always execute.
                If _Command_SchreibeStrukturUndInfoGruppe Is Nothing Then
                    _Command_SchreibeStrukturUndInfoGruppe = New RelayCommand(New Action(Of Object)(AddressOf Command_SchreibeStrukturUndInfoGruppeFkt), New Predicate(Of Object)(Function(a0) True))
                End If
                Return _Command_SchreibeStrukturUndInfoGruppe
            End Get
        End Property

        ''' <summary>
        ''' Expects the command parameter to be a ViewModel_AlignmentFeatures instance and takes the
        ''' PCD connection from it. The writing itself goes through this instance's
        ''' WritePOAlignmentFromCSVFile. Every failed check throws ArgumentNullException, which the
        ''' catch turns into a warning box.
        ''' </summary>
        Private Sub Command_SchreibeStrukturUndInfoGruppeFkt(Obj As Object)
            Const ConstMethName As String = "Command_SchreibeStrukturUndInfoGruppe"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"

            Try

                If Obj Is Nothing Then Throw New ArgumentNullException($"{NameOf(Obj)} Is Nothing")

                ' TryCast yields Nothing for a wrong type. The TypeOf test that follows turns that
                ' case into an ArgumentNullException named after AlignmentFeaturesView.
                Dim AlignmentFeaturesView As ViewModel_AlignmentFeatures = TryCast(Obj, ViewModel_AlignmentFeatures)

                If Not TypeOf Obj Is ViewModel_AlignmentFeatures Then Throw New ArgumentNullException($"{NameOf(AlignmentFeaturesView)} Is Nothing")

                Dim PCDView As Common.PCDConnect.ViewModel.ViewModel_PCDConnect = AlignmentFeaturesView.VM_PCD

                If PCDView Is Nothing Then Throw New ArgumentNullException($"{NameOf(PCDView)} Is Nothing")
                If PCDView.PCD Is Nothing OrElse PCDView.PCD.ActivePartProgram Is Nothing Then Throw New ArgumentNullException($"{NameOf(PCDView)}.PCD.ActivePartProgram Is Nothing")

                Dim cmds As PCDLRN.Commands = PCDView.PCD.ActivePartProgram.Commands

                ' SchreibePRSAlignmentStruktur receives the part program's current command as its
                ' argument. The writer of this instance is used even when Obj is a different
                ' instance.
                Me.WritePOAlignmentFromCSVFile.SchreibePRSAlignmentStruktur(cmds.CurrentCommand)

                Trace.WriteLine($"{ConstMethName}")


            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#Region "commands - Properties"

        ''' <summary>
        ''' Bei der Feature-Auswahl, werden die ausgewählten Features nicht direkt
        ''' hier angezeigt, sondern im Object ViewModel_FeaturesAndOperations als Template für die
        ''' Feature Auswahl.
        ''' Die Kopie der ausgewählten Features wird mit der Methode CreateAlignmentFromSelection()
        ''' erzeugt. 
        ''' </summary>
        ''' <returns></returns>
        Public Function CreateAlignmentFromSelection(_CSVFeaturesInAlignmentViewList As List(Of ClsCSVFeatureInAlignmentView)) As Boolean
            ' For each CSV alignment entry, its dependent features found in the presenter's
            ' dictionary are updated with the flag True and added. Then the entry's own feature is
            ' updated with False and added. The entry's view goes into
            ' ListOfFeatureAndOprInAlignmentView only when its feature was newly added. Dependent
            ' IDs missing from the dictionary are skipped silently.
            Dim isSuccessful As Boolean = False
            Const ConstMethName As String = "CreateAlignmentFromSelection"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"
            Try
                For Each CSVFeaturesInAlignmentView As ClsCSVFeatureInAlignmentView In _CSVFeaturesInAlignmentViewList
                    For Each CSVFeatureAndOprView As ViewModel_CSVFeature In CSVFeaturesInAlignmentView.DependentFeatures
                        Dim FeatureAndOprView As ViewModel_FeatureAndOperation = Nothing

                        ' Only features the presenter already holds, found by ID, can join the
                        ' alignment. No new feature objects are created here.
                        If CSVFeaturesPresenter.FeatureAndOprPresenterDictionary.TryGetValue(CSVFeatureAndOprView.ID, FeatureAndOprView) Then
                            FeatureAndOprView.UpdateAlignmentStatusWithInformationFromAlignmentFeatureInCSVFile(CSVFeaturesInAlignmentView, True)
                            ' Contains prevents duplicates when two entries share a dependent
                            ' feature. The status update still runs once for each entry that lists
                            ' the feature.
                            If Not Me.Contains(FeatureAndOprView) Then
                                Me.Add(FeatureAndOprView)
                            End If
                        End If
                    Next CSVFeatureAndOprView
                    ' If FeatureAndOprView is Nothing, this call throws. The catch then ends the
                    ' whole loop and returns False, and the items added so far stay in the list.
                    CSVFeaturesInAlignmentView.FeatureAndOprView.UpdateAlignmentStatusWithInformationFromAlignmentFeatureInCSVFile(CSVFeaturesInAlignmentView, False)
                    If Not Me.Contains(CSVFeaturesInAlignmentView.FeatureAndOprView) Then
                        Me.Add(CSVFeaturesInAlignmentView.FeatureAndOprView)
                        ' The entry's view is recorded only together with a newly added feature,
                        ' and Contains keeps it from being listed twice.
                        If Not ListOfFeatureAndOprInAlignmentView.Contains(CSVFeaturesInAlignmentView.FeatureAndOprInAlignmentView) Then ' OK
                            ListOfFeatureAndOprInAlignmentView.Add(CSVFeaturesInAlignmentView.FeatureAndOprInAlignmentView)
                        End If
                    End If

                Next CSVFeaturesInAlignmentView

                ' Reached only when every entry was processed without an exception.
                isSuccessful = True
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return isSuccessful
        End Function

        ''' <summary>
        ''' Marks the feature behind every entry of the CSV-file list for writing. If that list was
        ''' never created, enumerating it throws, a message is shown and the method returns False.
        ''' </summary>
        Public Function MarkAll() As Boolean
            Dim isSuccessful As Boolean = False

            Const ConstMethName As String = "MarkAll"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"

            Try

                For Each ClsFeatureAndOprInAlignmentView As ClsFeatureAndOprInAlignmentView In Me.AlignmentFeaturesFromCSVFileListView
                    ClsFeatureAndOprInAlignmentView.FeatureAndOprView.IsMarkedForWriteIt = True
                Next
                isSuccessful = True


            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return isSuccessful
        End Function

        ''' <summary>
        ''' Checks the part program and clears the alignment list on the UI thread. If the loop
        ''' structure of an iterative WKS alignment is missing, it stops and reports success with an
        ''' empty list. Otherwise GetAlignmentStatus fills the ByRef result, and the view is rebuilt
        ''' from it through CreateAlignmentFromMeasurementRoutine. The optional progress reporters
        ''' are passed through to both steps.
        ''' </summary>
        Public Function ReadAlignmentFromMeasurementRoutine(ByRef _AlignmentFeaturesFromMR As Common.ProcessINSFile.ProcessINSFile.ClsAlignmentFeaturesFromMeasurementRoutine,
                                                            Optional progress As IProgress(Of String) = Nothing,
                                                            Optional progressInfo As IProgress(Of Common.BasisKlassen.ClsStatusBarInfo) = Nothing) As Boolean

            Dim isSuccesful As Boolean = False
            Const ConstMethName As String = "ReadAlignmentFromMeasurementRoutine"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"

            Try

                ' Throws into the method's own catch, so the caller gets False together with a
                ' warning box.
                If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing OrElse VM_PCD.PCD.ActivePartProgram Is Nothing Then Throw New Exception("Can't access ActivePartProgram")

                ' The clear runs through the dispatcher because collection changes must happen on
                ' the UI thread, while this method may run elsewhere.
                Application.Current.Dispatcher.Invoke(Sub()
                                                          Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.Clear()
                                                      End Sub)

                Dim cmds As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands
                If cmds Is Nothing Then Throw New Exception("cmds Is Nothing")

                progress?.Report("Prüfe Ausrichtungsstruktur im Messprogramm...")

                ' Prüfe ob der Rumpf einer Ausrichtung im Messprogramm vorhanden ist 
                If Not ClsVerify.VerifyIsIterativeWKSAlignmentLoopPresent(Me.CSVFeaturesPresenter, cmds) Then
                    ' A routine without the loop structure is not an error. The method returns
                    ' True and the alignment list stays empty.
                    isSuccesful = True
                    Exit Try
                End If

                progress?.Report("Lese Ausrichtungsstatus aus Messprogramm...")

                ' Ist im Werkstück aktuell eine Ausrichtung vorhanden?
                ClsVerify.GetAlignmentStatus(Me.CSVFeaturesPresenter, cmds, _AlignmentFeaturesFromMR, progress, progressInfo)

                progress?.Report("Erstelle Ausrichtungsansicht...")

                ' The ByRef parameter is copied into a local because Visual Basic does not allow a
                ' ByRef parameter to be used inside a lambda.
                Dim AlignmentFeaturesFromMR As Common.ProcessINSFile.ProcessINSFile.ClsAlignmentFeaturesFromMeasurementRoutine = _AlignmentFeaturesFromMR
                Application.Current.Dispatcher.Invoke(Sub()
                                                          Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.CreateAlignmentFromMeasurementRoutine(AlignmentFeaturesFromMR, progress, progressInfo)
                                                      End Sub)

                isSuccesful = True

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return isSuccesful

        End Function

        Public Function CreateAlignmentFromMeasurementRoutine(ByRef _AlignmentFeaturesFromMR As Common.ProcessINSFile.ProcessINSFile.ClsAlignmentFeaturesFromMeasurementRoutine,
                                                       Optional progress As IProgress(Of String) = Nothing,
                                                       Optional progressInfo As IProgress(Of Common.BasisKlassen.ClsStatusBarInfo) = Nothing) As Boolean
            ' Adds, in routine order, every routine alignment item whose ID matches a feature in
            ' the execution order. It runs the 3-2-1 check, decides whether the program holds a
            ' PO-written alignment, and sorts the view by part program position. Unlike
            ' CreateAlignmentFromSelection it makes no Contains check, and it relies on the caller
            ' having cleared the list.
            Dim isSuccesful As Boolean = False
            Const ConstMethName As String = "ReadAlignmentFromMeasurementRoutine"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"
            Try
                ' IsPOWrittenAlignmentPresent wird hier auf false gesetzt
                IsPOWrittenAlignmentPresent = False

                ' genutzt für die Progressbar
                Dim AnzahlItems As Integer = If(_AlignmentFeaturesFromMR.LevelFeatureList Is Nothing, 0, _AlignmentFeaturesFromMR.LevelFeatureList.Count)
                ' Level features count toward the maximum but are not walked in the loop. With 4
                ' level features and 9 items, PGBMaximum is 13 while Value advances by one per
                ' entry of Items.
                AnzahlItems = _AlignmentFeaturesFromMR.Items.Count + AnzahlItems

                Dim AnzahlBearbeiteteItems As Integer = 0

                For Each alignmentObj As Common.ProcessINSFile.ProcessINSFile.ClsAlignmentFeatureFromMeasurementRoutine In _AlignmentFeaturesFromMR.Items
                    AnzahlBearbeiteteItems += 1
                    ' wer ist schon im PP ?
                    Dim ViewModel_Feature As ViewModel_FeatureAndOperation = ViewModel_FeaturesAndOperationsInExecutionOrder.FindByID(alignmentObj.ID, VM_FeaturesAndOperationsInExecutionOrder)
                    ' _Progressbar füllen ...
                    If progressInfo IsNot Nothing Then progressInfo.Report(New Common.BasisKlassen.ClsStatusBarInfo() With {.Message = If(ViewModel_Feature IsNot Nothing, $"Feature = {ViewModel_Feature.ID}", $"Item {AnzahlBearbeiteteItems}"), .Value = AnzahlBearbeiteteItems, .PGBMaximum = AnzahlItems, .HasAllDefined = True, .IsIndeterminate = False})
                    ' IDs with no matching feature still advance the progress bar, shown as "Item
                    ' n", and are then skipped.
                    If ViewModel_Feature Is Nothing Then Continue For
                    ViewModel_Feature.UpdateAlignmentStatusWithInformationFromFeatureMR(alignmentObj)
                    If progress IsNot Nothing Then progress.Report($"Feature = {ViewModel_Feature.ID}")
                    ' Add goes through the InsertItem override. An item already selected in
                    ' Einstellpunkte is dropped there, and every other item gets a new status
                    ' object.
                    Add(ViewModel_Feature)
                Next

                ' The return value is not used. The call is made for the flags and
                ' IsValidAlignment it sets, which the next check reads.
                Verify_IsValid321Selection()

                If VM_FeaturesAndOperationsInExecutionOrder.IsValidAlignment Then
                    ' The alignment counts as PO-written when the number of routine items with an
                    ' ID ending in "_PO" or "_PO_N", or starting with "_", equals the number of
                    ' listed features. For example, 6 such items and 6 listed features gives True.
                    ' Me.Count covers only the features accepted by InsertItem.
                    If _AlignmentFeaturesFromMR.Items.Where(Function(x) x.ID.EndsWith("_PO") OrElse x.ID.EndsWith("_PO_N") OrElse x.ID.StartsWith("_"c)).ToList.Count = Me.Count Then
                        IsPOWrittenAlignmentPresent = True
                    End If
                End If

                ' Es sollen nicht die Elemente des PP selbst als ListCollectionView dienen
                ' sondern nur die hier neu generierte Liste ...
                AlignmentFeaturesListCollectionView.SortDescriptions.Clear()
                ' This replaces the IndexInList sort set in the constructor, so the rows follow
                ' their position in the part program.
                AlignmentFeaturesListCollectionView.SortDescriptions.Add(New SortDescription("IndexInPP", ListSortDirection.Ascending))

                isSuccesful = True

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return isSuccesful

        End Function

        ''' <summary>
        ''' Counts how many listed features carry each axis flag and derives the writeable flags,
        ''' IsValidAlignment and AlignmentType from those counts. For example, counts X=3, Y=2, Z=1
        ''' make RPS possible, the vector best fit writeable, and the method return True. Counts
        ''' X=4, Y=2, Z=1 leave only the vector best fit writeable and return False.
        ''' </summary>
        Public Function Verify_IsValid321Selection() As Boolean

            Dim isValidAlignment As Boolean = False
            Const ConstMethName As String = "Verify_IsValid321Selection"
            Dim ConstProcName As String = $"{ConstClassName} - {ConstMethName}"

            Try

                ' Das ist die Voraussetzung zum Schreiben
                ' 3-2-1 Ausrichtung ist definiert

                ' wenn hier false gesetzt wird, kann eine Ausrichtung nicht geschrieben werden
                ' Dies passiert aber erst durch die Verifizierung durch den Button
                ' ReadWriteAndVerifyAllItems
                ' Zu beachten sind in diesem Zusammenhang auch die Buttons:
                ' RemoveAllSelectedFeatures
                ' RemoveSelectedFeature
                IsVectorBestFitWriteable = False
                ' Every flag starts from False on each call, so a shorter list can lose a state it
                ' had on an earlier run.
                IsRPSAlignmentPossible = False
                VM_FeaturesAndOperationsInExecutionOrder.IsValidAlignment = False

                'Nur bei einer Ausrichtung im PP
                'ALIGNMENT_S muss immer vorhanden sein, da sonst processCADDatei eine ALIGNMENT_S erzeugt. Somit kann es nur einen Iterativ-WKS-Alignment geben.
                If VM_PCD.PCD IsNot Nothing AndAlso VM_PCD.PCD.ActivePartProgram IsNot Nothing AndAlso VM_PCD.PCD.ActivePartProgram.Commands.Item("WKS") Is Nothing Then
                    ' The flag is only ever set to True here, never back to False. This happens
                    ' when the active program has no command named "WKS".
                    CSVFeaturesPresenter.IsIterativeWKSAlignmentNotPresent = True
                End If

                Dim listIsAln_fy_Points As New List(Of ViewModel_FeatureAndOperation)
                Dim listAlignmentNotPossiblePoints As New List(Of ViewModel_FeatureAndOperation)

                Dim IsAln_X_Count, IsAln_Y_Count, IsAln_Z_Count As Integer

                For Each featureAndOpr As ViewModel_FeatureAndOperation In Me
                    ' Features without a CSV item or without an AlnAxis are skipped entirely. They
                    ' are not counted, and their IsAln_V keeps its value.
                    If featureAndOpr.ICSVFeatureItem Is Nothing OrElse featureAndOpr.ICSVFeatureItem.AlnAxis Is Nothing Then Continue For

                    ' stat: IsAln_V nur einmalig gesetzt werden, erst anschließend checken, ob weitere on ist
                    featureAndOpr.IsAln_V = False
                    ' Zähler erhöhen, wenn IsAln_X ON ist
                    If featureAndOpr.IsAln_X Then
                        ' A feature with several axis flags counts toward each of them, and it can
                        ' enter listIsAln_fy_Points once per flag.
                        IsAln_X_Count += 1
                        ' Ist es ein Punkt auf Fläche AA oder Freiform AC
                        Select Case featureAndOpr.VWMP
                            ' Option Compare Text at the top of the file makes these Select Case
                            ' string matches ignore case, so "aa" also matches "AA".
                            Case "AA", "AC"
                                ' Punkte in einer undefinierten Achse in eine neue Liste eintragen
                                listIsAln_fy_Points.Add(featureAndOpr)
                                ' IsAln_V becomes True only when the chosen vector axis is this
                                ' axis. With FEATUREWISE no item gets IsAln_V here.
                                If AlignmentVectorAxis = ENUM_VECTORAXIS.X Then
                                    featureAndOpr.IsAln_V = True
                                End If
                            Case Else
                                ' Any flagged feature whose VWMP is neither "AA" nor "AC" goes
                                ' here, and later clears IsVectorBestFitWriteable.
                                listAlignmentNotPossiblePoints.Add(featureAndOpr)
                        End Select
                    End If

                    ' Zähler erhöhen, wenn IsAln_Y ON ist
                    If featureAndOpr.IsAln_Y Then
                        IsAln_Y_Count += 1
                        ' Ist es ein Punkt auf Fläche AA oder Freiform AC
                        Select Case featureAndOpr.VWMP
                            Case "AA", "AC"
                                ' Punkte in einer undefinierten Achse in eine neue Liste eintragen
                                listIsAln_fy_Points.Add(featureAndOpr)
                                If AlignmentVectorAxis = ENUM_VECTORAXIS.Y Then
                                    featureAndOpr.IsAln_V = True
                                End If
                            Case Else
                                listAlignmentNotPossiblePoints.Add(featureAndOpr)
                        End Select
                    End If

                    ' Zähler erhöhen, wenn IsAln_Z ON ist
                    If featureAndOpr.IsAln_Z Then
                        IsAln_Z_Count += 1
                        ' Ist es ein Punkt auf Fläche AA oder Freiform AC
                        Select Case featureAndOpr.VWMP
                            Case "AA", "AC"
                                ' Punkte in einer undefinierten Achse in eine neue Liste eintragen
                                listIsAln_fy_Points.Add(featureAndOpr)
                                If AlignmentVectorAxis = ENUM_VECTORAXIS.Z Then
                                    featureAndOpr.IsAln_V = True
                                End If
                            Case Else
                                listAlignmentNotPossiblePoints.Add(featureAndOpr)
                        End Select
                    End If
                Next

                ' Each of the three blocks picks a main axis with at least 3 features, then needs
                ' at least 2 on a second axis and 1 on the third. An exact 3-2-1 count also makes
                ' RPS possible and the result valid.
                If IsAln_X_Count >= 3 Then
                    If IsAln_Y_Count >= 2 AndAlso IsAln_Z_Count >= 1 Then
                        ' optimale Ausrichtung
                        IsVectorBestFitWriteable = True
                        ' Only the exact counts 3, 2 and 1 make RPS possible. Larger counts on any
                        ' axis still allow a vector best fit.
                        If IsAln_X_Count = 3 AndAlso IsAln_Y_Count = 2 AndAlso IsAln_Z_Count = 1 Then
                            isValidAlignment = True
                            IsRPSAlignmentPossible = True
                        End If
                    ElseIf IsAln_Z_Count >= 2 AndAlso IsAln_Y_Count >= 1 Then
                        ' optimale Ausrichtung
                        IsVectorBestFitWriteable = True
                        If IsAln_X_Count = 3 AndAlso IsAln_Z_Count = 2 AndAlso IsAln_Y_Count = 1 Then
                            isValidAlignment = True
                            IsRPSAlignmentPossible = True
                        End If
                    End If
                End If

                ' The blocks are not exclusive and never clear a flag. With X=3, Y=3, Z=1, both
                ' the X block and the Y block set IsVectorBestFitWriteable, and neither sets RPS.
                If IsAln_Y_Count >= 3 Then
                    If IsAln_X_Count >= 2 AndAlso IsAln_Z_Count >= 1 Then
                        ' optimale Ausrichtung
                        IsVectorBestFitWriteable = True
                        If IsAln_Y_Count = 3 AndAlso IsAln_X_Count = 2 AndAlso IsAln_Z_Count = 1 Then
                            isValidAlignment = True
                            IsRPSAlignmentPossible = True
                        End If
                    ElseIf IsAln_Z_Count >= 2 AndAlso IsAln_X_Count >= 1 Then
                        ' optimale Ausrichtung
                        IsVectorBestFitWriteable = True
                        If IsAln_Y_Count = 3 AndAlso IsAln_Z_Count = 2 AndAlso IsAln_X_Count = 1 Then
                            isValidAlignment = True
                            IsRPSAlignmentPossible = True
                        End If
                    End If
                End If
                ' With X=1, Y=2, Z=3 the first branch of this block matches exactly, so the
                ' alignment is valid and RPS is possible.
                If IsAln_Z_Count >= 3 Then
                    If IsAln_Y_Count >= 2 AndAlso IsAln_X_Count >= 1 Then
                        ' optimale Ausrichtung
                        IsVectorBestFitWriteable = True
                        If IsAln_Z_Count = 3 AndAlso IsAln_Y_Count = 2 AndAlso IsAln_X_Count = 1 Then
                            isValidAlignment = True
                            IsRPSAlignmentPossible = True
                        End If
                    ElseIf IsAln_X_Count >= 2 AndAlso IsAln_Y_Count >= 1 Then
                        ' optimale Ausrichtung
                        IsVectorBestFitWriteable = True
                        If IsAln_Z_Count = 3 AndAlso IsAln_X_Count = 2 AndAlso IsAln_Y_Count = 1 Then
                            isValidAlignment = True
                            IsRPSAlignmentPossible = True
                        End If
                    End If
                End If

                ' A single flagged feature with an unsupported VWMP rules out the vector best fit.
                ' It leaves IsRPSAlignmentPossible unchanged.
                If listAlignmentNotPossiblePoints.Count <> 0 Then
                    IsVectorBestFitWriteable = False
                End If

                ' IsValidAlignment on the execution-order view model is wider than the return
                ' value, because a vector best fit without an exact 3-2-1 count also sets it.
                If IsVectorBestFitWriteable OrElse IsRPSAlignmentPossible Then
                    VM_FeaturesAndOperationsInExecutionOrder.IsValidAlignment = True
                End If

                ' All three conditions are needed. An exact 3-2-1 selection whose six flagged
                ' features are all "AA" or "AC" gives 6 list entries, which selects VECTORBESTFIT.
                ' The property setter already sets that type when the value is True.
                If IsVectorBestFitWriteable AndAlso listIsAln_fy_Points.Count >= 6 AndAlso IsRPSAlignmentPossible Then
                    IsOnlyVectorBestFitWriteable = True
                    AlignmentType = ENUM_ALIGNMENTTYPE.VECTORBESTFIT
                Else
                    IsOnlyVectorBestFitWriteable = False
                    AlignmentType = ENUM_ALIGNMENTTYPE.RPS
                End If

                ' A vector-best-fit-only selection overrides the RPS set just above. For example,
                ' X=4, Y=2, Z=1 with only "AA" features ends as VECTORBESTFIT.
                If IsVectorBestFitWriteable AndAlso IsRPSAlignmentPossible = False Then
                    AlignmentType = ENUM_ALIGNMENTTYPE.VECTORBESTFIT
                End If

                ' This last rule wins. Without a valid alignment the type always returns to RPS,
                ' whatever was chosen above.
                If VM_FeaturesAndOperationsInExecutionOrder.IsValidAlignment = False Then
                    AlignmentType = ENUM_ALIGNMENTTYPE.RPS
                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            ' True only when one of the six exact 3-2-1 patterns matched. A caught exception also
            ' returns False.
            Return isValidAlignment
        End Function

#End Region

        Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
        End Property

        ''' <summary>
        ''' Delegates to the presenter, so on the designer instance, which has no presenter, reading
        ''' it throws.
        ''' </summary>
        Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                Return CSVFeaturesPresenter.Localize
            End Get
        End Property

        ''' <summary>
        ''' Intended for the designer. Outside design mode this leaves an empty list without a
        ''' presenter, so any member that goes through CSVFeaturesPresenter throws.
        ''' </summary>
        Public Sub New()
            CreateDesignerData()
        End Sub

        ''' <summary>
        ''' The presenter is stored first, because every later step reads values through it, such as
        ''' DebugSettingsPresenter and the writer. A failure partway is shown in a message box and
        ''' leaves the remaining fields unset.
        ''' </summary>
        Public Sub New(ByRef _CSVFeaturesPresenter As ViewModel_CSVFeatures, _ALGCommandView As ClsALGCommandPresenter)
            Try
                Me._CSVFeaturesPresenter = _CSVFeaturesPresenter
                ALGCommandView = _ALGCommandView
                DebugSettingsPresenter = CSVFeaturesPresenter.DebugSettingsPresenter
                WritePOAlignmentFromCSVFile = New ClsWritePOAlignmentFromCSVFile(CSVFeaturesPresenter)
                ' The CSV-file list exists only for panes created with a command view. Members
                ' that use it must handle Nothing.
                If ALGCommandView IsNot Nothing Then
                    AlignmentFeaturesFromCSVFileListView = New MTObservableCollection(Of ClsFeatureAndOprInAlignmentView)()
                End If
                ' The localized title replaces the "Alignment Features" default of the field.
                _Title = MiscViewModelLocalization.GetString("DocumentContent_Alignment_Title")
                Dim converter As New ImageSourceConverter()
                ' TryFindResource plus TryCast leaves IconSource as Nothing when the resource is
                ' missing, instead of throwing.
                IconSource = TryCast(Application.Current.TryFindResource("DrawingImage_Alignment_Trans_Align"), ImageSource)
                ' CollectionViewSource.GetDefaultView returns the same view that WPF uses when a
                ' control binds to this collection directly. The IndexInList sort therefore
                ' applies to such bindings as well.
                AlignmentFeaturesListCollectionView = TryCast(CollectionViewSource.GetDefaultView(Me), ListCollectionView)
                AlignmentFeaturesListCollectionView.SortDescriptions.Clear()
                AlignmentFeaturesListCollectionView.SortDescriptions.Add(New SortDescription("IndexInList", ListSortDirection.Ascending))
                ' A separate ListCollectionView is built so its PO filter does not hide rows in
                ' the default view. DirectCast assumes that only feature view models are in the
                ' list.
                _AlignmentFeaturesPOPointsListCollectionView = New ListCollectionView(Me) With {.Filter = New Predicate(Of Object)(Function(a0) IsPOPointFilter(DirectCast(a0, ViewModel_FeatureAndOperation)))}
                ListOfFeatureAndOprInAlignmentView = New MTObservableCollection(Of ClsFeatureAndOprInAlignmentView)()
                CanClose = True
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_AlignmentFeatures - New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private Sub CreateDesignerData()
            ' The sample data is built only when the designer reports design mode. A new
            ' DependencyObject is used only to ask that question.
            If DesignerProperties.GetIsInDesignMode(New DependencyObject()) Then
                Dim uriVectorFeature As Uri = Common.Resources.GlobalImageSourceUriClass.auto_vector_feature
                Dim uriConstPoint As Uri = Common.Resources.GlobalImageSourceUriClass.const_point
                Dim uriCircleFeature As Uri = Common.Resources.GlobalImageSourceUriClass.auto_circle_feature

                Dim feature1 As New ViewModel_FeatureAndOperation()
                With feature1
                    .AusrichtKommentarAufPOPunkt = "RPS (021) [fy]"
                    .ID = "NRFKA0001_R_AA"
                    .IndexInPP = 31
                    .AusrichtKommentarAufT1 = "RPS_021_fy"
                    .IndexInList = 1
                    .ImageSource = New BitmapImage(uriVectorFeature)
                End With
                ' MyBase.Add still runs the InsertItem override, because Collection(Of T).Add
                ' calls the overridable InsertItem. Each sample therefore gets a status object.
                MyBase.Add(feature1)

                Dim feature2 As New ViewModel_FeatureAndOperation()
                With feature2
                    .AusrichtKommentarAufPOPunkt = "RPS (022) [fy]"
                    .ID = "NLFKA0002_L_AA"
                    .IndexInPP = 32
                    .AusrichtKommentarAufT1 = "RPS_022_fy"
                    .IndexInList = 2
                    .ImageSource = New BitmapImage(uriVectorFeature)
                End With
                MyBase.Add(feature2)

                Dim feature3 As New ViewModel_FeatureAndOperation()
                With feature3
                    .AusrichtKommentarAufPOPunkt = "RPS_001_Fy    "
                    .ID = "NLFKA0003_L_VC"
                    .IndexInPP = 33
                    .AusrichtKommentarAufT1 = "RPS_001_Fy"
                    .IndexInList = 3
                    .ImageSource = New BitmapImage(uriConstPoint)
                End With
                MyBase.Add(feature3)

                Dim feature4 As New ViewModel_FeatureAndOperation()
                With feature4
                    .AusrichtKommentarAufPOPunkt = "RPS (002) [Fx]"
                    .ID = "NLFKA0004_H_AA"
                    .IndexInPP = 34
                    .AusrichtKommentarAufT1 = "RPS_002_Fx"
                    .IndexInList = 4
                    .ImageSource = New BitmapImage(uriVectorFeature)
                End With
                MyBase.Add(feature4)

                Dim feature5 As New ViewModel_FeatureAndOperation()
                With feature5
                    .AusrichtKommentarAufPOPunkt = "RPS (003) [Fx]"
                    .ID = "NRFKA0005_H_AA"
                    .IndexInPP = 35
                    .AusrichtKommentarAufT1 = "RPS_003_Fx"
                    .IndexInList = 5
                    .ImageSource = New BitmapImage(uriVectorFeature)
                End With
                MyBase.Add(feature5)

                Dim feature6 As New ViewModel_FeatureAndOperation()
                With feature6
                    .AusrichtKommentarAufPOPunkt = "RPS (004) [Fz]"
                    .ID = "NRFKA0006_O_AA"
                    .IndexInPP = 36
                    .AusrichtKommentarAufT1 = "RPS_004_Fz"
                    .IndexInList = 6
                    .ImageSource = New BitmapImage(uriVectorFeature)
                End With
                MyBase.Add(feature6)

                Dim feature7 As New ViewModel_FeatureAndOperation()
                With feature7
                    .AusrichtKommentarAufPOPunkt = "RPS (005) [Fz]"
                    .ID = "NLFKA0007_O_AA"
                    .IndexInPP = 37
                    .AusrichtKommentarAufT1 = "RPS_005_Fz"
                    .IndexInList = 7
                    .ImageSource = New BitmapImage(uriVectorFeature)
                End With
                MyBase.Add(feature7)

                Dim feature8 As New ViewModel_FeatureAndOperation()
                With feature8
                    .AusrichtKommentarAufPOPunkt = "RPS (006) [Fz]"
                    .ID = "NRFKA0008_O_AA"
                    .IndexInPP = 38
                    .AusrichtKommentarAufT1 = "RPS_006_Fz"
                    .IndexInList = 8
                    .ImageSource = New BitmapImage(uriVectorFeature)
                End With
                MyBase.Add(feature8)

                Dim feature9 As New ViewModel_FeatureAndOperation()
                With feature9
                    .AusrichtKommentarAufPOPunkt = "RPS (101) [fz]"
                    .ID = "NLFKA0009_O_AA"
                    .IndexInPP = 39
                    .AusrichtKommentarAufT1 = "RPS_101_fz"
                    .IndexInList = 9
                    .ImageSource = New BitmapImage(uriVectorFeature)
                End With
                MyBase.Add(feature9)

                ' The first sample is preselected, and a fresh view replaces the default one so
                ' the designer binds to a plain unsorted list.
                _SelectedItem = MyBase.Item(0)
                AlignmentFeaturesListCollectionView = New ListCollectionView(Me)
                AlignmentType = ENUM_ALIGNMENTTYPE.RPS
            End If
        End Sub

        ''' <summary>
        ''' Builds the same nine samples with axis flags set directly: two fy, one Y, two X, three Z
        ''' and one fz. It then sets the pane flags to fixed values instead of running the
        ''' verification.
        ''' </summary>
        Private Sub CreateDesignerDataRPS()
            If DesignerProperties.GetIsInDesignMode(New DependencyObject()) Then
                Dim uriVectorFeature As Uri = Common.Resources.GlobalImageSourceUriClass.auto_vector_feature
                Dim uriConstPoint As Uri = Common.Resources.GlobalImageSourceUriClass.const_point
                Dim uriCircleFeature As Uri = Common.Resources.GlobalImageSourceUriClass.auto_circle_feature

                Dim feature1 As New ViewModel_FeatureAndOperation()
                With feature1
                    .AusrichtKommentarAufPOPunkt = "RPS (021) [fy]"
                    .ID = "NRFKA0001_R_AA"
                    .IndexInPP = 31
                    .AusrichtKommentarAufT1 = "RPS_021_fy"
                    .IndexInList = 1
                    .ImageSource = New BitmapImage(uriVectorFeature)
                    .IsAln_fy = True
                End With
                MyBase.Add(feature1)

                Dim feature2 As New ViewModel_FeatureAndOperation()
                With feature2
                    .AusrichtKommentarAufPOPunkt = "RPS (022) [fy]"
                    .ID = "NLFKA0002_L_AA"
                    .IndexInPP = 32
                    .AusrichtKommentarAufT1 = "RPS_022_fy"
                    .IndexInList = 2
                    .ImageSource = New BitmapImage(uriVectorFeature)
                    .IsAln_fy = True
                End With
                MyBase.Add(feature2)

                Dim feature3 As New ViewModel_FeatureAndOperation()
                With feature3
                    .AusrichtKommentarAufPOPunkt = "RPS_001_Fy    "
                    .ID = "NLFKA0003_L_VC"
                    .IndexInPP = 33
                    .AusrichtKommentarAufT1 = "RPS_001_Fy"
                    .IndexInList = 3
                    .ImageSource = New BitmapImage(uriConstPoint)
                    .IsAln_Y = True
                End With
                MyBase.Add(feature3)

                Dim feature4 As New ViewModel_FeatureAndOperation()
                With feature4
                    .AusrichtKommentarAufPOPunkt = "RPS (002) [Fx]"
                    .ID = "NLFKA0004_H_AA"
                    .IndexInPP = 34
                    .AusrichtKommentarAufT1 = "RPS_002_Fx"
                    .IndexInList = 4
                    .ImageSource = New BitmapImage(uriVectorFeature)
                    .IsAln_X = True
                End With
                MyBase.Add(feature4)

                Dim feature5 As New ViewModel_FeatureAndOperation()
                With feature5
                    .AusrichtKommentarAufPOPunkt = "RPS (003) [Fx]"
                    .ID = "NRFKA0005_H_AA"
                    .IndexInPP = 35
                    .AusrichtKommentarAufT1 = "RPS_003_Fx"
                    .IndexInList = 5
                    .ImageSource = New BitmapImage(uriVectorFeature)
                    .IsAln_X = True
                End With
                MyBase.Add(feature5)

                Dim feature6 As New ViewModel_FeatureAndOperation()
                With feature6
                    .AusrichtKommentarAufPOPunkt = "RPS (004) [Fz]"
                    .ID = "NRFKA0006_O_AA"
                    .IndexInPP = 36
                    .AusrichtKommentarAufT1 = "RPS_004_Fz"
                    .IndexInList = 6
                    .ImageSource = New BitmapImage(uriVectorFeature)
                    .IsAln_Z = True
                End With
                MyBase.Add(feature6)

                Dim feature7 As New ViewModel_FeatureAndOperation()
                With feature7
                    .AusrichtKommentarAufPOPunkt = "RPS (005) [Fz]"
                    .ID = "NLFKA0007_O_AA"
                    .IndexInPP = 37
                    .AusrichtKommentarAufT1 = "RPS_005_Fz"
                    .IndexInList = 7
                    .ImageSource = New BitmapImage(uriVectorFeature)
                    .IsAln_Z = True
                End With
                MyBase.Add(feature7)

                Dim feature8 As New ViewModel_FeatureAndOperation()
                With feature8
                    .AusrichtKommentarAufPOPunkt = "RPS (006) [Fz]"
                    .ID = "NRFKA0008_O_AA"
                    .IndexInPP = 38
                    .AusrichtKommentarAufT1 = "RPS_006_Fz"
                    .IndexInList = 8
                    .ImageSource = New BitmapImage(uriVectorFeature)
                    .IsAln_Z = True
                End With
                MyBase.Add(feature8)

                Dim feature9 As New ViewModel_FeatureAndOperation()
                With feature9
                    .AusrichtKommentarAufPOPunkt = "RPS (101) [fz]"
                    .ID = "NLFKA0009_O_AA"
                    .IndexInPP = 39
                    .AusrichtKommentarAufT1 = "RPS_101_fz"
                    .IndexInList = 9
                    .ImageSource = New BitmapImage(uriVectorFeature)
                    .IsAln_fz = True
                End With
                MyBase.Add(feature9)

                AlignmentFeaturesListCollectionView = New ListCollectionView(Me)
                IsVectorBestFitWriteable = False
                IsVectorBestFitPossible = False
                IsRPSAlignmentPossible = True
                IsRPSOrVectorBestFitWriteable = False
                AlignmentType = ENUM_ALIGNMENTTYPE.VECTORBESTFIT
            End If
        End Sub

        Public Property DebugSettingsPresenter As DebugSettingsPresenter
            Get
                Return _DebugSettingsPresenter
            End Get
            Set(value As DebugSettingsPresenter)
                _DebugSettingsPresenter = value
            End Set
        End Property

        ''' <summary>
        ''' Each label property returns the name from AlignmentLabel when that field is set, and
        ''' otherwise a fixed default. The removal and execution-block commands look up their start
        ''' and end commands in the part program by these names.
        ''' </summary>
        Public ReadOnly Property Label_Alignment_S As String
            Get
                If AlignmentLabel IsNot Nothing Then
                    Return AlignmentLabel.Label_Alignment_S
                End If
                Return "WKS_ALIGNMENT_S"
            End Get
        End Property

        Public ReadOnly Property Label_Alignment_E As String
            Get
                If AlignmentLabel IsNot Nothing Then
                    Return AlignmentLabel.Label_Alignment_E
                End If
                Return "WKS_ALIGNMENT_E"
            End Get
        End Property

        Public ReadOnly Property Label_Start As String
            Get
                If AlignmentLabel IsNot Nothing Then
                    Return AlignmentLabel.Label_Start
                End If
                Return "WKS_START"
            End Get
        End Property

        ''' <summary>
        ''' The default "WKS" is also the name Verify_IsValid321Selection checks in the active
        ''' program.
        ''' </summary>
        Public ReadOnly Property Alignment_Name As String
            Get
                If AlignmentLabel IsNot Nothing Then
                    Return AlignmentLabel.Alignment_Name
                End If
                Return "WKS"
            End Get
        End Property

        Public ReadOnly Property Alignment_Reference As String
            Get
                If AlignmentLabel IsNot Nothing Then
                    Return AlignmentLabel.Alignment_Reference
                End If
                Return "WKS_"
            End Get
        End Property

        Public ReadOnly Property Label_AllDone As String
            Get
                If AlignmentLabel IsNot Nothing Then
                    Return AlignmentLabel.Label_AllDone
                End If
                Return "WKS_ALLDONE"
            End Get
        End Property

        Public ReadOnly Property Label_Done As String
            Get
                If AlignmentLabel IsNot Nothing Then
                    Return AlignmentLabel.Label_Done
                End If
                Return "WKS_DONE"
            End Get
        End Property

        Public ReadOnly Property Label_HRPS As String
            Get
                If AlignmentLabel IsNot Nothing Then
                    Return AlignmentLabel.Label_HRPS
                End If
                Return "WKS_HRPS"
            End Get
        End Property

        Public ReadOnly Property Label_HRPS_CHK As String
            Get
                If AlignmentLabel IsNot Nothing Then
                    Return AlignmentLabel.Label_HRPS_CHK
                End If
                Return "WKS_HRPS_CHK"
            End Get
        End Property

        ''' <summary>
        ''' Whether a command with this label exists decides whether the removal and execution-block
        ''' commands widen their range to the group.
        ''' </summary>
        Public ReadOnly Property Label_Group As String
            Get
                If AlignmentLabel IsNot Nothing Then
                    Return AlignmentLabel.Label_Group
                End If
                Return "WKS_ALIGNMENT_TELRILIN"
            End Get
        End Property

        ''' <summary>
        ''' Every part program access in this class goes through this chain from the presenter, so a
        ''' missing presenter makes these members throw.
        ''' </summary>
        Public ReadOnly Property VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder
            Get
                Return CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            End Get
        End Property

        ''' <summary>
        ''' Empty when no command view was passed, which the designer instance always lacks.
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                Dim result As String
                If ALGCommandView IsNot Nothing Then
                    result = ALGCommandView.ID
                Else
                    result = String.Empty
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' GetType is not overridable, so MyBase.GetType returns the runtime type of the instance,
        ''' the same as Me.GetType.
        ''' </summary>
        Public ReadOnly Property TypeView As Type
            Get
                Return MyBase.GetType()
            End Get
        End Property

        Public Property ListOfFeatureAndOprInAlignmentView As ObservableCollection(Of ClsFeatureAndOprInAlignmentView)
            Get
                Return _ListOfFeatureAndOprInAlignmentView
            End Get
            Set(value As ObservableCollection(Of ClsFeatureAndOprInAlignmentView))
                _ListOfFeatureAndOprInAlignmentView = value
            End Set
        End Property

        Public Property ALGCommandFromAlignmentPaneView As ClsALGCommandPresenter
            Get
                Return _ALGCommandFromAlignmentPaneView
            End Get
            Set(value As ClsALGCommandPresenter)
                _ALGCommandFromAlignmentPaneView = value
            End Set
        End Property

        Public ReadOnly Property VisibilityInDebugConfigurationOnly As Visibility
            Get
                ' Conditional compilation collapses the element in every build that does not
                ' define DEBUG.
                Dim vis As Visibility = Visibility.Visible
#If Not DEBUG Then
                vis = Visibility.Collapsed
#End If
                Return vis
            End Get
        End Property

        Public Property AlignmentFeaturesListCollectionView As ListCollectionView
            Get
                Return _AlignmentFeaturesListCollectionView
            End Get
            Set(value As ListCollectionView)
                ' Raises the change so bindings pick up a replaced view, such as the one set in
                ' CreateAlignmentFromMeasurementRoutine or the designer data.
                _AlignmentFeaturesListCollectionView = value
                OnPropertyChanged(New PropertyChangedEventArgs("AlignmentFeaturesListCollectionView"))
            End Set
        End Property

        Public ReadOnly Property AlignmentFeaturesPOPointsListCollectionView As ListCollectionView
            Get
                Return _AlignmentFeaturesPOPointsListCollectionView
            End Get
        End Property

        Public Property AlignmentFeaturesFromCSVFileCollectionView As ListCollectionView
            Get
                Return _AlignmentFeaturesFromCSVFileCollectionView
            End Get
            Set(value As ListCollectionView)
                ' This setter raises no PropertyChanged, so a binding sees a new view only when it
                ' reads the property again.
                _AlignmentFeaturesFromCSVFileCollectionView = value
            End Set
        End Property

        Public Property AlignmentFeaturesFromCSVFileListView As MTObservableCollection(Of ClsFeatureAndOprInAlignmentView)
            Get
                Return _AlignmentFeaturesFromCSVFileListView
            End Get
            Set(value As MTObservableCollection(Of ClsFeatureAndOprInAlignmentView))
                ' Assigned once in the constructor when a command view exists. No change
                ' notification is raised.
                _AlignmentFeaturesFromCSVFileListView = value
            End Set
        End Property

        Public Property CSVFeaturesInAlignmentListView As MTObservableCollection(Of ClsFeatureAndOprInAlignmentView)
            Get
                Return _CSVFeaturesInAlignmentListView
            End Get
            Set(value As MTObservableCollection(Of ClsFeatureAndOprInAlignmentView))
                _CSVFeaturesInAlignmentListView = value
            End Set
        End Property

        Public Property ALGCommandView As ClsALGCommandPresenter
            Get
                Return _ALGCommandView
            End Get
            Set(value As ClsALGCommandPresenter)
                ' ID reads from this object, but only the ALGCommandView change itself is
                ' announced.
                _ALGCommandView = value
                OnPropertyChanged(New PropertyChangedEventArgs("ALGCommandView"))
            End Set
        End Property

        Public Property SelectedItem As ViewModel_FeatureAndOperation
            Get
                Return _SelectedItem
            End Get
            Set(value As ViewModel_FeatureAndOperation)
                _SelectedItem = value
                OnPropertyChanged(New PropertyChangedEventArgs("SelectedItem"))
            End Set
        End Property

        Public Property IsPresentPartially As Boolean
            Get
                Return _IsPresentPartially
            End Get
            Set(value As Boolean)
                ' The removal command clears this flag together with IsPresentFully.
                _IsPresentPartially = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsPresentPartially"))
            End Set
        End Property

        Public Property IsPresentFully As Boolean
            Get
                Return _IsPresentFully
            End Get
            Set(value As Boolean)
                _IsPresentFully = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsPresentFully"))
            End Set
        End Property

        Public Property IsPOWrittenAlignmentPresent As Boolean
            Get
                Return _IsPOWrittenAlignmentPresent
            End Get
            Set(value As Boolean)
                _IsPOWrittenAlignmentPresent = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsPOWrittenAlignmentPresent"))
            End Set
        End Property

        Public Property HasItems As Boolean
            Get
                Return _HasItems
            End Get
            Set(value As Boolean)
                ' InsertItem and RemoveItem set this from the list count after each change.
                _HasItems = value
                OnPropertyChanged(New PropertyChangedEventArgs("HasItems"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.RootHidden)>
        Public Property VectorPointList As List(Of ViewModel_FeatureAndOperation)
            Get
                Return _VectorPointList
            End Get
            Set(value As List(Of ViewModel_FeatureAndOperation))
                ' Replacing the list drops the vector points collected so far, and
                ' IsVectorBestFitPossible is not recomputed.
                _VectorPointList = value
            End Set
        End Property

        Public Property EinstellpunkteSchreiben As ENUM_EINSTELLPUNKTE_SCHREIBEN
            Get
                Return _EinstellpunkteSchreiben
            End Get
            Set(value As ENUM_EINSTELLPUNKTE_SCHREIBEN)
                _EinstellpunkteSchreiben = value
                OnPropertyChanged(New PropertyChangedEventArgs("EinstellpunkteSchreiben"))
            End Set
        End Property

        Public Property IsVectorBestFitPossible As Boolean
            Get
                Return _IsVectorBestFitPossible
            End Get
            Set(value As Boolean)
                ' InsertItem sets this to True once 6 "AA" items have been added.
                _IsVectorBestFitPossible = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsVectorBestFitPossible"))
            End Set
        End Property

        Public Property IsRPSAlignmentPossible As Boolean
            Get
                Return _IsRPSAlignmentPossible
            End Get
            Set(value As Boolean)
                _IsRPSAlignmentPossible = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsRPSAlignmentPossible"))
            End Set
        End Property

        Public Property IsVectorBestFitWriteable As Boolean
            Get
                Return _IsVectorBestFitWriteable
            End Get
            Set(value As Boolean)
                _IsVectorBestFitWriteable = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsVectorBestFitWriteable"))
            End Set
        End Property

        Public Property IsOnlyVectorBestFitWriteable As Boolean
            Get
                Return _IsOnlyVectorBestFitWriteable
            End Get
            Set(value As Boolean)
                _IsOnlyVectorBestFitWriteable = value
                ' Setting True also switches AlignmentType to VECTORBESTFIT. Setting False leaves
                ' the type unchanged.
                If value Then
                    AlignmentType = ENUM_ALIGNMENTTYPE.VECTORBESTFIT
                End If
                OnPropertyChanged(New PropertyChangedEventArgs("IsOnlyVectorBestFitWriteable"))
            End Set
        End Property

        Public Property IsRPSOrVectorBestFitWriteable As Boolean
            Get
                Return _IsRPSOrVectorBestFitWriteable
            End Get
            Set(value As Boolean)
                _IsRPSOrVectorBestFitWriteable = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsRPSOrVectorBestFitWriteable"))
            End Set
        End Property

        Public Property FixturingItems As MTObservableCollection(Of ViewModel_FeatureAndOperation)
            Get
                Return _FixturingItems
            End Get
            Set(value As MTObservableCollection(Of ViewModel_FeatureAndOperation))
                _FixturingItems = value
                OnPropertyChanged(New PropertyChangedEventArgs("FixturingItems"))
            End Set
        End Property

        Public Property AlignmentType As ENUM_ALIGNMENTTYPE
            Get
                Return _AlignmentType
            End Get
            Set(value As ENUM_ALIGNMENTTYPE)
                _AlignmentType = value
                OnPropertyChanged(New PropertyChangedEventArgs("AlignmentType"))
            End Set
        End Property

        Public Property AlignmentVectorAxis As ENUM_VECTORAXIS
            Get
                Return _AlignmentVectorAxis
            End Get
            Set(value As ENUM_VECTORAXIS)
                _AlignmentVectorAxis = value
                ' Copies the chosen axis flag into IsAln_V on every item. For example, with Y, an
                ' item with IsAln_Y True and IsAln_X True ends with IsAln_V True. FEATUREWISE sets
                ' every IsAln_V to False.
                Select Case value
                    Case ENUM_VECTORAXIS.X
                        For Each item As ViewModel_FeatureAndOperation In Me
                            item.IsAln_V = item.IsAln_X
                        Next
                    Case ENUM_VECTORAXIS.Y
                        For Each item As ViewModel_FeatureAndOperation In Me
                            item.IsAln_V = item.IsAln_Y
                        Next
                    Case ENUM_VECTORAXIS.Z
                        For Each item As ViewModel_FeatureAndOperation In Me
                            item.IsAln_V = item.IsAln_Z
                        Next
                    Case ENUM_VECTORAXIS.FEATUREWISE
                        For Each item As ViewModel_FeatureAndOperation In Me
                            item.IsAln_V = False
                        Next
                End Select
                OnPropertyChanged(New PropertyChangedEventArgs("AlignmentVectorAxis"))
            End Set
        End Property

        Public ReadOnly Property VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
            Get
                ' Reaches the connection through the execution-order view model, so it throws when
                ' the presenter is Nothing.
                Return VM_FeaturesAndOperationsInExecutionOrder.VM_PCD
            End Get
        End Property

        Public ReadOnly Property DebugString As String
            Get
                Return $"{ConstClassName} (Debug)"
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As ViewModel_FeatureAndOperation)
            ' Items already selected in Einstellpunkte are not inserted, and no error is reported.
            ' The base insert runs first, so the item is in the list before its status object is
            ' created.
            If item.StatusEinstellpunktView Is Nothing OrElse Not item.StatusEinstellpunktView.IsSelectedInEinstellpunkte Then
                MyBase.InsertItem(index, item)
                Try
                    item.StatusAlignmentFeatureView = New ViewModel_StatusAlignmentFeature(item, Me)
                    Dim strVWMP As String = item.VWMP
                    ' Option Compare Text makes this comparison ignore case. Each sixth or later
                    ' "AA" item keeps IsVectorBestFitPossible True, for example when the sixth
                    ' such item arrives.
                    If item.VWMP = "AA" Then
                        VectorPointList.Add(item)
                        If VectorPointList.Count >= 6 Then
                            IsVectorBestFitPossible = True
                        End If
                    End If
                    ' After a successful insert the count is at least 1, so only the first branch
                    ' can run here.
                    If Me.Count > 0 Then
                        HasItems = True
                    Else
                        HasItems = False
                    End If
                Catch ex As Exception
                    Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_AlignmentFeatures - InsertItem()", MessageBoxButton.OK, MessageBoxImage.Warning)
                End Try
            End If
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Try
                ' The item is read before the base removal, because afterwards the index no longer
                ' points to it.
                Dim item As ViewModel_FeatureAndOperation = Items(index)
                If VectorPointList.IndexOf(item) <> -1 Then
                    VectorPointList.Remove(item)
                End If
                MyBase.RemoveItem(index)
                ' The status flag is reset after the item has left the list, and the 3-2-1 check
                ' then runs on the smaller list.
                item.StatusAlignmentFeatureView.IsSelectedToCreateAnAlignment = False
                Verify_IsValid321Selection()
                If Me.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_AlignmentFeatures - RemoveItem()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId

        Public Property IconSource As ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource

        ''' <summary>
        ''' Selecting the pane re-runs the 3-2-1 check on the alignment list reached through the
        ''' presenter, so the flags are fresh when the pane is shown.
        ''' </summary>
        Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                If IsSelected Then
                    VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.Verify_IsValid321Selection()
                End If
                OnPropertyChanged(New PropertyChangedEventArgs("IsSelected"))
            End Set
        End Property

        Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsActive"))
            End Set
        End Property

        Public Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                OnPropertyChanged(New PropertyChangedEventArgs("Title"))
            End Set
        End Property

        ''' <summary>
        ''' The constructor sets True, and the close command removes the pane from the workspace
        ''' itself.
        ''' </summary>
        Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged(New PropertyChangedEventArgs("CanClose"))
            End Set
        End Property

        ''' <summary>
        ''' Starts as False.
        ''' </summary>
        Public Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsVisible"))
            End Set
        End Property

    End Class

End Namespace
