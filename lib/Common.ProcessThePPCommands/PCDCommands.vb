Imports Common.PCDWrapper

Namespace Common.ProcessThePPCommands.ProcessThePPCommands

    ''' <summary>
    ''' The commands of the part program that make up one unit of the analysis (a feature with its
    ''' hits and moves, a dimension with its axes, a comment), in program order.
    ''' </summary>
    Public Class PCDCommandClass
        Inherits List(Of PCDLRN.Command)

        Public Overloads Sub Add(_WrappedCmd As ClsCommandWrapper)
            MyBase.Add(_WrappedCmd.Cmd)
        End Sub

        Public Overloads Sub Add(_Cmd As PCDLRN.ICommand)
            MyBase.Add(_Cmd.Command)
        End Sub

        ''' <summary>The first command of the unit; Nothing when it is empty.</summary>
        Public ReadOnly Property cmdPCD As PCDLRN.Command
            Get
                Return FirstOrDefault()
            End Get
        End Property

        ''' <summary>The first command with the given ID; Nothing when there is none.</summary>
        Public Function FindByFeatureID(_ID As String) As PCDLRN.Command
            Return FirstOrDefault(Function(c) String.Equals(c.ID, _ID))
        End Function
    End Class

    ''' <summary>
    ''' The units of a part program as the analysis collects them, with the comment lines that
    ''' carry customer data (BMW IPP, Fides, Tellerix) and the command each came from.
    ''' </summary>
    Public Class PCDCommandsClass
        Inherits List(Of PCDCommandClass)

        Public ReadOnly Property ListOfBMWIppFeatureComments As New List(Of String)
        Public ReadOnly Property ListOfFidesLines As New List(Of String)
        Public ReadOnly Property ListOfTellerixLines As New List(Of String)
        Public Property BMWIppFeatureComment As ClsCommandWrapper
        Public Property BMWIppFeatureLabel As ClsCommandWrapper
        Public Property FidesComment As ClsCommandWrapper
        Public Property TellerixComment As ClsCommandWrapper
    End Class

End Namespace

Namespace Common.ProcessThePPCommands

    ''' <summary>The command that switches positive reporting on for the dimensions that follow it.</summary>
    Public Class oPositiveReporting
        Public ReadOnly Property Cmd As PCDLRN.Command

        Public Sub New(_Cmd As PCDLRN.Command)
            Cmd = _Cmd
        End Sub
    End Class

End Namespace
