Imports GongSolutions.Wpf.DragDrop
Imports GongSolutions.Wpf.DragDrop.Utilities

Namespace ViewModel

    ''' <summary>
    ''' The members of IDropTarget besides DragOver and Drop (ViewModel_FeatureAndOperation.StatusAndAlignment.vb). A
    ''' row reacts to a drag only while it is over it, so entering, leaving and the drop hint change
    ''' nothing, as in ViewModel_ESF.
    ''' </summary>
    Partial Public Class ViewModel_FeatureAndOperation

        Public Sub DragEnter(dropInfo As IDropInfo) Implements IDropTarget.DragEnter
        End Sub

        Public Sub DragLeave(dropInfo As IDropInfo) Implements IDropTarget.DragLeave
        End Sub

        Public Sub DropHint(dropHintInfo As IDropHintInfo) Implements IDropTarget.DropHint
        End Sub

    End Class

End Namespace
