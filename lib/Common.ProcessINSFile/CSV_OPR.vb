Imports Common.CommonEnumerations
Imports Common.PCDWrapper
Imports PCDLRN

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' An OPR line: an operation of the given type over the features it names, in the order it
    ''' names them. CSVFeature is the feature row that carries the operation's own name; where the
    ''' operation is asked for a feature's data (vector, comments, layer …) it answers with that row.
    ''' </summary>
    Partial Public Class CSV_OPR
        Implements ICSVFeature

        ''' <summary>Raised when IsAlreadyPresentInPP changes.</summary>
        Public Event EventTrackIsAlreadyPresent(sender As ICSVFeature, e As EventArgs)

        Public Property Name As String
        Public Property OperationType As String
        Public Property CSVFeature As ClsCSVFeature
        ''' <summary>The features the operation runs, in its order.</summary>
        Public Property FeatureInExecutionOrder As New List(Of ClsCSVFeature)
        ''' <summary>The names of the features the line names, found or not.</summary>
        Public Property Features As New List(Of String)
        ''' <summary>Each feature with the role the line gives it.</summary>
        Public Property Pairs As New oPairs
        ''' <summary>The names the line gives that are not in the list.</summary>
        Public Property MissingReferenceFeatures As New ClsMissingReferenceFeatures
        Public Property CSVFeatures As ClsCSVFeatures
        Public Property CSVFullFileName As String
        Public Property LineNumberInCSVFile As Integer
        Public Property CSVInputLine As String
        Public Property PCDFeatureBitmapSourceUri As Uri Implements ICSVFeature.PCDFeatureBitmapSourceUri

        Public Property ID As String Implements ICSVFeature.ID
            Get
                Return Name
            End Get
            Set(value As String)
                Name = value
            End Set
        End Property

        Public ReadOnly Property CSVFileName As String Implements ICSVFeature.CSVFileName
            Get
                Return If(String.IsNullOrEmpty(CSVFullFileName), CSVFullFileName, System.IO.Path.GetFileName(CSVFullFileName))
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Name
        End Function

#Region "What the operation's own feature row answers"
        Public Function GetCSVFeature() As ClsCSVFeature Implements ICSVFeature.GetCSVFeature
            Return CSVFeature
        End Function

        Public Function GetMessStrategyName() As String Implements ICSVFeature.GetMessStrategyName
            Return CSVFeature?.GetMessStrategyName()
        End Function

        Public ReadOnly Property VWMP As String Implements ICSVFeature.VWMP
            Get
                Return CSVFeature?.VWMP
            End Get
        End Property

        Public ReadOnly Property TXT As CSV_TXT Implements ICSVFeature.TXT
            Get
                Return CSVFeature?.TXT
            End Get
        End Property

        Public ReadOnly Property AlnAxis As ClsAlnAxis Implements ICSVFeature.AlnAxis
            Get
                Return CSVFeature?.AlnAxis
            End Get
        End Property

        Public Property Layer As String Implements ICSVFeature.Layer
            Get
                Return CSVFeature?.Layer
            End Get
            Set(value As String)
                If CSVFeature IsNot Nothing Then CSVFeature.Layer = value
            End Set
        End Property

        Public ReadOnly Property IsHole As Boolean Implements ICSVFeature.IsHole
            Get
                Return CSVFeature IsNot Nothing AndAlso CSVFeature.IsHole
            End Get
        End Property

        Public ReadOnly Property IsReferencedByZZ As Boolean Implements ICSVFeature.IsReferencedByZZ
            Get
                Return CSVFeature IsNot Nothing AndAlso CSVFeature.IsReferencedByZZ
            End Get
        End Property

        ''' <summary>The feature row of the operation is a measured feature (see ClsCSVFeature.IsMeasuredFeature).</summary>
        Public ReadOnly Property IsMeasuredFeature As Boolean Implements ICSVFeature.IsMeasuredFeature
            Get
                Return CSVFeature IsNot Nothing AndAlso CSVFeature.IsMeasuredFeature
            End Get
        End Property

        Public ReadOnly Property IsFeatureSupported As Boolean
            Get
                Return CSVFeature IsNot Nothing AndAlso CSVFeature.IsFeatureSupported
            End Get
        End Property

        Public Property IsChangeFeature As Boolean
            Get
                Return CSVFeature IsNot Nothing AndAlso CSVFeature.IsChangeFeature
            End Get
            Set(value As Boolean)
                If CSVFeature IsNot Nothing Then CSVFeature.IsChangeFeature = value
            End Set
        End Property

        ''' <summary>The command range of the operation in the program, the one of its own feature row.</summary>
        Public Function GetCommandRange(_Cmds As Commands) As ClsCommandWrapper()
            Return CSVFeature?.GetCommandRange(_Cmds)
        End Function
#End Region

#Region "State of the operation"
        Public Property ArmAssignment As ENUM_ARMASSIGNMENT Implements ICSVFeature.ArmAssignment
        Public Property Operation As ENUM_OPERATION Implements ICSVFeature.Operation
        Private _IsAlreadyPresentInPP As Boolean
        Public Property IsAlreadyPresentInPP As Boolean Implements ICSVFeature.IsAlreadyPresentInPP
            Get
                Return _IsAlreadyPresentInPP
            End Get
            Set(value As Boolean)
                If _IsAlreadyPresentInPP = value Then Return
                _IsAlreadyPresentInPP = value
                RaiseEvent EventTrackIsAlreadyPresent(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property IsMarkedForWriteIt As Boolean Implements ICSVFeature.IsMarkedForWriteIt
        Public Property IsWrittenAlready As Boolean Implements ICSVFeature.IsWrittenAlready
        Public Property IsEinstellpunkt As Boolean Implements ICSVFeature.IsEinstellpunkt
        Public Property IsNebenRPS As Boolean Implements ICSVFeature.IsNebenRPS
        Public Property IsNebenRPSInWKSAlignmentLoop As Boolean Implements ICSVFeature.IsNebenRPSInWKSAlignmentLoop
        Public Property IsPOVectorPointInsideAlignmentLoop As Boolean Implements ICSVFeature.IsPOVectorPointInsideAlignmentLoop
        Public Property IsSelectedAsAlignmentOrEinstellpunkt As Boolean Implements ICSVFeature.IsSelectedAsAlignmentOrEinstellpunkt
        Public Property IndexInMarkedItems As Integer Implements ICSVFeature.IndexInMarkedItems
        Public Property WrappedPOPunkt As ClsCommandWrapper Implements ICSVFeature.WrappedPOPunkt
        Public Property WrappedCmd As ClsCommandWrapper
        Public Property IsMarkedForFlipVector As Boolean
        Public Property IsMeasuredAsLaserFeature As Boolean
        Public Property IsSymmetrical As Boolean
        Public Property IsVectorPointAlreadyPresentInPP As Boolean
        Public Property IsWrittenAs As ClsWriteMode
        ''' <summary>The commands of the operation found in the program (distance dimensions first).</summary>
        Public Property UidCollection As New List(Of ClsUID)

        ''' <summary>True when the line names fewer features than it has or names missing ones.</summary>
        Public ReadOnly Property IsIncompletelyDefined As Boolean
            Get
                Return CSVFeature Is Nothing OrElse MissingReferenceFeatures.Count > 0 OrElse FeatureInExecutionOrder.Count < Features.Count
            End Get
        End Property
#End Region

#Region "Kinds of operation"
        ''' <summary>A contour point of VW: its own measuring principle is one of the contour points (B..).</summary>
        Public ReadOnly Property IsVWCounturpoint As Boolean
            Get
                Return VWMP IsNot Nothing AndAlso VWMP.StartsWith("B", StringComparison.Ordinal)
            End Get
        End Property

        ''' <summary>A distance with the delta A rule: a DIST operation over two features.</summary>
        Public ReadOnly Property IsAbstandDeltaA As Boolean
            Get
                Return String.Equals(OperationType, "DIST") AndAlso FeatureInExecutionOrder.Count = 2
            End Get
        End Property

        ''' <summary>The roles the operation requires: a contour point (B..) always needs its pre-probing point TELRILIN_PRE_PROBING_PT1.</summary>
        Public ReadOnly Property Mandatory_TELRILIN_Rolenames As List(Of String)
            Get
                If IsVWCounturpoint Then Return New List(Of String) From {"TELRILIN_PRE_PROBING_PT1"}
                Return New List(Of String)
            End Get
        End Property

        ''' <summary>The required roles no feature of the operation has.</summary>
        Public ReadOnly Property Missing_TELRILIN_Rolenames As List(Of String)
            Get
                Return Mandatory_TELRILIN_Rolenames.Where(Function(r) Pairs.FindPairByRoleName(r) Is Nothing).ToList()
            End Get
        End Property

        ''' <summary>
        ''' The feature that stands for the operation in an alignment: the feature of the role
        ''' TELRILIN_FORM_PT1 when there is one, otherwise the operation's own row.
        ''' </summary>
        Public Function GetCSVFeatureForAlignment() As ClsCSVFeature
            Dim Pair = Pairs.FindPairByRoleName("TELRILIN_FORM_PT1")
            If Pair IsNot Nothing AndAlso Pair.CSVFeature IsNot Nothing Then Return Pair.CSVFeature
            Return CSVFeature
        End Function

        ''' <summary>The features of the operation other than the one used for the alignment.</summary>
        Public Function GetCSVFeaturesMeasuredButNotUsedForAlignment() As List(Of ClsCSVFeature)
            Dim AlignmentFeature = GetCSVFeatureForAlignment()
            Return FeatureInExecutionOrder.Where(Function(x) x IsNot AlignmentFeature).ToList()
        End Function
#End Region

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
