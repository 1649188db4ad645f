Namespace ViewModel

    Partial Public Class ViewModel_CSVFeature

        ''' <summary>
        ''' The feature name as its CSV line has it. CSVFeatureName can be replaced later (e.g. for a
        ''' danger-shot feature); a feature not read from a line keeps its current name.
        ''' </summary>
        Public ReadOnly Property RawFeatureName As String
            Get
                If _CSVFeature Is Nothing Then Return Nothing
                Dim sRaw As String = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("Name")
                Return If(String.IsNullOrEmpty(sRaw), _CSVFeature.CSVFeatureName, sRaw)
            End Get
        End Property

    End Class

End Namespace
