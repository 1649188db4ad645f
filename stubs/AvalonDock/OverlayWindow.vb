' Part of the stand-in for AvalonDock (docking windows for WPF), which no registry here serves: the
' window type of the drop-target overlay shown while a pane is dragged. The stand-in's docking
' manager docks without dragging overlays, so no instance of it opens; the type lets callers look for
' open overlay windows (Application.Windows.OfType(Of OverlayWindow)) as they do with AvalonDock.

Namespace AvalonDock.Controls

    Public Class OverlayWindow
        Inherits System.Windows.Window
    End Class

End Namespace
