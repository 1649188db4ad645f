' Stand-in for the automation API of the CMM measurement host program (namespace PCDLRN): which command
' types are features, dimensions, alignments, comments, … (the host's Is* properties of a command).
' Type numbers that the callers use as numbers are classed as the callers treat them; the other types
' are classed by their names.
Namespace PCDLRN

    Friend Module CommandKinds

        Private ReadOnly Alignments As Integer() = {1, 9, 12, 15, 19}
        Private ReadOnly FlowControls As Integer() = {72, 73, 82, 89, 195}
        Private ReadOnly Comments As Integer() = {170}
        Private ReadOnly Moves As Integer() = {150}
        Private ReadOnly ActiveTips As Integer() = {60}
        ' 1001 closes a location dimension and is not a dimension itself.
        Private ReadOnly Dimensions As Integer() = {1000, 1002, 1003, 1004, 1005, 1006, 1007, 1014}
        Private ReadOnly Constructed As Integer() = {511}
        Private ReadOnly Features As Integer() = {192, 214, 271, 276, 508, 511, 512, 513, 515, 596, 597, 602, 603, 615, 616, ToolkitType}
        ''' <summary>Commands of the host's toolkit (custom features).</summary>
        Public Const ToolkitType As Integer = 32000
        ''' <summary>Below this, a type is one the callers use by number; the named rest lies above.</summary>
        Private Const FirstNamedType As Integer = 2000

        Private Function Named(t As OBTYPE, ParamArray parts As String()) As Boolean
            If CInt(t) < FirstNamedType OrElse CInt(t) = ToolkitType Then Return False
            Dim n As String = [Enum].GetName(GetType(OBTYPE), t)
            If n Is Nothing Then Return False
            n = n.ToUpperInvariant()
            Return parts.Any(Function(x) n.Contains(x))
        End Function

        ''' <summary>The group start ALIGNMENT_G_321 only bears the word in its name.</summary>
        Public Function IsAlignment(t As OBTYPE) As Boolean
            If t = OBTYPE.ALIGNMENT_G_321 Then Return False
            Return Alignments.Contains(CInt(t)) OrElse
                Named(t, "ALIGN", "ALGN", "ALN_", "TRANSOFF", "TRANS_OFF", "ROT_OFF", "ANGRA", "GEOSYS", "TRAFO", "MIRROR", "SCALING")
        End Function

        Public Function IsDimension(t As OBTYPE) As Boolean
            Return Dimensions.Contains(CInt(t)) OrElse Named(t, "DIM", "LOCATION", "TOLERANCE", "GDT", "ROUNDNESS", "RADCMD")
        End Function

        Public Function IsComment(t As OBTYPE) As Boolean
            Return Comments.Contains(CInt(t)) OrElse Named(t, "COMMENT", "REPORT")
        End Function

        Public Function IsFlowControl(t As OBTYPE) As Boolean
            Return FlowControls.Contains(CInt(t)) OrElse Named(t, "BRANCH", "BREAKOUT", "SKIP", "BLOCKEND", "FLOWCONTROL")
        End Function

        ''' <summary>Commands whose label is their ID: labels and skips.</summary>
        Public Function IsLabel(t As OBTYPE) As Boolean
            Return CInt(t) = 72 OrElse t = OBTYPE.obICFLOWCONTROL_SKIP
        End Function

        Public Function IsMove(t As OBTYPE) As Boolean
            Return Moves.Contains(CInt(t)) OrElse Named(t, "MOVE")
        End Function

        Public Function IsActiveTip(t As OBTYPE) As Boolean
            Return ActiveTips.Contains(CInt(t))
        End Function

        Public Function IsToolkit(t As OBTYPE) As Boolean
            Return CInt(t) = ToolkitType
        End Function

        Public Function IsConstructed(t As OBTYPE) As Boolean
            Return Constructed.Contains(CInt(t)) OrElse Named(t, "CONST", "EXTERNAL_CONSTRUCT")
        End Function

        Public Function IsFeature(t As OBTYPE) As Boolean
            If Features.Contains(CInt(t)) OrElse IsConstructed(t) Then Return True
            If IsAlignment(t) OrElse IsDimension(t) OrElse IsComment(t) OrElse IsFlowControl(t) OrElse IsMove(t) Then Return False
            Return Named(t, "FEAT", "MEAS", "CIRCLE", "LINE", "PLANE", "POINT", "PUNKT", "SLOT", "SPHERE", "CYLINDER", "CONE",
                         "ELIPSE", "POLYGON", "EDGEPT", "SURFPT", "VECPT", "PT", "NORMTEIL", "PROFILE", "SECTION", "SCAN", "TARGET", "VALUES")
        End Function
    End Module

End Namespace
