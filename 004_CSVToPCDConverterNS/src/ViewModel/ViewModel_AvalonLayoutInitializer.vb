' Text comparison mode makes the "ToolsPane" name match below case-insensitive. The class is an
' AvalonDock layout strategy: new anchorables go into the anchorable pane named ToolsPane when one
' exists, and documents are left to AvalonDock's default placement. Returning True tells
' AvalonDock the strategy has already inserted the item. Returning False lets AvalonDock place the
' item itself.
Option Compare Text

Imports System.Windows
Imports System.Windows.Controls
Imports AvalonDock.Layout
Imports AvalonDock
Imports Common.WpfCustomControlLib

Namespace ViewModel
Public Class ViewModel_AvalonLayoutInitializer
    Implements ILayoutUpdateStrategy

    Public Function BeforeInsertAnchorable(layout As LayoutRoot,
                                           anchorableToShow As LayoutAnchorable,
                                           destinationContainer As ILayoutContainer) As Boolean Implements ILayoutUpdateStrategy.BeforeInsertAnchorable

        Dim bResult As Boolean = False
        Try

            ' A destination inside a floating window is left to AvalonDock, so floating panes are
            ' not pulled back into the tools pane.
            If destinationContainer IsNot Nothing AndAlso
                destinationContainer.FindParent(Of LayoutFloatingWindow)() IsNot Nothing Then
                Return False
            End If

            ' The first anchorable pane whose Name matches is used; with no match, the default
            ' placement applies.
            Dim toolsPane = layout.Descendents().
            OfType(Of LayoutAnchorablePane)().
            FirstOrDefault(Function(d As LayoutAnchorablePane) d.Name = "ToolsPane")
            If toolsPane IsNot Nothing Then
                ' The auto-hide minimum size is set before the item is added, so it applies from
                ' the moment the pane is shown.
                anchorableToShow.AutoHideMinWidth = 280
                anchorableToShow.AutoHideMinHeight = 280

                toolsPane.Children.Add(anchorableToShow)
                Return True
            End If
            Return False
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_AvalonLayoutInitializer - BeforeInsertAnchorable()",
                                  MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally

        End Try
        ' This is reached only after an exception, so a failed insert reports False and AvalonDock
        ' falls back to its own placement.
        Return bResult
    End Function

    Public Sub AfterInsertAnchorable(layout As LayoutRoot, anchorableShown As LayoutAnchorable) Implements ILayoutUpdateStrategy.AfterInsertAnchorable


    End Sub

    ''' <summary>
    ''' This always returns False, so every document goes through AvalonDock's default placement.
    ''' </summary>
    Public Function BeforeInsertDocument(layout As LayoutRoot, anchorableToShow As LayoutDocument, destinationContainer As ILayoutContainer) As Boolean Implements ILayoutUpdateStrategy.BeforeInsertDocument
        Dim bResult As Boolean = False
        Try

            Return False
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_AvalonLayoutInitializer - BeforeInsertDocument()",
                                  MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally

        End Try
        Return bResult
    End Function

    Public Sub AfterInsertDocument(layout As LayoutRoot, anchorableShown As LayoutDocument) Implements ILayoutUpdateStrategy.AfterInsertDocument
        Try
            ' The only action is writing an empty trace line.
            Trace.WriteLine("")
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_AvalonLayoutInitializer - AfterInsertDocument()",
                                  MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally

        End Try
    End Sub

End Class
End Namespace
