Imports System.Globalization

Namespace Common.PCDmis.ProbeData

    ''' <summary>
    ''' One component of a probe (arm, head, extension, probe, …) as the probe data file of the host
    ''' describes it, with the component it is mounted on. Its lines are read as "KEYWORD values":
    ''' every "CONNECT &lt;type&gt;" line is a connection the component offers to the next component (numbered
    ''' 1, 2, … in ConnectDictionary); "JOINT &lt;axis&gt; &lt;from&gt; &lt;to&gt; &lt;step&gt;" is a motorised joint.
    ''' </summary>
    Public Class ProbedatItem

        Public Sub New(_Name As String, _Lines As List(Of String), _Parent As ProbedatItem)
            Name = _Name
            Lines = If(_Lines, New List(Of String))
            Parent = _Parent
            For Each line In Lines
                Dim parts = Split(line)
                If parts.Length >= 2 AndAlso String.Equals(parts(0), "CONNECT", StringComparison.OrdinalIgnoreCase) Then
                    ConnectDictionary.Add(ConnectDictionary.Count + 1, String.Join(" ", parts.Skip(1)))
                End If
            Next
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Lines As List(Of String)
        Public ReadOnly Property Parent As ProbedatItem

        ''' <summary>The connections the component offers, numbered from 1, with the type of component they take.</summary>
        Public ReadOnly Property ConnectDictionary As New Dictionary(Of Integer, String)

        ''' <summary>The joint descriptions found for the component while the probe is read.</summary>
        Public ReadOnly Property JointDictionary As New List(Of String)

        ''' <summary>How many of the connections have been followed so far (the one being filled).</summary>
        Public Property iConnectionAddress As Integer

        ''' <summary>
        ''' The type of the component mounted next: on a branching parent the type of the connection
        ''' being filled (its iConnectionAddress), otherwise the type of this component's first
        ''' connection. Empty when there is none.
        ''' </summary>
        Public Function GetComponentType(_Description As String, _ParentItem As ProbedatItem) As String
            Dim type As String = Nothing
            If _ParentItem IsNot Nothing AndAlso _ParentItem.ConnectDictionary.TryGetValue(_ParentItem.iConnectionAddress, type) Then Return type
            If ConnectDictionary.TryGetValue(1, type) Then Return type
            Return String.Empty
        End Function

        ''' <summary>The "JOINT" lines of the component.</summary>
        Friend Function Joints() As List(Of Autojoint)
            Dim result As New List(Of Autojoint)
            For Each line In Lines
                Dim p = Split(line)
                If p.Length >= 5 AndAlso String.Equals(p(0), "JOINT", StringComparison.OrdinalIgnoreCase) Then
                    result.Add(New Autojoint(p(1), ToDouble(p(2)), ToDouble(p(3)), ToDouble(p(4))))
                End If
            Next
            Return result
        End Function

        Friend Shared Function Split(_Line As String) As String()
            Return If(_Line, String.Empty).Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        Friend Shared Function ToDouble(_Text As String) As Double
            Return Double.Parse(_Text, NumberStyles.Float, CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

    ''' <summary>A motorised joint of a probe head: its axis, its angle range and the step it turns in.</summary>
    Public Class Autojoint
        Public Sub New(_Axis As String, _From As Double, _To As Double, _Resulution As Double)
            Axis = _Axis
            From = _From
            [To] = _To
            Resulution = _Resulution
        End Sub

        Public ReadOnly Property Axis As String
        Public ReadOnly Property From As Double
        Public ReadOnly Property [To] As Double
        ''' <summary>The step in degrees.</summary>
        Public ReadOnly Property Resulution As Double
    End Class

    ''' <summary>A probe head with its two joints A and B.</summary>
    Public Class ProbeHead
        Public Sub New(_Item As ProbedatItem)
            Item = _Item
            Dim joints = _Item.Joints()
            AutojointA = joints.FirstOrDefault(Function(j) String.Equals(j.Axis, "A", StringComparison.OrdinalIgnoreCase))
            AutojointB = joints.FirstOrDefault(Function(j) String.Equals(j.Axis, "B", StringComparison.OrdinalIgnoreCase))
        End Sub

        Public ReadOnly Property Item As ProbedatItem
        Public ReadOnly Property AutojointA As Autojoint
        Public ReadOnly Property AutojointB As Autojoint
    End Class

    ''' <summary>A tip of the probe: its number and name from the host's description (the first "number: name" in it, e.g. "1: T1A0B0"), its lines and the component it sits on.</summary>
    Public Class Tip
        Public Sub New(_Lines As List(Of String), _Parent As ProbedatItem, _Description As String)
            Lines = If(_Lines, New List(Of String))
            Parent = _Parent
            Dim m = Text.RegularExpressions.Regex.Match(If(_Description, String.Empty), "(\d+)\s*:\s*([^\s*]*)")
            If m.Success Then
                Tipnummer = Integer.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture)
                Name = m.Groups(2).Value
            Else
                Name = If(_Description, String.Empty).Trim()
            End If
        End Sub

        Public ReadOnly Property Tipnummer As Integer
        Public ReadOnly Property Name As String
        Public ReadOnly Property Lines As List(Of String)
        Public ReadOnly Property Parent As ProbedatItem
    End Class

End Namespace
