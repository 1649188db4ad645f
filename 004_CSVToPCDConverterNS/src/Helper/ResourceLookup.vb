Namespace Helper

    ''' <summary>
    ''' Look-up of the application's resources by key, called as Helper.Get(Of T)(key).
    ''' </summary>
    Public Module ResourceLookup

        ''' <summary>
        ''' The resource of the key from the application's resources (Application.xaml and the
        ''' dictionaries merged there) as T; Nothing when there is no application, no resource of
        ''' that key, or one of another type.
        ''' </summary>
        Public Function [Get](Of T As Class)(key As String) As T
            Dim app As Application = Application.Current
            If app Is Nothing Then Return Nothing
            Return TryCast(app.TryFindResource(key), T)
        End Function

    End Module

End Namespace
