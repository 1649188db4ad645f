Imports Common.PCDWrapper

Namespace Common.PCDWrapperPresenter.Presenter

    ''' <summary>A document pane that shows the host application with its wrapped part programs.</summary>
    Public Class ClsPCDApplicationWrapperPresenter

        Public Sub New(_PCDApplicationWrapper As WrapperPCDApplication)
            PCDApplicationWrapper = _PCDApplicationWrapper
        End Sub

        Public ReadOnly Property PCDApplicationWrapper As WrapperPCDApplication

        Public ReadOnly Property Title As String = "Host Application Wrapper"

    End Class

End Namespace

Namespace Common.PCDWrapperPresenter.Messages

    ''' <summary>Asks the workspace to open the pane of the presenter.</summary>
    Public Class MessageShowPCDApplicationWrapperPresenter
        Public Sub New(_Presenter As Presenter.ClsPCDApplicationWrapperPresenter)
            PCDApplicationWrapperPresenter = _Presenter
        End Sub
        Public ReadOnly Property PCDApplicationWrapperPresenter As Presenter.ClsPCDApplicationWrapperPresenter
    End Class

    ''' <summary>Asks the workspace to close the pane of the presenter.</summary>
    Public Class MessageClosePCDApplicationWrapperPresenter
        Public Sub New(_Presenter As Presenter.ClsPCDApplicationWrapperPresenter)
            PCDApplicationWrapperPresenter = _Presenter
        End Sub
        Public ReadOnly Property PCDApplicationWrapperPresenter As Presenter.ClsPCDApplicationWrapperPresenter
    End Class

End Namespace
