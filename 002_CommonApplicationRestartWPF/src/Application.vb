''' <summary>
''' Declares the Application class without adding any members to it.
''' </summary>
Class Application

End Class
