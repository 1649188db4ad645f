Namespace ViewModel

    Partial Public Class ViewModel_CSVFeatures

        ''' <summary>Number format with seven decimals, used for vector components in exported files.</summary>
        Public ReadOnly Property D7 As String = "0.0000000"

    End Class

End Namespace
