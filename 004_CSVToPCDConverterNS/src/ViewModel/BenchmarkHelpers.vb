' Builds benchmark fixtures for the change manager's comparison code, and provides thin wrappers
' that call its comparison methods. Each setup method creates the CSV features presenter first,
' then the change manager around it, then feature instances. At every step, if a constructor or
' member access throws, it falls back to a constructor-less object and sets the needed members by
' reflection, and swallows the failure. CreateTypedSetup returns a BenchmarkSetup.
' CreateRealisticSetup returns a three-item array in the same order as InvokeCompare's arguments.
' One presenter instance is shared by the change manager and every feature built here.
Option Strict On
Option Explicit On


Imports System.Reflection

Namespace ViewModel
''' <summary>
''' Typed result of CreateTypedSetup; when setup fails, CM and CSVPresenter are Nothing but
''' CompareList is still an empty list, so callers can iterate it without a null check.
''' </summary>
Public Class BenchmarkSetup
    Public CM As ClsChangeManagerCompare
    Public CSVPresenter As ViewModel_CSVFeatures
    Public CompareList As List(Of ViewModel_FeatureAndOperation)
End Class

Public NotInheritable Class BenchmarkHelpers
    ''' <summary>
    ''' The private constructor stops instantiation, so the class is used only through its Shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Invokes the Compare_FeatureOrOPRInPPWithFeatureOrOPRInList method on the change manager.
    ''' </summary>
    Public Shared Sub InvokeCompare(cm As ClsChangeManagerCompare, ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation, ByRef UpdateCandidates As Common.ProcessINSFile.ProcessINSFile.VWFeatures)
        ' Both arguments are ByRef here, but a reassignment by the change manager reaches the
        ' caller's variables only if its own parameters are ByRef as well.
        cm.Compare_FeatureOrOPRInPPWithFeatureOrOPRInList(VM_FeatOrOPR, UpdateCandidates)
    End Sub

    ''' <summary>
    ''' Invokes the CompareOneFeaturePresenter method on the change manager.
    ''' </summary>
    Public Shared Sub InvokeCompareOneFeature(cm As ClsChangeManagerCompare, compareList As List(Of ViewModel_FeatureAndOperation), feat As ViewModel_FeatureAndOperation)
        ' The second argument is always passed as Nothing, so this wrapper only exercises the path
        ' where that parameter is absent.
        cm.CompareOneFeaturePresenter(compareList, Nothing, feat)
    End Sub

    ''' <summary>
    ''' Creates a fully typed BenchmarkSetup for production use.
    ''' Returns ViewModel_CSVFeatures, ClsChangeManagerCompare, 
    ''' List of ViewModel_FeatureAndOperation, with strong typing.
    ''' </summary>
    Public Shared Function CreateTypedSetup() As BenchmarkSetup
        Try
            Dim csv As ViewModel_CSVFeatures = Nothing
            Try
                ' A Nothing workspace is passed; if the constructor rejects it, the Catch builds
                ' the presenter with no constructor run, leaving every field at its default.
                csv = New ViewModel_CSVFeatures(CType(Nothing, ViewModel_Workspace))
            Catch
                csv = CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ViewModel_CSVFeatures)), ViewModel_CSVFeatures)
            End Try

            ' Initialize VM_CSVSettings.Firma with the first available value to avoid nullref
            Try
                If csv.VM_CSVSettings IsNot Nothing Then
                    Dim pFirma As PropertyInfo = csv.VM_CSVSettings.GetType().GetProperty("Firma")
                    If pFirma IsNot Nothing Then
                        Dim vals As Array = System.Enum.GetValues(pFirma.PropertyType)
                        ' Enum.GetValues throws when Firma is not an enum type; the surrounding
                        ' Catch absorbs that and leaves Firma unchanged.
                        If vals.Length > 0 Then pFirma.SetValue(csv.VM_CSVSettings, vals.GetValue(0))
                    End If
                End If
            Catch
                ' best effort
            End Try
            Dim cm As ClsChangeManagerCompare = Nothing
            Try
                ' The change manager is built around the presenter from above, so both share one
                ' instance.
                cm = New ClsChangeManagerCompare(csv)
            Catch
                cm = CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ClsChangeManagerCompare)), ClsChangeManagerCompare)
                ' Ensure CSVFeaturesPresenter is set to avoid nullref
                Try
                    ' Only Public is requested, so a non-public CSVFeaturesPresenter field is not
                    ' found and the fallback change manager keeps a null presenter.
                    Dim fi As Reflection.FieldInfo =
                        GetType(ClsChangeManagerCompare).GetField(
                            "CSVFeaturesPresenter",
                            Reflection.BindingFlags.Instance Or
                            Reflection.BindingFlags.Public)
                    If fi IsNot Nothing Then fi.SetValue(cm, csv)
                Catch
                    ' ignore - best effort
                End Try
            End Try

            Try
                ' Initialize i_VM_FeatAndOPRs to an empty instance to avoid nullref
                Dim emptyFeatures As ViewModel_FeaturesAndOperationsInExecutionOrder =
                    CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ViewModel_FeaturesAndOperationsInExecutionOrder)), ViewModel_FeaturesAndOperationsInExecutionOrder)
                ' Public and NonPublic are both requested, so the presenter back-reference is set
                ' whatever the field's visibility.
                Dim fVMCSV As System.Reflection.FieldInfo = GetType(ViewModel_FeaturesAndOperationsInExecutionOrder).GetField("VM_CSVFeatures", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
                If fVMCSV IsNot Nothing Then fVMCSV.SetValue(emptyFeatures, csv)
                ' Only NonPublic is requested here; if the field is public, fI is Nothing and the
                ' change manager keeps whatever the constructor left in it.
                Dim fI As System.Reflection.FieldInfo = GetType(ClsChangeManagerCompare).GetField("i_VM_FeatAndOPRs", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
                If fI IsNot Nothing Then fI.SetValue(cm, emptyFeatures)
            Catch
                ' ignore - best effort
            End Try
            Dim compareList As List(Of ViewModel_FeatureAndOperation) = Nothing
            Try
                compareList = csv.CompareOptimizedFeatAndOprPresenterList
            Catch
            End Try
            ' If the presenter's list property threw or returned Nothing, an empty list is used,
            ' so CompareList is never Nothing on the success path.
            compareList = If(compareList, New List(Of ViewModel_FeatureAndOperation)())

            ' If cm was built without its constructor and MeasurePreformance is therefore null,
            ' this throws and the outer Catch returns the failure setup.
            cm.MeasurePreformance.IsEnabled = False

            ' The success path hands back the same csv instance that cm holds, so changes made
            ' through either are visible through the other.
            Return New BenchmarkSetup() With {
    .CM = cm,
    .CSVPresenter = csv,
    .CompareList = compareList
}
        Catch ex As Exception
            ' Only the message is written to standard error; the stack trace is dropped.
            System.Console.Error.WriteLine($"[BenchmarkHelpers.CreateTypedSetup] {ex.Message}")
            Return New BenchmarkSetup() With {
            .CM = Nothing,
            .CSVPresenter = Nothing,
            .CompareList = New List(Of ViewModel_FeatureAndOperation)()
        }
        End Try
    End Function


    ''' <summary>
    ''' Creates a ViewModel_FeatureAndOperation instance without constructor overhead.
    ''' Sets ID, VM_CSVFeatures, and IsAlreadyPresentInPP to match production usage.
    ''' </summary>
    Public Shared Function CreateFeatureInstance(csv As ViewModel_CSVFeatures, id As String) As ViewModel_FeatureAndOperation
        Try
            ' No constructor runs, so only the three members set below carry values; every other
            ' field keeps its type default.
            Dim feat As ViewModel_FeatureAndOperation = CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ViewModel_FeatureAndOperation)), ViewModel_FeatureAndOperation)

            ' Set ID property
            Dim idProp As PropertyInfo = GetType(ViewModel_FeatureAndOperation).GetProperty("ID", BindingFlags.Public Or BindingFlags.Instance)
            ' Read-only or missing properties are skipped without error, so ID stays Nothing in
            ' that case.
            If idProp IsNot Nothing AndAlso idProp.CanWrite Then
                idProp.SetValue(feat, id)
            End If

            ' Set VM_CSVFeatures property (references the shared CSV presenter)
            Dim csvProp As PropertyInfo = GetType(ViewModel_FeatureAndOperation).GetProperty("VM_CSVFeatures", BindingFlags.Public Or BindingFlags.Instance)
            ' When the class has no public VM_CSVFeatures property, the field is set directly
            ' instead; when neither exists, the feature has no presenter.
            If csvProp IsNot Nothing Then
                csvProp.SetValue(feat, csv)
            Else
                ' Fallback: set the backing field if property doesn't exist
                Dim fi As FieldInfo = GetType(ViewModel_FeatureAndOperation).GetField("CSVFeaturesPresenter", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                If fi IsNot Nothing Then fi.SetValue(feat, csv)
            End If

            ' Initialize IsAlreadyPresentInPP to true
            Dim presentProp As PropertyInfo = GetType(ViewModel_FeatureAndOperation).GetProperty("IsAlreadyPresentInPP", BindingFlags.Public Or BindingFlags.Instance)
            If presentProp IsNot Nothing AndAlso presentProp.CanWrite Then
                presentProp.SetValue(feat, True)
            End If

            Return feat
        Catch
            ' Any reflection failure discards the partly filled instance and returns a fresh
            ' uninitialized one, so ID, presenter and IsAlreadyPresentInPP are all at defaults.
            Return CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ViewModel_FeatureAndOperation)), ViewModel_FeatureAndOperation)
        End Try
    End Function

    ''' <summary>
    ''' Creates a realistic benchmark setup matching the production CompareToPPData flow.
    ''' Returns array with: ClsChangeManagerCompare, ViewModel_FeatureAndOperation (pre-allocated feature instance), 
    ''' and the update candidates of the CSV presenter.
    ''' </summary>
    Public Shared Function CreateRealisticSetup() As Object()
        Try
            ' Create CSV presenter, falling back to an uninitialized object
            Dim csv As ViewModel_CSVFeatures = Nothing
            Try
                csv = New ViewModel_CSVFeatures(CType(Nothing, ViewModel_Workspace))
            Catch ex As Exception
                csv = CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ViewModel_CSVFeatures)), ViewModel_CSVFeatures)
            End Try

            ' Ensure VM_CSVSettings is initialized for comparisons
            If csv.VM_CSVSettings Is Nothing Then
                ' Attempt to obtain the concrete ViewModel_Settings type from the ViewModel assembly via reflection
                Dim settingsType As Type = GetType(ViewModel_CSVFeatures).Assembly.GetType("ViewModel.ViewModel_Settings")
                If settingsType IsNot Nothing Then
                    ' The settings object is created without its constructor, so its members start
                    ' at defaults until Firma is set below.
                    Dim obj As Object = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(settingsType)
                    Dim prop As System.Reflection.PropertyInfo = GetType(ViewModel_CSVFeatures).GetProperty("VM_CSVSettings")
                    If prop IsNot Nothing Then prop.SetValue(csv, obj)
                End If
            End If

            ' Ensure the VM_CSVSettings.Firma property is initialized to the first enum value
            Try
                ' The property is read with its declared type, while Firma is looked up on the
                ' runtime type, so a Firma declared on a derived settings class is also found.
                Dim settings As ViewModel_Settings = csv.VM_CSVSettings
                If settings IsNot Nothing Then
                    Dim pFirma As System.Reflection.PropertyInfo = settings.GetType().GetProperty("Firma")
                    If pFirma IsNot Nothing Then
                        Dim vals As Array = System.Enum.GetValues(pFirma.PropertyType)
                        If vals.Length > 0 Then
                            pFirma.SetValue(settings, vals.GetValue(0))
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try


            Dim cm As ClsChangeManagerCompare = Nothing
            Try
                cm = New ClsChangeManagerCompare(csv)
            Catch ex As Exception
                cm = CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ClsChangeManagerCompare)), ClsChangeManagerCompare)
                ' Try to set CSVFeaturesPresenter reflectively to avoid NullReference
                Try
                    ' As in CreateTypedSetup, only a public field named CSVFeaturesPresenter is
                    ' matched.
                    Dim fi As System.Reflection.FieldInfo = GetType(ClsChangeManagerCompare).GetField("CSVFeaturesPresenter", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)
                    If fi IsNot Nothing Then fi.SetValue(cm, csv)
                Catch ex2 As Exception
                End Try
            End Try

            ' This allocation sits outside the inner Try, so a failure here goes to the outer
            ' Catch and returns three Nothing items.
            Dim feat As ViewModel_FeatureAndOperation = CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(
            GetType(ViewModel_FeatureAndOperation)), ViewModel_FeatureAndOperation)
            Try
                Dim idProp As System.Reflection.PropertyInfo = GetType(ViewModel_FeatureAndOperation).GetProperty("ID", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)
                ' The feature gets the fixed ID "BENCH_0"; if a later step in this block throws,
                ' the members set before it keep their values.
                If idProp IsNot Nothing AndAlso idProp.CanWrite Then idProp.SetValue(feat, "BENCH_0")
                Dim csvProp As System.Reflection.PropertyInfo = GetType(ViewModel_FeatureAndOperation).GetProperty("VM_CSVFeatures", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)
                If csvProp IsNot Nothing Then
                    csvProp.SetValue(feat, csv)
                Else
                    Dim fi As System.Reflection.FieldInfo = GetType(ViewModel_FeatureAndOperation).GetField("CSVFeaturesPresenter", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
                    If fi IsNot Nothing Then fi.SetValue(feat, csv)
                End If
                Dim presentProp As System.Reflection.PropertyInfo = GetType(ViewModel_FeatureAndOperation).GetProperty("IsAlreadyPresentInPP", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)
                If presentProp IsNot Nothing AndAlso presentProp.CanWrite Then presentProp.SetValue(feat, True)
            Catch ex As Exception
            End Try

            ' Unlike CreateTypedSetup, this path neither replaces i_VM_FeatAndOPRs nor changes
            ' MeasurePreformance, so the change manager keeps what its constructor set.
            Dim updateCandidates As Common.ProcessINSFile.ProcessINSFile.VWFeatures = Nothing
            Try
                updateCandidates = csv.UpdateCandidates
            Catch ex As Exception
            End Try
            If updateCandidates Is Nothing Then
                ' An empty candidates collection takes the place of a missing one, so index 2 is
                ' never Nothing on the success path.
                updateCandidates = New Common.ProcessINSFile.ProcessINSFile.VWFeatures()
            End If

            ' Return array with all necessary components
            Return New Object() {cm, feat, updateCandidates}
        Catch ex As Exception
            ' Object(2) has upper bound 2, so the failure result is a three-element array of
            ' Nothing, keeping the same length as the success result.
            Return New Object(2) {}
        End Try
    End Function
End Class
End Namespace
