' Stand-in for the RshKernel metrology SDK (CsvRsh.dll): its licence. There is no licence here, so
' activation ALWAYS refuses.
Namespace RshKernel.Security

    Public Class MLicense

        Public Sub New()
        End Sub

        ''' <summary>Activates the last used licence. No licence can be had, so this always throws.</summary>
        Public Sub ActiveLastLicense()
            Throw New RshKernel.SysUtil.MKernelException("No valid RshKernel licence is available on this computer.")
        End Sub

        ''' <summary>Releases an activated licence; none is ever activated, so there is nothing to give back.</summary>
        Public Sub ReleaseLicense()
        End Sub

    End Class

End Namespace

Namespace RshKernel.SysUtil

    ''' <summary>Error raised by the kernel (refused licence, missing setting, unreadable file).</summary>
    Public Class MKernelException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
