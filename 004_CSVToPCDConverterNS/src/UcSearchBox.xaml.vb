''' <summary>
''' Code-behind class for UcSearchBox; it declares no members of its own.
''' </summary>
Public Class UcSearchBox

End Class
