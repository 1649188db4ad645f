' Stand-in for the RshKernel metrology SDK (CsvRsh.dll): measurement features (MMF_*) with their
' settings, comments, strategies and input points, and the BFC file they are saved in. The BFC file
' here is an XML file of this stand-in's own layout, not the SDK's binary format.
Imports System.Globalization
Imports System.Xml.Linq
Imports RshKernel.Feature.VWMM
Imports RshKernel.Point
Imports RshKernel.SysUtil

Namespace RshKernel.Feature

    Public Interface IMMFeature
        Function GetName() As String
    End Interface

    ''' <summary>A tolerance setting: name, element type, limits and output flag.</summary>
    Friend Class MTolSetting
        Friend Name As String
        Friend Type As MTolElementType
        Friend Lower As Double
        Friend Upper As Double
        Friend Flag As Boolean
    End Class

    ''' <summary>
    ''' Base of all measurement features: name, feature type, nominal geometry, keyed settings,
    ''' comments and named strategy values. Reading a setting that was never added throws.
    ''' </summary>
    Public MustInherit Class MMFeature
        Implements IMMFeature

        Friend Name As String = String.Empty
        Friend Method As MComputationMethod
        Friend Processing As MProcessingName
        Friend Nominal As MFGeometry
        Friend ReadOnly Settings As New Dictionary(Of MSettingKey, Object)
        Friend ReadOnly Comments As New List(Of String)
        Friend ReadOnly Strategies As New Dictionary(Of String, String)

        Public Sub SetName(_Name As String)
            Name = _Name
        End Sub
        Public Function GetName() As String Implements IMMFeature.GetName
            Return Name
        End Function

        Public Sub SetFeatureType(_Method As MComputationMethod, _Processing As MProcessingName)
            Method = _Method : Processing = _Processing
        End Sub
        Public Function GetFeatureType() As MProcessingName
            Return Processing
        End Function

        Public Sub AddSetting(Key As MSettingKey, Value As String)
            Settings(Key) = Value
        End Sub
        Public Sub AddSetting(Key As MSettingKey, Value As Double)
            Settings(Key) = Value
        End Sub
        Public Sub AddSetting(Key As MSettingKey, Value As MGVectorT(Of Double))
            Settings(Key) = Value
        End Sub
        Public Sub AddSetting(Key As MSettingKey, sName As String, Type As MTolElementType, dLower As Double, dUpper As Double, bOutputFlag As Boolean)
            Settings(Key) = New MTolSetting With {.Name = sName, .Type = Type, .Lower = dLower, .Upper = dUpper, .Flag = bOutputFlag}
        End Sub

        Private Function GetSetting(Key As MSettingKey) As Object
            If Not Settings.ContainsKey(Key) Then Throw New MKernelException($"Setting {Key} not found in feature {Name}")
            Return Settings(Key)
        End Function
        Public Function GetStringSetting(Key As MSettingKey) As String
            Return CStr(GetSetting(Key))
        End Function
        Public Function GetDoubleSetting(Key As MSettingKey) As Double
            Return CDbl(GetSetting(Key))
        End Function
        Public Function GetVectorSetting(Key As MSettingKey) As MGVectorT(Of Double)
            Return CType(GetSetting(Key), MGVectorT(Of Double))
        End Function
        Public Sub GetToleranceSetting(Key As MSettingKey, ByRef sName As String, ByRef iType As Integer, ByRef dLower As Double, ByRef dUpper As Double, ByRef bOutputFlag As Boolean)
            Dim Tol As MTolSetting = TryCast(GetSetting(Key), MTolSetting)
            If Tol Is Nothing Then Throw New MKernelException($"Setting {Key} of feature {Name} is no tolerance")
            sName = Tol.Name : iType = Tol.Type : dLower = Tol.Lower : dUpper = Tol.Upper : bOutputFlag = Tol.Flag
        End Sub
        Public Function GetNumberOfSettings() As UInteger
            Return CUInt(Settings.Count)
        End Function

        Public Sub AddComments(sComment As String)
            Comments.Add(sComment)
        End Sub
        Public Function GetNumberOfComments() As UInteger
            Return CUInt(Comments.Count)
        End Function
        Public Function GetComments(Index As UInteger) As String
            Return Comments(CInt(Index))
        End Function

        Public Sub AddStrategy(sName As String, sValue As String)
            Strategies(sName) = sValue
        End Sub
        Public Function IsStrategyExist(sName As String) As Boolean
            Return Strategies.ContainsKey(sName)
        End Function
        Public Function GetStringStrategy(sName As String) As String
            If Not Strategies.ContainsKey(sName) Then Throw New MKernelException($"Strategy {sName} not found in feature {Name}")
            Return Strategies(sName)
        End Function
        Public Function GetNumberOfStrategies() As UInteger
            Return CUInt(Strategies.Count)
        End Function
    End Class

    ''' <summary>A feature with a nominal geometry of type TNominal.</summary>
    Public MustInherit Class MMFeatureT(Of TNominal As MFGeometry)
        Inherits MMFeature
        Public Sub SetNominal(_Nominal As TNominal)
            Nominal = _Nominal
        End Sub
        Public Function getNominal() As TNominal
            Return CType(Nominal, TNominal)
        End Function
    End Class

    Public Class MMF_SurfacePoint : Inherits MMFeatureT(Of MFSurfacePoint) : End Class
    Public Class MMF_Circle : Inherits MMFeatureT(Of MFCircle) : End Class
    Public Class MMF_Sphere : Inherits MMFeatureT(Of MFSphere) : End Class
    Public Class MMF_Cylinder : Inherits MMFeatureT(Of MFCylinder) : End Class
    Public Class MMF_Cone : Inherits MMFeatureT(Of MFCone) : End Class
    Public Class MMF_RoundSlot : Inherits MMFeatureT(Of MFRoundSlot) : End Class
    Public Class MMF_SquareSlot : Inherits MMFeatureT(Of MFSquareSlot) : End Class
    Public Class MMF_RegularPolygon : Inherits MMFeatureT(Of MFRegularPolygon) : End Class

    ''' <summary>A feature computed from surface points placed in numbered input slots.</summary>
    Public Class MMF_ExtendedSurfacePoint
        Inherits MMFeature
        Friend ReadOnly Inputs As New Dictionary(Of MSurfacePointTypeId, MMF_SurfacePoint)

        Public Sub SetInputData(Id As MSurfacePointTypeId, Point As MMF_SurfacePoint)
            Inputs(Id) = Point
        End Sub
        ''' <summary>Returns Nothing for an empty slot.</summary>
        Public Function GetInputData(Id As MSurfacePointTypeId) As MMF_SurfacePoint
            Dim Point As MMF_SurfacePoint = Nothing
            Inputs.TryGetValue(Id, Point)
            Return Point
        End Function
    End Class

    ''' <summary>Saves features to a BFC file and loads them back.</summary>
    Public Class MMFeatureStatic

        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Public Sub SaveBFC(sFileName As String, Features As List(Of IMMFeature), pCallback As Object)
            Dim Root As New XElement("BFC", New XAttribute("Version", "1"))
            For Each Feature As MMFeature In Features
                Root.Add(ToXml(Feature))
            Next
            Root.Save(sFileName)
        End Sub

        ''' <summary>Appends the features of the file to the list.</summary>
        Public Sub LoadBFC(sFileName As String, Features As List(Of IMMFeature), pCallback As Object)
            Dim Root As XElement
            Try
                Root = XElement.Load(sFileName)
            Catch ex As Exception
                Throw New MKernelException($"{sFileName} is no BFC file: {ex.Message}")
            End Try
            If Root.Name.LocalName <> "BFC" Then Throw New MKernelException($"{sFileName} is no BFC file")
            For Each Element In Root.Elements("Feature")
                Features.Add(FromXml(Element))
            Next
        End Sub

        Private Shared Function ToXml(F As MMFeature) As XElement
            Dim X As New XElement("Feature", New XAttribute("Class", F.GetType().Name), New XAttribute("Name", F.Name),
                                  New XAttribute("Method", F.Method.ToString()), New XAttribute("Processing", F.Processing.ToString()))
            If F.Nominal IsNot Nothing Then
                With F.Nominal
                    X.Add(New XElement("Nominal", New XAttribute("Class", .GetType().Name), New XAttribute("Center", Vec(.Center.X, .Center.Y, .Center.Z)),
                                       New XAttribute("Normal", OptVec(.NormalDir)), New XAttribute("XDir", OptVec(.XDir)),
                                       New XAttribute("Values", String.Join(" ", .Values.Select(Function(d) d.ToString("R", Inv))))))
                End With
            End If
            For Each S In F.Settings
                Dim SX As New XElement("Setting", New XAttribute("Key", S.Key.ToString()))
                Select Case True
                    Case TypeOf S.Value Is String
                        SX.Add(New XAttribute("Kind", "String"), New XAttribute("Value", S.Value))
                    Case TypeOf S.Value Is Double
                        SX.Add(New XAttribute("Kind", "Double"), New XAttribute("Value", CDbl(S.Value).ToString("R", Inv)))
                    Case TypeOf S.Value Is MGVectorT(Of Double)
                        Dim V = CType(S.Value, MGVectorT(Of Double))
                        SX.Add(New XAttribute("Kind", "Vector"), New XAttribute("Value", Vec(V.X, V.Y, V.Z)))
                    Case Else
                        Dim T = CType(S.Value, MTolSetting)
                        SX.Add(New XAttribute("Kind", "Tolerance"), New XAttribute("Name", If(T.Name, "")), New XAttribute("Type", T.Type.ToString()),
                               New XAttribute("Lower", T.Lower.ToString("R", Inv)), New XAttribute("Upper", T.Upper.ToString("R", Inv)), New XAttribute("Flag", T.Flag))
                End Select
                X.Add(SX)
            Next
            For Each C In F.Comments
                X.Add(New XElement("Comment", C))
            Next
            For Each S In F.Strategies
                X.Add(New XElement("Strategy", New XAttribute("Name", S.Key), New XAttribute("Value", If(S.Value, ""))))
            Next
            Dim E As MMF_ExtendedSurfacePoint = TryCast(F, MMF_ExtendedSurfacePoint)
            If E IsNot Nothing Then
                For Each I In E.Inputs
                    X.Add(New XElement("Input", New XAttribute("Slot", I.Key.ToString()), ToXml(I.Value)))
                Next
            End If
            Return X
        End Function

        Private Shared Function FromXml(X As XElement) As MMFeature
            Dim F As MMFeature = CType(Activator.CreateInstance(GetType(MMFeature).Assembly.GetType("RshKernel.Feature." & X.@Class, True)), MMFeature)
            F.Name = X.@Name
            F.Method = CType([Enum].Parse(GetType(MComputationMethod), X.@Method), MComputationMethod)
            F.Processing = CType([Enum].Parse(GetType(MProcessingName), X.@Processing), MProcessingName)
            Dim N As XElement = X.Element("Nominal")
            If N IsNot Nothing Then
                Dim G As MFGeometry = CType(Activator.CreateInstance(GetType(MMFeature).Assembly.GetType("RshKernel.Feature." & N.@Class, True)), MFGeometry)
                Dim C = ParseVec(N.@Center)
                G.Center = New MGPointT(Of Double)(C.X, C.Y, C.Z)
                If N.@Normal <> "" Then G.NormalDir = ParseVec(N.@Normal)
                If N.@XDir <> "" Then G.XDir = ParseVec(N.@XDir)
                G.Values = N.@Values.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Double.Parse(s, Inv)).ToArray()
                F.Nominal = G
            End If
            For Each S In X.Elements("Setting")
                Dim Key = CType([Enum].Parse(GetType(MSettingKey), S.@Key), MSettingKey)
                Select Case S.@Kind
                    Case "String" : F.Settings(Key) = S.@Value
                    Case "Double" : F.Settings(Key) = Double.Parse(S.@Value, Inv)
                    Case "Vector" : F.Settings(Key) = ParseVec(S.@Value)
                    Case Else
                        F.Settings(Key) = New MTolSetting With {.Name = S.@Name, .Type = CType([Enum].Parse(GetType(MTolElementType), S.@Type), MTolElementType),
                            .Lower = Double.Parse(S.@Lower, Inv), .Upper = Double.Parse(S.@Upper, Inv), .Flag = Boolean.Parse(S.@Flag)}
                End Select
            Next
            For Each C In X.Elements("Comment")
                F.Comments.Add(C.Value)
            Next
            For Each S In X.Elements("Strategy")
                F.Strategies(S.@Name) = S.@Value
            Next
            Dim E As MMF_ExtendedSurfacePoint = TryCast(F, MMF_ExtendedSurfacePoint)
            If E IsNot Nothing Then
                For Each I In X.Elements("Input")
                    E.Inputs(CType([Enum].Parse(GetType(MSurfacePointTypeId), I.@Slot), MSurfacePointTypeId)) = CType(FromXml(I.Element("Feature")), MMF_SurfacePoint)
                Next
            End If
            Return F
        End Function

        Private Shared Function Vec(x As Double, y As Double, z As Double) As String
            Return String.Join(" ", x.ToString("R", Inv), y.ToString("R", Inv), z.ToString("R", Inv))
        End Function
        Private Shared Function OptVec(v As MGVectorT(Of Double)?) As String
            Return If(v.HasValue, Vec(v.Value.X, v.Value.Y, v.Value.Z), "")
        End Function
        Private Shared Function ParseVec(s As String) As MGVectorT(Of Double)
            Dim P = s.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(t) Double.Parse(t, Inv)).ToArray()
            Return New MGVectorT(Of Double)(P(0), P(1), P(2))
        End Function
    End Class

End Namespace
