''' <summary>
''' Empty code-behind class: it declares no fields, methods or handlers.
''' </summary>
Class UcAlignFeatureStatus

End Class
