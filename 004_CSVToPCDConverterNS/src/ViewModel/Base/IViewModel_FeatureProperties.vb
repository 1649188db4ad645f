Namespace ViewModel

    ''' <summary>The values a feature shows in the property views: point, vectors, texts and status.</summary>
    Public Interface IViewModel_FeatureProperties
        Property X As String
        Property Y As String
        Property Z As String
        Property I As String
        Property J As String
        Property K As String
        Property I1 As String
        Property J1 As String
        Property K1 As String
        ReadOnly Property T1 As String
        ReadOnly Property T2 As String
        ReadOnly Property T3 As String
        ReadOnly Property StatusView As CSVFeatureStatusView
    End Interface

End Namespace
