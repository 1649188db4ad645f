''' <summary>
''' The files call ArgumentNullException.ThrowIfNull, which .NET Framework 4.8 does not have. This class in
''' the root namespace, where the program's own code looks the name up first, adds it.
''' </summary>
Friend Class ArgumentNullException
    Inherits System.ArgumentNullException

    Public Sub New(paramName As String)
        MyBase.New(paramName)
    End Sub

    Public Shared Sub ThrowIfNull(argument As Object, Optional paramName As String = Nothing)
        If argument Is Nothing Then Throw New ArgumentNullException(paramName)
    End Sub
End Class
