' Exposes the status and alignment side of a feature-or-operation row for WPF binding. Each
' read-only getter derives its value on the fly. The underlying ViewModel_CSVFeature comes either
' straight from VM or from a ViewModel_CSV_OPR's feature, and the getter falls back to empty or
' localized "undefined" text. The alignment setters write into ICSVFeatureItem.AlnAxis, clear
' conflicting flags by setting sibling properties, mirror X/Y/Z into the alignment pane, re-check
' the 3-2-1 selection and rebuild the alignment comment. UpdateIsPresentStatus re-syncs every
' feature's presence against a PCD program wrapper before raising notifications, and
' UpdateMappenUid pushes a PCD UID into the IPE mapping.
Option Compare Text
Imports System.ComponentModel
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Input
Imports System.Runtime.CompilerServices
Imports System.Globalization
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.BasisKlassen.Interfaces
Imports Common.PCDWrapper
Imports PCDLRN
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.SerializableCommentClasses.Interfaces
Imports Common.WpfCustomControlLib
Imports Common.CommonEnumerations

Namespace ViewModel
	Partial Public Class ViewModel_FeatureAndOperation
		Inherits ViewModelBase_Feature

#Region "Property"

#End Region

#Region "PublicProperties"

		''' <summary>
		''' The color is chosen by precedence. Presence in the program (when not a deletion
		''' candidate) wins, giving DARKGRAY if skipped for change management, RED if changed,
		''' otherwise GREEN. Then come partial presence, deletion, change, vector point or ESF
		''' readiness, incomplete definition and missing Normteil. WHITE is the default. Example:
		''' present and a deletion candidate, not partially present, gives ORANGE. Because the value
		''' is computed, callers must raise "UpdateStatus" themselves, as UpdateIsPresentStatus
		''' does.
		''' </summary>
		Public ReadOnly Property UpdateStatus As ENUM_UPDATECOLOR
			Get
				Dim eColor As ENUM_UPDATECOLOR = ENUM_UPDATECOLOR.WHITE
				If IsAlreadyPresentInPP AndAlso Not IsDeletionCandidate Then
					If IsSkippedForChangeManagement Then
						eColor = ENUM_UPDATECOLOR.DARKGRAY
					ElseIf IsChangeFeature Then
						eColor = ENUM_UPDATECOLOR.RED
					Else
						eColor = ENUM_UPDATECOLOR.GREEN
					End If
				ElseIf IsAlreadyPresentPartially Then
					eColor = ENUM_UPDATECOLOR.PARTIALLY_PRESENT
				ElseIf IsDeletionCandidate Then
					eColor = ENUM_UPDATECOLOR.ORANGE
				ElseIf IsChangeFeature Then
					eColor = ENUM_UPDATECOLOR.RED
				ElseIf IsVectorPointAlreadyPresentInPP Then
					eColor = ENUM_UPDATECOLOR.BLUE
				ElseIf IsReadyForESFMatchCADUpdate Then
					eColor = ENUM_UPDATECOLOR.BLUE
				ElseIf IsIncompletlyDefined Then
					eColor = ENUM_UPDATECOLOR.DARKGRAY
				ElseIf IsNormteilMissing Then
					eColor = ENUM_UPDATECOLOR.NORMTEIL_MISSING
				End If
				Return eColor
			End Get
		End Property

		Public ReadOnly Property CADUpdateStatus As Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS
			Get
				Dim eStatus As Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS
				' Without a CAD access view, the result is Nothing, which for an enum is its zero
				' value rather than a null.
				If CADAccessView IsNot Nothing Then
					eStatus = CADAccessView.UpdateStatus
				Else
					eStatus = Nothing
				End If
				Return eStatus
			End Get
		End Property

		''' <summary>
		''' VM may be a feature or an operation; an operation is resolved to its own feature. The
		''' result is the localized "true" text only for a function-alignment feature, otherwise
		''' "undefined". Without Localize, the result is always an empty string.
		''' </summary>
		Public ReadOnly Property AusrichtElement As String
			Get
				Dim sRet As String = String.Empty
				If Localize IsNot Nothing Then
					sRet = Localize.Text.UnDefiniert
				End If
				Dim vmFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
				If vmFeature Is Nothing Then
					Dim vmOpr As ViewModel_CSV_OPR = TryCast(VM, ViewModel_CSV_OPR)
					If vmOpr IsNot Nothing Then
						vmFeature = vmOpr.VM_CSVFeature
					End If
				End If
				If vmFeature IsNot Nothing AndAlso vmFeature.VM_IXVIVANIppProperties IsNot Nothing AndAlso vmFeature.VM_IXVIVANIppProperties.IsFunctionAlignment AndAlso Localize IsNot Nothing Then
					sRet = Localize.Text.Wahr
				End If
				Return sRet
			End Get
		End Property

		''' <summary>
		''' Empty when any link in the feature chain is missing. Unlike the getters around it, this
		''' uses VM_CSVFeature rather than resolving VM.
		''' </summary>
		Public ReadOnly Property CarSide As String
			Get
				Dim sRet As String = String.Empty
				If VM_CSVFeature IsNot Nothing AndAlso VM_CSVFeature.CSVFeature IsNot Nothing AndAlso VM_CSVFeature.CSVFeature.TorlaRiaIDAttributes IsNot Nothing Then
					sRet = VM_CSVFeature.CSVFeature.TorlaRiaIDAttributes.FeatureLRCLetter
				End If
				Return sRet
			End Get
		End Property

		Public ReadOnly Property TypeOfCheck As String
			Get
				Dim sRet As String = String.Empty
				If VM_CSVFeature IsNot Nothing AndAlso VM_CSVFeature.CSVFeature IsNot Nothing AndAlso VM_CSVFeature.CSVFeature.TorlaRiaIDAttributes IsNot Nothing Then
					sRet = VM_CSVFeature.CSVFeature.TorlaRiaIDAttributes.TypeOfCheck
				End If
				Return sRet
			End Get
		End Property

		Public ReadOnly Property TouchDirection As String
			Get
				Dim sRet As String = String.Empty
				If Localize IsNot Nothing Then
					sRet = Localize.Text.UnDefiniert
				End If
				Dim vmFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
				If vmFeature Is Nothing Then
					Dim vmOpr As ViewModel_CSV_OPR = TryCast(VM, ViewModel_CSV_OPR)
					If vmOpr IsNot Nothing Then
						vmFeature = vmOpr.VM_CSVFeature
					End If
				End If
				If vmFeature IsNot Nothing AndAlso vmFeature.CSVFeature IsNot Nothing Then
					' Only GM has a case here; other companies fall through to the IPP property
					' lookup below.
					Select Case vmFeature.CSVFeature.CSVSettings.Firma
						Case ENUM_COMPANIES.GM
							' The debugger stops on an empty GM direction, but the empty or
							' Nothing value is still returned.
							If String.IsNullOrEmpty(vmFeature.GMAttributesPresenter.DirectionOfCheck) Then
								If Debugger.IsAttached Then Debugger.Break()
							End If
							sRet = vmFeature.GMAttributesPresenter.DirectionOfCheck
							Return sRet
					End Select
				End If
				' The IXVIVAN IPP properties take precedence over the IPP/DMS view. With neither
				' present, the localized "undefined" text remains, or an empty string when
				' Localize is Nothing.
				If vmFeature IsNot Nothing AndAlso vmFeature.VM_IXVIVANIppProperties IsNot Nothing Then
					sRet = vmFeature.VM_IXVIVANIppProperties.TouchDirection
				ElseIf IppDmsFeatureView IsNot Nothing Then
					sRet = IppDmsFeatureView.TouchDirection
				End If
				Return sRet
			End Get
		End Property

		''' <summary>
		''' Same resolution as TouchDirection: IXVIVAN function area first, then the IPP/DMS area,
		''' else the "undefined" default.
		''' </summary>
		Public ReadOnly Property Bereich As String
			Get
				Dim sRet As String = String.Empty
				If Localize IsNot Nothing Then
					sRet = Localize.Text.UnDefiniert
				End If
				Dim vmFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
				If vmFeature Is Nothing Then
					Dim vmOpr As ViewModel_CSV_OPR = TryCast(VM, ViewModel_CSV_OPR)
					If vmOpr IsNot Nothing Then
						vmFeature = vmOpr.VM_CSVFeature
					End If
				End If
				If vmFeature IsNot Nothing AndAlso vmFeature.VM_IXVIVANIppProperties IsNot Nothing Then
					sRet = vmFeature.VM_IXVIVANIppProperties.FunctionBereich
				ElseIf IppDmsFeatureView IsNot Nothing Then
					sRet = IppDmsFeatureView.Bereich
				End If
				Return sRet
			End Get
		End Property

		''' <summary>
		''' These ID getters return Nothing, not an empty string, when the feature or its Lanromex
		''' attributes are absent.
		''' </summary>
		Public ReadOnly Property Section_ID As String
			Get
				Dim sRet As String
				Dim feature As ClsCSVFeature = FeatureOrOperation.GetCSVFeature()
				If feature Is Nothing OrElse feature.LanromexIDAttributes Is Nothing Then
					sRet = Nothing
				Else
					sRet = feature.LanromexIDAttributes.SectionID
				End If
				Return sRet
			End Get
		End Property

		Public ReadOnly Property DirectionOfCheck_ID As String
			Get
				Dim sRet As String
				Dim feature As ClsCSVFeature = FeatureOrOperation.GetCSVFeature()
				If feature Is Nothing OrElse feature.LanromexIDAttributes Is Nothing Then
					sRet = Nothing
				Else
					sRet = feature.LanromexIDAttributes.DirectionOfCheck
				End If
				Return sRet
			End Get
		End Property

		''' <summary>
		''' Appends a description to the single-letter task code. Example: "F" for a feature whose
		''' name contains "_01" yields "F Flushness Preliminary Points (_01)". Letters without a
		''' case come back unchanged, and a Nothing task matches no case and stays Nothing.
		''' </summary>
		Public ReadOnly Property MeasuringTask_ID As String
			Get
				Dim sRet As String
				Dim feature As ClsCSVFeature = FeatureOrOperation.GetCSVFeature()
				If feature Is Nothing OrElse feature.LanromexIDAttributes Is Nothing Then
					sRet = Nothing
				Else
					Dim sTask As String = feature.LanromexIDAttributes.MeasuringTask
					' Option Compare Text makes this Select Case case-insensitive, so "c" also
					' gets " Circle (Hole)" appended after the lowercase letter.
					Select Case sTask
						Case "A"
							sTask &= " Surface Point (X,Y,Z,I,J,K)"
						Case "B"
							sTask &= " Bolts, Nuts, Studs"
						Case "C"
							sTask &= " Circle (Hole)"
						Case "D"
							sTask &= " Primary Seal Gap"
						Case "E"
							sTask &= " Edge Locator"
						Case "F"
							sTask &= " Flushness"
							' String.Contains ignores Option Compare Text, so "_01" is matched
							' case-sensitively.
							If feature.CSVFeatureName.Contains("_01") Then
								sTask &= " Preliminary Points (_01)"
							End If
						Case "G"
							sTask &= " Secondary Seal Gap"
						Case "H"
							sTask &= " Locator Hole"
						Case "I"
							sTask &= " Intersection Point"
						Case "L"
							sTask &= " Locator Slot"
						Case "M"
							sTask &= " Margin (Gap)"
						Case "P"
							sTask &= " Pitch"
						Case "R"
							sTask &= " Slots"
						Case "S"
							sTask &= " Locator Surface"
						Case "T"
							sTask &= " Trim (Edge)"
						Case "W"
							sTask &= " Weld Flange or Mating Surface"
					End Select
					sRet = sTask
				End If
				Return sRet
			End Get
		End Property

		Public ReadOnly Property LastThreeDigitsOfThePartNumber_ID As String
			Get
				Dim sRet As String
				Dim feature As ClsCSVFeature = FeatureOrOperation.GetCSVFeature()
				If feature Is Nothing OrElse feature.LanromexIDAttributes Is Nothing Then
					sRet = Nothing
				Else
					sRet = feature.LanromexIDAttributes.LastThreeDigitsOfThePartNumber
				End If
				Return sRet
			End Get
		End Property

		''' <summary>
		''' Pass-through to the wrapped feature or operation; only the setter raises a change
		''' notification.
		''' </summary>
		Public Property Layer As String Implements IViewModel_CSVFeature.Layer
			Get
				Return FeatureOrOperation.Layer
			End Get
			Set(ByVal value As String)
				FeatureOrOperation.Layer = value
				MyBase.OnPropertyChanged("Layer")
			End Set
		End Property

		Public ReadOnly Property IsHole As Boolean
			Get
				Dim bRet As Boolean
				If CSVFeature IsNot Nothing Then
					bRet = CSVFeature.IsHole
				Else
					bRet = False
				End If
				Return bRet
			End Get
		End Property

		Public ReadOnly Property IsVWPlane As Boolean
			Get
				Dim bRet As Boolean
				' StartsWith(Char) and String.Equals compare ordinally despite Option Compare
				' Text. Example: ID "E12" of type "PLN" is a plane, but "e12" is not.
				If CSVFeature IsNot Nothing AndAlso CSVFeature.ID.StartsWith("E"c) AndAlso String.Equals(CSVFeature.CSVFeatureType, "PLN") Then
					bRet = True
				Else
					bRet = False
				End If
				Return bRet
			End Get
		End Property

		Public ReadOnly Property IsVWContourpoint As Boolean
			Get
				Dim bRet As Boolean
				' Tests the second-to-last character. Example: "K7B1" gives "B1", so the result is
				' true. The ID must be at least two characters long, or Substring throws.
				If CSVFeature IsNot Nothing AndAlso CSVFeature.ID.Substring(CSVFeature.ID.Length - 2).StartsWith("B"c) Then
					bRet = True
				Else
					bRet = False
				End If
				Return bRet
			End Get
		End Property

		''' <summary>
		''' Setting X on also clears fx/fy/fz/H through their own setters, which update the
		''' fixturing list and comment. For VWMP "AA" or "AC", it also clears Y and Z, so such a
		''' feature carries one translational axis. The flag is stored first so those nested setters
		''' already see it.
		''' </summary>
		Public Property IsAln_X As Boolean Implements Interface_AlignmentStatus.IsAln_X
			Get
				Return ICSVFeatureItem.AlnAxis.X
			End Get
			Set(ByVal value As Boolean)
				ICSVFeatureItem.AlnAxis.X = value
				' Clearing only happens on True, so the nested False assignments to the sibling
				' axes do not cascade back into this setter.
				If value Then
					Select Case VWMP
						Case "AA", "AC"
							IsAln_Y = False
							IsAln_Z = False
					End Select
					IsAln_fx = False
					IsAln_fy = False
					IsAln_fz = False
					IsAln_H = False
				End If
				' Each change then runs in this order: mirror into the alignment pane, re-validate
				' the 3-2-1 selection, rebuild the comment, notify.
				UpdateALGCommandView(ENUMALIGN_AXIS.X, value)
				VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.Verify_IsValid321Selection()
				UpdateFeaturePRSAlignmentComment()
				MyBase.OnPropertyChanged("IsAln_X")
			End Set
		End Property

		Public Property IsAln_Y As Boolean Implements Interface_AlignmentStatus.IsAln_Y
			Get
				Return ICSVFeatureItem.AlnAxis.Y
			End Get
			Set(ByVal value As Boolean)
				ICSVFeatureItem.AlnAxis.Y = value
				If value Then
					Select Case VWMP
						Case "AA", "AC"
							IsAln_X = False
							IsAln_Z = False
					End Select
					IsAln_fx = False
					IsAln_fy = False
					IsAln_fz = False
					IsAln_H = False
				End If
				UpdateALGCommandView(ENUMALIGN_AXIS.Y, value)
				VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.Verify_IsValid321Selection()
				UpdateFeaturePRSAlignmentComment()
				MyBase.OnPropertyChanged("IsAln_Y")
			End Set
		End Property

		Public Property IsAln_Z As Boolean Implements Interface_AlignmentStatus.IsAln_Z
			Get
				Return ICSVFeatureItem.AlnAxis.Z
			End Get
			Set(ByVal value As Boolean)
				ICSVFeatureItem.AlnAxis.Z = value
				If value Then
					Select Case VWMP
						Case "AA", "AC"
							IsAln_X = False
							IsAln_Y = False
					End Select
					IsAln_fx = False
					IsAln_fy = False
					IsAln_fz = False
					IsAln_H = False
				End If
				UpdateALGCommandView(ENUMALIGN_AXIS.Z, value)
				VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.Verify_IsValid321Selection()
				UpdateFeaturePRSAlignmentComment()
				MyBase.OnPropertyChanged("IsAln_Z")
			End Set
		End Property

		''' <summary>
		''' Turning H on selects the f-axis matching the feature's PCD level axis regardless of sign
		''' and clears X/Y/Z. Example: level axis ZMINUS sets fz and clears fx and fy. An axis
		''' outside these six leaves the f flags as they were. Turning H off changes nothing else,
		''' and this setter neither mirrors into the alignment pane nor re-validates the selection.
		''' </summary>
		Public Property IsAln_H As Boolean
			Get
				Return ICSVFeatureItem.AlnAxis.H
			End Get
			Set(ByVal value As Boolean)
				If value Then
					Select Case _CSVFeature.Get_FeaturePCDLevelAxis()
						Case ENUM_AXIS_TYPE.XPLUS, ENUM_AXIS_TYPE.XMINUS
							IsAln_fx = True
							IsAln_fy = False
							IsAln_fz = False
						Case ENUM_AXIS_TYPE.YPLUS, ENUM_AXIS_TYPE.YMINUS
							IsAln_fx = False
							IsAln_fy = True
							IsAln_fz = False
						Case ENUM_AXIS_TYPE.ZPLUS, ENUM_AXIS_TYPE.ZMINUS
							IsAln_fx = False
							IsAln_fy = False
							IsAln_fz = True
					End Select
					IsAln_X = False
					IsAln_Y = False
					IsAln_Z = False
				End If
				' Stored only after the cascade. The X/Y/Z setters are called with False there, so
				' they never clear H.
				ICSVFeatureItem.AlnAxis.H = value
				MyBase.OnPropertyChanged("IsAln_H")
			End Set
		End Property

		Public Property IsAln_V As Boolean
			Get
				Return ICSVFeatureItem.AlnAxis.V
			End Get
			Set(ByVal value As Boolean)
				ICSVFeatureItem.AlnAxis.V = value
				MyBase.OnPropertyChanged("IsAln_V")
			End Set
		End Property

		Public ReadOnly Property IsAln_V_ByFeature As Boolean
			Get
				Dim bRet As Boolean
				' True only for a vector best-fit alignment. With no execution-order view model,
				' it is false.
				If VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing AndAlso VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.AlignmentType = ViewModel_AlignmentFeatures.ENUM_ALIGNMENTTYPE.VECTORBESTFIT Then
					bRet = True
				Else
					bRet = False
				End If
				Return bRet
			End Get
		End Property

		Public Property IsAln_fx As Boolean
			Get
				Return ICSVFeatureItem.AlnAxis.fx
			End Get
			Set(ByVal value As Boolean)
				' The flag is stored before UpdateEinstellpunkte runs because that method reads
				' all three f flags to decide on removal.
				ICSVFeatureItem.AlnAxis.fx = value
				UpdateEinstellpunkte(value)
				UpdateFeaturePRSAlignmentComment()
				MyBase.OnPropertyChanged("IsAln_fx")
			End Set
		End Property

		''' <summary>
		''' Keeps this row in the fixturing selection while any of fx/fy/fz is set. Turning one on
		''' adds the row once, with no duplicates. Turning one off removes it only when all three
		''' are off. Example: with fx and fz on, clearing fx keeps the row because fz remains.
		''' HasSelectedItems then mirrors whether the list is non-empty. Nothing happens without a
		''' VM_Einstellpunkte.
		''' </summary>
		Private Sub UpdateEinstellpunkte(ByVal Value As Boolean)
			If VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte IsNot Nothing Then
				If Value Then
					If VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.SelectedFixturingItems.IndexOf(Me) = -1 Then
						VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.SelectedFixturingItems.Add(Me)
					End If
				ElseIf Not IsAln_fx AndAlso Not IsAln_fy AndAlso Not IsAln_fz AndAlso VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.SelectedFixturingItems.IndexOf(Me) <> -1 Then
					VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.SelectedFixturingItems.Remove(Me)
				End If
				If VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.SelectedFixturingItems.Count > 0 Then
					VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.HasSelectedItems = True
				Else
					VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.HasSelectedItems = False
				End If
			End If
		End Sub

		Public Property IsAln_fy As Boolean
			Get
				Return ICSVFeatureItem.AlnAxis.fy
			End Get
			Set(ByVal value As Boolean)
				ICSVFeatureItem.AlnAxis.fy = value
				UpdateEinstellpunkte(value)
				UpdateFeaturePRSAlignmentComment()
				MyBase.OnPropertyChanged("IsAln_fy")
			End Set
		End Property

		Public Property IsAln_fz As Boolean
			Get
				Return ICSVFeatureItem.AlnAxis.fz
			End Get
			Set(ByVal value As Boolean)
				ICSVFeatureItem.AlnAxis.fz = value
				UpdateEinstellpunkte(value)
				UpdateFeaturePRSAlignmentComment()
				MyBase.OnPropertyChanged("IsAln_fz")
			End Set
		End Property

		''' <summary>
		''' The InRPSFeature flags are plain pass-throughs with no cascade, selection update or
		''' comment rebuild.
		''' </summary>
		Public Property IsAln_fx_InRPSFeature As Boolean
			Get
				Return ICSVFeatureItem.AlnAxis.fxInRPSFeature
			End Get
			Set(ByVal value As Boolean)
				ICSVFeatureItem.AlnAxis.fxInRPSFeature = value
				MyBase.OnPropertyChanged("IsAln_fx_InRPSFeature")
			End Set
		End Property

		Public Property IsAln_fy_InRPSFeature As Boolean
			Get
				Return ICSVFeatureItem.AlnAxis.fyInRPSFeature
			End Get
			Set(ByVal value As Boolean)
				ICSVFeatureItem.AlnAxis.fyInRPSFeature = value
				MyBase.OnPropertyChanged("IsAln_fy_InRPSFeature")
			End Set
		End Property

		Public Property IsAln_fz_InRPSFeature As Boolean
			Get
				Return ICSVFeatureItem.AlnAxis.fzInRPSFeature
			End Get
			Set(ByVal value As Boolean)
				ICSVFeatureItem.AlnAxis.fzInRPSFeature = value
				MyBase.OnPropertyChanged("IsAln_fz_InRPSFeature")
			End Set
		End Property

		Public ReadOnly Property IsAln_NebenRPSFeatureInSymmetriepunkt As Boolean
			Get
				Return ICSVFeatureItem.AlnAxis.IsNebenRPSFeatureInSymmetriepunkt
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Returns True only on the early exit for a vector point already in the program, which
		''' leaves the comment untouched. Every other path returns False, including success. The
		''' comment is cleared first so a failed resolution does not leave stale text. Exceptions
		''' are shown as a warning box and not rethrown.
		''' </summary>
		Public Function UpdateFeaturePRSAlignmentComment() As Boolean
			Dim bRet As Boolean = False
			Dim sCaption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "UpdateFeaturePRSAlignmentComment")
			Try
				If IsVectorPointAlreadyPresentInPP Then
					bRet = True
					Return bRet
				End If
				AusrichtKommentarAufPOPunkt = String.Empty
				Dim vmFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
				Dim vmOpr As ViewModel_CSV_OPR = TryCast(VM, ViewModel_CSV_OPR)
				Dim alignFeature As ClsCSVFeature = Nothing
				' A feature row uses its own CSV feature. An operation row uses the feature its
				' operation designates for alignment.
				If vmFeature IsNot Nothing Then
					alignFeature = vmFeature.CSVFeature
				End If
				If vmOpr IsNot Nothing Then
					alignFeature = vmOpr.OPR.GetCSVFeatureForAlignment()
					' For VC IDs, contour points and Lanromex SYM operations, this row's axis
					' selection is copied onto the alignment feature so the comment reflects what
					' the user ticked here.
					If VerifyIf.IsVC(vmOpr.ID) OrElse vmOpr.OPR.IsVWCounturpoint Then
						alignFeature.AlnAxis = ICSVFeatureItem.AlnAxis
					End If
					If VM_Settings.Firma = ENUM_COMPANIES.LANROMEX AndAlso String.Equals(vmOpr.FeatureType, "SYM") Then
						alignFeature.AlnAxis = ICSVFeatureItem.AlnAxis
					End If
				End If
				If alignFeature IsNot Nothing Then
					' The comment is generated from the alignment feature's axis flags, which for
					' the overridden cases above are this row's.
					If String.IsNullOrEmpty(AusrichtKommentarAufPOPunkt) Then
						AusrichtKommentarAufPOPunkt = alignFeature.AlnAxis.CreateFeatureRPSAlignmentComment(alignFeature)
					End If
				Else
					Debugger.Break()
				End If
			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, sCaption, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
			End Try
			Return bRet
		End Function

		''' <summary>
		''' Looks up the single pane entry that IsTemplateName accepts and sets the matching axis on
		''' its status view. Axis values other than X, Y and Z are ignored. More than one match
		''' makes SingleOrDefault throw, which is caught and shown as a warning. The result is
		''' always False.
		''' </summary>
		Public Function UpdateALGCommandView(ByVal _AlignAxis As ENUMALIGN_AXIS, ByVal value As Boolean) As Boolean
			Dim bRet As Boolean = False
			Dim sCaption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "UpdateALGCommandView")
			Try
				If VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.ALGCommandFromAlignmentPaneView IsNot Nothing Then
					Dim alignItem As ClsFeatureAndOprInAlignmentView = VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.ALGCommandFromAlignmentPaneView.AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView.Where(AddressOf IsTemplateName).SingleOrDefault()
					If alignItem IsNot Nothing Then
						Select Case _AlignAxis
							Case ENUMALIGN_AXIS.X
								alignItem.StatusAlignmentFeatureView.IsAln_X = value
							Case ENUMALIGN_AXIS.Y
								alignItem.StatusAlignmentFeatureView.IsAln_Y = value
							Case ENUMALIGN_AXIS.Z
								alignItem.StatusAlignmentFeatureView.IsAln_Z = value
						End Select
					End If
				End If
			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, sCaption, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
			End Try
			Return bRet
		End Function

		''' <summary>
		''' Only drags carrying a ViewModel_FeatureAndOperation get the copy effect and insert
		''' adorner. NotHandled is set so the drag is not marked as handled here.
		''' </summary>
		Public Sub DragOver(ByVal dropInfo As GongSolutions.Wpf.DragDrop.IDropInfo) Implements GongSolutions.Wpf.DragDrop.IDropTarget.DragOver
			If TypeOf dropInfo.DragInfo.Data Is ViewModel_FeatureAndOperation Then
				dropInfo.Effects = System.Windows.DragDropEffects.Copy
				dropInfo.DropTargetAdorner = GongSolutions.Wpf.DragDrop.DropTargetAdorners.Insert
				dropInfo.NotHandled = True
			End If
		End Sub

		''' <summary>
		''' No data is moved here; a matching drop is only flagged as not handled.
		''' </summary>
		Public Sub Drop(ByVal dropInfo As GongSolutions.Wpf.DragDrop.IDropInfo) Implements GongSolutions.Wpf.DragDrop.IDropTarget.Drop
			If TypeOf dropInfo.DragInfo.Data Is ViewModel_FeatureAndOperation Then
				dropInfo.NotHandled = True
			End If
		End Sub

		''' <summary>
		''' Sets this row's presence to _Value and every other feature's presence to whether _WPPs
		''' finds its ID. This row is skipped in the loop so the lookup cannot overwrite _Value. All
		''' flags are set silently in the first pass, and notifications follow in a second pass.
		''' Handlers therefore see every feature's final state. Returns True once
		''' EventTrackIsAlreadyPresent has been raised, and False if anything throws.
		''' </summary>
		Public Function UpdateIsPresentStatus(ByVal _Value As Boolean, ByVal _WPPs As ClsPPsWrapper) As Boolean
			Dim bRet As Boolean = False
			Try
				_IsAlreadyPresentInPP = _Value
				Dim vmFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
				If vmFeature IsNot Nothing Then
					vmFeature.SetIsAlreadyPresentInPPSilently(_Value)
				End If
				For Each item As ViewModel_CSVFeature In VM_CSVFeatureList
					' String.Equals is ordinal, so IDs differing only in case are treated as
					' different rows.
					If Not String.Equals(item.ID, ID) Then
						Dim cmd As ClsCommandWrapper = _WPPs.FindFeatureByID(item.ID)
						item.SetIsAlreadyPresentInPPSilently(cmd IsNot Nothing)
					End If
				Next
				MyBase.OnPropertyChanged("IsAlreadyPresentInPP")
				MyBase.OnPropertyChanged("UpdateStatus")
				If vmFeature IsNot Nothing Then
					vmFeature.NotifyIsAlreadyPresentInPPChanged()
				End If
				For Each item As ViewModel_CSVFeature In VM_CSVFeatureList
					If Not String.Equals(item.ID, ID) Then
						item.NotifyIsAlreadyPresentInPPChanged()
					End If
				Next
				RaiseEvent EventTrackIsAlreadyPresent(Me, New EventArgs())
				bRet = True
			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, String.Format("{0} - {1}", ConstClassName, "UpdateIsPresentStatus"), System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
			End Try
			Return bRet
		End Function

		''' <summary>
		''' With an IPP/DMS view, the UID goes into that view, its PCD mapping becomes IPEUidMappen,
		''' and the mapping list is searched by name. Otherwise the existing IPEUidMappen receives
		''' the command ID and UID halves, and the list is searched by system ID when present.
		''' Either way, a matched item then gets the same Hi/Lo pair. Duplicate matches make
		''' SingleOrDefault throw into the warning box.
		''' </summary>
		Public Sub UpdateMappenUid(ByVal _Uid As ClsUID)
			Try
				Dim mappenItem As ClsIPEMappenItem = Nothing
				If IppDmsFeatureView IsNot Nothing Then
					IppDmsFeatureView.UidPCDCommand = _Uid
					IPEUidMappen = IppDmsFeatureView.IPEMappenPCD
					mappenItem = CSVFeaturesPresenter.MappenItems.IPEMappedItemList.Where(AddressOf IsIPEMappedItemViewsName).SingleOrDefault()
				Else
					With IPEUidMappen
						If WrappedCmd IsNot Nothing Then
							.IPEName = WrappedCmd.ID
						End If
						.PCDUidHi = _Uid.Hi
						.PCDUidLo = _Uid.Lo
					End With
					If CSVFeaturesPresenter.MappenItems IsNot Nothing Then
						mappenItem = CSVFeaturesPresenter.MappenItems.IPEMappedItemList.Where(AddressOf IsIPEMappedItemViewsSystemID).SingleOrDefault()
					End If
				End If
				If mappenItem IsNot Nothing Then
					mappenItem.PCDUidHi = IPEUidMappen.PCDUidHi
					mappenItem.PCDUidLo = IPEUidMappen.PCDUidLo
				End If
			Catch ex As Exception
				Dim sCaption As String = String.Format("{0} - {1}", ConstClassName, "UpdateMappenUid")
				CustomMessageBox.Show(ex.Message, sCaption, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
			End Try
		End Sub

#End Region

	End Class

End Namespace
