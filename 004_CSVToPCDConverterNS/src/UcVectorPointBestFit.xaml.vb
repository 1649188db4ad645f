''' <summary>
''' Code-behind class that declares nothing: no fields, methods or handlers.
''' </summary>
Class UcVectorPointBestFit

End Class
