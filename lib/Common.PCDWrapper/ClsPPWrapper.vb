Imports System.Windows.Data
Imports PCDLRN
Imports Common.BasisKlassen

Namespace Common.PCDWrapper

    ''' <summary>
    ''' A part program with its wrapped commands. IsModified tells whether the program's commands
    ''' (IDs and kinds, in order) differ from the state when the wrapper was made or last read.
    ''' </summary>
    Public Class ClsPPWrapper

        Private _Snapshot As String
        Private _WrappedCommands As ClsCommandsWrapper

        Public Sub New(_PP As PartProgram)
            PP = _PP
            TakeSnapshot()
        End Sub

        Public ReadOnly Property PP As PartProgram

        Public Shared Widening Operator CType(_Wrapper As ClsPPWrapper) As PartProgram
            Return _Wrapper?.PP
        End Operator

        Public ReadOnly Property Name As String
            Get
                Return PP?.Name
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return PP?.FullName
            End Get
        End Property

        ''' <summary>The program's commands; Nothing without a program.</summary>
        Public ReadOnly Property Cmds As Commands
            Get
                Return PP?.Commands
            End Get
        End Property

        Public ReadOnly Property EditWindow As EditWindow
            Get
                Return PP?.EditWindow
            End Get
        End Property

        ''' <summary>The program's commands read into wrappers; Nothing until read.</summary>
        Public Property WrappedCommands As ClsCommandsWrapper
            Get
                Return _WrappedCommands
            End Get
            Set(value As ClsCommandsWrapper)
                _WrappedCommands = value
                TakeSnapshot()
            End Set
        End Property

        ''' <summary>True when commands were added, removed, renamed or reordered since the wrapper was made or last read.</summary>
        Public ReadOnly Property IsModified As Boolean
            Get
                Return PP IsNot Nothing AndAlso Not String.Equals(_Snapshot, PP.EditWindowTextAll)
            End Get
        End Property

        Private Sub TakeSnapshot()
            _Snapshot = PP?.EditWindowTextAll
        End Sub

        ''' <summary>Reads the program's commands into WrappedCommands.</summary>
        Public Async Function InitAsync(_Progress As IProgress(Of ClsStatusBarInfo), _CancellationToken As CancellationToken) As Task(Of Boolean)
            WrappedCommands = Await ClsCommandsWrapper.CreateAsync(Me, _Progress, _CancellationToken)
            Return WrappedCommands IsNot Nothing
        End Function

        ''' <summary>
        ''' Wraps a part program and reads its commands when asked or when it is the host's active
        ''' program. A given list of program wrappers gets the new wrapper added.
        ''' </summary>
        Public Shared Async Function CreateAsync(_Parent As ClsPPsWrapper, _IsCreateWrappedCommands As Boolean, _PP As PartProgram,
                                                 _Progress As IProgress(Of ClsStatusBarInfo), _CancellationToken As CancellationToken) As Task(Of ClsPPWrapper)
            If _PP Is Nothing Then Return Nothing
            Dim w As New ClsPPWrapper(_PP)
            If _IsCreateWrappedCommands OrElse _PP Is _PP.Application?.ActivePartProgram Then Await w.InitAsync(_Progress, _CancellationToken)
            _Parent?.Add(w)
            Return w
        End Function

        ''' <summary>Makes the commands from the first to the last wrapper the block the next execution runs.</summary>
        Public Function SetExecutionBlock(_First As ClsCommandWrapper, _Last As ClsCommandWrapper) As Boolean
            If PP Is Nothing OrElse _First Is Nothing OrElse _Last Is Nothing Then Return False
            PP.SetExecutionBlock(_First.Cmd, _Last.Cmd)
            Return True
        End Function

        Public Sub Close()
            PP?.Close()
        End Sub

        Public Overrides Function ToString() As String
            Return FullName
        End Function

    End Class

    ''' <summary>The open part programs of the host, wrapped.</summary>
    Public Class ClsPPsWrapper
        Inherits List(Of ClsPPWrapper)

        Private _LCVWrappedCommands As Object
        Private _LCVSource As ClsCommandsWrapper

        Public Sub New(_PartPrograms As PartPrograms)
            PartPrograms = _PartPrograms
        End Sub

        Public ReadOnly Property PartPrograms As PartPrograms

        Public ReadOnly Property WrappedPPList As List(Of ClsPPWrapper)
            Get
                Return Me
            End Get
        End Property

        ''' <summary>The wrapper of the host's active part program; Nothing when it is not wrapped.</summary>
        Public ReadOnly Property ActiveWrappedPP As ClsPPWrapper
            Get
                Dim active = PartPrograms?.Application?.ActivePartProgram
                If active Is Nothing Then Return Nothing
                Return Me.FirstOrDefault(Function(x) x IsNot Nothing AndAlso x.PP Is active)
            End Get
        End Property

        Public ReadOnly Property ActiveMessprogrammWrapper As ClsPPWrapper
            Get
                Return ActiveWrappedPP
            End Get
        End Property

        ''' <summary>A view over the wrapped commands of the active program, made again when they were read anew.</summary>
        Public ReadOnly Property LCVWrappedCommands As ListCollectionView
            Get
                Dim source = ActiveWrappedPP?.WrappedCommands
                If source Is Nothing Then Return Nothing
                If _LCVWrappedCommands Is Nothing OrElse _LCVSource IsNot source Then
                    _LCVWrappedCommands = New ListCollectionView(source)
                    _LCVSource = source
                End If
                Return CType(_LCVWrappedCommands, ListCollectionView)
            End Get
        End Property

        ''' <summary>The feature with this ID in the wrapped programs, the active one first; Nothing when there is none.</summary>
        Public Function FindFeatureByID(_ID As String) As ClsCommandWrapper
            If String.IsNullOrEmpty(_ID) Then Return Nothing
            Dim active = ActiveWrappedPP
            For Each w In Me.OrderBy(Function(x) If(x Is active, 0, 1))
                If w Is Nothing Then Continue For
                If w.WrappedCommands IsNot Nothing Then
                    Dim found = w.WrappedCommands.FirstOrDefault(Function(x) x.IsFeature AndAlso String.Equals(x.ID, _ID, StringComparison.OrdinalIgnoreCase))
                    If found IsNot Nothing Then Return found
                ElseIf w.PP IsNot Nothing Then
                    Dim cmd = w.PP.Commands.Item(_ID)
                    If cmd IsNot Nothing AndAlso cmd.IsFeature Then Return New ClsCommandWrapper(cmd, w.PP.Commands) With {.WPP = w}
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Creates a new part program in the host and adds its wrapper.</summary>
        Public Overloads Function Add(_FileName As String, _Units As UNITTYPE, _MachineName As String, _ProbeName As String) As ClsPPWrapper
            Dim pp = PartPrograms.Add(_FileName, _Units, _MachineName, _ProbeName)
            Dim w As New ClsPPWrapper(pp)
            Add(w)
            Return w
        End Function

        ''' <summary>Wraps every open part program and reads the active one's commands; with <paramref name="_IsCreateWrappedCommands"/> those of all.</summary>
        Public Shared Async Function CreateAsync(_IsCreateWrappedCommands As Boolean, _PartPrograms As PartPrograms,
                                                 _Progress As IProgress(Of ClsStatusBarInfo), _CancellationToken As CancellationToken) As Task(Of ClsPPsWrapper)
            If _PartPrograms Is Nothing Then Return Nothing
            Dim result As New ClsPPsWrapper(_PartPrograms)
            For n As Integer = 1 To _PartPrograms.Count
                _CancellationToken.ThrowIfCancellationRequested()
                Await ClsPPWrapper.CreateAsync(result, _IsCreateWrappedCommands, _PartPrograms.Item(n), _Progress, _CancellationToken)
            Next
            Return result
        End Function

    End Class

    ''' <summary>The host application with its part programs wrapped.</summary>
    Public Class WrapperPCDApplication

        Public Sub New(_PCD As PCDLRN.Application)
            PCD = _PCD
            PartProgramsWrapped = New ClsPPsWrapper(_PCD.PartPrograms)
            For n As Integer = 1 To _PCD.PartPrograms.Count
                PartProgramsWrapped.Add(New ClsPPWrapper(_PCD.PartPrograms.Item(n)))
            Next
        End Sub

        Public ReadOnly Property PCD As PCDLRN.Application

        Public ReadOnly Property PartProgramsWrapped As ClsPPsWrapper

        Public Property Visible As Boolean
            Get
                Return PCD.Visible
            End Get
            Set(value As Boolean)
                PCD.Visible = value
            End Set
        End Property

    End Class

    ''' <summary>The edit window of a part program.</summary>
    Public Class ClsEditWindowWrapper

        Public Sub New(_EditWindow As EditWindow)
            EditWindow = _EditWindow
        End Sub

        Public ReadOnly Property EditWindow As EditWindow

        Public Property Visible As Boolean
            Get
                Return EditWindow.Visible
            End Get
            Set(value As Boolean)
                EditWindow.Visible = value
            End Set
        End Property

    End Class

    ''' <summary>The value of an expression solved by the host.</summary>
    Public Class ClsVariableWrapper

        Public Sub New(_Variable As Variable)
            Variable = _Variable
        End Sub

        Public ReadOnly Property Variable As Variable

        Public ReadOnly Property StringValue As String
            Get
                Return If(Variable?.StringValue, String.Empty)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return StringValue
        End Function

    End Class

    ''' <summary>An active-tip command: the tip it selects.</summary>
    Public Class ClsActiveTipWrapper

        Public Sub New(_ActiveTip As ActiveTip)
            ActiveTip = _ActiveTip
        End Sub

        Public ReadOnly Property ActiveTip As ActiveTip

        Public ReadOnly Property TipID As String
            Get
                Return ActiveTip?.TipID
            End Get
        End Property

    End Class

End Namespace
