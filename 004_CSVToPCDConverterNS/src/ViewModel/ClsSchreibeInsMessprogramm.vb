' Two helpers for writing to a PCDLRN part program. ClsSchreibeInsMessprogramm takes a
' ViewModel_FeatureAndOperation and finds the CSV feature behind its VM. It then builds a label
' writer for that feature, picks an insertion point from the CSV settings, writes the labels and
' stores on the view model whether labels were already present. ClsSolveExpressions is an
' observable list of fixed expression definitions that share one Commands object; its relay
' command evaluates them all in list order. It switches the mouse cursor through
' WeakReferenceMessenger while it runs. Errors in both classes are shown in a warning message box
' and are not passed on to the caller.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports CommunityToolkit.Mvvm.Messaging
Imports PCDLRN
Imports Common.WpfCustomControlLib.CustomMessageBox
Imports Common.WriteToPCD

Namespace ViewModel

''' <summary>
''' Links one ViewModel_FeatureAndOperation to the writer that last inserted labels for it;
''' FeatureAndOprView must be set before CSVFeature or FeatureLabels is used.
''' </summary>
Public Class ClsSchreibeInsMessprogramm
#Region "Properties"
    Private _FeatureAndOprView As ViewModel_FeatureAndOperation

    Private _WritePCDCommandsForVW As NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature

#End Region

    Public Sub New(ByVal _FeatureAndOprView As ViewModel_FeatureAndOperation)
        ' The Method text is only the caption of the warning box.
        Dim Method As String = $"{GetType(ViewModel_FeatureAndOperation).Name} - Sub New()"
        Try
            ' A failure here is shown to the user and not rethrown, so the constructor always
            ' returns an object.
            Me.FeatureAndOprView = _FeatureAndOprView
        Catch ex As Exception
            Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public Property FeatureAndOprView As ViewModel_FeatureAndOperation
        Get
            Return Me._FeatureAndOprView
        End Get
        Set(value As ViewModel_FeatureAndOperation)
            Me._FeatureAndOprView = value
        End Set
    End Property

    Public Property WritePCDCommandsForVW As NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature
        Get
            Return Me._WritePCDCommandsForVW
        End Get
        Set(value As NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature)
            Me._WritePCDCommandsForVW = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is cached: each read runs GetCSVFeture again, so the lookup and any warning box
    ''' repeat on every access.
    ''' </summary>
    Public ReadOnly Property CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature
        Get
            Return GetCSVFeture()
        End Get
    End Property

    ''' <summary>
    ''' Command named FeatureLabels. 
    ''' This command inserts new feature data into the part program.
    ''' Immediately after the last command in a part program. 
    ''' </summary>
    ''' <returns>a PCDLRN.command </returns>
    Public Function FeatureLabels(ByVal _Cmd As PCDLRN.Command) As PCDLRN.Command
        Dim RetVal As PCDLRN.Command = Nothing
        Dim Method As String = $"{GetType(ViewModel_FeatureAndOperation).Name} - {NameOf(ClsSchreibeInsMessprogramm.FeatureLabels)}"
        Try
            ' A missing command is turned into an exception so that it reaches the same warning
            ' box as every other failure.
            If _Cmd Is Nothing Then Throw New Exception("_Cmd Is Nothing")
            ' Only the parent Commands collection of _Cmd is used; the insertion point comes from
            ' the settings, not from _Cmd's own position.
            Dim Cmds As PCDLRN.Commands = _Cmd.Parent
            ' A new writer replaces any earlier one on each call. CSVFeature is read twice here,
            ' so the feature is resolved twice. If resolution yields Nothing, the access to
            ' AsyncBackgroundWorker fails and the warning box is shown.
            WritePCDCommandsForVW = New NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature(CSVFeature, CSVFeature.AsyncBackgroundWorker)

            ' The command returned here is the anchor after which SchreibeLabels inserts, based on
            ' the CSV settings of the view model.
            Dim prevcmd = Common.ProcessINSFile.ProcessINSFile.PositionCursor.BasedOnSettings(Cmds, FeatureAndOprView.VM_CSVFeatures.VM_CSVSettings.CSVSettings)

            WritePCDCommandsForVW.CommandLabel.SchreibeLabels(prevcmd)
            ' Read only after SchreibeLabels has run, so the flag reflects the writer's state
            ' after this write attempt.
            FeatureAndOprView.IsAlreadyPresentPartially = WritePCDCommandsForVW.CommandLabel.IsFeatureLabelsPresentInPartProgram
        Catch ex As Exception
            Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return RetVal
    End Function

    Private Function GetCSVFeture() As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature
        Dim Method As String = $"{GetType(ViewModel_FeatureAndOperation).Name} - {NameOf(GetCSVFeture)}"
        ' This default is the result for an unmatched VM type and for every caught exception.
        GetCSVFeture = Nothing
        Try
            ' If FeatureAndOprView or its VM is Nothing, the resulting exception is caught below
            ' and the function returns Nothing.
            Dim TypeOfVM As System.Type = FeatureAndOprView.VM.GetType
            ' Type objects are compared for equality, so only exact types match. A subclass of
            ' ViewModel_CSVFeature, for example, falls through to Case Else and yields Nothing.
            Select Case TypeOfVM
                Case GetType(ViewModel_CSVFeature)
                    Dim _VM As ViewModel_CSVFeature = TryCast(FeatureAndOprView.VM, ViewModel_CSVFeature)
                    ' The exact type match above already guarantees the cast; this check only
                    ' guards against a VM that is Nothing or has changed in the meantime.
                    If _VM Is Nothing Then Return Nothing
                    Return _VM.CSVFeature
                Case GetType(ViewModel_CSV_OPR)
                    Dim _VM As ViewModel_CSV_OPR = TryCast(FeatureAndOprView.VM, ViewModel_CSV_OPR)
                    ' An OPR view model without an inner CSV feature view model, or with that view
                    ' model set to Nothing, reaches the throw below, so the user sees the warning
                    ' and the caller gets Nothing.
                    If Not _VM Is Nothing AndAlso Not _VM.VM_CSVFeature Is Nothing Then
                        Return _VM.VM_CSVFeature.CSVFeature
                    End If
                    Throw New Exception("Not yet supported - " & TypeOfVM.FullName)
                Case Else
            End Select
        Catch ex As Exception
            Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

End Class

''' <summary>
''' Ordered collection of expression definitions evaluated against one PCDLRN Commands object; list
''' order decides evaluation order in Command_ReadAllExpressions.
''' </summary>
Public Class ClsSolveExpressions
    Inherits ObservableCollection(Of ClsSolveExpression)

    ''' <summary>
    ''' Used as the caption prefix of the warning boxes.
    ''' </summary>
    Private ReadOnly ConstClassName As String = "ClsSolveExpressions"

    Private ReadOnly Cmds As PCDLRN.Commands
    ''' <summary>
    ''' Each collection instance creates and holds its own listener at construction.
    ''' </summary>
    Private ReadOnly MessageListener As Object = New ClsMessageListener

#Region "Command - nRelayCommand.RelayCommand"
    Private _Command_ReadAllExpressions As Common.Helper.nRelayCommand.RelayCommand
#End Region

    Public Sub New(ByVal _Cmds As PCDLRN.Commands)
        ' Assigned before the Try, so every item built below receives the same Commands object.
        Me.Cmds = _Cmds
        Dim Method As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
        Try
            Dim _MessageListener As New ClsMessageListener()
            ' Each entry pairs an expression name with its argument array. If one constructor
            ' throws, the items added before it stay and the rest are skipped.
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETCOMMAND", {1, "UP", 1}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETCOMMAND", {1, "UP", 2}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETCOMMAND", {10, "UP", 1}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETCOMMAND", {10, "UP", 2}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETCOMMAND", {1, "TOP", 1})) ' 1 - Command 1
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETCOMMAND", {1, "TOP", 2})) ' 1 - Command 2
            Me.Add(New ClsSolveExpression(Me.Cmds, "PROBEDATA", {"ID"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "PROBEDATA", {"Date"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "PROBEDATA", {"Time"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "PROBEDATA", {"TDiam"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "PROBEDATA", {"Offset"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "PROBEDATA", {"Vector"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "PROBEDATA", {"Rotation"}))

            Me.Add(New ClsSolveExpression(Me.Cmds, "PROBEDATA", {"ID", "T1A0B0"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "PROBEDATA", {"Offset", "T1A0B0"}))

            Me.Add(New ClsSolveExpression(Me.Cmds, "QUALTOOLDATA", {"ID"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "FUNCTION", {"(X,Y,Z)", "X*3+Y*2+Z"}))

            Me.Add(New ClsSolveExpression(Me.Cmds, "GETPROGRAMINFO", {"PROBEFILE"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETPROGRAMINFO", {"TIPID"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETPROGRAMINFO", {"FILENAME"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETPROGRAMINFO", {"PARTNAME"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETPROGRAMINFO", {"PARTPATH"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETPROGRAMINFO", {"TEMP", "TEMPZ"}))

            ' Empty arrays are passed for expressions that take no arguments.
            Me.Add(New ClsSolveExpression(Me.Cmds, "PCDMISAPPLICATIONPATH", {}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "PCDMISSYSTEMVISIBLEDATAPATH", {}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "PCDMISSYSTEMHIDDENDATAPATH", {}))

            ' These repeat earlier definitions; ObservableCollection keeps duplicates, so each
            ' becomes its own item and is evaluated again.
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETCOMMAND", {1, "TOP", 1}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GETCOMMAND", {1, "TOP", 2}))

            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"PreHit"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"PreHit"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"Extended Sheet Metal"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"LangStr(3311)"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"LangStr(57002)"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"LangStr(YesNo)"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"LangStr(Readout)"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"LangStr(Round_Slot)"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"LangStr(65366)"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"LangStr(57344)"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"LangStr(2518)"}))
            Me.Add(New ClsSolveExpression(Me.Cmds, "GetSetting", {"LangStr(33000)"}))

        Catch ex As Exception
            Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Add also goes through this override, so every item enters here; for now it only delegates to
    ''' the base class.
    ''' </summary>
    Protected Overrides Sub InsertItem(index As Integer, item As ClsSolveExpression)
        MyBase.InsertItem(index, item)
    End Sub

    ''' <summary>
    ''' The cursor is not set directly. A SwitchCursor message is sent, and any registered recipient
    ''' applies it; with no recipient, nothing changes.
    ''' </summary>
    Public Sub SwitchTheCursor(ByVal _Cursor As System.Windows.Input.Cursor)
        Dim Method As String = String.Format("{0} - {1}", ConstClassName, "SwitchTheCursor")
        Try
            Dim msg As New CSVToPCDConverter_NS.Messages.SwitchCursor(_Cursor)
            WeakReferenceMessenger.Default.Send(msg)
        Catch ex As Exception
            Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public ReadOnly Property Command_ReadAllExpressions() As Common.Helper.nRelayCommand.RelayCommand
        Get
            ' Created lazily once, and the same instance is returned afterwards.
            If _Command_ReadAllExpressions Is Nothing Then
                _Command_ReadAllExpressions = New Common.Helper.nRelayCommand.RelayCommand(Sub()
                                                                                               Dim Method As String = String.Format("{0} - {1}", ConstClassName, "Command_ReadAllExpressions")
                                                                                               Try
                                                                                                   ' The wait cursor is set before the loop. Both the
                                                                                                   ' normal path and the Catch restore the arrow
                                                                                                   ' cursor.
                                                                                                   SwitchTheCursor(System.Windows.Input.Cursors.Wait)
                                                                                                   Trace.WriteLine($"{"Command_ReadAllExpressions"} : {Common.BasisKlassen.DateHelper.GetFormattedTime}")

                                                                                                   ' Items run one after another on the calling thread
                                                                                                   ' with a Nothing parameter. If one Execute throws,
                                                                                                   ' the remaining items are skipped. Adding or
                                                                                                   ' removing items during the loop makes the
                                                                                                   ' enumeration throw.
                                                                                                   For Each SolveExpression As ClsSolveExpression In Me
                                                                                                       SolveExpression.Command_ReadFromCommand.Execute(Nothing)
                                                                                                   Next
                                                                                                   Trace.WriteLine($"{"Command_ReadAllExpressions"} Done at : {Common.BasisKlassen.DateHelper.GetFormattedTime}")
                                                                                                   SwitchTheCursor(System.Windows.Input.Cursors.Arrow)
                                                                                               Catch ex As Exception
                                                                                                   SwitchTheCursor(System.Windows.Input.Cursors.Arrow)
                                                                                                   Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                               End Try
                                                                                           End Sub,
                                                                                           Function()
                                                                                               ' CanExecute always returns True, so the command is
                                                                                               ' never disabled, even when the list is empty.
                                                                                               Return True
                                                                                           End Function)
            End If
            Return _Command_ReadAllExpressions
        End Get
    End Property
End Class

End Namespace
