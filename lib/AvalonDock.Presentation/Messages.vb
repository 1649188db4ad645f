Namespace AvalonDock.Presentation.Messages

    ''' <summary>Asks the view to apply this layout text to its DockingManager.</summary>
    Public Class LayoutLoadMessage
        Public Sub New(_LayoutFileName As String, _LayoutXmlString As String)
            LayoutFileName = _LayoutFileName
            LayoutXmlString = _LayoutXmlString
        End Sub
        ''' <summary>The file the text was read from; the view deletes it when the text cannot be applied.</summary>
        Public ReadOnly Property LayoutFileName As String
        Public ReadOnly Property LayoutXmlString As String
    End Class

    ''' <summary>Asks the view for its current layout; the view writes it into LayoutXmlString.</summary>
    Public Class GetXmlLayoutStringMessage
        Public Property LayoutXmlString As String
    End Class

    ''' <summary>Tells the view that no stored layout applies, so it keeps its default layout.</summary>
    Public Class LayoutResetMessage
        Public Sub New(_LayoutFileName As String)
            LayoutFileName = _LayoutFileName
        End Sub
        Public ReadOnly Property LayoutFileName As String
    End Class

    ''' <summary>Asks the workspace to close the open pane of this type.</summary>
    Public Class ClosePaneMessage
        Public Sub New(_Type As Type)
            Type = _Type
        End Sub
        Public ReadOnly Property Type As Type
    End Class

End Namespace
