Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' One feature row of a CSV feature file. Coordinates, vectors and sizes stay the text of the
    ''' file; I, J, K start equal to the unflipped vector read from the file.
    ''' </summary>
    Partial Public Class ClsCSVFeature
        Implements ICSVFeature

#Region "Read from the row"
        Public Property CSVFeatureType As String
        Public Property CSVFeatureName As String
        Public Property X As String
        Public Property Y As String
        Public Property Z As String
        Public Property I As String
        Public Property J As String
        Public Property K As String
        Public Property IUnflipped As String
        Public Property JUnflipped As String
        Public Property KUnflipped As String
        Public Property I1 As String
        Public Property J1 As String
        Public Property K1 As String
        Public Property I2 As String
        Public Property J2 As String
        Public Property K2 As String
        Public Property Var1 As String
        Public Property Var2 As String
        Public Property Thick As String
        Public Property Attr1 As String
        ''' <summary>Name of the section-cut plane of the feature.</summary>
        Public Property Orient As String
        Public Property RoleName As String
#End Region

#Region "Where it comes from"
        Public Property CSVFullFileName As String
        Public ReadOnly Property CSVFileName As String Implements ICSVFeature.CSVFileName
            Get
                Return If(String.IsNullOrEmpty(CSVFullFileName), CSVFullFileName, System.IO.Path.GetFileName(CSVFullFileName))
            End Get
        End Property
        Public Property LineNumberInCSVFile As Integer
        Public Property CSVInputLine As String
        Public Property Parent As ClsCSVFeatures
        Public Property ParentCSV_SET As CSV_SET
#End Region

#Region "Linked items"
        ''' <summary>The plane named by Orient, linked by Create_TheExecutionOrderedLists.</summary>
        Public Property SectionCutPlane As ClsCSVFeature
        Public Property TG As CSV_TG
        Public Property MST As oCSV_MST
        Public Property TXT As New CSV_TXT Implements ICSVFeature.TXT
        Public Property OutputFlags As New ClsOutputFlags
        Public Property IsMarkedForFlipVector As Boolean
        Public Property PCDFeatureBitmapSourceUri As Uri Implements ICSVFeature.PCDFeatureBitmapSourceUri
#End Region

        Public Property ID As String Implements ICSVFeature.ID
            Get
                Return CSVFeatureName
            End Get
            Set(value As String)
                CSVFeatureName = value
            End Set
        End Property

        ''' <summary>
        ''' Measuring principle: the last two letters of the feature name (e.g. "AA" of
        ''' "NLFKA0149_O_AA"); a plane has none and gives "__".
        ''' </summary>
        Public ReadOnly Property VWMP As String Implements ICSVFeature.VWMP
            Get
                If String.Equals(CSVFeatureType, "PLN") Then Return "__"
                If CSVFeatureName Is Nothing OrElse CSVFeatureName.Length < 2 Then Return String.Empty
                Return CSVFeatureName.Substring(CSVFeatureName.Length - 2).ToUpperInvariant()
            End Get
        End Property

        ''' <summary>
        ''' Strategy name the feature is measured with: the strategy of its MST when one is set,
        ''' otherwise the one of its name (GetOriginalMessStrategyName).
        ''' </summary>
        Public Function GetMessStrategyName() As String Implements ICSVFeature.GetMessStrategyName
            If MST IsNot Nothing AndAlso Not String.IsNullOrEmpty(MST.StrategyName) Then Return MST.StrategyName
            Return GetOriginalMessStrategyName()
        End Function

        ''' <summary>Strategy name of the measuring principle in the feature's name, e.g. "TELRILIN_AA", and "TELRILIN___" for planes.</summary>
        Public Function GetOriginalMessStrategyName() As String
            Return "TELRILIN_" & VWMP
        End Function

        ''' <summary>The measuring principle of the name (GetOriginalMessStrategyName) as ENUM_VWMP; NONE when it is none of them.</summary>
        Public ReadOnly Property EnumVWMP As ENUM_VWMP
            Get
                Dim value As ENUM_VWMP
                If [Enum].TryParse(GetOriginalMessStrategyName(), True, value) AndAlso [Enum].IsDefined(GetType(ENUM_VWMP), value) Then Return value
                Return ENUM_VWMP.NONE
            End Get
        End Property

#Region "CoreView"
        ''' <summary>
        ''' Writes the DMIS block of the feature: its comments, its definition and a tolerance with
        ''' output for each tolerance item CoreView knows. The label is sLabelPrefix followed by the
        ''' feature name. Returns False, writing nothing, for a type CoreView has no feature for.
        ''' </summary>
        Public Function ExportToCoreView(sw As System.IO.StreamWriter, sLabelPrefix As String) As Boolean
            Dim sDefinition As String = CoreViewDefinition()
            If sDefinition Is Nothing Then Return False
            Dim sLabel As String = sLabelPrefix & CSVFeatureName
            For Each sComment In TXT.Items
                sw.WriteLine("$$ " & sComment)
            Next
            sw.WriteLine($"F({sLabel})=FEAT/{sDefinition}")
            WriteCoreViewTolerances(sw, sLabel)
            Return True
        End Function

        ''' <summary>The FEAT/ definition of the feature type, or Nothing for an unsupported type.</summary>
        Friend Function CoreViewDefinition() As String
            Dim sXYZIJK As String = String.Join(",", X, Y, Z, I, J, K)
            Select Case CSVFeatureType
                Case "PT" : Return $"POINT,CART,{sXYZIJK}"
                Case "PLN" : Return $"PLANE,CART,{sXYZIJK}"
                Case "CIR" : Return $"CIRCLE,INNER,CART,{sXYZIJK},{Var1}"
                Case "SLT" : Return $"CPARLN,INNER,{If(String.Equals(Attr1, "FLAT"), "FLAT", "ROUND")},CART,{sXYZIJK},{I1},{J1},{K1},{Var2},{Var1}"
                Case "SPH" : Return $"SPHERE,OUTER,CART,{X},{Y},{Z},{Var1}"
                Case "CYL" : Return $"CYLNDR,INNER,CART,{sXYZIJK},{Var1},{Var2}"
                Case "CON" : Return $"CONE,INNER,CART,{sXYZIJK},{Var2}"
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' T() and OUTPUT lines for the tolerance items of type 10, 11, 12 (axes), 2 (angle) and 4
        ''' (diameter, width for slots); other types have no CoreView tolerance and are left out.
        ''' </summary>
        Friend Sub WriteCoreViewTolerances(sw As System.IO.StreamWriter, sLabel As String)
            If TG Is Nothing Then Return
            For Each TolItem In TG.TolItems
                Dim sTol As String
                Select Case TolItem.Type
                    Case "10" : sTol = "CORTOL,XAXIS"
                    Case "11" : sTol = "CORTOL,YAXIS"
                    Case "12" : sTol = "CORTOL,ZAXIS"
                    Case "2" : sTol = "ANGL"
                    Case "4" : sTol = If(String.Equals(CSVFeatureType, "SLT"), "WIDTH", "DIAM")
                    Case Else : Continue For
                End Select
                Dim sTolLabel As String = $"{sLabel}_{TolItem.AxisLetter}"
                sw.WriteLine($"T({sTolLabel})=TOL/{sTol},{TolItem.Lower},{TolItem.Upper}")
                sw.WriteLine($"OUTPUT/FA({sLabel}),TA({sTolLabel})")
            Next
        End Sub
#End Region

    End Class

End Namespace
