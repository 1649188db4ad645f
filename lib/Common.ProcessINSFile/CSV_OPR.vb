Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' An OPR line: an operation of the given type over the features it names, in the order it
    ''' names them. CSVFeature is the feature row that carries the operation's own name.
    ''' </summary>
    Public Class CSV_OPR
        Implements ICSVFeature

        Public Property Name As String
        Public Property OperationType As String
        Public Property CSVFeature As ClsCSVFeature
        Public Property FeatureInExecutionOrder As New List(Of ClsCSVFeature)
        Public Property CSVFullFileName As String
        Public Property LineNumberInCSVFile As Integer
        Public Property CSVInputLine As String
        Public Property PCDFeatureBitmapSourceUri As Uri

        Public ReadOnly Property ID As String Implements ICSVFeature.ID
            Get
                Return Name
            End Get
        End Property

        ''' <summary>The image of the operation type, from the application's Images folder.</summary>
        Public Sub AssociateImageFromOPRType()
            PCDFeatureBitmapSourceUri = New Uri($"pack://application:,,,/Images/{OperationType}.png")
        End Sub

        ''' <summary>
        ''' Writes the features of the operation and the DMIS construction of its own feature:
        ''' SYM gives the midpoint of two features, PLN the best-fit plane of three or more. Returns
        ''' False, writing nothing, for other types or when a feature has no CoreView definition.
        ''' </summary>
        Public Function ExportToCoreView(sw As System.IO.StreamWriter) As Boolean
            Dim sConstruction As String
            Select Case OperationType
                Case "SYM" : sConstruction = If(FeatureInExecutionOrder.Count = 2, $"CONST/POINT,F({Name}),MIDPT", Nothing)
                Case "PLN" : sConstruction = If(FeatureInExecutionOrder.Count >= 3, $"CONST/PLANE,F({Name}),BF", Nothing)
                Case Else : sConstruction = Nothing
            End Select
            If sConstruction Is Nothing OrElse FeatureInExecutionOrder.Any(Function(x) x.CoreViewDefinition() Is Nothing) Then Return False

            For Each Feature In FeatureInExecutionOrder
                Feature.ExportToCoreView(sw, "")
            Next
            sw.WriteLine(sConstruction & String.Concat(FeatureInExecutionOrder.Select(Function(x) $",FA({x.CSVFeatureName})")))
            CSVFeature.WriteCoreViewTolerances(sw, Name)
            Return True
        End Function

    End Class

End Namespace
