' Stand-in for the automation API (COM type library, namespace PCDLRN) of the CMM measurement host
' program, which cannot be had here. It holds part programs and their commands in memory, so that the
' converter and the libraries built on it can run: whatever is written through it is read back. It does
' no measurement, no geometry and shows no window. Only the members that the callers use are present.
Imports System.Runtime.InteropServices

Namespace PCDLRN

#Region "Application and part programs"

    Public Interface IApplication
        ReadOnly Property ApplicationEvents As ApplicationObjectEvents
        ReadOnly Property FullName As String
        Property Visible As Boolean
        Sub Maximize()
    End Interface

    ''' <summary>The host program: its part programs and its events.</summary>
    <ProgId("PCDLRN.Application")>
    Public Class Application
        Implements IApplication

        Public Sub New()
            PartPrograms = New PartPrograms(Me)
        End Sub

        Public ReadOnly Property PartPrograms As PartPrograms
        Public ReadOnly Property ApplicationEvents As ApplicationObjectEvents = New ApplicationObjectEvents() Implements IApplication.ApplicationEvents
        Public Property Visible As Boolean Implements IApplication.Visible
        Public Property MajorVersion As Integer
        Public Property MinorVersion As Integer
        ''' <summary>Path of the host executable; the stand-in is this assembly.</summary>
        Public ReadOnly Property FullName As String Implements IApplication.FullName
            Get
                Return GetType(Application).Assembly.Location
            End Get
        End Property
        Friend IsMaximized As Boolean
        Friend IsActive As Boolean
        ''' <summary>The text of the host's status bar.</summary>
        Public Property StatusBar As String = ""

        Public ReadOnly Property ActivePartProgram As PartProgram
            Get
                Return PartPrograms.Active
            End Get
        End Property

        Public Sub Maximize() Implements IApplication.Maximize
            IsMaximized = True
        End Sub

        Public Sub SetActive()
            IsActive = True
        End Sub
    End Class

    ''' <summary>The events of the host that the converter subscribes to.</summary>
    Public Class ApplicationObjectEvents
        Public Event OnAddObject(PartProg As PartProgram, Command As Command)
        Public Event OnOpenPartProgram(PartProg As PartProgram)
        Public Event OnClosePartProgram(PartProg As PartProgram)

        Friend Sub RaiseAddObject(pp As PartProgram, cmd As Command)
            RaiseEvent OnAddObject(pp, cmd)
        End Sub
        Friend Sub RaiseOpenPartProgram(pp As PartProgram)
            RaiseEvent OnOpenPartProgram(pp)
        End Sub
        Friend Sub RaiseClosePartProgram(pp As PartProgram)
            RaiseEvent OnClosePartProgram(pp)
        End Sub
    End Class

    ''' <summary>The open part programs; Item takes a 1-based number or a name/full name.</summary>
    Public Class PartPrograms
        Implements IEnumerable

        Private ReadOnly _list As New List(Of PartProgram)
        Friend Active As PartProgram

        Friend Sub New(app As Application)
            Application = app
        End Sub

        Public ReadOnly Property Application As Application
        Public ReadOnly Property Parent As Application
            Get
                Return Application
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(NameOrNum As Object) As PartProgram
            Get
                If TypeOf NameOrNum Is String Then
                    Dim s As String = CStr(NameOrNum)
                    Return _list.FirstOrDefault(Function(p) String.Equals(p.Name, s, StringComparison.OrdinalIgnoreCase) OrElse
                                                            String.Equals(p.FullName, s, StringComparison.OrdinalIgnoreCase))
                End If
                Dim n As Integer = CInt(NameOrNum)
                If n < 1 OrElse n > _list.Count Then Return Nothing
                Return _list(n - 1)
            End Get
        End Property

        ''' <summary>Creates a new part program (its start-up alignment only) and makes it the active one.</summary>
        Public Function Add(FileName As String, Optional Units As UNITTYPE = UNITTYPE.MM, Optional MachineName As String = "", Optional ProbeName As String = "") As PartProgram
            ' MachineName and ProbeName are accepted but not used in this stub, so the new program
            ' has no machine and no probes, unlike the host, which sets up the new program with
            ' the named machine and probe.
            Dim pp As New PartProgram(Me, FileName) With {.Units = Units}
            _list.Add(pp)
            Active = pp
            Application.ApplicationEvents.RaiseOpenPartProgram(pp)
            Return pp
        End Function

        ''' <summary>
        ''' Opens a part program: one already held under that file name is made active again; otherwise
        ''' the stand-in, which reads no program files, starts a new program under that name.
        ''' </summary>
        Public Function Open(FileName As String, Optional MachineName As String = "") As PartProgram
            Dim pp = _list.FirstOrDefault(Function(p) String.Equals(p.FullName, FileName, StringComparison.OrdinalIgnoreCase))
            If pp Is Nothing Then
                pp = New PartProgram(Me, FileName)
                _list.Add(pp)
            End If
            Active = pp
            Application.ApplicationEvents.RaiseOpenPartProgram(pp)
            Return pp
        End Function

        Friend Sub Remove(pp As PartProgram)
            If Not _list.Remove(pp) Then Return
            If Active Is pp Then Active = _list.LastOrDefault()
            Application.ApplicationEvents.RaiseClosePartProgram(pp)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    Public Interface IPartProgram
        ReadOnly Property CadModel As CadModel
        ReadOnly Property Commands As Commands
        ReadOnly Property Name As String
        Property Units As UNITTYPE
        Sub SetExecutionBlock(StartCommand As Command, EndCommand As Command)
    End Interface

    ''' <summary>A part program held in memory.</summary>
    Public Class PartProgram
        Implements IPartProgram

        Private Shared _serial As Integer

        Friend Sub New(owner As PartPrograms, fileName As String)
            Parent = owner
            FullName = fileName
            Serial = Threading.Interlocked.Increment(_serial)
            Commands = New Commands(Me)
            ' Like a program of the host, it starts with its start-up alignment STARTUP (start and end).
            Commands.InsertRecord(New CmdRecord With {.Type = OBTYPE.OB_ALIGNMENT, .ID = "STARTUP"})
            Commands.InsertRecord(New CmdRecord With {.Type = OBTYPE.OB_ALIGNMENT_END})
            CadModel = New CadModel(Me)
            EditWindow = New EditWindow(Me)
        End Sub

        Friend ReadOnly Serial As Integer
        Public ReadOnly Property Parent As PartPrograms
        Public ReadOnly Property Application As Application
            Get
                Return Parent?.Application
            End Get
        End Property
        Public ReadOnly Property FullName As String
        ''' <summary>The file name without its folder; the host's paths use backslashes.</summary>
        Public ReadOnly Property Name As String Implements IPartProgram.Name
            Get
                Dim n As String = If(FullName, "")
                Return n.Substring(n.LastIndexOfAny({"\"c, "/"c}) + 1)
            End Get
        End Property
        Public ReadOnly Property Commands As Commands Implements IPartProgram.Commands
        Public ReadOnly Property CadModel As CadModel Implements IPartProgram.CadModel
        Public ReadOnly Property EditWindow As EditWindow
        Public ReadOnly Property PartProgramSettings As New PartProgramSettings
        Public ReadOnly Property Probes As New Probes
        Public Property Units As UNITTYPE = UNITTYPE.MM Implements IPartProgram.Units
        Public Property CurrentArm As Integer
        Public Property ConnectedToSlave As Boolean
        Public Property Visible As Boolean = True

        ''' <summary>The text of the edit window: one line per command, ID and type.</summary>
        Public ReadOnly Property EditWindowTextAll As String
            Get
                Return String.Join(Environment.NewLine, Commands.Records.Select(Function(r) $"{r.ID}={r.Type}"))
            End Get
        End Property

        ''' <summary>First and last command of the block that the next execution runs.</summary>
        Public Property ExecutionBlockStart As Command
        Public Property ExecutionBlockEnd As Command

        Public Sub SetExecutionBlock(StartCommand As Command, EndCommand As Command) Implements IPartProgram.SetExecutionBlock
            ExecutionBlockStart = StartCommand
            ExecutionBlockEnd = EndCommand
        End Sub

        ''' <summary>No machine and no collision model: the path between the two commands is free.</summary>
        Public Function DoCollisionDetectPath(StartCommand As Command, EndCommand As Command) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' This stub does nothing here, while the host redraws the part program's display.
        ''' </summary>
        Public Sub RefreshPart()
        End Sub

        Public Sub Close()
            Parent?.Remove(Me)
        End Sub
    End Class

    Public Class PartProgramSettings
        Public Property ResetGlobalsWhenBranching As Integer
    End Class

    ''' <summary>The edit window of a part program: its selection and a clipboard for commands.</summary>
    Public Class EditWindow
        Private ReadOnly _pp As PartProgram
        Private ReadOnly _clipboard As New List(Of CmdRecord)

        Friend Sub New(pp As PartProgram)
            _pp = pp
        End Sub

        Public Property Visible As Boolean = True
        ''' <summary>True once the window shows commands (command mode) rather than the summary.</summary>
        Friend IsCommandMode As Boolean

        Public Sub CommandMode()
            IsCommandMode = True
        End Sub

        ''' <summary>Selects the current command of the program.</summary>
        Public Sub SelectCommand()
            Dim cur = _pp.Commands.CurrentRecord
            If cur IsNot Nothing Then cur.Selected = True
        End Sub

        Public Sub UnselectAll()
            For Each r In _pp.Commands.Records
                r.Selected = False
            Next
        End Sub

        ''' <summary>Moves the selected commands to the clipboard.</summary>
        Public Sub CutSelectedToClipboard()
            _clipboard.Clear()
            For Each r In _pp.Commands.Records.Where(Function(x) x.Selected).ToList()
                r.Selected = False
                _clipboard.Add(r)
                _pp.Commands.RemoveRecord(r)
            Next
        End Sub

        ''' <summary>Inserts the clipboard's commands at the insertion point.</summary>
        Public Sub PasteFromClipboard()
            For Each r In _clipboard
                _pp.Commands.InsertRecord(r.Clone())
            Next
        End Sub
    End Class

#End Region

#Region "Commands"

    Public Interface ICommands
        ReadOnly Property Application As Application
    End Interface

    ''' <summary>
    ''' The commands of a part program. Item takes a 1-based number or a command ID. New commands are
    ''' inserted behind the insertion point, which then moves behind the new command.
    ''' </summary>
    Public Class Commands
        Implements ICommands, IEnumerable

        Friend ReadOnly Records As New List(Of CmdRecord)
        ''' <summary>The command the cursor stands behind; Nothing = at the end of the program.</summary>
        Private _cursor As CmdRecord
        Private _nextLo As Integer

        Friend Sub New(pp As PartProgram)
            Parent = pp
        End Sub

        Public ReadOnly Property Parent As PartProgram
        Public ReadOnly Property Application As Application Implements ICommands.Application
            Get
                Return Parent.Application
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Records.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(NameOrNum As Object) As Command
            Get
                If TypeOf NameOrNum Is String Then
                    Dim id As String = CStr(NameOrNum)
                    If id = "" Then Return Nothing
                    Return Wrap(Records.FirstOrDefault(Function(r) String.Equals(r.ID, id, StringComparison.OrdinalIgnoreCase)))
                End If
                Dim n As Integer = CInt(NameOrNum)
                If n < 1 OrElse n > Records.Count Then Return Nothing
                Return Wrap(Records(n - 1))
            End Get
        End Property

        Friend ReadOnly Property CurrentRecord As CmdRecord
            Get
                If _cursor IsNot Nothing AndAlso Records.Contains(_cursor) Then Return _cursor
                Return Records.LastOrDefault()
            End Get
        End Property

        Public ReadOnly Property CurrentCommand As Command
            Get
                Return Wrap(CurrentRecord)
            End Get
        End Property

        Public ReadOnly Property LastCommand As Command
            Get
                Return Wrap(Records.LastOrDefault())
            End Get
        End Property

        ''' <summary>The last alignment command above the insertion point.</summary>
        Public ReadOnly Property CurrentAlignment As Command
            Get
                Dim cur = CurrentRecord
                If cur Is Nothing Then Return Nothing
                For i As Integer = Records.IndexOf(cur) To 0 Step -1
                    If CommandKinds.IsAlignment(Records(i).Type) Then Return Wrap(Records(i))
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>Adds a new command of the given type behind the insertion point.</summary>
        Public Function Add(Type As OBTYPE, AutoTimeStamp As Boolean) As Command
            Dim r As New CmdRecord With {.Type = Type}
            InsertRecord(r)
            Dim app = Application
            If app IsNot Nothing Then app.ApplicationEvents.RaiseAddObject(Parent, Wrap(r))
            Return Wrap(r)
        End Function

        Friend Sub InsertRecord(r As CmdRecord)
            _nextLo += 1
            r.Hi = Parent.Serial
            r.Lo = _nextLo
            r.Owner = Me
            Dim at As Integer = If(_cursor IsNot Nothing AndAlso Records.Contains(_cursor), Records.IndexOf(_cursor) + 1, Records.Count)
            Records.Insert(at, r)
            _cursor = r
        End Sub

        Friend Sub RemoveRecord(r As CmdRecord)
            Dim i As Integer = Records.IndexOf(r)
            If i < 0 Then Return
            If _cursor Is r Then _cursor = If(i > 0, Records(i - 1), Nothing)
            Records.RemoveAt(i)
            r.Owner = Nothing
        End Sub

        ''' <summary>New commands go behind the given command.</summary>
        Public Sub InsertionPointAfter(Command As Command)
            _cursor = Command?.Record
        End Sub

        ''' <summary>Puts the cursor on the given command; False if it is not in this program.</summary>
        Public Function SetCurrentCommand(Command As Command) As Boolean
            If Command Is Nothing OrElse Not Records.Contains(Command.Record) Then Return False
            _cursor = Command.Record
            Return True
        End Function

        ''' <summary>1-based position of the command; fails if it is not in this program.</summary>
        Public Function IndexOf(Command As Command) As Integer
            Dim i As Integer = If(Command Is Nothing, -1, Records.IndexOf(Command.Record))
            If i < 0 Then Throw New ArgumentException("The command is not part of this program.")
            Return i + 1
        End Function

        Public Function FindByUniqueID(Hi As Integer, Lo As Integer) As Command
            Return Wrap(Records.FirstOrDefault(Function(r) r.Hi = Hi AndAlso r.Lo = Lo))
        End Function

        ''' <summary>Removes the commands from StartCommand to EndCommand, both included.</summary>
        Public Function RemoveCommandRange(StartCommand As Command, EndCommand As Command) As Boolean
            Dim i1 As Integer = Records.IndexOf(StartCommand?.Record)
            Dim i2 As Integer = Records.IndexOf(EndCommand?.Record)
            If i1 < 0 OrElse i2 < 0 Then Return False
            If i2 < i1 Then
                Dim t = i1 : i1 = i2 : i2 = t
            End If
            For Each r In Records.GetRange(i1, i2 - i1 + 1)
                RemoveRecord(r)
            Next
            Return True
        End Function

        Friend Function Wrap(r As CmdRecord) As Command
            If r Is Nothing Then Return Nothing
            Return New Command(r)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Records.ToList().Select(Function(r) New Command(r)).GetEnumerator()
        End Function
    End Class

    ''' <summary>The data of one command of a part program, shared by every Command object that points at it.</summary>
    Friend Class CmdRecord
        Public Type As OBTYPE
        Public ID As String = ""
        Public Marked As Boolean
        Public Selected As Boolean
        Public Hi As Integer
        Public Lo As Integer
        Public Owner As Commands
        Public MasterArm As Boolean = True
        Public SlaveArm As Boolean
        Public Texts As New Dictionary(Of String, String)
        Public Expressions As New Dictionary(Of String, String)
        Public Toggles As New Dictionary(Of String, Integer)
        Public ToolkitData As New Dictionary(Of String, Object)
        Public Views As New Dictionary(Of System.Type, Object)

        ''' <summary>Index 0 and 1 name the same (first) value of a field, as the callers use both.</summary>
        Public Shared Function Key(field As Integer, index As Integer) As String
            Return field.ToString() & ":" & Math.Max(1, index).ToString()
        End Function

        Public Function GetText(field As Integer, index As Integer) As String
            Dim s As String = Nothing
            Return If(Texts.TryGetValue(Key(field, index), s), s, "")
        End Function

        Public Sub PutText(field As Integer, index As Integer, text As String)
            Texts(Key(field, index)) = If(text, "")
            Expressions.Remove(Key(field, index))
        End Sub

        Public Function GetToggle(field As Integer, index As Integer) As Integer
            Dim v As Integer
            Return If(Toggles.TryGetValue(Key(field, index), v), v, 0)
        End Function

        ''' <summary>The view of one kind (feature, dimension, …) over this command, made once.</summary>
        Public Function View(Of T As {CommandView, New})() As T
            Dim o As Object = Nothing
            If Not Views.TryGetValue(GetType(T), o) Then
                Dim v As New T()
                v.Record = Me
                Views(GetType(T)) = v
                o = v
            End If
            Return DirectCast(o, T)
        End Function

        Public Function Clone() As CmdRecord
            Dim c As New CmdRecord With {.Type = Type, .ID = ID, .Marked = Marked, .MasterArm = MasterArm, .SlaveArm = SlaveArm}
            For Each kv In Texts : c.Texts(kv.Key) = kv.Value : Next
            For Each kv In Expressions : c.Expressions(kv.Key) = kv.Value : Next
            For Each kv In Toggles : c.Toggles(kv.Key) = kv.Value : Next
            For Each kv In ToolkitData : c.ToolkitData(kv.Key) = kv.Value : Next
            For Each kv In Views : c.Views(kv.Key) = DirectCast(kv.Value, CommandView).CloneFor(c) : Next
            Return c
        End Function
    End Class

    Public Interface ICommand
        ReadOnly Property Command As Command
        Property ID As String
        ReadOnly Property IsDCCFeature As Boolean
        ReadOnly Property IsFeature As Boolean
        ReadOnly Property Parent As Commands
        ReadOnly Property Type As OBTYPE
        ReadOnly Property TypeDescription As String
        Function SetToggleString(Value As Integer, FieldType As ENUM_FIELD_TYPES, Optional TypeIndex As Integer = 0) As Boolean
        Function Dialog() As Boolean
    End Interface

    ''' <summary>
    ''' A command of a part program. Like the host's object it is a cursor: Next and Prev move it to the
    ''' neighbouring command. Its fields are kept by field type and index.
    ''' </summary>
    Public Class Command
        Implements ICommand

        Friend Record As CmdRecord

        Friend Sub New(r As CmdRecord)
            Record = r
        End Sub

        ''' <summary>An alignment command where its alignment view is expected (the callers pass both alike).</summary>
        Public Shared Narrowing Operator CType(c As Command) As AlignCmnd
            Return c?.AlignmentCommand
        End Operator

        Private ReadOnly Property ICommand_Command As Command Implements ICommand.Command
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Type As OBTYPE Implements ICommand.Type
            Get
                Return Record.Type
            End Get
        End Property
        Public ReadOnly Property TypeDescription As String Implements ICommand.TypeDescription
            Get
                Return Record.Type.ToString()
            End Get
        End Property
        Public Property ID As String Implements ICommand.ID
            Get
                Return Record.ID
            End Get
            Set(value As String)
                Record.ID = If(value, "")
            End Set
        End Property
        Public Property Marked As Boolean
            Get
                Return Record.Marked
            End Get
            Set(value As Boolean)
                Record.Marked = value
            End Set
        End Property
        Public ReadOnly Property Parent As Commands Implements ICommand.Parent
            Get
                Return Record.Owner
            End Get
        End Property
        Public ReadOnly Property Application As Application
            Get
                Return Parent?.Application
            End Get
        End Property

        Public ReadOnly Property IsFeature As Boolean Implements ICommand.IsFeature
            Get
                Return CommandKinds.IsFeature(Type)
            End Get
        End Property
        Public ReadOnly Property IsDCCFeature As Boolean Implements ICommand.IsDCCFeature
            Get
                Return CommandKinds.IsFeature(Type) AndAlso Not CommandKinds.IsConstructed(Type)
            End Get
        End Property
        Public ReadOnly Property IsConstructedFeature As Boolean
            Get
                Return CommandKinds.IsConstructed(Type)
            End Get
        End Property
        Public ReadOnly Property IsDimension As Boolean
            Get
                Return CommandKinds.IsDimension(Type)
            End Get
        End Property
        Public ReadOnly Property IsAlignment As Boolean
            Get
                Return CommandKinds.IsAlignment(Type)
            End Get
        End Property
        Public ReadOnly Property IsComment As Boolean
            Get
                Return CommandKinds.IsComment(Type)
            End Get
        End Property
        Public ReadOnly Property IsFlowControl As Boolean
            Get
                Return CommandKinds.IsFlowControl(Type)
            End Get
        End Property
        Public ReadOnly Property IsMove As Boolean
            Get
                Return CommandKinds.IsMove(Type)
            End Get
        End Property
        Public ReadOnly Property IsActiveTip As Boolean
            Get
                Return CommandKinds.IsActiveTip(Type)
            End Get
        End Property
        Public ReadOnly Property IsToolkitCommand As Boolean
            Get
                Return CommandKinds.IsToolkit(Type)
            End Get
        End Property

        ' The views over this same command.
        Public ReadOnly Property FeatureCommand As FeatCmd
            Get
                Return Record.View(Of FeatCmd)()
            End Get
        End Property
        Public ReadOnly Property DimensionCommand As DimensionCmd
            Get
                Return Record.View(Of DimensionCmd)()
            End Get
        End Property
        Public ReadOnly Property AlignmentCommand As AlignCmnd
            Get
                Return Record.View(Of AlignCmnd)()
            End Get
        End Property
        Public ReadOnly Property CommentCommand As Comment
            Get
                Return Record.View(Of Comment)()
            End Get
        End Property
        Public ReadOnly Property FlowControlCommand As FlowControlCmd
            Get
                Return Record.View(Of FlowControlCmd)()
            End Get
        End Property
        Public ReadOnly Property MoveCommand As MoveCmd
            Get
                Return Record.View(Of MoveCmd)()
            End Get
        End Property
        Public ReadOnly Property ActiveTipCommand As ActiveTip
            Get
                Return Record.View(Of ActiveTip)()
            End Get
        End Property

        ' Arm assignment of a two-arm machine.
        Public ReadOnly Property MasterArm As Boolean
            Get
                Return Record.MasterArm AndAlso Not Record.SlaveArm
            End Get
        End Property
        Public ReadOnly Property SlaveArm As Boolean
            Get
                Return Record.SlaveArm AndAlso Not Record.MasterArm
            End Get
        End Property
        Public ReadOnly Property BothArms As Boolean
            Get
                Return Record.MasterArm AndAlso Record.SlaveArm
            End Get
        End Property
        Public Function SetMasterArm() As Boolean
            Record.MasterArm = True : Record.SlaveArm = False
            Return True
        End Function
        Public Function SetSlaveArm() As Boolean
            Record.MasterArm = False : Record.SlaveArm = True
            Return True
        End Function
        Public Function SetBothArms() As Boolean
            Record.MasterArm = True : Record.SlaveArm = True
            Return True
        End Function

        ' Fields by field type and index. A field given an expression shows the expression as its text,
        ' as the stand-in evaluates nothing; GetExpression is empty for a field that holds plain text.
        Public Function GetText(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As String
            Return Record.GetText(FieldType, TypeIndex)
        End Function
        Public Function PutText(Text As String, FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Boolean
            Record.PutText(FieldType, TypeIndex, Text)
            Return True
        End Function
        Public Function GetFieldValue(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Object
            Return GetText(FieldType, TypeIndex)
        End Function
        Public Function GetExpression(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As String
            Dim s As String = Nothing
            Return If(Record.Expressions.TryGetValue(CmdRecord.Key(FieldType, TypeIndex), s), s, "")
        End Function
        Public Function SetExpression(Expression As String, FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Boolean
            Record.PutText(FieldType, TypeIndex, Expression)
            Record.Expressions(CmdRecord.Key(FieldType, TypeIndex)) = If(Expression, "")
            Return True
        End Function
        Public Function GetToggleValue(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Integer
            Return Record.GetToggle(FieldType, TypeIndex)
        End Function
        Public Function SetToggleString(Value As Integer, FieldType As ENUM_FIELD_TYPES, Optional TypeIndex As Integer = 0) As Boolean Implements ICommand.SetToggleString
            Record.Toggles(CmdRecord.Key(FieldType, TypeIndex)) = Value
            Return True
        End Function

        Public Function GetToolkitData(Key As String) As Object
            Dim o As Object = Nothing
            Return If(Record.ToolkitData.TryGetValue(Key, o), o, "")
        End Function
        Public Function PutToolkitData(Data As Object, Key As String) As Boolean
            Record.ToolkitData(Key) = Data
            Return True
        End Function

        Public Sub GetUniqueID(ByRef Hi As Integer, ByRef Lo As Integer)
            Hi = Record.Hi
            Lo = Record.Lo
        End Sub

        ''' <summary>Evaluates an expression; see <see cref="Variable.Solve"/>.</summary>
        Public Function SolveExpression(Expression As String) As Variable
            Return Variable.Solve(Expression, Parent)
        End Function

        ''' <summary>Moves this object to the next command; False at the end.</summary>
        Public Function [Next]() As Boolean
            Return MoveBy(1)
        End Function
        ''' <summary>Moves this object to the previous command; False at the start.</summary>
        Public Function Prev() As Boolean
            Return MoveBy(-1)
        End Function
        Private Function MoveBy(delta As Integer) As Boolean
            Dim list = Parent?.Records
            If list Is Nothing Then Return False
            Dim i As Integer = list.IndexOf(Record) + delta
            If i < 0 OrElse i >= list.Count Then Return False
            Record = list(i)
            Return True
        End Function

        Public Function Remove() As Boolean
            If Parent Is Nothing Then Return False
            Parent.RemoveRecord(Record)
            Return True
        End Function

        ' Screen and computation requests: the stand-in draws and computes nothing.
        Public Sub ReDraw()
        End Sub
        Public Sub Compute()
        End Sub
        ''' <summary>The command's dialog is not shown by the stand-in.</summary>
        Public Function Dialog() As Boolean Implements ICommand.Dialog
            Return False
        End Function
    End Class

    ''' <summary>Base of the typed views (feature, dimension, …) over one command.</summary>
    Public MustInherit Class CommandView
        Friend Record As CmdRecord

        ''' <summary>A view stands for its command where a command is expected (the callers pass both alike).</summary>
        Public Shared Widening Operator CType(v As CommandView) As Command
            Return v?.Parent
        End Operator

        ''' <summary>A copy of this view for a copied command.</summary>
        Friend Overridable Function CloneFor(r As CmdRecord) As CommandView
            Dim c = DirectCast(MemberwiseClone(), CommandView)
            c.Record = r
            Return c
        End Function

        Public ReadOnly Property Parent As Command
            Get
                Return If(Record Is Nothing, Nothing, New Command(Record))
            End Get
        End Property

        Public Property ID As String
            Get
                Return Record.ID
            End Get
            Set(value As String)
                Record.ID = If(value, "")
            End Set
        End Property
    End Class

#End Region

#Region "Views over a command"

    Public Class FeatureNameCmd
        Inherits CommandView
    End Class

    ''' <summary>Feature data kept per data type and data set, as it was put.</summary>
    Public Class FeatCmd
        Inherits FeatureNameCmd

        Private _data As New Dictionary(Of String, PointData)

        Friend Overrides Function CloneFor(r As CmdRecord) As CommandView
            Dim c = DirectCast(MyBase.CloneFor(r), FeatCmd)
            c._data = _data.ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value.Copy())
            Return c
        End Function

        Public Property Thickness As Double
        ''' <summary>The comment text of the feature.</summary>
        Public Property FeatureComment As String = ""

        ' Points and vectors of the feature by kind and data set; the last one put is also the centroid
        ' or vector that GetData reads for that data set.
        Public Function PutPoint(PointType As FPOINT_TYPES, DataSet As FDATA_DATASET, X As Double, Y As Double, Z As Double) As Boolean
            _data("P" & CInt(PointType).ToString() & "|" & CInt(DataSet).ToString()) = New PointData With {.X = X, .Y = Y, .Z = Z}
            _data(CInt(FDATA_TYPES.FDATA_CENTROID).ToString() & "|" & CInt(DataSet).ToString()) = New PointData With {.X = X, .Y = Y, .Z = Z}
            Return True
        End Function
        Public Function GetPoint(PointType As FPOINT_TYPES, DataSet As FDATA_DATASET, ByRef X As Double, ByRef Y As Double, ByRef Z As Double) As Boolean
            Dim pd As PointData = Nothing
            If Not _data.TryGetValue("P" & CInt(PointType).ToString() & "|" & CInt(DataSet).ToString(), pd) Then Return False
            X = pd.X : Y = pd.Y : Z = pd.Z
            Return True
        End Function
        Public Function PutVector(VectorType As FVECTOR_TYPES, DataSet As FDATA_DATASET, I As Double, J As Double, K As Double) As Boolean
            _data("V" & CInt(VectorType).ToString() & "|" & CInt(DataSet).ToString()) = New PointData With {.I = I, .J = J, .K = K}
            _data(CInt(FDATA_TYPES.FDATA_VECTOR).ToString() & "|" & CInt(DataSet).ToString()) = New PointData With {.I = I, .J = J, .K = K}
            Return True
        End Function
        Public Function GetVector(VectorType As FVECTOR_TYPES, DataSet As FDATA_DATASET, ByRef I As Double, ByRef J As Double, ByRef K As Double) As Boolean
            Dim pd As PointData = Nothing
            If Not _data.TryGetValue("V" & CInt(VectorType).ToString() & "|" & CInt(DataSet).ToString(), pd) Then Return False
            I = pd.I : J = pd.J : K = pd.K
            Return True
        End Function

        Public Function GetInputID(Index As Integer) As String
            Return Parent.GetText(ENUM_FIELD_TYPES.REF_ID, Index)
        End Function

        Public Function PutData(Data As Object, Optional DataType As FDATA_TYPES = 0, Optional DataSet As FDATA_DATASET = 0,
                                Optional CoordSys As FDATA_COORDSYS = 0, Optional AlignID As String = "",
                                Optional WorkPlane As ENUM_PLANE_TYPE = 0) As Boolean
            Dim pd As New PointData()
            If Not PointData.CopyValues(Data, pd) Then Return False
            ' This stub ignores CoordSys, AlignID and WorkPlane and stores the values under data
            ' type and data set only. The host instead takes the values as given in the chosen
            ' coordinate system and alignment.
            _data(CInt(DataType).ToString() & "|" & CInt(DataSet).ToString()) = pd
            Return True
        End Function

        Public Function GetData(Data As Object, Optional DataType As FDATA_TYPES = 0, Optional DataSet As FDATA_DATASET = 0,
                                Optional CoordSys As FDATA_COORDSYS = 0, Optional AlignID As String = "",
                                Optional WorkPlane As ENUM_PLANE_TYPE = 0) As Boolean
            ' CoordSys, AlignID and WorkPlane are ignored here too. The values come back exactly
            ' as put, in whatever frame is asked for, unlike the host, which converts them to that
            ' frame.
            Dim pd As PointData = Nothing
            If Not _data.TryGetValue(CInt(DataType).ToString() & "|" & CInt(DataSet).ToString(), pd) Then pd = New PointData()
            Return PointData.CopyValues(pd, Data)
        End Function

        ''' <summary>No measurement or geometry: the stored data stay as they are.</summary>
        Public Function Evaluate(Optional EvaluationType As EVALUATION_TYPES = 0) As Boolean
            Return True
        End Function
    End Class

    Public Interface IDimensionCmd
        ReadOnly Property Parent As Command
    End Interface

    Public Class DimensionCmd
        Inherits CommandView
        Implements IDimensionCmd

        Public Property AXIS As ENUM_DIM_AXISTYPE
        Public Property Feat1 As String = ""
        Public Property Feat2 As String = ""
        Public Property NOMINAL As Double
        Public Property Plus As Double
        Public Property Minus As Double

        Private ReadOnly Property IDimensionCmd_Parent As Command Implements IDimensionCmd.Parent
            Get
                Return Parent
            End Get
        End Property

        ''' <summary>No measurement or geometry: the stored data stay as they are.</summary>
        Public Function Evaluate(Optional EvaluationType As EVALUATION_TYPES = 0) As Boolean
            Return True
        End Function
    End Class

    Public Interface IAlignCommand
        Property Offset As Double
        ReadOnly Property Parent As Command
    End Interface

    Public Class AlignCmnd
        Inherits CommandView
        Implements IAlignCommand

        Public Property AXIS As ENUM_AXIS_TYPE
        Public Property Offset As Double Implements IAlignCommand.Offset
        Public Property ExternalFileID As String = ""
        Public Property ExternalID As String = ""
        Public Property FeatID As String = ""
        Public Property InitID As String = ""
        Public Property IterativeLevelAxis As PAXISTYPE
        Public Property IterativeRotateAxis As PAXISTYPE
        Public Property IterativeOriginAxis As PAXISTYPE
        Public Property MeasAllFeat As Boolean
        Public Property MeasAllFeatAlways As Boolean
        Public Property PointTolerance As Double
        ''' <summary>No geometry: CAD and part frames coincide.</summary>
        Public ReadOnly Property CadToPartMatrix As New TransformMatrix
        Public ReadOnly Property MachineToPartMatrix As New TransformMatrix

        ''' <summary>The features the alignment uses, in the order they were added, as (ID, role).</summary>
        Friend Features As New List(Of KeyValuePair(Of String, String))

        Friend Overrides Function CloneFor(r As CmdRecord) As CommandView
            Dim c = DirectCast(MyBase.CloneFor(r), AlignCmnd)
            c.Features = New List(Of KeyValuePair(Of String, String))(Features)
            Return c
        End Function

        Private ReadOnly Property IAlignCommand_Parent As Command Implements IAlignCommand.Parent
            Get
                Return Parent
            End Get
        End Property

        Public Function AddBestFitFeat(FeatureID As String, Optional Index As Integer = 0) As Boolean
            Features.Add(New KeyValuePair(Of String, String)(FeatureID, "BESTFIT"))
            Return True
        End Function
        ' The level, rotate and origin features of an iterative alignment are listed in the fields
        ' FT_TEXT_4, FT_TEXT_5 and FT_TEXT_6, index 1, 2, … in the order they were added.
        Public Function AddLevelFeat(Optional FeatureID As String = "") As Boolean
            Return AddToList(ENUM_FIELD_TYPES.FT_TEXT_4, FeatureID, "LEVEL")
        End Function
        Public Function AddRotateFeat(Optional FeatureID As String = "") As Boolean
            Return AddToList(ENUM_FIELD_TYPES.FT_TEXT_5, FeatureID, "ROTATE")
        End Function
        Public Function AddOriginFeat(Optional FeatureID As String = "") As Boolean
            Return AddToList(ENUM_FIELD_TYPES.FT_TEXT_6, FeatureID, "ORIGIN")
        End Function
        Private Function AddToList(field As ENUM_FIELD_TYPES, featureID As String, role As String) As Boolean
            Dim i As Integer = 1
            While Record.GetText(field, i) <> ""
                i += 1
            End While
            Record.PutText(field, i, featureID)
            Features.Add(New KeyValuePair(Of String, String)(featureID, role))
            Return True
        End Function
    End Class

    ''' <summary>A transformation between two frames; the stand-in's frames all coincide.</summary>
    Public Class TransformMatrix
        Public ReadOnly Property Offset As New PointData()

        Public Function TransformDataForward(Data As PointData, TransformType As ENUM_TRANSFORMATION_TYPES, WorkPlane As ENUM_PLANE_TYPE) As Boolean
            Return Data IsNot Nothing
        End Function
    End Class

    Public Interface IComment
        ReadOnly Property Comment As String
    End Interface

    ''' <summary>A comment command: its type and its lines (1-based).</summary>
    Public Class Comment
        Inherits CommandView
        Implements IComment

        Private _lines As New List(Of String)

        Friend Overrides Function CloneFor(r As CmdRecord) As CommandView
            Dim c = DirectCast(MyBase.CloneFor(r), Comment)
            c._lines = New List(Of String)(_lines)
            Return c
        End Function

        ''' <summary>Kept in the comment-type toggle field, whose values count from 1 (type + 1).</summary>
        Public Property CommentType As ENUM_PCD_COMMENT_TYPES
            Get
                Return CType(Record.GetToggle(ENUM_FIELD_TYPES.FIELD_RCD_COMMENT_COMMENTTYPE, 1) - 1, ENUM_PCD_COMMENT_TYPES)
            End Get
            Set(value As ENUM_PCD_COMMENT_TYPES)
                Record.Toggles(CmdRecord.Key(ENUM_FIELD_TYPES.FIELD_RCD_COMMENT_COMMENTTYPE, 1)) = CInt(value) + 1
            End Set
        End Property

        ''' <summary>All lines, separated by new lines.</summary>
        Public Property Comment As String Implements IComment.Comment
            Get
                Return String.Join(Environment.NewLine, _lines)
            End Get
            Set(value As String)
                _lines.Clear()
                _lines.AddRange(If(value, "").Split({vbCrLf, vbLf}, StringSplitOptions.None))
            End Set
        End Property

        Public Function GetLine(Line As Integer) As String
            Return If(Line >= 1 AndAlso Line <= _lines.Count, _lines(Line - 1), "")
        End Function

        Public Function SetLine(Line As Integer, Text As String) As Boolean
            If Line < 1 Then Return False
            While _lines.Count < Line
                _lines.Add("")
            End While
            _lines(Line - 1) = If(Text, "")
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Flow control (IF, GOTO, labels, assignments). The sides of an assignment are its fields
    ''' ENUM_FIELD_ASSIGN_LEFT/RIGHT; the label of a label or skip command is its ID.
    ''' </summary>
    Public Class FlowControlCmd
        Inherits CommandView

        Private _label As String = ""

        Public Property Expression As String = ""

        Public Property Label As String
            Get
                Return If(CommandKinds.IsLabel(Record.Type), Record.ID, _label)
            End Get
            Set(value As String)
                If CommandKinds.IsLabel(Record.Type) Then Record.ID = If(value, "") Else _label = If(value, "")
            End Set
        End Property

        Public Function SetLeftSideOfAssignment(Text As String) As Boolean
            Record.PutText(ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_LEFT, 1, Text)
            Return True
        End Function
        Public Function SetRightSideOfAssignment(Text As String) As Boolean
            Record.PutText(ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 1, Text)
            Return True
        End Function
        Public Function GetLeftSideOfExpression() As String
            Return Record.GetText(ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_LEFT, 1)
        End Function
        Public Function GetRightSideOfExpression() As String
            Return Record.GetText(ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 1)
        End Function
    End Class

    Public Class MoveCmd
        Inherits CommandView
        Public Property XYZ As PointData = New PointData()

        Friend Overrides Function CloneFor(r As CmdRecord) As CommandView
            Dim c = DirectCast(MyBase.CloneFor(r), MoveCmd)
            c.XYZ = XYZ?.Copy()
            Return c
        End Function
    End Class

    Public Class ActiveTip
        Inherits CommandView

        Private _i, _j, _k As Double

        Public Property TipID As String = ""

        Public Sub GetShankVector(ByRef I As Double, ByRef J As Double, ByRef K As Double)
            I = _i : J = _j : K = _k
        End Sub
        Public Sub SetShankVector(I As Double, J As Double, K As Double)
            _i = I : _j = J : _k = K
        End Sub
    End Class

#End Region

#Region "Values"

    ''' <summary>A point and a vector.</summary>
    <ProgId("PCDLRN.PointData")>
    Public Class PointData
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        Public Property I As Double
        Public Property J As Double
        Public Property K As Double

        Friend Function Copy() As PointData
            Return DirectCast(MemberwiseClone(), PointData)
        End Function

        ''' <summary>
        ''' Copies X..K from one point-like object to another: a PointData, an object that holds one in
        ''' a PointData property, or any object with X/Y/Z (and I/J/K) members.
        ''' </summary>
        Friend Shared Function CopyValues(source As Object, target As Object) As Boolean
            If source Is Nothing OrElse target Is Nothing Then Return False
            source = Unwrap(source) : target = Unwrap(target)
            Dim copied As Boolean = False
            For Each n In {"X", "Y", "Z", "I", "J", "K"}
                Dim v As Object = Nothing
                If TryGet(source, n, v) AndAlso TrySet(target, n, v) Then copied = True
            Next
            Return copied
        End Function

        Private Shared Function Unwrap(o As Object) As Object
            If TypeOf o Is PointData Then Return o
            Dim p = o.GetType().GetProperty("PointData")
            If p IsNot Nothing AndAlso GetType(PointData).IsAssignableFrom(p.PropertyType) AndAlso p.GetIndexParameters().Length = 0 Then
                Dim inner = p.GetValue(o)
                If inner IsNot Nothing Then Return inner
            End If
            Return o
        End Function

        Private Shared Function TryGet(o As Object, name As String, ByRef value As Object) As Boolean
            Dim t = o.GetType()
            Dim p = t.GetProperty(name)
            If p IsNot Nothing AndAlso p.CanRead AndAlso p.GetIndexParameters().Length = 0 Then value = p.GetValue(o) : Return True
            Dim f = t.GetField(name)
            If f IsNot Nothing Then value = f.GetValue(o) : Return True
            Return False
        End Function

        Private Shared Function TrySet(o As Object, name As String, value As Object) As Boolean
            Dim t = o.GetType()
            Dim p = t.GetProperty(name)
            If p IsNot Nothing AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0 Then
                p.SetValue(o, Convert.ChangeType(value, p.PropertyType)) : Return True
            End If
            Dim f = t.GetField(name)
            If f IsNot Nothing AndAlso Not f.IsInitOnly Then f.SetValue(o, Convert.ChangeType(value, f.FieldType)) : Return True
            Return False
        End Function
    End Class

    Public Interface IVariable
        ReadOnly Property StringValue As String
    End Interface

    ''' <summary>The value of an expression.</summary>
    Public Class Variable
        Implements IVariable

        Public Property StringValue As String = "" Implements IVariable.StringValue

        ''' <summary>
        ''' Evaluates the expressions the callers use: a quoted string, a number, or GETSETTING("name").
        ''' The stand-in has no language tables or host settings, so a setting yields its own name.
        ''' Anything else is returned as written.
        ''' </summary>
        Friend Shared Function Solve(expression As String, cmds As Commands) As Variable
            Dim e As String = If(expression, "").Trim()
            Dim m = Text.RegularExpressions.Regex.Match(e, "^GETSETTING\(\s*""(.*)""\s*\)$", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If m.Success Then Return New Variable With {.StringValue = m.Groups(1).Value}
            If e.Length >= 2 AndAlso e.StartsWith("""") AndAlso e.EndsWith("""") Then Return New Variable With {.StringValue = e.Substring(1, e.Length - 2)}
            Return New Variable With {.StringValue = e}
        End Function
    End Class

#End Region

#Region "CAD, probes"

    ''' <summary>The CAD model of a part program. The stand-in loads no CAD geometry.</summary>
    Public Class CadModel
        Friend Sub New(pp As PartProgram)
            Parent = pp
        End Sub

        Public ReadOnly Property Parent As PartProgram

        Public Function GetEmptyCadHandle() As CadHandle
            Return New CadHandle()
        End Function

        ''' <summary>No geometry, so a line hits nothing; the out values stay as they are.</summary>
        Public Function CADIntersectLine(X As Double, Y As Double, Z As Double, I As Double, J As Double, K As Double,
                                         Filter As ENUM_CAD_GEOMETRY_FILTER_FLAGS, VectorOption As ENUM_CAD_VECTOR_OPTION,
                                         BoundaryOption As ENUM_CAD_SURFACE_BOUNDARY_OPTION, Flags As ENUM_CAD_LINE_INTERSECT_FLAGS,
                                         ByRef OutX As Double, ByRef OutY As Double, ByRef OutZ As Double,
                                         ByRef OutI As Double, ByRef OutJ As Double, ByRef OutK As Double,
                                         ByRef Handle As CadHandle) As ENUM_CAD_RESULT
            Return ENUM_CAD_RESULT.cadNoGeometry
        End Function

        ''' <summary>No geometry, so a cut yields no poly lines.</summary>
        Public Function CADSliceEx(X As Double, Y As Double, Z As Double, I As Double, J As Double, K As Double,
                                   Filter As Integer, Option1 As Boolean, Option2 As Boolean, Option3 As Integer, Option4 As Integer) As CadPolyLinesOnSurface
            Return Nothing
        End Function
    End Class

    Public Class CadHandle
    End Class

    Public Class CadPolyLinesOnSurface
    End Class

    ''' <summary>The probes of a part program. The stand-in holds none until they are added.</summary>
    Public Class Probes
        Implements IEnumerable

        Private ReadOnly _list As New List(Of Probe)

        Public Property Visible As Boolean

        Default Public ReadOnly Property Item(NameOrNum As Object) As Probe
            Get
                If TypeOf NameOrNum Is String Then
                    Return _list.FirstOrDefault(Function(p) String.Equals(p.Name, CStr(NameOrNum), StringComparison.OrdinalIgnoreCase))
                End If
                Dim n As Integer = CInt(NameOrNum)
                Return If(n >= 1 AndAlso n <= _list.Count, _list(n - 1), Nothing)
            End Get
        End Property

        Public Function Add(Probe As Probe) As Probe
            _list.Add(Probe)
            Return Probe
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class Probe
        Public Property Name As String = ""
        Public Property FullName As String = ""
        Public Property ComponentCount As Integer
        Public ReadOnly Property Connections As New List(Of String)
        Public ReadOnly Property Tips As New Tips

        Public ReadOnly Property ConnectionCount As Integer
            Get
                Return Connections.Count
            End Get
        End Property

        Public Function ConnectionDescription(Index As Integer) As String
            Return If(Index >= 0 AndAlso Index < Connections.Count, Connections(Index), "")
        End Function
    End Class

    Public Class Tips
        Implements IEnumerable

        Private ReadOnly _list As New List(Of Tip)

        Default Public ReadOnly Property Item(NameOrNum As Object) As Tip
            Get
                If TypeOf NameOrNum Is String Then
                    Return _list.FirstOrDefault(Function(t) String.Equals(t.ID, CStr(NameOrNum), StringComparison.OrdinalIgnoreCase))
                End If
                Dim n As Integer = CInt(NameOrNum)
                Return If(n >= 1 AndAlso n <= _list.Count, _list(n - 1), Nothing)
            End Get
        End Property

        Public Function Add(Tip As Tip) As Tip
            _list.Add(Tip)
            Return Tip
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Interface ITip
        ReadOnly Property ID As String
        ReadOnly Property XYZ As PointData
    End Interface

    Public Class Tip
        Implements ITip
        Public Property ID As String = "" Implements ITip.ID
        Public Property XYZ As PointData = New PointData() Implements ITip.XYZ
    End Class

    ''' <summary>Dialogs of the host; the stand-in opens none.</summary>
    Public Class DmisDialog
    End Class

    Public Class PropertySheetDialog
    End Class

#End Region

End Namespace
