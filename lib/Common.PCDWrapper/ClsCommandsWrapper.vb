Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports PCDLRN
Imports Common.BasisKlassen

Namespace Common.PCDWrapper

    ''' <summary>
    ''' The commands of a part program read into wrappers, in program order (wrapper.I = position in
    ''' this list), with the lists and look-ups the converter asks for.
    ''' </summary>
    Public Class ClsCommandsWrapper
        Inherits List(Of ClsCommandWrapper)

        Private Const ConstClassName As String = "ClsCommandsWrapper"

        Public Sub New()
        End Sub

        ''' <summary>The command list of the program that was read.</summary>
        Public Property Commands As Commands

        ' Lists the callers build and cache themselves from this list.
        Public Property FeatureListWrapped As List(Of ClsCommandWrapper)
        Public Property DimensionListWrapped As List(Of ClsCommandWrapper)
        Public Property CommentListWrapped As List(Of ClsCommandWrapper)
        Public Property FidesCommentListWrapped As List(Of ClsCommandWrapper)
        ''' <summary>The commands that call other part programs (set by the reader of the program).</summary>
        Public Property AttachCommandsList As List(Of ClsCommandWrapper)

        ''' <summary>Features that carry an ID.</summary>
        Public ReadOnly Property FeatureWithIDListWrapped As List(Of ClsCommandWrapper)
            Get
                Return Me.Where(Function(x) x.IsFeature AndAlso Not String.IsNullOrEmpty(x.ID)).ToList()
            End Get
        End Property

        ''' <summary>The label commands in program order.</summary>
        Public ReadOnly Property LabelListWrapped As ClsWrappedLabelList
            Get
                Dim l As New ClsWrappedLabelList
                l.AddRange(Me.Where(Function(x) IsLabel(x)))
                Return l
            End Get
        End Property

        ''' <summary>The label commands by ID; of several labels with one ID the first is kept.</summary>
        Public ReadOnly Property LabelDictionary As Dictionary(Of String, ClsCommandWrapper)
            Get
                Dim d As New Dictionary(Of String, ClsCommandWrapper)
                For Each w In Me.Where(Function(x) IsLabel(x))
                    If Not d.ContainsKey(w.ID) Then d.Add(w.ID, w)
                Next
                Return d
            End Get
        End Property

        ''' <summary>The identities of the special features (ESF), by position in this list, each with its wrapper.</summary>
        Public ReadOnly Property SortedESFUidDictionary As SortedDictionary(Of Integer, ClsUID)
            Get
                Dim d As New SortedDictionary(Of Integer, ClsUID)
                For Each w In Me.Where(Function(x) x.IsESF)
                    Dim u = w.Uid
                    u.WrappedCmd = w
                    d(w.I) = u
                Next
                Return d
            End Get
        End Property

        Private Shared Function IsLabel(_W As ClsCommandWrapper) As Boolean
            Return _W.Type = OBTYPE.LABEL OrElse _W.Type = OBTYPE.OB_LABEL
        End Function

        ''' <summary>Reads all commands of the wrapped program; its wrappers get the program wrapper.</summary>
        Public Shared Async Function CreateAsync(_WPP As ClsPPWrapper, _Progress As IProgress(Of ClsStatusBarInfo), _CancellationToken As CancellationToken) As Task(Of ClsCommandsWrapper)
            If _WPP Is Nothing OrElse _WPP.PP Is Nothing Then Return Nothing
            Return Await Task.Run(Function() Create(_WPP, _WPP.PP.Commands, _Progress, _CancellationToken), _CancellationToken)
        End Function

        ''' <summary>Reads all commands of the part program.</summary>
        Public Shared Async Function CreateAsync(_PP As PartProgram, _Progress As IProgress(Of ClsStatusBarInfo), _CancellationToken As CancellationToken) As Task(Of ClsCommandsWrapper)
            If _PP Is Nothing Then Return Nothing
            Return Await Task.Run(Function() Create(Nothing, _PP.Commands, _Progress, _CancellationToken), _CancellationToken)
        End Function

        ''' <summary>
        ''' Wraps every command of the list in program order. Each wrapper gets its position, its
        ''' identity, the ID of the alignment in force (the last alignment command above it with an
        ''' ID) and the ID of the group it stands in.
        ''' </summary>
        Public Shared Function Create(_WPP As ClsPPWrapper, _Cmds As Commands, _Progress As IProgress(Of ClsStatusBarInfo), _CancellationToken As CancellationToken) As ClsCommandsWrapper
            Dim result As New ClsCommandsWrapper With {.Commands = _Cmds}
            Dim count As Integer = _Cmds.Count
            Dim info As ClsStatusBarInfo = Nothing
            If _Progress IsNot Nothing Then info = New ClsStatusBarInfo(count) With {.Message = If(_WPP?.Name, String.Empty)}
            Dim alignmentID As String = String.Empty
            Dim groups As New Stack(Of String)
            For n As Integer = 1 To count
                _CancellationToken.ThrowIfCancellationRequested()
                Dim cmd As Command = _Cmds.Item(n)
                If cmd Is Nothing Then Continue For
                If cmd.IsAlignment AndAlso Not String.IsNullOrEmpty(cmd.ID) Then alignmentID = cmd.ID
                If ClsGroupWrapper.IsEndGroup(cmd) AndAlso groups.Count > 0 Then groups.Pop()
                Dim w As New ClsCommandWrapper(_WPP, cmd, _Cmds, result.Count, New ClsUID(cmd, _Cmds), alignmentID) With {
                    .BelongingGroup = If(groups.Count > 0, groups.Peek(), String.Empty)}
                result.Add(w)
                If ClsGroupWrapper.IsBeginGroup(cmd) Then groups.Push(cmd.ID)
                info?.ReportProgressAbsoluteInUpdateInterval(_Progress, n, count)
            Next
            Return result
        End Function

        ''' <summary>The command with this ID, or else the first one whose ID is this ID plus "_" and a suffix.</summary>
        Public Shared Function FindAnyCmdInstanceByID(_Cmds As Commands, _ID As String) As Command
            If _Cmds Is Nothing OrElse String.IsNullOrEmpty(_ID) Then Return Nothing
            Dim cmd = _Cmds.Item(_ID)
            If cmd IsNot Nothing Then Return cmd
            For n As Integer = 1 To _Cmds.Count
                cmd = _Cmds.Item(n)
                If cmd.ID.StartsWith(_ID & "_", StringComparison.OrdinalIgnoreCase) Then Return cmd
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The PO point of a feature: the feature command with this ID, or else the command
        ''' ID + "_PO", ID + "_PO_N" (a setting point) or "_" + ID, the names the vector point writer
        ''' gives it. The insertion point is put behind it.
        ''' </summary>
        Public Shared Function FindCmdInstanceOfPOPunktByIDAndPositionCursorBehind(_Cmds As Commands, _ID As String) As Command
            If _Cmds Is Nothing OrElse String.IsNullOrEmpty(_ID) Then Return Nothing
            Dim cmd = _Cmds.Item(_ID)
            If cmd Is Nothing OrElse Not cmd.IsFeature Then cmd = _Cmds.Item(_ID & "_PO")
            If cmd Is Nothing Then cmd = If(_Cmds.Item(_ID & "_PO_N"), _Cmds.Item("_" & _ID))
            If cmd IsNot Nothing Then _Cmds.InsertionPointAfter(cmd)
            Return cmd
        End Function

        ''' <summary>What one worker thread gets: its thread, number, read area and the background worker to report to.</summary>
        Public Class ClsThreadWorkObject
            Public Sub New(_Thread As Thread, _ThreadNumber As Integer, _ReadArea As ClsReadArea, _AsyncWorker As BackgroundWorker, _DoWorkEventArgs As DoWorkEventArgs)
                Thread = _Thread
                ThreadNumber = _ThreadNumber
                ReadArea = _ReadArea
                AsyncWorker = _AsyncWorker
                DoWorkEventArgs = _DoWorkEventArgs
            End Sub

            Public ReadOnly Property Thread As Thread
            Public ReadOnly Property ThreadNumber As Integer
            Public ReadOnly Property ReadArea As ClsReadArea
            Public ReadOnly Property AsyncWorker As BackgroundWorker
            Public ReadOnly Property DoWorkEventArgs As DoWorkEventArgs
        End Class

    End Class

    ''' <summary>The label commands of a wrapped program; also usable as the list of their IDs.</summary>
    Public Class ClsWrappedLabelList
        Inherits List(Of ClsCommandWrapper)

        Public Shared Widening Operator CType(_List As ClsWrappedLabelList) As List(Of String)
            If _List Is Nothing Then Return Nothing
            Return _List.Select(Function(x) x.ID).ToList()
        End Operator
    End Class

    ''' <summary>One part of a list shared out to worker threads: positions StartIndex to EndIndex, 1-based, both included.</summary>
    Public Class ClsReadArea
        Public Sub New(_StartIndex As Integer, _EndIndex As Integer)
            StartIndex = _StartIndex
            EndIndex = _EndIndex
        End Sub

        Public ReadOnly Property StartIndex As Integer
        Public ReadOnly Property EndIndex As Integer

        ''' <summary>
        ''' Splits the positions 1 to <paramref name="_Count"/> into at most <paramref name="_Threads"/>
        ''' areas of nearly equal size (the first areas take one more), e.g. 10 in 3 gives 1-4, 5-7, 8-10.
        ''' No area is empty: fewer items than threads give one area per item, no items give none.
        ''' </summary>
        Public Shared Function CreateReadAreas(_Count As Integer, _Threads As Integer) As List(Of ClsReadArea)
            Dim areas As New List(Of ClsReadArea)
            If _Count <= 0 Then Return areas
            Dim n As Integer = System.Math.Max(1, System.Math.Min(_Threads, _Count))
            Dim size As Integer = _Count \ n
            Dim rest As Integer = _Count Mod n
            Dim start As Integer = 1
            For a As Integer = 0 To n - 1
                Dim len As Integer = size + If(a < rest, 1, 0)
                areas.Add(New ClsReadArea(start, start + len - 1))
                start += len
            Next
            Return areas
        End Function

        Public Overrides Function ToString() As String
            Return $"{StartIndex}-{EndIndex}"
        End Function
    End Class

    ''' <summary>The command list of a program, handing out wrapped commands.</summary>
    Public Class ClsCommandsWrapperPCD

        Public Sub New(_Cmds As Commands)
            Cmds = _Cmds
        End Sub

        Public ReadOnly Property Cmds As Commands

        Public Shared Widening Operator CType(_Wrapper As ClsCommandsWrapperPCD) As Commands
            Return _Wrapper?.Cmds
        End Operator

        Public ReadOnly Property Parent As PartProgram
            Get
                Return Cmds.Parent
            End Get
        End Property

        Public ReadOnly Property CurrentCommand As Command
            Get
                Return Cmds.CurrentCommand
            End Get
        End Property

        Public Sub InsertionPointAfter(_Cmd As Command)
            Cmds.InsertionPointAfter(_Cmd)
        End Sub

        ''' <summary>Adds a command of the given type at the insertion point.</summary>
        Public Function AddItem(_Type As OBTYPE, _AutoTimeStamp As Boolean) As ClsCommandWrapper
            Dim cmd = Cmds.Add(_Type, _AutoTimeStamp)
            If cmd Is Nothing Then Return Nothing
            Return New ClsCommandWrapper(cmd, Cmds)
        End Function

        ''' <summary>The command by 1-based number or by ID; Nothing when there is none.</summary>
        Public Function ItemInPP(_NameOrNum As Object) As ClsCommandWrapper
            Dim cmd = Cmds.Item(_NameOrNum)
            If cmd Is Nothing Then Return Nothing
            Return New ClsCommandWrapper(cmd, Cmds)
        End Function

        Public Function FindByUniqueID(_Hi As Integer, _Lo As Integer) As ClsCommandWrapper
            Dim cmd = Cmds.FindByUniqueID(_Hi, _Lo)
            If cmd Is Nothing Then Return Nothing
            Return New ClsCommandWrapper(cmd, Cmds)
        End Function

        ''' <summary>Position of the wrapped command in the program as the host counts it; Nothing when it is not there.</summary>
        Public Function IndexOfCommand(_W As ClsCommandWrapper) As Integer?
            If _W Is Nothing OrElse _W.Uid Is Nothing Then Return Nothing
            Dim cmd = Cmds.FindByUniqueID(_W.Uid.Hi, _W.Uid.Lo)
            If cmd Is Nothing Then Return Nothing
            Return Cmds.IndexOf(cmd)
        End Function

        ''' <summary>The prefix followed by the lowest number from 1 on that no command of the program has as ID.</summary>
        Public Function GetNextAvailableID(_Prefix As String) As String
            Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For n As Integer = 1 To Cmds.Count
                used.Add(Cmds.Item(n).ID)
            Next
            Dim i As Integer = 1
            While used.Contains(_Prefix & i.ToString())
                i += 1
            End While
            Return _Prefix & i.ToString()
        End Function

    End Class

    ''' <summary>The look-ups of ClsCommandsWrapper offered on the host's command list itself.</summary>
    Public Module CommandsExtensions

        <Extension()>
        Public Function FindCmdInstanceOfPOPunktByIDAndPositionCursorBehind(_Cmds As Commands, _ID As String) As Command
            Return ClsCommandsWrapper.FindCmdInstanceOfPOPunktByIDAndPositionCursorBehind(_Cmds, _ID)
        End Function

    End Module

End Namespace
