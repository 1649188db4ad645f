Option Strict On
Option Explicit On
Option Infer Off

Namespace ViewModel.Services

    ''' <summary>
    ''' MouseCursor in Hintergrund durch thread-sichere Prozedur nur von innerem ViewModel -> view einstellen!
    ''' </summary>
    Public Interface ICursorService

        ''' <summary>
        ''' Frage: Warum unklar?
        ''' Antwort: Weil target desktops global auf allen fenstern springt, einzelne fenster springen nie
        ''' </summary>
        ''' <param name="target"></param>
        Sub SetBusy(ByVal target As Object)

        ''' <summary>
        ''' Jedes Fenster kann ein targetCursor = System.Windows.Input.Cursors.Arrow haben
        ''' </summary>
        ''' <param name="target"></param>
        Sub SetDefault(ByVal target As Object)

        ''' <summary>
        ''' Cursors.Hand
        ''' </summary>
        ''' <param name="target"></param>
        Sub SetHand(ByVal target As Object)

    End Interface

End Namespace
