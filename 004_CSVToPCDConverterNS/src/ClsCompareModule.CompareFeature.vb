' Compares one CSV feature view model with the program feature it was matched to, sets change
' flags and their reasons on the presenter, and records a timing for each stage under the method
' name. The compare method runs in a fixed order: it initialises and resets the change state,
' leaves early for features that are not found, are excluded from change management or are
' unsupported, then reads values from the program command, derives the target point and runs the
' Compare_ helpers. It finishes by combining the per-property flags into one change status and
' registering changed features as update candidates. A Finally block releases the five point data
' wrappers and turns notifications back on for every path. Option Compare Text makes the = and
' Select Case string tests below case-insensitive, but String.Equals stays case-sensitive.
Option Compare Text

Imports System.ComponentModel
Imports Common.BasisKlassen.MeasurePreformance
Imports Common.CADAccessLibrary
Imports Common.CommonEnumerations
Imports Common.Math.Points
Imports Common.PCDInfo
Imports Common.PCDmis.ProbeData
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports IppDMSServiceLibrary
Imports System.WindowsImportCAD

Partial Public Class ClsCompareModule

  Implements INotifyPropertyChanged

#Region "Properties"

#End Region 'Properties

#Region "Public Methods"

  ''' <summary>
  ''' Returns the matched feature after comparison, or Nothing when the feature is unsupported for
  ''' change management or an exception was shown. Several early exits return the feature without
  ''' running the later comparisons, and they also skip the remaining AddTiming calls, including the
  ''' GESAMT total.
  ''' </summary>
  Public Function Compare_VWFeatureFromPPWithFeatureInList(ByRef _CSVFeaturePresenter As ViewModel.ViewModel_CSVFeature) As ClsVWFeature

    ' Prefix for every timing key and the title of the error dialog, so each stage is stored as
    ' "<class> - <method>.<stage>".
    Dim ConstMethodeName As String = $"{ConstClassName} - {NameOf(Compare_VWFeatureFromPPWithFeatureInList)}"

    ' Messe alle Compare-Operationen
    Dim swGesamt As Stopwatch = Stopwatch.StartNew()
    ' Messe Compare-Operationen detailliert mit gruppiertem Exception-Handling
    Dim sw As New Stopwatch
    ' Point data wrappers that the Read_VWFeatureFromIsFeatureCmd call fills. All five are
    ' released in the Finally block, whatever path the method takes.
    Dim pointDataWrapper_CAD_ESFeature_1_Unflipped As New ClsPCDPointDataWrapper
    Dim pointDataWrapper_CAD_ESFeature_1_Flipped As New ClsPCDPointDataWrapper
    Dim pointDataWrapper_CAD_ESFeature_2_Unflipped As New ClsPCDPointDataWrapper
    Dim pointDataWrapper_CAD_ESFeature_2_Flipped As New ClsPCDPointDataWrapper
    Dim pointDataWrapper_PCDFeature_Flipped As New ClsPCDPointDataWrapper

    Try
      ' Silences notifications while many flags change one after another. The Finally block
      ' switches them back on.
      _CSVFeaturePresenter.SuppressNotifications = True

      sw.Restart()
      i_Localize = _CSVFeaturePresenter.Localize
      If _CSVFeaturePresenter.VM_BMWIppProperties IsNot Nothing Then
        ' A fresh change object is created on every compare, and the BMW branch of the final
        ' status reads IsChangeOn_AnyProperty from it.
        _CSVFeaturePresenter.VM_BMWIppProperties.VM_IsChangeFeature = New ViewModel.ViewModel_IsChangeOnFeature(_CSVFeaturePresenter)
      End If
      If _CSVFeaturePresenter.StatusView Is Nothing Then
        _CSVFeaturePresenter.StatusView = New ViewModel.CSVFeatureStatusView(_CSVFeaturePresenter.CSVFeature)
      End If

      Dim updatedFeature As ClsVWFeature

      ' This throw is caught by this method's own Catch, which shows the error, so the caller gets
      ' Nothing instead of an exception.
      If _CSVFeaturePresenter.VWFeature Is Nothing Then
        Throw New Exception("_CSVFeaturePresenter.VWFeature")
      End If
      updatedFeature = _CSVFeaturePresenter.VWFeature
      ' VWMP-Merkmal wurde gefunden: Vergleich der Daten durchführen. Unterscheidungen machen nach IppDMS Measurement Routines und WorkingPlan
      If Not String.Equals(updatedFeature.ID, _CSVFeaturePresenter.ID) AndAlso Debugger.IsAttached Then Stop
      Dim fao As ViewModel.ViewModel_FeatureAndOperation = _CSVFeaturePresenter.VM_FeatOrOPR
      Dim mstName As String = _CSVFeaturePresenter.CSVFeature.GetMessStrategyName()
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.Initialisierung", sw.ElapsedMilliseconds)

      ' Reset Änderungsstatus
      sw.Restart()
      ' Clears flags left over from an earlier compare of the same presenter before any new flag
      ' is set.
      _CSVFeaturePresenter.ResetChangeStatus()
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.ResetChangeStatus", sw.ElapsedMilliseconds)

      ' Prüfung, ob Featuree gefunden wurde, ist ok
      sw.Restart()
      ' Marks the feature as not found. The TELRILIN_BK case (compared case-insensitively) whose
      ' ID matches the operation's second feature clears the flags again. Since ChangeCase was
      ' just set to IsFeatureNotFound, the ElseIf is always true, so this block always returns.
      If updatedFeature Is Nothing Then
        _CSVFeaturePresenter.IsChangeFeature = True
        _CSVFeaturePresenter.IsChangeOn_ID = True
        _CSVFeaturePresenter.IsChangeOn_ID_Reason = "Not found"
        _CSVFeaturePresenter.ChangeCase = ViewModel.ENUM_CHANGE_CASE.IsFeatureNotFound
        ' HAch haben beim Bohren keine Messroutine. Fall abfangen, sollte die Anwenderwünsche entsprechen, alles ok
        If _CSVFeaturePresenter.VM_OPR IsNot Nothing AndAlso
          _CSVFeaturePresenter.VM_OPR.OPR IsNot Nothing AndAlso
          _CSVFeaturePresenter.VM_OPR.OPR.CSVFeature IsNot Nothing AndAlso
          _CSVFeaturePresenter.VM_OPR.OPR.CSVFeature.MST.StrategyName = "TELRILIN_BK" AndAlso
          String.Equals(_CSVFeaturePresenter.ID, _CSVFeaturePresenter.VM_OPR.VM_Feature2.ID) Then
          _CSVFeaturePresenter.IsChangeFeature = False
          _CSVFeaturePresenter.IsChangeOn_ID = False
          _CSVFeaturePresenter.IsChangeOn_ID_Reason = ""
          _CSVFeaturePresenter.ChangeCase = ViewModel.ENUM_CHANGE_CASE.IsUndefined
          Return updatedFeature
        ElseIf _CSVFeaturePresenter.ChangeCase = ViewModel.ENUM_CHANGE_CASE.IsFeatureNotFound Then
          Return updatedFeature
        End If
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.FeatureNotFound-Check", sw.ElapsedMilliseconds)

      ' FIDES-Linie einlesen und Name und Kommentar verarbeiten, sofern vorhanden.
      sw.Restart()
      If (_CSVFeaturePresenter.CSVFeature IsNot Nothing) AndAlso
         _CSVFeaturePresenter.CSVFeature.IppDmsFeature Is Nothing Then
        ' Applies only when the CSV feature has no IppDMS feature. A False result ends the compare
        ' and returns the feature unchanged.
        If Not CreateCSVFeature.FromFidesLineIfPresent(updatedFeature, _CSVFeaturePresenter) Then
          Return updatedFeature
        End If
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.FidesLine-Check", sw.ElapsedMilliseconds)

      sw.Restart()
      ' Only BMW IPP imports carry a label and comments to read into the presenter before
      ' comparing.
      If _CSVFeaturePresenter.CSVFeature.ImportType = ENUM_IMPORT_FROM.FROM_BMWIPP Then
        CreateCSVFeature.ReadBMWIppFeatureLabelIfPresent(updatedFeature, _CSVFeaturePresenter)
        CreateCSVFeature.ReadBMWIppFeatureCommentsIfPresent(updatedFeature, _CSVFeaturePresenter)
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.BMWIpp-Labels", sw.ElapsedMilliseconds)

      ' Prüfen, ob das Feature bei das Change-Management berücksichtigt werden soll
      sw.Restart()
      ' Features excluded from change management return here, before the support check, so they
      ' never reach the not-supported list.
      If fao.IsSkippedForChangeManagement Then
        Return updatedFeature
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.SkippedForCM-Check", sw.ElapsedMilliseconds)

      'White BMW-IPP: Skip aus VWMP-Feature übernehmen
      i_VWFeature = _CSVFeaturePresenter.VWFeature
      ' A Skip set in the program shows up as both a Skip change and an ID change, with a fixed
      ' reason text.
      If i_VWFeature.Skip Then
        _CSVFeaturePresenter.IsChangeOn_Skip = True
        _CSVFeaturePresenter.IsChangeOn_ID = True
        _CSVFeaturePresenter.IsChangeOn_ID_Reason = "Skipped in VWMP"
      End If

      ' Behelfslösung für nicht flippbare Toolkit-Feature. Informationen in den Änderungen sammeln
      ' Um alle Load-PP aus dem Konvertierten zu identifizieren. In Verify werden diese gelöscht
      sw.Restart()
      If updatedFeature.WPCDCmd IsNot Nothing Then
        ' The toolkit flag is set only when a wrapped command exists. Later it chooses the MST
        ' presenter to reset and is passed to the XYZ, comment and thickness comparisons.
        updatedFeature.IsToolkitCommand = VerifyIf.IsESFeatureForVW(updatedFeature.PCDCmd)
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.VerifyFlipped", sw.ElapsedMilliseconds)

      ' Prüfen, ob das Feature supported ist oder nicht.
      sw.Restart()
      ' NOP_CASE and Unknown put the feature-and-operation into the not-supported list at most
      ' once and return Nothing. Any other case clears the flag, so a feature that is now
      ' supported drops its earlier mark.
      updatedFeature.UpdateCase = ClsVerify.IsSupportedFeatureForCM(_CSVFeaturePresenter)
      Select Case updatedFeature.UpdateCase
        Case ENUM_UPDATE_CASE.NOP_CASE,
             ENUM_UPDATE_CASE.Unknown
          fao.IsNotChangeManagementSupported = True
          If FeatureAndOperationsPresenter.VM_NotSupportedFor_CM.IndexOf(fao) = -1 Then
            FeatureAndOperationsPresenter.VM_NotSupportedFor_CM.Add(fao)
          End If
          Return Nothing
        Case Else
          fao.IsNotChangeManagementSupported = False
      End Select
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.UpdateCase-Check", sw.ElapsedMilliseconds)

      sw.Restart()
      ' With an operation present, MST parameter flags are reset only for a toolkit command or for
      ' the feature at index 0 of its RMEAS list. A feature at index 2 leaves featurePresenter as
      ' Nothing, and nothing is reset. Without an operation the presenter itself is used.
      Dim featurePresenter As ViewModel.ViewModel_CSVFeature = Nothing
      If _CSVFeaturePresenter.VM_OPR IsNot Nothing Then
        If updatedFeature.IsToolkitCommand OrElse
            updatedFeature.VWFeatureFromPPInRMeasList.IndexOf(updatedFeature) = 0 Then
          featurePresenter = _CSVFeaturePresenter.Find_VM_CSVFeatureWithVM_MSTParamPair()
        End If
      Else
        featurePresenter = _CSVFeaturePresenter
      End If

      'Reset aller Einträge
      If featurePresenter IsNot Nothing Then
        For Each mstParamPairs As ViewModel.ViewModel_CSV_MSTParamPair In featurePresenter.VM_CSV_MST.VM_MSTParamPairs
          mstParamPairs.IsChangeOn_ParamValue = False
          mstParamPairs.IsChangeOn_ParamValue_Reason = String.Empty
        Next
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.MST-Reset", sw.ElapsedMilliseconds)

      ' ReportVektor Retten bevor ggf. geflippt wird
      _CSVFeaturePresenter.CSVFeature.ReportVectorSoll.I = _CSVFeaturePresenter.IUnflipped
      _CSVFeaturePresenter.CSVFeature.ReportVectorSoll.J = _CSVFeaturePresenter.JUnflipped
      _CSVFeaturePresenter.CSVFeature.ReportVectorSoll.K = _CSVFeaturePresenter.KUnflipped

      ' Picks the command by priority: wrapped command, then the parent of the feature command,
      ' then the plain command. It stays Nothing when none exist, and then the insertion step near
      ' the end is skipped.
      Dim cmd As Global.PCDLRN.Command = Nothing
      If updatedFeature.WPCDCmd IsNot Nothing Then
        cmd = updatedFeature.WPCDCmd
      ElseIf updatedFeature.PCDFeatCmd IsNot Nothing Then
        cmd = updatedFeature.PCDFeatCmd.Parent
      ElseIf updatedFeature.PCDCmd IsNot Nothing Then
        cmd = updatedFeature.PCDCmd
      End If

      ' Aus dem BKM Feature Werte lesen
      sw.Restart()
      ' Fills the feature and the point data wrappers from the chosen command, recording its own
      ' timings in the same performance collector.
      ClsVWFeature.Read_VWFeatureFromIsFeatureCmd(_CSVFeaturePresenter.CSVFeature,
                                                  updatedFeature,
                                                  pointDataWrapper_CAD_ESFeature_2_Flipped,
                                                  pointDataWrapper_PCDFeature_Flipped,
                                                  pointDataWrapper_CAD_ESFeature_1_Flipped,
                                                  pointDataWrapper_CAD_ESFeature_1_Unflipped,
                                                  cmd,
                                                  fao.UpdateCase,
                                                  CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance)
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.Read_VWFeatureFromIsFeatureCmd", sw.ElapsedMilliseconds)

      sw.Restart()
      ' For a flipped feature, each location dimension that has a T axis but no RT axis flags both
      ' upper and lower tolerance item 4. The reason names the dimension's start location ID.
      If _CSVFeaturePresenter.CSVFeature.IsMarkedForFlipVector Then
        For Each changeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In _CSVFeaturePresenter.VWFeature.ChangeManagerLocationDimensionCommands
          If changeManagerLocationDimensionCommand.DIMENSION_T_LOCATION IsNot Nothing AndAlso
             changeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION Is Nothing Then
            _CSVFeaturePresenter.IsChangeOn_UpTolItem_4 = True
            _CSVFeaturePresenter.IsChangeOn_LoTolItem_4 = True
            _CSVFeaturePresenter.IsChangeOn_UpTolItem_4_Reason = $"{sRTAxisIsMandatory} ({changeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
            _CSVFeaturePresenter.IsChangeOn_LoTolItem_4_Reason = $"{sRTAxisIsMandatory} ({changeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
          End If
        Next
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.RT-Axis-Check", sw.ElapsedMilliseconds)

      sw.Restart()
      ' Only the CSV name is uppercased, and String.Equals is case-sensitive. So "hole1" matches
      ' ID "HOLE1", but "HOLE1" does not match "hole1". The program ID becomes the reason.
      If Not String.Equals(_CSVFeaturePresenter.CSVFeatureName.ToUpper(), updatedFeature.ID) Then
        Dim role = updatedFeature.RoleName
        _CSVFeaturePresenter.IsChangeOn_ID = True
        _CSVFeaturePresenter.IsChangeOn_ID_Reason = updatedFeature.ID
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.FeatureID-Compare", sw.ElapsedMilliseconds)

      sw.Restart()
      ' Replaces PCDCmd with the parent of the feature command, except for FIDES features and the
      ' TELRILIN_ZZ strategy. This happens after cmd was chosen, so cmd is unaffected.
      If (Not updatedFeature.IsFidesFeature) AndAlso 'Bei Lanromex kann der Parent reinkommen. Parent soll überschrieben werden 
         (updatedFeature.PCDFeatCmd IsNot Nothing) AndAlso
         (Not String.Equals(mstName, "TELRILIN_ZZ")) Then
        Dim tempPCDCmd As Global.PCDLRN.Command = updatedFeature.PCDFeatCmd.Parent
        updatedFeature.PCDCmd = tempPCDCmd
        If updatedFeature.PCDCmd IsNot Nothing Then
          If updatedFeature.IsToolkitCommand Then
          End If
        End If
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.FeatureCmd-Verarbeitung", sw.ElapsedMilliseconds)

      ' Generieren des neuen Targetpunkts
      sw.Restart()
      ' Flipped features move the target point back along the report vector by the thickness,
      ' except cut points. Example: Center (10,0,5), vector (0,0,1), DThick 2 gives (10,0,3). Role
      ' names match case-insensitively.
      If _CSVFeaturePresenter.IsMarkedForFlipVector Then
        Select Case _CSVFeaturePresenter.RoleName
          Case "TELRILIN_PRE_PROBING_CUT_PT", "TELRILIN_CUT_PT"
            _CSVFeaturePresenter.CSVFeature.TargetPoint = _CSVFeaturePresenter.CSVFeature.Center
          Case Else
            _CSVFeaturePresenter.CSVFeature.TargetPoint =
                  _CSVFeaturePresenter.CSVFeature.Center -
                  _CSVFeaturePresenter.CSVFeature.ReportVectorSoll *
                  _CSVFeaturePresenter.CSVFeature.DThick
        End Select
      Else
        _CSVFeaturePresenter.CSVFeature.TargetPoint = _CSVFeaturePresenter.CSVFeature.Center
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.TargetPoint-Berechnung", sw.ElapsedMilliseconds)

      ' XYZ-Vergleich nach Flip, wenn erfoderlich
      sw.Restart()
      ' Runs after the target point is set, so the XYZ comparison sees the new value.
      Compare_IsChangeOnXYZFeature(_CSVFeaturePresenter, updatedFeature, updatedFeature.IsToolkitCommand)
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.Compare_XYZ", sw.ElapsedMilliseconds)

      sw.Restart()
      ' The IJK comparison is skipped for IppDMS features with an IPE hole view. IJK1 always runs,
      ' and IJK2 runs only for non-FIDES features.
      If (Not fao.IppDmsFeatureView Is Nothing) AndAlso
          fao.IppDmsFeatureView.IPEHoleView IsNot Nothing Then
        'IppDMS: Toleranzüberprüfung
      Else
        Compare_IsChangeOnIJK(_CSVFeaturePresenter, updatedFeature)
      End If
      Compare_IsChangeOnIJK1(_CSVFeaturePresenter, updatedFeature)
      If Not updatedFeature.IsFidesFeature Then
        Compare_IsChangeOnIJK2(_CSVFeaturePresenter, updatedFeature)
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.Compare_IJK", sw.ElapsedMilliseconds)

      sw.Restart()
      ' IppDMS features compare tolerances against their measurement routine. All others use the
      ' local tolerance comparison.
      If (Not fao.IppDmsFeatureView Is Nothing) Then
        _CSVFeaturePresenter.IsChangeOn_Tolerance = fao.IppDmsFeatureView.CompareWithMeasurementRoutine(updatedFeature, CSVFeaturesPresenter)
      Else
        _CSVFeaturePresenter.IsChangeOn_Tolerance = Compare_IsChangeOnTolerances(_CSVFeaturePresenter, updatedFeature)
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.Compare_Tolerances", sw.ElapsedMilliseconds)

      sw.Restart()
      Compare_IsChangeOnKommentar(_CSVFeaturePresenter, updatedFeature, updatedFeature.IsToolkitCommand)
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.Compare_Kommentar", sw.ElapsedMilliseconds)

      ' Änderungsstatus für VW 5050
      sw.Restart()
      Compare_IsChangeOnKFieldOrDimensionID(_CSVFeaturePresenter, updatedFeature)
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.Compare_KField", sw.ElapsedMilliseconds)

      ' Used only in the non-FIDES branch, for the plane reference check on measured circles.
      Dim cCompare As ClsCompare = New ClsCompare(_CSVFeaturePresenter, updatedFeature)

      sw.Restart()
      ' FIDES features get only the Lanromex XYZ dimension check. The VAR, XYZ dimension, MST and
      ' plane checks apply to all others.
      If Not updatedFeature.IsFidesFeature Then
        Compare_IsChangeOnVAR1(_CSVFeaturePresenter, updatedFeature)
        Compare_IsChangeOnVAR2(_CSVFeaturePresenter, updatedFeature)
        Compare_IsChangeOnXYZDimension(_CSVFeaturePresenter)
        Compare_IsChangeOnMSTForToolkitFeature(_CSVFeaturePresenter, updatedFeature)
        cCompare.IsPlaneFeatureReferencedForMeasuredCircles()
      Else
        Compare_IsChangeOnXYZDimensionLanromex(_CSVFeaturePresenter, updatedFeature)
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.Compare_VAR-XYZ-MST", sw.ElapsedMilliseconds)

      sw.Restart()
      Compare_IsChangeOnThickness(_CSVFeaturePresenter, updatedFeature, updatedFeature.IsToolkitCommand, mstName)
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.Compare_Thickness", sw.ElapsedMilliseconds)

      sw.Restart()
      ' Returns whether the measurement is already present in RMEAS.
      Dim isMeasAlreadyInRMeas As Boolean = Compare_IsChangeOnRMEASReference(_CSVFeaturePresenter, updatedFeature, mstName)
      ' The result is stored on the presenter under the TELRILIN_MEASURE_REF key.
      _CSVFeaturePresenter("TELRILIN_MEASURE_REF") = isMeasAlreadyInRMeas

      If VerifyIf.IsVWContourPoint(mstName) AndAlso updatedFeature.PCDCmd IsNot Nothing AndAlso updatedFeature.PCDCmd.IsDCCFeature Then
        Select Case fao.UpdateCase
          Case ENUM_UPDATE_CASE.IsRMEAS
          Case Else
        End Select
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.Compare_RMEAS", sw.ElapsedMilliseconds)

      ' Sets the insertion point after the command only once all comparisons are done, and only
      ' when a command was found.
      If cmd IsNot Nothing Then
        ' Das Kommando erst jetzt in die Befehlskette einfügen. 
        cmd.Parent.InsertionPointAfter(cmd)
      End If

      sw.Restart()
      ' Combines the flags into one status. IppDMS features take the view's status. BMW features
      ' take IsChangeOn_AnyProperty from the object created at the start, and a change marks the
      ' feature for writing. Other companies derive the status from the presenter's flags and then
      ' check RMEAS on the operation.
      If _CSVFeaturePresenter.VM_FeatOrOPR.IppDmsFeatureView IsNot Nothing Then
        'IppDMS Feature Comment auswerten
        _CSVFeaturePresenter.VM_FeatOrOPR.IsChangeFeature = _CSVFeaturePresenter.VM_FeatOrOPR.IppDmsFeatureView.GetChangeStatus
      Else
        Select Case _CSVFeaturePresenter.CSVFeature.CSVSettings.Firma
          Case ENUM_COMPANIES.BMW
            _CSVFeaturePresenter.VM_FeatOrOPR.IsChangeFeature = _CSVFeaturePresenter.VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_AnyProperty
            ' The CSVFeature record the change on the properties. The ViewModel_FeatureAndOperation uses the property.
            _CSVFeaturePresenter.IsChangeFeature = _CSVFeaturePresenter.VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_AnyProperty
            ' BMW IPP: Änderungsstatus für alle übrigen M-Tags setzen
            If _CSVFeaturePresenter.IsChangeFeature Then
              _CSVFeaturePresenter.VM_FeatOrOPR.IsMarkedForWriteIt = True
            End If
          Case Else
            _CSVFeaturePresenter.UpdateChangeStatus(_CSVFeaturePresenter.VM_FeatOrOPR)
            ' Prüfung, ob ein Nicht-MCM-Feature unbekannt geändert wurde (VorDRM)
            ViewModel.ViewModel_CSVFeature.UpdateChangeStatusForRMeasOnOPR(_CSVFeaturePresenter)
        End Select

        ' Reached only outside the IppDMS branch. Each changed feature is added to the list at
        ' most once and to the dictionary by ID, where TryAdd keeps the first entry for a repeated
        ' ID.
        If _CSVFeaturePresenter.IsChangeFeature Then
          If CSVFeaturesPresenter.UpdateCandidates.IndexOf(_CSVFeaturePresenter.VWFeature) = -1 Then
            CSVFeaturesPresenter.UpdateCandidates.Add(_CSVFeaturePresenter.VWFeature)
          End If
          CSVFeaturesPresenter.UpdateCandidatesDictionary.TryAdd(_CSVFeaturePresenter.VWFeature.ID, _CSVFeaturePresenter.VWFeature)
        End If
      End If
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.UpdateChangeStatus", sw.ElapsedMilliseconds)

      sw.Restart()
      ' The point data COM objects are released in the Finally block on every path.
      sw.Stop()
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.Cleanup", sw.ElapsedMilliseconds)

      ' Finales Ergebnis zurückgeben mit Gesamtdauer
      swGesamt.Stop()
      ' The total is recorded only when the method runs to the end.
      CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{ConstMethodeName}.GESAMT", swGesamt.ElapsedMilliseconds)

      Return updatedFeature
    Catch ex As Exception
      ' Builds the dialog text from the exception message and, when known, the feature name. After
      ' the dialog, execution falls through to the final Return Nothing.
      Dim s = $"{ex.Message}{vbNewLine}{vbNewLine}"
      If _CSVFeaturePresenter IsNot Nothing Then
        s &= _CSVFeaturePresenter.CSVFeatureName
      End If
      ViewModel.Services.PresenterServices.DialogService.ShowError(s, ConstMethodeName)
    Finally
      ' This runs on every return and on errors, so the point data COM objects are released
      ' and notifications are switched on again.
      pointDataWrapper_CAD_ESFeature_1_Unflipped.FinalReleasePointDataComObject()
      pointDataWrapper_CAD_ESFeature_1_Flipped.FinalReleasePointDataComObject()
      pointDataWrapper_CAD_ESFeature_2_Unflipped.FinalReleasePointDataComObject()
      pointDataWrapper_CAD_ESFeature_2_Flipped.FinalReleasePointDataComObject()
      pointDataWrapper_PCDFeature_Flipped.FinalReleasePointDataComObject()
      ' Runs on every path, including the early returns, so the presenter never stays silenced.
      _CSVFeaturePresenter.SuppressNotifications = False
    End Try
    ' Reached only after an exception was caught and shown, because every other path returns
    ' inside the Try.
    Return Nothing
  End Function

#End Region 'Public Methods

#Region "Constructors"

#End Region 'Constructors

#Region "Methods"

#End Region 'Methods

#Region "Public Properties"

  ''' <summary>
  ''' Raises PropertyChanged on every set, even when the same value is assigned again.
  ''' </summary>
  Public Property IsChangeOnFeatureView As ViewModel.ViewModel_IsChangeOnFeature
    Get
      Return _IsChangeOnFeatureView
    End Get
    Set(ByVal value As ViewModel.ViewModel_IsChangeOnFeature)
      _IsChangeOnFeatureView = value
      OnPropertyChanged(NameOf(IsChangeOnFeatureView))
    End Set
  End Property

#End Region 'Public Properties

#Region "Events"

#End Region 'Events

#Region "IPropertyChanged"

  ''' <summary>
  ''' Returns the input unchanged unless it is Nothing or empty. Then it returns the localized "K
  ''' field missing" tooltip, which relies on i_Localize having been set by a compare. Any error is
  ''' shown, and the input value is returned.
  ''' </summary>
  Private Function GetLocalizedValue(sValue As String) As String
    Dim Return_Value As String = sValue

    Dim ConstMethodeName As String = $"{ConstClassName} - {NameOf(GetLocalizedValue)}"

    Try
      If String.IsNullOrEmpty(sValue) Then
        Return_Value = i_Localize.ToolTip.ChangeManager_KFieldIsMissing
      End If
    Catch ex As Exception
      ViewModel.Services.PresenterServices.DialogService.ShowError(ex.Message, ConstMethodeName)
    End Try

    Return Return_Value
  End Function

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  ' This method is called by the Set accessor of each property. 
  Protected Sub OnPropertyChanged(propertyName As String)

    ' Sends this instance as the sender, with the given property name.
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

  End Sub
#End Region ' IPropertyChanged

End Class
