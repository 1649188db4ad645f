Namespace Common.ProcessThePPCommands.SharedPattern

    ''' <summary>
    ''' Regular expressions for the IDs the customers' naming rules give to the commands of a part
    ''' program. A VW measuring point ID has 14 characters: two letters, a three-digit structure
    ''' code and nine letters or digits (e.g. AB123C45D67E89). The commands that belong to a point
    ''' carry its ID with a suffix: _PO (vector point), _S/_SK/_E (labels around the feature), an
    ''' axis letter X/Y/Z/D (distance dimensions). Functional dimensions are named FM plus the
    ''' structure code (e.g. FM123A).
    ''' </summary>
    Public NotInheritable Class RegexPattern
        Private Sub New()
        End Sub

        ''' <summary>A VW measuring point ID, unanchored.</summary>
        Public Const PatternVWMP As String = "[A-Z]{2}[0-9]{3}[A-Z0-9]{9}"
        ''' <summary>The vector point of a VW measuring point: ID_PO.</summary>
        Public Const PatternVWFeatureID_PO As String = PatternVWMP & "[_]PO"
        ''' <summary>The labels around a VW measuring point: ID_S, ID_SK, ID_E.</summary>
        Public Const PatternVW_Label As String = "^" & PatternVWMP & "[_](?:SK|S|E)$"
        ''' <summary>Begin label of a DMIS feature: L_ID_DB.</summary>
        Public Const PatternVWMP_DMISFeature_Label_B As String = "^L_" & PatternVWMP & "_DB$"
        ''' <summary>End label of a DMIS feature: L_ID_DE (the ID lies between the first two and the last three characters).</summary>
        Public Const PatternVWMP_DMISFeature_Label_E As String = "^L_" & PatternVWMP & "_DE$"

        ''' <summary>A functional dimension at the start of a text: FM, structure code, further letters or digits.</summary>
        Public Const PatternFunktionsMass As String = "^FM[0-9]{3}[A-Z0-9]*"
        ''' <summary>A functional dimension ID of a CSV file (the whole ID).</summary>
        Public Const PatternVWFunktionsMassCSV As String = "^FM[0-9]{3}[A-Z0-9]*$"
        ''' <summary>A position (LAGE) functional dimension of JALRALIX: the ID ends in _LAGE.</summary>
        Public Const PatternFunktionsMassJALRALIX As String = "^FM[0-9]{3}[A-Z0-9]*_LAGE$"
        ''' <summary>A distance number of a functional dimension sheet: D and digits.</summary>
        Public Const PatternDistanz As String = "^\s*D[0-9]+\s*$"

        ''' <summary>The RPS mark of an alignment comment: RPS_number_ (e.g. RPS_23_Fxz).</summary>
        Public Const RPSIndentifier As String = "RPS_[0-9]{1,2}_"
        ''' <summary>The axes an RPS point aligns: F, H, S, T (main) or f, h (secondary) followed by the axis letters.</summary>
        Public Const RPSMainAlignAxis As String = "(?<![A-Za-z])[FHSTfh][XYZxyz]{1,3}(?![A-Za-z])"

        ''' <summary>The feature part of a Lanromex dimension ID: what follows DIM and two digits (DIM01P123 gives P123).</summary>
        Public Const PatternLanromexFeature As String = "(?<=^DIM[0-9]{2})\w+"
        ''' <summary>A Lanromex group start: ID_GRP.</summary>
        Public Const m_PatternLanromexID_Label_GRP As String = "^\w+_GRP$"
        ''' <summary>The start label of a Lanromex 3-2-1 alignment: ID_S.</summary>
        Public Const m_PatternLanromexID_Label_S As String = "^\w+_S$"
        ''' <summary>The end label of a Lanromex 3-2-1 alignment: ID_E.</summary>
        Public Const m_PatternLanromexID_Label_E As String = "^\w+_E$"
    End Class

    ''' <summary>Marks in command IDs and comment lines.</summary>
    Public NotInheritable Class SharedStrings
        Private Sub New()
        End Sub

        ''' <summary>Start of the labels of BMW IPP features (BMWIPP_X_HOLE1, BMWIPP_IMPORT_GROUP, BMWIPP_HEADER).</summary>
        Public Const BMWIppFeatureLabelIndicator As String = "BMWIPP_"
        ''' <summary>Label behind which a BMW IPP import keeps its CSV file in the program (BMWIppExport.BMWImbeddedIppCSVFileLabel).</summary>
        Public Const BMWIppImportLabelIndicator As String = BMWIppFeatureLabelIndicator & "CSVFILE"
        ''' <summary>Start of a comment line holding BMW IPP feature data (seven characters).</summary>
        Public Const BMWIppFeatureCommentIndicator As String = "BMWIPP:"
        ''' <summary>Start of a comment line holding a Fides CSV line (six characters, then a blank).</summary>
        Public Const CSVFidesLineIndicator As String = "CSVFDS"
        ''' <summary>Start of a comment line holding a Tellerix CSV line (six characters, then a blank).</summary>
        Public Const CSVTellerixLineIndicator As String = "CSVTLX"
        ''' <summary>The axis parts of BMW IPP dimension IDs: axis_featureID.</summary>
        Public Shared ReadOnly BMWIppDimensionPrefix As String() = {"X_", "Y_", "Z_", "D_", "T_"}
    End Class

End Namespace

Namespace Common.ProcessThePPCommands.SharedRegex

    ''' <summary>The patterns of RegexPattern compiled once for all callers.</summary>
    Public Class SharedCompiledRegex
        Protected Sub New()
        End Sub

        Private Const Options As RegexOptions = RegexOptions.Compiled
        ''' <summary>The vector point of a feature with a free ID (TorlaRia, BMW, Evlelix, Lanromex): ID_PO.</summary>
        Private Const PatternFeatureID_PO As String = "^\w+_PO$"

        Public Shared ReadOnly RegexVW As New Regex(SharedPattern.RegexPattern.PatternVWMP, Options)
        Public Shared ReadOnly RegexVWFeature_PO As New Regex(SharedPattern.RegexPattern.PatternVWFeatureID_PO, Options)
        Public Shared ReadOnly RegexVWFeatureDistance As New Regex("^" & SharedPattern.RegexPattern.PatternVWMP & "[XYZD]", Options)
        Public Shared ReadOnly RegexVWFeatureLabel_S As New Regex("^" & SharedPattern.RegexPattern.PatternVWMP & "_S$", Options)
        Public Shared ReadOnly RegexVWFeatureLabel_E As New Regex("^" & SharedPattern.RegexPattern.PatternVWMP & "_E$", Options)
        Public Shared ReadOnly RegexLanromexFeature As New Regex(SharedPattern.RegexPattern.PatternLanromexFeature, Options)
        Public Shared ReadOnly RegexLanromexFeature_PO As New Regex(PatternFeatureID_PO, Options)
        Public Shared ReadOnly RegexTorlaRiaFeature_PO As New Regex(PatternFeatureID_PO, Options)
        Public Shared ReadOnly RegexBMWFeature_PO As New Regex(PatternFeatureID_PO, Options)
        Public Shared ReadOnly RegexEvlelixFeature_PO As New Regex(PatternFeatureID_PO, Options)
    End Class

End Namespace

Namespace Common.ProcessThePPCommands.ProcessThePPCommands.SharedRegex

    ''' <summary>The same compiled patterns, reached as ProcessThePPCommands.SharedRegex from files that import Common.ProcessThePPCommands.</summary>
    Public Class SharedCompiledRegex
        Inherits Global.Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex
        Private Sub New()
        End Sub
    End Class

End Namespace

Namespace Common.ProcessThePPCommands

    ''' <summary>Comparison thresholds and number formats shared by the compare and update code.</summary>
    Public NotInheritable Class SharedProperties
        Private Sub New()
        End Sub

        ''' <summary>Smallest coordinate difference that counts as a change (mm).</summary>
        Public Shared Property TRESH_COORD As Double = 0.01
        ''' <summary>Smallest vector component difference that counts as a change.</summary>
        Public Shared Property TRESH_VECTOR As Double = 0.0001
        ''' <summary>Smallest tolerance difference that counts as a change (mm).</summary>
        Public Shared Property TRESH_TOLERANZEN As Double = 0.01
        ''' <summary>Smallest difference of other values (thickness, diameter, ...) that counts as a change.</summary>
        Public Shared Property TRESH_OTHERS As Double = 0.01

        ''' <summary>A label padded to 15 characters so the "=" signs of reasons line up.</summary>
        Public Shared Property FORMAT_1 As String = "{0,-15}"
        Public Shared Property FORMAT_COORD As String = "{0,9:0.000}"
        Public Shared Property FORMAT_VECTOR As String = "{0,10:0.000000}"
    End Class

End Namespace
