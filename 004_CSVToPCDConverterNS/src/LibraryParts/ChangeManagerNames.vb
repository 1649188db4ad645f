' The names the change manager dispatches on, in the namespace Common.Resources that its files
' import: the VW measuring principles of contour points, the strategies of their operations and
' the operation types compared as one flat feature. Each constant is its own name, as the
' measuring principle (VWMP), the strategy name (MST) and the operation type (OPR) carry it.

Namespace Global.Common.Resources

    Public Module ChangeManagerNames

        Public Const VWBA As String = "VWBA"
        Public Const VWBD As String = "VWBD"
        Public Const VWBF As String = "VWBF"
        Public Const VWBH As String = "VWBH"
        Public Const VWBK As String = "VWBK"
        Public Const VWBM As String = "VWBM"
        Public Const VWBN As String = "VWBN"
        Public Const VWBP As String = "VWBP"

        Public Const TELRILIN_BA As String = "TELRILIN_BA"
        Public Const TELRILIN_BD As String = "TELRILIN_BD"
        Public Const TELRILIN_BF As String = "TELRILIN_BF"
        Public Const TELRILIN_BH As String = "TELRILIN_BH"
        Public Const TELRILIN_BK As String = "TELRILIN_BK"
        Public Const TELRILIN_BM As String = "TELRILIN_BM"
        Public Const TELRILIN_BN As String = "TELRILIN_BN"
        Public Const TELRILIN_BP As String = "TELRILIN_BP"
        Public Const TELRILIN_VP As String = "TELRILIN_VP"
        Public Const TELRILIN_VB As String = "TELRILIN_VB"

        Public Const SYM As String = "SYM"
        Public Const SPT As String = "SPT"
        Public Const DIST As String = "DIST"
        Public Const PLN As String = "PLN"
        Public Const TELRILIN_DIST_PT_PLN As String = "TELRILIN_DIST_PT_PLN"

    End Module

End Namespace
