''' <summary>
''' Empty code-behind class: no fields, methods or event handlers declared.
''' </summary>
Class UcALignmentMatrixPaneView

End Class
