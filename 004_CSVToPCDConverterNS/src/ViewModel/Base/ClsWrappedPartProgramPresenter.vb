Imports Common.PCDWrapper

Namespace ViewModel

    ''' <summary>One attached part program in the list of ClsAttachPartProgramPresenter.</summary>
    Public Class ClsWrappedPartProgramPresenter

        Public Sub New(WrappedPP As ClsPPWrapper)
            Me.WrappedPP = WrappedPP
        End Sub

        Public ReadOnly Property WrappedPP As ClsPPWrapper

    End Class

End Namespace
