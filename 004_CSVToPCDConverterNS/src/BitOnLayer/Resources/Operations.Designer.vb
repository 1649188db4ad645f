Option Strict On
Option Explicit On

Namespace BitOnLayer.Resources

    ''' <summary>
    ''' The texts of the filter operations (Operation of LambdaExpressionBuilder.Common), keyed by the
    ''' member name; read through ResourceManager (see Operations.resx).
    ''' </summary>
    Public Class Operations

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Sub New()
        End Sub

        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("CSVToPCDConverter_NS.Operations", GetType(Operations).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

    End Class

End Namespace
