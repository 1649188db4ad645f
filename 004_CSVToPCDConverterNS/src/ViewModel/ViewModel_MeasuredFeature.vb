' Turns one CSV feature's imported key/value pairs into a row object whose properties are
' generated at run time, one string property per key plus an integer No. The constructor gets the
' feature directly or through a CSV_OPR's CSVFeature. For eIPE settings it builds the row with
' BuildDynamicTypeWithProperties, numbered as the presenter's Count plus one, and appends it to
' the presenter's MeasuredFeatureDataInstanceList. BuildDynamicTypeWithProperties emits the type
' through BuildProperty, then fills it. Origin values first go through ReduceDecimalPlaces, and
' every value then goes through FormatDoubleNumbers. Each method shows its errors in a warning box
' and returns a fallback (Nothing, False or the input).
Option Explicit On
Option Strict On
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Windows

Imports Common.WpfCustomControlLib
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.CommonEnumerations

Namespace ViewModel
    Public Class ViewModel_MeasuredFeature
        Public Sub New(_ICSVFeature As Common.ProcessINSFile.ProcessINSFile.ICSVFeature, ByRef _ViewModel_MeasuredFeatures As ClsMeasuredFeaturesPresenter)
            Try
                VM_MeasuredFeatures = _ViewModel_MeasuredFeatures

                ' The feature is resolved in two ways: as a ClsCSVFeature directly, or through the
                ' CSVFeature of a CSV_OPR wrapper; anything else ends construction with no row.
                Dim _ICSVFeatureNonStatic = TryCast(_ICSVFeature, ClsCSVFeature)

                If _ICSVFeatureNonStatic Is Nothing Then
                    Dim _ICSVFeatureStatic = TryCast(_ICSVFeature, CSV_OPR)
                    If _ICSVFeatureStatic IsNot Nothing Then
                        _ICSVFeatureNonStatic = _ICSVFeatureStatic.CSVFeature
                    End If
                    If _ICSVFeatureNonStatic Is Nothing Then
                        ' Exit Sub inside the Try leaves MeasuredFeatureDataInstance as Nothing
                        ' and adds nothing to the presenter's list.
                        Exit Sub
                    End If
                End If

                ' Only eIPE settings are handled; for any other company the object is created but
                ' holds no row.
                Select Case _ICSVFeatureNonStatic.CSVSettings.Firma
                    Case ENUM_COMPANIES.eIPE
                        If _ICSVFeatureNonStatic.ImportDictionary Is Nothing Then
                            Exit Sub
                        End If

                        ' The number is taken from the presenter's Count before anything is added
                        ' here, e.g. a Count of 3 gives the row No = 4.
                        Me.MeasuredFeatureDataInstance = ViewModel_MeasuredFeature.BuildDynamicTypeWithProperties(_ICSVFeatureNonStatic.ImportDictionary, Me.VM_MeasuredFeatures.Count + 1)
                        If Me.MeasuredFeatureDataInstance Is Nothing Then
                            Exit Sub
                        End If

                        ' The shared list is created lazily when the first row is added.
                        If _ViewModel_MeasuredFeatures.MeasuredFeatureDataInstanceList Is Nothing Then
                            _ViewModel_MeasuredFeatures.MeasuredFeatureDataInstanceList = New List(Of Object)
                        End If
                        ' The cast assumes the list is a List(Of Object), which is what the line
                        ' above creates.
                        CType(_ViewModel_MeasuredFeatures.MeasuredFeatureDataInstanceList, List(Of Object)).Add(Me.MeasuredFeatureDataInstance)
                End Select

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"{"ViewModel_MeasuredFeature"} - {"Sub New()"}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Each call defines a new in-memory assembly and a new type, so rows from separate calls
        ''' have distinct types even when their keys are identical. Returns Nothing if any step
        ''' throws.
        ''' </summary>
        Public Shared Function BuildDynamicTypeWithProperties(_Dictionary As Dictionary(Of String, String), iIndex As Integer) As Object
            Dim objMeasuredFeatureDataInstance As Object = Nothing
            Try
                Dim currentDomain As AppDomain = System.Threading.Thread.GetDomain()
                Dim myAsmName As New AssemblyName()
                myAsmName.Name = "MyDynamicAssembly"
                ' Run access means the assembly can be executed in memory but not saved.
                Dim myAsmBuilder As AssemblyBuilder = AssemblyBuilder.DefineDynamicAssembly(myAsmName, AssemblyBuilderAccess.Run)

                Dim myModBuilder As ModuleBuilder = myAsmBuilder.DefineDynamicModule(myAsmName.Name)

                ' define Type MeasuredFeatureData
                Dim myTypeBuilder As TypeBuilder = myModBuilder.DefineType("MeasuredFeatureData", TypeAttributes.Public)

                'build Property No (int)
                Call BuildProperty("No", myTypeBuilder, GetType(Integer))

                Dim sKey As String = String.Empty
                ' Each key becomes a String property; BuildProperty replaces dots with double
                ' underscores, so "IPE.Origin.X" becomes property IPE__Origin__X.
                For Each kvp In _Dictionary
                    'build Property KEY
                    BuildProperty(kvp.Key, myTypeBuilder, GetType(String))
                Next

                'define data type MeasuredFeatureData in dynamic assembly
                Dim MeasuredFeatureData As Type = myTypeBuilder.CreateType()

                'Initialize property values in a MeasuredFeatureData object
                Dim boundCtor As Object = Activator.CreateInstance(MeasuredFeatureData)

                For Each kvp In _Dictionary
                    ' This replacement must match the one in BuildProperty, or InvokeMember will
                    ' not find the setter.
                    sKey = kvp.Key.Replace(".", "__")
                    Dim tempValue As String = kvp.Value
                    ' The origin check uses the original dotted key, not the converted property
                    ' name.
                    If IsOriginColumn(kvp.Key) Then
                        tempValue = ReduceDecimalPlaces(tempValue, 4)
                    End If
                    ' Example for an origin value "12.345678": rounding gives "12.3457", then
                    ' padding gives "     12.3457" (the integer part padded to 7 characters).
                    Dim sFormattedValue As String = FormatDoubleNumbers(tempValue)
                    MeasuredFeatureData.InvokeMember(sKey, BindingFlags.SetProperty, Nothing,
                                      boundCtor, {sFormattedValue})
                Next

                ' No is set last, passing a boxed Integer to match the Integer property defined
                ' for it.
                MeasuredFeatureData.InvokeMember("No", BindingFlags.SetProperty, Nothing, boundCtor, {iIndex})

                objMeasuredFeatureDataInstance = boundCtor
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"{"ViewModel_MeasuredFeature"} - {"BuildDynamicTypeWithProperties"}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return objMeasuredFeatureDataInstance
        End Function

        ''' <summary>
        ''' Emits a private backing field named "_" plus the name, and a property with a getter and
        ''' a setter that read and write that field. Dots in the name become "__". Returns True only
        ''' if every definition succeeded.
        ''' </summary>
        Public Shared Function BuildProperty(_PropertyName As String, ByRef myTypeBuilder As TypeBuilder,
                                      _PropertyType As Type) As Boolean
            Dim bOK As Boolean = False
            Try
                Dim sPrivateVariableName As String = _PropertyName.Replace(".", "__")
                Dim sFieldName As String = sPrivateVariableName
                Dim sPropertyName As String = sPrivateVariableName
                Dim propertyType As Type = _PropertyType
                Dim sPropertyAttributes As PropertyAttributes = PropertyAttributes.HasDefault
                Dim sPropertyGetterMethodName As String = "get_" & sPropertyName
                Dim sPropertySetterMethodName As String = "set_" & sPropertyName
                Dim sMethodAttributes As MethodAttributes = MethodAttributes.HideBySig Or MethodAttributes.SpecialName Or MethodAttributes.Private
                ' FamANDAssem combined with Family sets the same bits as Public, so the accessors
                ' are public and reachable through InvokeMember and data binding.
                sMethodAttributes = MethodAttributes.FamANDAssem Or MethodAttributes.Family Or
                                    MethodAttributes.HideBySig Or MethodAttributes.SpecialName

                ' For the key "No", the backing field is "_No".
                Dim _field As FieldBuilder = myTypeBuilder.DefineField("_" & sFieldName, propertyType,
                                                                       FieldAttributes.Private)

                ' property declaration
                Dim property1 As PropertyBuilder = myTypeBuilder.DefineProperty(sPropertyName, sPropertyAttributes,
                                                                                propertyType, Nothing)

                ' create get method
                Dim method0 As MethodBuilder = myTypeBuilder.DefineMethod(sPropertyGetterMethodName,
                                                                         sMethodAttributes, propertyType, Type.EmptyTypes)
                Dim code0 As ILGenerator = method0.GetILGenerator()
                ' The getter loads the instance (ldarg.0), reads the backing field and returns it.
                code0.Emit(OpCodes.Ldarg_0)
                code0.Emit(OpCodes.Ldfld, _field)
                code0.Emit(OpCodes.Ret)

                ' create set method
                Dim method1 As MethodBuilder = myTypeBuilder.DefineMethod(sPropertySetterMethodName,
                                                                          sMethodAttributes, Nothing, New Type() {propertyType})
                Dim code1 As ILGenerator = method1.GetILGenerator()
                ' The setter loads the instance and the incoming value (ldarg.1) and stores the
                ' value in the backing field.
                code1.Emit(OpCodes.Ldarg_0)
                code1.Emit(OpCodes.Ldarg_1)
                code1.Emit(OpCodes.Stfld, _field)
                code1.Emit(OpCodes.Ret)


                ' set method which we created as method for get and set 
                ' property which we declared
                property1.SetGetMethod(method0)
                ' Attaching the accessors makes reflection see a normal read/write property rather
                ' than two loose methods.
                property1.SetSetMethod(method1)
                bOK = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"{"ViewModel_MeasuredFeature"} - {"BuildProperty"}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return bOK
        End Function

        ''' <summary>
        ''' Right-aligns the integer part of a numeric string to width 7 so decimal separators line
        ''' up, e.g. "-3,5" becomes "     -3,5". The split is at the first "." or ",". Null, empty
        ''' or non-numeric input is returned unchanged, and integer parts of 7 or more characters
        ''' are not shortened.
        ''' </summary>
        Public Shared Function FormatDoubleNumbers(ByVal sValue As String) As String
            Dim sFormattedValue As String = sValue
            Try
                If String.IsNullOrEmpty(sValue) Then
                    sFormattedValue = sValue
                    Return sFormattedValue
                End If

                Dim dTempValue As Double = 0
                ' The parse uses the current culture, so the machine culture decides whether a
                ' value counts as numeric and gets padded.
                If Double.TryParse(sValue, dTempValue) Then
                    Dim decimalSeparatorIndex As Integer = sValue.IndexOfAny({"."c, ","c})
                    If decimalSeparatorIndex >= 0 Then
                        Dim sanitizedValue As String = sValue.Substring(0, decimalSeparatorIndex)
                        Dim separatorAndFraction As String = sValue.Substring(decimalSeparatorIndex)
                        sFormattedValue = sanitizedValue.PadLeft(7) & separatorAndFraction
                    Else
                        sFormattedValue = sValue.PadLeft(7)
                    End If
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"{"ViewModel_MeasuredFeature"} - {"FormatDouble"}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return sFormattedValue
        End Function

        ''' <summary>
        ''' Case-insensitive exact match on the original dotted key, covering only the three origin
        ''' columns.
        ''' </summary>
        Private Shared Function IsOriginColumn(ByVal sKey As String) As Boolean
            Return String.Equals(sKey, "IPE.Origin.X", StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(sKey, "IPE.Origin.Y", StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(sKey, "IPE.Origin.Z", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Rounds only when there are more than iDecimals fraction digits and keeps the original
        ''' separator. Example: "1,234567" with 4 digits is normalized to "1.234567", rounded to
        ''' 1.2346, formatted as "1.2346" and returned as "1,2346". Math.Round rounds midpoints to
        ''' even by default.
        ''' </summary>
        Private Shared Function ReduceDecimalPlaces(ByVal sValue As String, ByVal iDecimals As Integer) As String
            Dim sReducedValue As String = sValue
            Try
                If String.IsNullOrEmpty(sValue) Then
                    sReducedValue = sValue
                    Return sReducedValue
                End If

                Dim decimalSeparatorIndex As Integer = sValue.IndexOfAny({"."c, ","c})
                If decimalSeparatorIndex < 0 Then
                    sReducedValue = sValue
                    Return sReducedValue
                End If

                Dim sDecimals As String = sValue.Substring(decimalSeparatorIndex + 1)
                If sDecimals.Length <= iDecimals Then
                    sReducedValue = sValue
                    Return sReducedValue
                End If

                Dim sSeparator As Char = sValue(decimalSeparatorIndex)
                ' Commas become dots so the invariant-culture parse accepts either separator; a
                ' value containing both, like "1,234.56789", becomes "1.234.56789", fails to parse
                ' and is returned unchanged.
                Dim sNormalizedValue As String = sValue.Replace(","c, "."c)
                Dim dValue As Double = 0

                If Not Double.TryParse(sNormalizedValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dValue) Then
                    sReducedValue = sValue
                    Return sReducedValue
                End If

                sReducedValue = Math.Round(dValue, iDecimals).ToString("F" & CStr(iDecimals), Globalization.CultureInfo.InvariantCulture).Replace("."c, sSeparator)
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"{"ViewModel_MeasuredFeature"} - {"ReduceDecimalPlaces"}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return sReducedValue
        End Function

        ''' <summary>
        ''' Holds the dynamic row; it stays Nothing when the constructor returned early or building
        ''' failed.
        ''' </summary>
        Private _MeasuredFeatureDataInstance As Object
        Public Property MeasuredFeatureDataInstance As Object
            Get
                Return _MeasuredFeatureDataInstance
            End Get
            Set(value As Object)
                _MeasuredFeatureDataInstance = value
            End Set
        End Property

        ''' <summary>
        ''' The presenter this row belongs to; its Count numbers the row, and its list receives the
        ''' row.
        ''' </summary>
        Private _VM_MeasuredFeatures As ClsMeasuredFeaturesPresenter
        Public Property VM_MeasuredFeatures As ClsMeasuredFeaturesPresenter
            Get
                Return _VM_MeasuredFeatures
            End Get
            Set(value As ClsMeasuredFeaturesPresenter)
                _VM_MeasuredFeatures = value
            End Set
        End Property
    End Class
End Namespace
