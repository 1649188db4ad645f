Namespace Global.CSVConverter.Common

    ''' <summary>What the alignment and vector point writers write, and where.</summary>
    Public Enum ENUM_EINSTELLPUNKTE_SCHREIBEN
        ''' <summary>A new alignment with its setting points (the default, 0).</summary>
        EINSTELLPUNKTE_SCHREIBEN_NEU_HINZUFUEGEN = 0
        MeasuredAktBestKoordSys
        ALS_RMEAS
        NUR_EINSTELLPUNKTE
        NUR_MESSPUNKTE
        EINSTELL_UND_MESSPUNKTE
        POVECTOR
        NOPO_POVECTOR
        An_Vorhandener_Ausrichtung_In_PP
        Neue_Ausrichtung_In_PP
        Neue_ALG_Ausrichtung_In_PP
        OnlyOnAlignmentFeatures
        UseCSV
        UseProgramFeature
        ''' <summary>An ITERATION ALG command adds its setting points to the alignment already in the program.</summary>
        OnlyOnNonAlignmentFeatures = An_Vorhandener_Ausrichtung_In_PP
    End Enum

    Public NotInheritable Class Enumerations

        ''' <summary>
        ''' Alignment types; the values are those of ViewModel_AlignmentFeatures.ENUM_ALIGNMENTTYPE. The
        ''' iterative alignment is the vector best fit, whose loop counts WKS_LOOP_CNT up.
        ''' </summary>
        Public Enum ENUM_ALIGNMENTTYPES
            VektorBestFit = 0
            Iterativ = VektorBestFit
        End Enum

    End Class

End Namespace
