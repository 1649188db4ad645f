' Copies one CSV tolerance row onto an existing location-dimension command. It writes either the
' row's upper or lower tolerance into the matching axis and into the command's per-axis tolerance
' fields. The company in i_Firma decides how the axis is found: BMW and VW rows use the last
' character of the row name or a numeric Type code, and the other companies use the row's
' AxisLetter. For EVLELIX the X, Y or Z nominal is first replaced by a value read from the feature
' named in Feat1, so that read must happen before the axis is created or written.
' Add_DimensionAxis is called when a needed axis does not exist yet, and Option Compare Text makes
' the string comparisons on AxisLetter ignore case.
Option Compare Text

Imports CommunityToolkit.Mvvm.Input
Imports CSVToPCDConverter_NS.ModuleConverter
Imports CSVToPCDConverter_NS.Services
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.WindowViews
Imports System.Reflection.PortableExecutable

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Partial Public Class ClsUpdate

    '##############################################################################
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub Update_DimensionAxis(ByRef DimensionCommand As Common.ProcessINSFile.ProcessINSFile.ChangeManager_LocationDimensionCommand,
                                    Tol_Item As Common.ProcessINSFile.ProcessINSFile.CSV_TOL,
                                    IsPlusAxis As Boolean)

        ' Built once so the catch block can use it as the title of the error dialog, naming both
        ' class and method.
        Dim strMyName As String = $"{ConstClassName} - {NameOf(Update_DimensionAxis)}"

        ' Any failure inside ends in the catch below, for example a value CDbl cannot convert, an
        ' empty name or an unsupported company. The method then returns normally, so the caller
        ' gets no signal, and DimensionCommand may already hold part of the changes.
        Try
            'AxisLetter = "X" or "Y" or "Z" or "A" or "RT" or "B" or "D" or "L"

            If Tol_Item Is Nothing Then Return

            ' i_Firma, a field of the class, picks the branch; a company not listed reaches Case
            ' Else and is reported as unsupported.
            Select Case i_Firma
                Case Common.CommonEnumerations.ENUM_COMPANIES.BMW,
                     Common.CommonEnumerations.ENUM_COMPANIES.VW_FAW,
                     Common.CommonEnumerations.ENUM_COMPANIES.VW_MEX

                    ' The four flags let the axis be chosen first and written afterwards in shared
                    ' blocks below; each case sets at most one flag, so a single row never updates
                    ' two axes.
                    Dim bX As Boolean = False
                    Dim bY As Boolean = False
                    Dim bZ As Boolean = False
                    Dim bD As Boolean = False

                    ' Takes the last character of the row name, for example "P12_Y" gives 'Y'. An
                    ' empty Name has no last character, so the index raises an exception that ends
                    ' in the error dialog.
                    Select Case Tol_Item.Name.ToCharArray()(Tol_Item.Name.ToCharArray().Length - 1)
                        Case "X"c
                            bX = True

                        Case "Y"c
                            bY = True

                        Case "Z"c
                            bZ = True

                        ' Profile rows set bD, which below leads to the T or RT location and not
                        ' to the D axis.
                        Case "P"c              'P = Profile Type Symbol
                            bD = True

                        ' L rows are written here directly and set no flag, so the shared blocks
                        ' below skip them; no L axis is created here, so DIMENSION_L_LOCATION has
                        ' to exist already.
                        Case "L"c
                            ' IsPlusAxis decides which half of the row is used: True writes Upper
                            ' to Plus and L_UpTol, False writes Lower to Minus and L_LoTol. The
                            ' other side keeps its old value, so a full tolerance needs two calls,
                            ' one per side.
                            If IsPlusAxis = True Then
                                DimensionCommand.DIMENSION_L_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                ' Plus and L_UpTol both take Upper unchanged, e.g. Upper 0.2 gives
                                ' 0.2 in each.
                                DimensionCommand.L_UpTol = CDbl(Tol_Item.Upper)
                            Else
                                ' Minus receives the negated Lower while L_LoTol keeps it as
                                ' given: Lower 0.3 gives Minus -0.3 and L_LoTol 0.3, and a Lower
                                ' of -0.3 would give Minus 0.3.
                                DimensionCommand.DIMENSION_L_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.L_LoTol = CDbl(Tol_Item.Lower)
                            End If
                            ' Exit Select leaves only this inner Select Case; control goes on to
                            ' the flag checks below, which do nothing because no flag was set.
                            Exit Select
                        ' A name ending in 'B' writes the D axis, the same target the other
                        ' companies reach with AxisLetter "D" or "W".
                        Case "B"c
                            If IsPlusAxis = True Then
                                DimensionCommand.DIMENSION_D_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.D_UpTol = CDbl(Tol_Item.Upper)
                            Else
                                DimensionCommand.DIMENSION_D_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.D_LoTol = CDbl(Tol_Item.Lower)
                            End If
                            Exit Select
                        ' Any other last character falls back to the row's Type code; a code not
                        ' listed here leaves every flag false and the call changes nothing.
                        Case Else
                            Select Case Tol_Item.Type
                                ' Type "2" is handled exactly like a name ending in 'P'.
                                Case "2" '"ProfileSurface"
                                    bD = True

                                ' Codes "10", "11" and "12" map to X, Y and Z in that order, as
                                ' the flags they set show.
                                Case "10"
                                    bX = True

                                Case "11"
                                    bY = True

                                Case "12"
                                    bZ = True
                            End Select
                    End Select

                    ' When the X axis is missing, Add_DimensionAxis is given the row and no side
                    ' is written here; only an axis that already exists gets the single side
                    ' chosen by IsPlusAxis.
                    If bX = True Then
                        If DimensionCommand.DIMENSION_X_LOCATION Is Nothing Then
                            Add_DimensionAxis(DimensionCommand, "X", Tol_Item)
                        Else
                            If IsPlusAxis = True Then
                                DimensionCommand.DIMENSION_X_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.X_UpTol = CDbl(Tol_Item.Upper)
                            Else
                                ' Same sign rule as for L: Minus holds -Lower, X_LoTol holds Lower
                                ' unchanged.
                                DimensionCommand.DIMENSION_X_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.X_LoTol = CDbl(Tol_Item.Lower)
                            End If
                        End If
                    End If

                    ' Y follows the X pattern with DIMENSION_Y_LOCATION, Y_UpTol and Y_LoTol.
                    If bY = True Then
                        If DimensionCommand.DIMENSION_Y_LOCATION Is Nothing Then
                            Add_DimensionAxis(DimensionCommand, "Y", Tol_Item)
                        Else
                            If IsPlusAxis = True Then
                                DimensionCommand.DIMENSION_Y_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.Y_UpTol = CDbl(Tol_Item.Upper)
                            Else
                                DimensionCommand.DIMENSION_Y_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.Y_LoTol = CDbl(Tol_Item.Lower)
                            End If
                        End If
                    End If

                    ' Z follows the same pattern with DIMENSION_Z_LOCATION, Z_UpTol and Z_LoTol.
                    If bZ = True Then
                        If DimensionCommand.DIMENSION_Z_LOCATION Is Nothing Then
                            Add_DimensionAxis(DimensionCommand, "Z", Tol_Item)
                        Else
                            If IsPlusAxis = True Then
                                DimensionCommand.DIMENSION_Z_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.Z_UpTol = CDbl(Tol_Item.Upper)
                            Else
                                DimensionCommand.DIMENSION_Z_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.Z_LoTol = CDbl(Tol_Item.Lower)
                            End If
                        End If
                    End If

                    ' Profile tolerances go to the T location, the RT location or both, all
                    ' tracked through the shared RT_UpTol and RT_LoTol fields.
                    If bD = True Then
                        ' "RT" is added only when neither T nor RT exists; if either is present it
                        ' is updated instead, so no second one is created.
                        If DimensionCommand.DIMENSION_T_LOCATION Is Nothing AndAlso DimensionCommand.DIMENSION_RT_LOCATION Is Nothing Then
                            Add_DimensionAxis(DimensionCommand, "RT", Tol_Item)
                        Else
                            ' Unlike the single-axis writes, IsPlusAxis is not checked here: both
                            ' Plus and Minus are written on every call and NOMINAL is reset to 0.
                            ' A lower-side call with Upper 0.5 and Lower 0.5 still sets Plus 0.5
                            ' and Minus -0.5.
                            If DimensionCommand.DIMENSION_T_LOCATION IsNot Nothing Then
                                DimensionCommand.DIMENSION_T_LOCATION.NOMINAL = 0
                                DimensionCommand.DIMENSION_T_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.RT_UpTol = CDbl(Tol_Item.Upper)
                                DimensionCommand.DIMENSION_T_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.RT_LoTol = CDbl(Tol_Item.Lower)
                            End If
                            ' When both T and RT exist, both receive the same values, and RT_UpTol
                            ' and RT_LoTol are written a second time with equal numbers.
                            If DimensionCommand.DIMENSION_RT_LOCATION IsNot Nothing Then
                                DimensionCommand.DIMENSION_RT_LOCATION.NOMINAL = 0
                                DimensionCommand.DIMENSION_RT_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.RT_UpTol = CDbl(Tol_Item.Upper)
                                DimensionCommand.DIMENSION_RT_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.RT_LoTol = CDbl(Tol_Item.Lower)
                            End If
                        End If
                    End If

                ' For EVLELIX the axis comes from AxisLetter. An X, Y or Z nominal is first
                ' replaced by the measured value of the feature named in Feat1.
                Case Common.CommonEnumerations.ENUM_COMPANIES.EVLELIX
                    'Family of features, must support axis "X", "Y", "Z" & "B" = "D"
                    'With subfeatures: "D", "L" or "B" & "C", "B" = "D"

                    Dim AxisLetter As String = DimensionCommand.Feat1

                    'Explanation: Z.B. "Kreis_1:B17_1" --> "B17_1"
                    Dim FeatLetter As String() = AxisLetter.Split(":"c)
                    ' Only a Feat1 with exactly one colon is cut to the part after it; with no
                    ' colon, or with two or more, the whole string is used as the ID. This local
                    ' AxisLetter holds a feature ID; the axis itself is still chosen by
                    ' Tol_Item.AxisLetter below.
                    If (FeatLetter.Length = 2) Then
                        AxisLetter = FeatLetter(1)
                    End If

                    ' Passed to the search as a fresh object; nothing is read back from it in this
                    ' method.
                    Dim pp As ViewModel.ViewModel_AttachPP = New ViewModel.ViewModel_AttachPP()

                    'Get Name of the Corresponding Feature input in TOL_TOL-Block
                    Dim CmdFemp As PCDLRN.Command = i_VM_CSVFeatures.VM_Funktionsmasse.VM_AttachPPs.Find_CmdByID_InAllAttachedPPs(AxisLetter,
                                                                                                                                   i_VM_CSVFeatures.VM_PCD.PCD,
                                                                                                                                   pp)

                    ' Measured values are read only when the found command is a feature; otherwise
                    ' the row nominal stays as it was and the axis is still written below.
                    If CmdFemp.IsFeature Then

                        'Read the measured data of the feature
                        Dim FeaturCmd As PCDLRN.FeatCmd = CmdFemp.FeatureCommand
                        ' GetData fills this wrapper in place; it must be released with
                        ' FinalReleasePointDataComObject once its X, Y and Z are read.
                        Dim HL_Data = New Common.PCDWrapper.ClsPCDPointDataWrapper()

                        ' The alignment is taken from the object two Parent steps above the
                        ' start-location dimension, and its ID is handed to GetData so the values
                        ' are read in that alignment.
                        Dim Alignment As PCDLRN.Command = DimensionCommand.DIMENSION_START_LOCATION.Parent.Parent.CurrentAlignment
                        FeaturCmd.GetData(HL_Data,
                                              CType(0, PCDLRN.FDATA_TYPES),
                                              CType(2, PCDLRN.FDATA_DATASET),
                                              CType(13, PCDLRN.FDATA_COORDSYS),
                                              Alignment.ID,
                                              CType(0, PCDLRN.ENUM_PLANE_TYPE))

                        'Ist-Values of the Feature
                        Dim HL_Pos_Vec As Common.Math.WAI.Point = New Common.Math.WAI.Point(HL_Data.X, HL_Data.Y, HL_Data.Z)

                        ' Only X, Y and Z rows take the measured coordinate as their new nominal,
                        ' converted with CStr; RT, D, W and L rows keep theirs. Tol_Item is
                        ' changed in place, so Add_DimensionAxis below receives the updated
                        ' nominal and the caller's row keeps it too.
                        Select Case Tol_Item.AxisLetter
                            Case "X" : Tol_Item.Nominal = CStr(HL_Data.X)
                            Case "Y" : Tol_Item.Nominal = CStr(HL_Data.Y)
                            Case "Z" : Tol_Item.Nominal = CStr(HL_Data.Z)
                        End Select

                        ' Called after the three reads, so no later step touches HL_Data.
                        HL_Data.FinalReleasePointDataComObject()
                    End If

                    ' The axis comes from the row's AxisLetter; a letter not listed, such as "B"
                    ' or "A", falls through with no change and no error.
                    Select Case Tol_Item.AxisLetter
                        Case "X"
                            ' As in the BMW branch, a missing X axis is created from the row, now
                            ' carrying the measured nominal, instead of one side being written.
                            If DimensionCommand.DIMENSION_X_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "X", Tol_Item)
                            Else
                                If IsPlusAxis = True Then
                                    DimensionCommand.DIMENSION_X_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.X_UpTol = CDbl(Tol_Item.Upper)
                                Else
                                    DimensionCommand.DIMENSION_X_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.X_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        Case "Y"
                            If DimensionCommand.DIMENSION_Y_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "Y", Tol_Item)
                            Else
                                If IsPlusAxis = True Then
                                    DimensionCommand.DIMENSION_Y_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.Y_UpTol = CDbl(Tol_Item.Upper)
                                Else
                                    DimensionCommand.DIMENSION_Y_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.Y_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        Case "Z"
                            If DimensionCommand.DIMENSION_Z_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "Z", Tol_Item)
                            Else
                                If IsPlusAxis = True Then
                                    DimensionCommand.DIMENSION_Z_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.Z_UpTol = CDbl(Tol_Item.Upper)
                                Else
                                    DimensionCommand.DIMENSION_Z_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.Z_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        ' Same T/RT rule as the profile case above: added only when both are
                        ' missing, otherwise each existing one gets NOMINAL 0 and both sides,
                        ' whatever IsPlusAxis says.
                        Case "RT"
                            If DimensionCommand.DIMENSION_T_LOCATION Is Nothing AndAlso DimensionCommand.DIMENSION_RT_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "RT", Tol_Item)
                            Else
                                If DimensionCommand.DIMENSION_T_LOCATION IsNot Nothing Then
                                    DimensionCommand.DIMENSION_T_LOCATION.NOMINAL = 0
                                    DimensionCommand.DIMENSION_T_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.RT_UpTol = CDbl(Tol_Item.Upper)
                                    DimensionCommand.DIMENSION_T_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.RT_LoTol = CDbl(Tol_Item.Lower)
                                End If
                                If DimensionCommand.DIMENSION_RT_LOCATION IsNot Nothing Then
                                    DimensionCommand.DIMENSION_RT_LOCATION.NOMINAL = 0
                                    DimensionCommand.DIMENSION_RT_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.RT_UpTol = CDbl(Tol_Item.Upper)
                                    DimensionCommand.DIMENSION_RT_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.RT_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        ' "D" and "W" both target the D axis. This branch never creates it, so
                        ' DIMENSION_D_LOCATION has to exist already.
                        Case "D", "W"
                            If IsPlusAxis = True Then
                                DimensionCommand.DIMENSION_D_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.D_UpTol = CDbl(Tol_Item.Upper)
                            Else
                                DimensionCommand.DIMENSION_D_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.D_LoTol = CDbl(Tol_Item.Lower)
                            End If

                        ' L is written directly to the existing L axis, one side per call, like D.
                        Case "L"
                            If IsPlusAxis = True Then
                                DimensionCommand.DIMENSION_L_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.L_UpTol = CDbl(Tol_Item.Upper)
                            Else
                                DimensionCommand.DIMENSION_L_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.L_LoTol = CDbl(Tol_Item.Lower)
                            End If
                    End Select

                ' LANROMEX takes the axis from AxisLetter and keeps the row nominal. No feature is
                ' looked up.
                Case Common.CommonEnumerations.ENUM_COMPANIES.LANROMEX
                    ' Option Compare Text lets "rt" or "x" reach the same cases as "RT" or "X";
                    ' letters not listed change nothing.
                    Select Case Tol_Item.AxisLetter
                        Case "X"
                            ' X, Y and Z follow the rule seen above: a missing axis is added from
                            ' the row, an existing one gets the side chosen by IsPlusAxis.
                            If DimensionCommand.DIMENSION_X_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "X", Tol_Item)
                            Else
                                If IsPlusAxis = True Then
                                    DimensionCommand.DIMENSION_X_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.X_UpTol = CDbl(Tol_Item.Upper)
                                Else
                                    DimensionCommand.DIMENSION_X_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.X_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        Case "Y"
                            If DimensionCommand.DIMENSION_Y_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "Y", Tol_Item)
                            Else
                                If IsPlusAxis = True Then
                                    DimensionCommand.DIMENSION_Y_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.Y_UpTol = CDbl(Tol_Item.Upper)
                                Else
                                    DimensionCommand.DIMENSION_Y_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.Y_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        Case "Z"
                            If DimensionCommand.DIMENSION_Z_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "Z", Tol_Item)
                            Else
                                If IsPlusAxis = True Then
                                    DimensionCommand.DIMENSION_Z_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.Z_UpTol = CDbl(Tol_Item.Upper)
                                Else
                                    DimensionCommand.DIMENSION_Z_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.Z_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        ' The T/RT rule from the other branches, with IsPlusAxis ignored once an
                        ' axis exists.
                        Case "RT"
                            If DimensionCommand.DIMENSION_T_LOCATION Is Nothing AndAlso DimensionCommand.DIMENSION_RT_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "RT", Tol_Item)
                            Else
                                If DimensionCommand.DIMENSION_T_LOCATION IsNot Nothing Then
                                    DimensionCommand.DIMENSION_T_LOCATION.NOMINAL = 0
                                    DimensionCommand.DIMENSION_T_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.RT_UpTol = CDbl(Tol_Item.Upper)
                                    DimensionCommand.DIMENSION_T_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.RT_LoTol = CDbl(Tol_Item.Lower)
                                End If
                                If DimensionCommand.DIMENSION_RT_LOCATION IsNot Nothing Then
                                    DimensionCommand.DIMENSION_RT_LOCATION.NOMINAL = 0
                                    DimensionCommand.DIMENSION_RT_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.RT_UpTol = CDbl(Tol_Item.Upper)
                                    DimensionCommand.DIMENSION_RT_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.RT_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        Case "D", "W"
                            ' For LANROMEX a missing D or L axis is created first, and the requested
                            ' side is still written afterwards. For X, Y and Z, creating the axis
                            ' takes the place of the write.
                            If DimensionCommand.DIMENSION_D_LOCATION Is Nothing Then
                                ' The lines below use DIMENSION_D_LOCATION right away, so this
                                ' call has to leave it set; the following write then sets the side
                                ' chosen by IsPlusAxis on top of whatever the call stored.
                                Add_DimensionAxis(DimensionCommand, "D", Tol_Item)
                            End If

                            ' With Upper 0.1 on a plus call, Plus and D_UpTol become 0.1 even when
                            ' the axis was added a moment ago.
                            If IsPlusAxis = True Then
                                DimensionCommand.DIMENSION_D_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.D_UpTol = CDbl(Tol_Item.Upper)
                            Else
                                DimensionCommand.DIMENSION_D_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.D_LoTol = CDbl(Tol_Item.Lower)
                            End If

                        Case "L"
                            ' The same create-then-write order as for D, on the L axis with
                            ' L_UpTol and L_LoTol.
                            If DimensionCommand.DIMENSION_L_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "L", Tol_Item)
                            End If

                            If IsPlusAxis = True Then
                                DimensionCommand.DIMENSION_L_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.L_UpTol = CDbl(Tol_Item.Upper)
                            Else
                                DimensionCommand.DIMENSION_L_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.L_LoTol = CDbl(Tol_Item.Lower)
                            End If
                    End Select

                ' Both Renault companies share one block that matches the LANROMEX branch, except
                ' that D and L axes are not created, so they have to exist on the command already.
                Case Common.CommonEnumerations.ENUM_COMPANIES.RENAULT_IAI,
                     Common.CommonEnumerations.ENUM_COMPANIES.RENAULT_CUV
                    ' Selection by AxisLetter again, with no feature lookup and no change to the
                    ' nominal.
                    Select Case Tol_Item.AxisLetter
                        Case "X"
                            If DimensionCommand.DIMENSION_X_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "X", Tol_Item)
                            Else
                                If IsPlusAxis = True Then
                                    DimensionCommand.DIMENSION_X_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.X_UpTol = CDbl(Tol_Item.Upper)
                                Else
                                    DimensionCommand.DIMENSION_X_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.X_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        Case "Y"
                            If DimensionCommand.DIMENSION_Y_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "Y", Tol_Item)
                            Else
                                If IsPlusAxis = True Then
                                    DimensionCommand.DIMENSION_Y_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.Y_UpTol = CDbl(Tol_Item.Upper)
                                Else
                                    DimensionCommand.DIMENSION_Y_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.Y_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        Case "Z"
                            If DimensionCommand.DIMENSION_Z_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "Z", Tol_Item)
                            Else
                                If IsPlusAxis = True Then
                                    DimensionCommand.DIMENSION_Z_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.Z_UpTol = CDbl(Tol_Item.Upper)
                                Else
                                    DimensionCommand.DIMENSION_Z_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.Z_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        ' The T/RT rule once more: add when both are missing, otherwise overwrite
                        ' NOMINAL and both sides of each existing one.
                        Case "RT"
                            If DimensionCommand.DIMENSION_T_LOCATION Is Nothing AndAlso DimensionCommand.DIMENSION_RT_LOCATION Is Nothing Then
                                Add_DimensionAxis(DimensionCommand, "RT", Tol_Item)
                            Else
                                If DimensionCommand.DIMENSION_T_LOCATION IsNot Nothing Then
                                    DimensionCommand.DIMENSION_T_LOCATION.NOMINAL = 0
                                    DimensionCommand.DIMENSION_T_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.RT_UpTol = CDbl(Tol_Item.Upper)
                                    DimensionCommand.DIMENSION_T_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.RT_LoTol = CDbl(Tol_Item.Lower)
                                End If
                                If DimensionCommand.DIMENSION_RT_LOCATION IsNot Nothing Then
                                    DimensionCommand.DIMENSION_RT_LOCATION.NOMINAL = 0
                                    DimensionCommand.DIMENSION_RT_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                    DimensionCommand.RT_UpTol = CDbl(Tol_Item.Upper)
                                    DimensionCommand.DIMENSION_RT_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                    DimensionCommand.RT_LoTol = CDbl(Tol_Item.Lower)
                                End If
                            End If

                        ' Either letter writes straight to the existing D axis, one side per call.
                        Case "D", "W"
                            If IsPlusAxis = True Then
                                DimensionCommand.DIMENSION_D_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.D_UpTol = CDbl(Tol_Item.Upper)
                            Else
                                DimensionCommand.DIMENSION_D_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.D_LoTol = CDbl(Tol_Item.Lower)
                            End If

                        Case "L"
                            If IsPlusAxis = True Then
                                DimensionCommand.DIMENSION_L_LOCATION.Plus = CDbl(Tol_Item.Upper)
                                DimensionCommand.L_UpTol = CDbl(Tol_Item.Upper)
                            Else
                                DimensionCommand.DIMENSION_L_LOCATION.Minus = -CDbl(Tol_Item.Lower)
                                DimensionCommand.L_LoTol = CDbl(Tol_Item.Lower)
                            End If
                    End Select

                ' Reached by any other company value; the thrown exception goes to the catch
                ' below, so nothing on the command is changed.
                Case Else
                    ' The name for the message is looked up from CSVSettings.Firma of the view
                    ' model; for a value with no enum name GetName yields Nothing and the message
                    ' ends after the colon.
                    Dim strCompany As String = System.Enum.GetName(GetType(Common.CommonEnumerations.ENUM_COMPANIES), i_VM_CSVFeatures.CSVFeatures.CSVSettings.Firma)
                    Throw New Exception("Unsupported Company: " & strCompany)

            End Select

        Catch ex As Exception
            ' The dialog shows only the exception message, titled with strMyName; the exception is
            ' not rethrown.
            Call ViewModel.Services.PresenterServices.DialogService.ShowError(ex.Message, strMyName)
        End Try

    End Sub


End Class
'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
