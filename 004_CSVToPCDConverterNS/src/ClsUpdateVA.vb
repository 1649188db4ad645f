' Edits the distance dimensions (X, Y, Z, 3D and, in the IXVIVAN path, DA and DB) that a CSV
' feature has in the active PCDLRN part program. Update_VA works from the CSV tolerance items and
' Update_VA_IXVIVANIpp works from the IXVIVAN characteristics. Both first look up the matching
' ClsVWFeature by CSV feature name and change the tolerances of existing dimensions whose change
' flags are set. They then write any missing dimension that is requested, moving the insertion
' point so that new dimensions sit next to the existing ones. Finally they run
' ChangeManagerCompare.Compare_VA_Feature and clear the write mark when nothing changed.
' ExistingDimensionCommand is the cursor passed from one axis block to the next, so the order of
' the axis blocks sets the order of the commands in the program.
Imports CSVToPCDConverter_NS.ViewModel.Services

Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.PCDWrapper
Imports Common.Math.ClsUpdateVAMath

Imports CSVToPCDConverter_NS.ViewModel

''' <summary>
''' Holds the presenter that is handed to ClsUpdate for the label and comment step, and the compare
''' manager of the last update call.
''' </summary>
Public Class ClsUpdateVA
    ''' <summary>
    ''' Set once in the constructor; in this class it is read only when Update_VA_IXVIVANIpp builds
    ''' a ClsUpdate instance.
    ''' </summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    ''' <summary>
    ''' The constructor does not set this. Each public update method assigns it from
    ''' VM_FeatOrOPR.VM_CSVFeatures before it calls Compare_VA_Feature, so it always refers to the
    ''' manager of the most recent call.
    ''' </summary>
    Private ChangeManagerCompare As ClsChangeManagerCompare

#Region "Constructor of Class ClsUpdateVA"
    ''' <summary>
    ''' Only stores the presenter; any exception is shown in a dialog instead of being raised to the
    ''' caller.
    ''' </summary>
    Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)

        Dim Method As String = "NameOf(ClsUpdateVA) - Sun New()"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter


        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, Method)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' VA=Vollautomatik: Das bedeutet, hat das Feature keine Toleranzen (d.h. leere Strings) und wird in 
    ''' der DMIS-CSV Datei mit einem Kreis verbunden, dann werden nach der ersten Messung Abstandsmaße
    ''' nach dem Prinzip Form-Lage-Orts-Eliminierung erzeugt werden
    ''' </summary>
    ''' <param name="VM_FeatOrOPR"></param>
    ''' <param name="LocVWFeatures"></param>
    ''' <remarks>
    ''' Argumentliste:
    ''' 1. ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation
    ''' 2. LocVWFeatures As VWFeatures
    ''' 
    ''' Damit die gefundenen VA Features auch bei der Collectable Feature-Group verschoben werden, wird
    ''' VM_FeatOrOPR ByRef übergeben.
    ''' </remarks>
    Public Sub Update_VA(ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation, LocVWFeatures As VWFeatures)

        Try
            ' The CSV operation view model carries the CSV feature whose four tolerance items
            ' drive the X, Y, Z and 3D dimensions.
            Dim VM_VMCSVOPR As ViewModel_CSV_OPR = VM_FeatOrOPR.VM
            ' Taken from the feature collection at the start, so the comparison at the end of this
            ' method runs on the collection's manager.
            ChangeManagerCompare = VM_FeatOrOPR.VM_CSVFeatures.ChangeManagerCompare

            ' Every FindByUniqueID lookup and every InsertionPointAfter move below goes through
            ' this command collection of the active part program.
            Dim PPCommands As PCDLRN.Commands = DirectCast(VM_FeatOrOPR.VM_PCD.ActivePartProgramm, PCDLRN.IPartProgram).Commands
            Dim VM_CSVFeat As ViewModel_CSVFeature = VM_VMCSVOPR.VM_CSVFeature
            ' With no CSV feature, or with no matching VW feature below, the method returns at
            ' once and leaves IsMarkedForWriteIt as it was.
            If VM_CSVFeat Is Nothing Then
                Exit Sub
            End If
            ' The match is made by the CSV feature name; a name with no counterpart in
            ' LocVWFeatures ends the update.
            Dim VWFeature As ClsVWFeature = LocVWFeatures.FindByFeatureID(VM_CSVFeat.CSVFeatureName)
            If VWFeature Is Nothing Then
                Exit Sub
            End If
            ' Stored on the view model, so after this call the CSV feature refers to the VW
            ' feature it was matched to.
            VM_CSVFeat.VWFeature = VWFeature

            Dim ExistingDimensionCommand As PCDLRN.Command
            ' The With target is evaluated once. New dimensions are written through
            ' VWFeature.ChangeManagerDistanceDimensions, which belongs to the same feature stored
            ' in VM_CSVFeat.VWFeature above.
            With VM_CSVFeat.VWFeature.ChangeManagerDistanceDimensions
                ' First pass, tolerances only: item 1 belongs to X, item 2 to Y, item 3 to Z and
                ' item 4 to 3D. An existing dimension is rewritten when either the upper or the
                ' lower flag of its item reports a change.
                If (.DistanceAlongXAxis IsNot Nothing) Then
                    If (VM_CSVFeat.IsChangeOn_UpTolItem_1 OrElse VM_CSVFeat.IsChangeOn_LoTolItem_1) Then
                        Update_DistanceDimension(.DistanceAlongXAxis, VM_CSVFeat.TolItem_1)
                    End If
                End If
                If (.DistanceAlongYAxis IsNot Nothing) Then
                    If (VM_CSVFeat.IsChangeOn_UpTolItem_2 OrElse VM_CSVFeat.IsChangeOn_LoTolItem_2) Then
                        Update_DistanceDimension(.DistanceAlongYAxis, VM_CSVFeat.TolItem_2)
                    End If
                End If
                If (.DistanceAlongZAxis IsNot Nothing) Then
                    If (VM_CSVFeat.IsChangeOn_UpTolItem_3 OrElse VM_CSVFeat.IsChangeOn_LoTolItem_3) Then
                        Update_DistanceDimension(.DistanceAlongZAxis, VM_CSVFeat.TolItem_3)
                    End If
                End If
                If (.Distance3D IsNot Nothing) Then
                    If (VM_CSVFeat.IsChangeOn_UpTolItem_4 OrElse VM_CSVFeat.IsChangeOn_LoTolItem_4) Then
                        Update_DistanceDimension(.Distance3D, VM_CSVFeat.TolItem_4)
                    End If
                End If

                ' Second pass, adding missing dimensions. Nothing means that no anchor has been
                ' found yet, which triggers the search above an existing dimension.
                ExistingDimensionCommand = Nothing

                ' X is added only when item 1 exists, has OutputFlag "1" and is an E-rule
                ' dimension. The anchor is the first existing dimension among Y, Z and 3D, in that
                ' order.
                If VM_CSVFeat.TolItem_1 IsNot Nothing AndAlso VM_CSVFeat.TolItem_1.OutputFlag = "1" Then
                    If VM_CSVFeat.Is_TolItem_1_ERuleDimension Then
                        ' Toleranz hinzufügen
                        If (.DistanceAlongXAxis Is Nothing) Then
                            ' Add new Distance along x-axis
                            If ExistingDimensionCommand Is Nothing Then
                                ' Example: if only Z and 3D exist, Z is chosen, and the position
                                ' becomes the first command above Z that is not a dimension or GDT
                                ' command.
                                Dim ExistingDimCmdExceptX As ChangeManager_DistanceDimensionCommand = Nothing
                                If .DistanceAlongYAxis IsNot Nothing Then
                                    ExistingDimCmdExceptX = .DistanceAlongYAxis
                                ElseIf .DistanceAlongZAxis IsNot Nothing Then
                                    ExistingDimCmdExceptX = .DistanceAlongZAxis
                                ElseIf .Distance3D IsNot Nothing Then
                                    ExistingDimCmdExceptX = .Distance3D
                                End If
                                ' When no other dimension exists, the argument is Nothing and the
                                ' function returns Nothing, so the writers below receive Nothing
                                ' as the position.
                                ExistingDimensionCommand =
                                    PositionCursor_AboveExistingDistanceDimensionCommand(ExistingDimCmdExceptX)
                            End If
                            ' Writes the workplane line, then the comment lines, then the
                            ' dimension. The wrapper created afterwards gets whatever
                            ' ExistingDimensionCommand holds once these writers have run.
                            Schreibe_ActiveWorkplane(ExistingDimensionCommand, PCDLRN.ENUM_AXIS_TYPE.ACTIVE_X_AXIS,
                                                     VM_CSVFeat.CSVFeature.ArmAssignment)
                            Schreibe_KommentarzeilenFürCSVFeature(ExistingDimensionCommand, VM_CSVFeat.CSVFeature, Nothing)
                            ' The ID is the ID of the dimension set plus the axis letter, e.g.
                            ' "D1" becomes "D1X". The two referenced features are the first and
                            ' second features of the OPR in execution order, named as they appear
                            ' in the part program.
                            Schreibe_Abstand(ExistingDimensionCommand,
                                             $"{ .ID }X",
                                             VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(0).
                                                 IDFullNameInPP(ppCommands),
                                             VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(1).
                                                 IDFullNameInPP(ppCommands),
                                             VM_CSVFeat.CSVFeature,
                                             "2D", "XAXIS")

                            ' Wrapping and registering the new command makes the following Is
                            ' Nothing check move the cursor after it, and makes it visible to
                            ' Compare_VA_Feature.
                            Dim VWCommand As New ChangeManager_DistanceDimensionCommand(ExistingDimensionCommand,
                                                                                        ppCommands,
                                                                                        ENUM_WORKPLANE.XY_WORKPLANE)
                            VWFeature.ChangeManagerDistanceDimensions.DistanceAlongXAxis = VWCommand
                        End If
                    End If
                End If


                ' Whether X is old or was just added, the cursor moves to directly after it. A Y
                ' dimension added next therefore follows X, and the anchor search for Y is
                ' skipped.
                If (.DistanceAlongXAxis IsNot Nothing) Then
                    ExistingDimensionCommand =
                        ppCommands.FindByUniqueID(.DistanceAlongXAxis.Uid.Hi, .DistanceAlongXAxis.Uid.Lo)
                    ppCommands.InsertionPointAfter(ExistingDimensionCommand)

                End If
                ' Same rules as for X with item 2. The anchor search only looks at Z and then 3D,
                ' because an existing X has already set the cursor.
                If VM_CSVFeat.TolItem_2 IsNot Nothing AndAlso VM_CSVFeat.TolItem_2.OutputFlag = "1" Then
                    If VM_CSVFeat.Is_TolItem_2_ERuleDimension Then
                        If (.DistanceAlongYAxis Is Nothing) Then
                            ' Add new Distance along y-axis
                            If ExistingDimensionCommand Is Nothing Then
                                Dim ExistingDimCmdExceptXY As ChangeManager_DistanceDimensionCommand = Nothing
                                If .DistanceAlongZAxis IsNot Nothing Then
                                    ExistingDimCmdExceptXY = .DistanceAlongZAxis
                                ElseIf .Distance3D IsNot Nothing Then
                                    ExistingDimCmdExceptXY = .Distance3D
                                End If
                                ExistingDimensionCommand =
                                    PositionCursor_AboveExistingDistanceDimensionCommand(ExistingDimCmdExceptXY)
                            End If
                            ' Same three-step write as for X; the new dimension carries the suffix
                            ' "Y" and the axis "YAXIS".
                            Schreibe_ActiveWorkplane(ExistingDimensionCommand, PCDLRN.ENUM_AXIS_TYPE.ACTIVE_X_AXIS,
                                                     VM_CSVFeat.CSVFeature.ArmAssignment)
                            Schreibe_KommentarzeilenFürCSVFeature(ExistingDimensionCommand, VM_CSVFeat.CSVFeature, Nothing)
                            Schreibe_Abstand(ExistingDimensionCommand,
                                             $"{ .ID }Y",
                                             VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(0).
                                                 IDFullNameInPP(ppCommands),
                                             VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(1).
                                                 IDFullNameInPP(ppCommands),
                                             VM_CSVFeat.CSVFeature,
                                             "2D", "YAXIS")

                            ' The Y wrapper uses the XY workplane, like X.
                            Dim VWCommand As New ChangeManager_DistanceDimensionCommand(ExistingDimensionCommand,
                                                                                        ppCommands,
                                                                                        ENUM_WORKPLANE.XY_WORKPLANE)
                            VWFeature.ChangeManagerDistanceDimensions.DistanceAlongYAxis = VWCommand
                        End If
                    End If
                End If
                ' Moves the cursor after Y, so that a Z or 3D dimension added later comes after
                ' it.
                If (.DistanceAlongYAxis IsNot Nothing) Then
                    ExistingDimensionCommand =
                        ppCommands.FindByUniqueID(.DistanceAlongYAxis.Uid.Hi, .DistanceAlongYAxis.Uid.Lo)
                    ppCommands.InsertionPointAfter(ExistingDimensionCommand)
                End If

                ' Z is added with item 3. Only Distance3D can serve as anchor here. If no
                ' dimension exists at all, ExistingDimensionCommand is still Nothing when the
                ' writers are called.
                If VM_CSVFeat.TolItem_3 IsNot Nothing AndAlso VM_CSVFeat.TolItem_3.OutputFlag = "1" Then
                    If VM_CSVFeat.Is_TolItem_3_ERuleDimension Then
                        If (.DistanceAlongZAxis Is Nothing) Then
                            ' Add new Distance along z-axis
                            If ExistingDimensionCommand Is Nothing Then
                                If .Distance3D IsNot Nothing Then
                                    ExistingDimensionCommand =
                                        PositionCursor_AboveExistingDistanceDimensionCommand(.Distance3D)
                                End If
                            End If

                            ' Z uses ACTIVE_Z_AXIS for the workplane line, and its wrapper is
                            ' created with the YZ workplane.
                            Schreibe_ActiveWorkplane(ExistingDimensionCommand, PCDLRN.ENUM_AXIS_TYPE.ACTIVE_Z_AXIS,
                                                     VM_CSVFeat.CSVFeature.ArmAssignment)
                            Schreibe_KommentarzeilenFürCSVFeature(ExistingDimensionCommand, VM_CSVFeat.CSVFeature, Nothing)
                            ' Suffix "Z", type "2D", axis "ZAXIS"; the features are the same pair
                            ' as for X and Y.
                            Schreibe_Abstand(ExistingDimensionCommand,
                                             $"{ .ID }Z",
                                             VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(0).
                                                 IDFullNameInPP(ppCommands),
                                             VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(1).
                                                 IDFullNameInPP(ppCommands),
                                             VM_CSVFeat.CSVFeature,
                                             "2D", "ZAXIS")

                            ' The wrapper is registered as DistanceAlongZAxis so that the check
                            ' below moves the cursor after it.
                            Dim VWCommand As New ChangeManager_DistanceDimensionCommand(ExistingDimensionCommand,
                                                                                        ppCommands,
                                                                                        ENUM_WORKPLANE.YZ_WORKPLANE)

                            VWFeature.ChangeManagerDistanceDimensions.DistanceAlongZAxis = VWCommand
                        End If
                    End If
                End If
                ' Moves the cursor after Z, so that a 3D dimension added next follows the axis
                ' dimensions.
                If (.DistanceAlongZAxis IsNot Nothing) Then
                    ExistingDimensionCommand =
                        ppCommands.FindByUniqueID(.DistanceAlongZAxis.Uid.Hi, .DistanceAlongZAxis.Uid.Lo)
                    ppCommands.InsertionPointAfter(ExistingDimensionCommand)
                End If
                ' 3D Distance
                If VM_CSVFeat.TolItem_4 IsNot Nothing AndAlso VM_CSVFeat.TolItem_4.OutputFlag = "1" Then
                    ' The 3D dimension writes no workplane line. It is written at the current
                    ' cursor, after the last X, Y or Z dimension if one exists, with suffix "D",
                    ' type "3D" and axis "NONE".
                    If VM_CSVFeat.Is_TolItem_4_ERuleDimension Then
                        If (.Distance3D Is Nothing) Then
                            ' Add new 3D Distance ausgehend von gleicher Art des Features
                            Schreibe_KommentarzeilenFürCSVFeature(ExistingDimensionCommand, VM_CSVFeat.CSVFeature, Nothing)
                            Schreibe_Abstand(ExistingDimensionCommand,
                                             $"{ .ID }D",
                                             VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(0).IDFullNameInPP(
                                                 ppCommands),
                                             VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(1).IDFullNameInPP(
                                                 ppCommands),
                                             VM_CSVFeat.CSVFeature,
                                             "3D", "NONE")
                            ' The 3D wrapper is created with the YZ workplane and stored as
                            ' Distance3D.
                            Dim VWCommand As New ChangeManager_DistanceDimensionCommand(ExistingDimensionCommand,
                                                                                        ppCommands,
                                                                                        ENUM_WORKPLANE.YZ_WORKPLANE)
                            VWFeature.ChangeManagerDistanceDimensions.Distance3D = VWCommand
                        End If
                    End If
                End If
                ' The cursor ends after the 3D dimension, so later insertions in the same part
                ' program follow this feature's dimensions.
                If (.Distance3D IsNot Nothing) Then
                    ExistingDimensionCommand =
                        ppCommands.FindByUniqueID(.Distance3D.Uid.Hi, .Distance3D.Uid.Lo)
                    ppCommands.InsertionPointAfter(ExistingDimensionCommand)
                End If

                Dim CSVImportType As ENUM_IMPORT_FROM = VM_CSVFeat.CSVFeature.ImportType
                ' The comparison runs after all edits and additions, so it sees both the new
                ' tolerances and the newly registered dimensions.
                ChangeManagerCompare.Compare_VA_Feature(VM_FeatOrOPR, LocVWFeatures)

                ' A feature that the comparison does not report as changed is unmarked, so it is
                ' not written again.
                If Not VM_FeatOrOPR.IsChangeFeature Then
                    VM_FeatOrOPR.IsMarkedForWriteIt = False
                End If

            End With
        Catch ex As Exception
            ' An error stops the remaining steps; commands already written or changed stay in the
            ' part program.
            PresenterServices.DialogService.ShowError(ex.Message,
                                                      "Module_Update_VA - Update_VA()")
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites an existing dimension from an IXVIVAN characteristic. Unlike the CSV variant, it
    ''' also sets the nominal value.
    ''' </summary>
    Private Sub Update_DistanceDimensionIXVIVAN(ByRef _CM_DistanceDimension As ChangeManager_DistanceDimensionCommand,
                                            Characteristic As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic)

        Try
            Dim DimensionCmd As PCDLRN.DimensionCmd = _CM_DistanceDimension.DimensionCmd
            DimensionCmd.NOMINAL = Characteristic.dNennwert
            DimensionCmd.Plus = Characteristic.dUpTol
            ' The lower tolerance is stored with its sign flipped, e.g. dLoTol -0.05 gives Minus
            ' 0.05 and dUpTol 0.1 gives Plus 0.1.
            DimensionCmd.Minus = -Characteristic.dLoTol

            ' Missing reference IDs are filled from the IDs of the wrapped features, so that both
            ' SetExpression calls receive a name.
            If String.IsNullOrEmpty(_CM_DistanceDimension.RefId2) Then
                _CM_DistanceDimension.RefId2 = _CM_DistanceDimension.Feat2.ID
            End If

            If String.IsNullOrEmpty(_CM_DistanceDimension.RefId1) Then
                _CM_DistanceDimension.RefId1 = _CM_DistanceDimension.Feat1.ID
            End If

            Dim Cmd As PCDLRN.Command = DimensionCmd.Parent

            ' Fields 1 and 2 first get the swapped references and are evaluated, then get the
            ' correct order and are evaluated again. Each REF_ID field is thus set to a different
            ' value before its final one, and the end state is RefId1 in field 1 and RefId2 in
            ' field 2.
            Cmd.SetExpression(_CM_DistanceDimension.RefId2, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            Cmd.SetExpression(_CM_DistanceDimension.RefId1, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)

            ' Evaluate and ReDraw follow each assignment pair, so the command is recalculated and
            ' redrawn with both orders.
            DimensionCmd.Evaluate()
            Cmd.ReDraw()

            Cmd.SetExpression(_CM_DistanceDimension.RefId1, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            Cmd.SetExpression(_CM_DistanceDimension.RefId2, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)

            DimensionCmd.Evaluate()
            Cmd.ReDraw()
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message,
                                                      "Module_Update_VA - Update_DistanceDimensionIXVIVAN()")
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites only the plus and minus tolerances from a CSV tolerance item and keeps the nominal
    ''' value. The reference fields get the same swap-and-restore sequence as in the IXVIVAN
    ''' variant.
    ''' </summary>
    Private Sub Update_DistanceDimension(ByRef _CM_DistanceDimension As ChangeManager_DistanceDimensionCommand,
                                         Tol_Item As CSV_TOL)

        Try
            Dim DimensionCmd As PCDLRN.DimensionCmd = _CM_DistanceDimension.DimensionCmd
            ' CDbl parses using the current culture. An empty or non-numeric string throws, and
            ' the catch shows the error; Plus may already be set when Minus fails.
            DimensionCmd.Plus = CDbl(Tol_Item.Upper)
            ' Example: Upper "0.2" and Lower "-0.1" give Plus 0.2 and Minus 0.1.
            DimensionCmd.Minus = -CDbl(Tol_Item.Lower)

            ' The reference IDs are filled from the wrapped features only when they are empty, so
            ' existing IDs are kept.
            If String.IsNullOrEmpty(_CM_DistanceDimension.RefId2) Then
                _CM_DistanceDimension.RefId2 = _CM_DistanceDimension.Feat2.ID
            End If

            If String.IsNullOrEmpty(_CM_DistanceDimension.RefId1) Then
                _CM_DistanceDimension.RefId1 = _CM_DistanceDimension.Feat1.ID
            End If

            Dim Cmd As PCDLRN.Command = DimensionCmd.Parent

            ' Swapped order first, then the correct order, with evaluation after each, as in
            ' Update_DistanceDimensionIXVIVAN.
            Cmd.SetExpression(_CM_DistanceDimension.RefId2, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            Cmd.SetExpression(_CM_DistanceDimension.RefId1, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)

            DimensionCmd.Evaluate()
            Cmd.ReDraw()

            Cmd.SetExpression(_CM_DistanceDimension.RefId1, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            Cmd.SetExpression(_CM_DistanceDimension.RefId2, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)

            DimensionCmd.Evaluate()
            Cmd.ReDraw()
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message,
                                                      "Module_Update_VA - Update_DistanceDimension()")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the command just above the block of dimension and GDT commands that ends at the given
    ''' dimension, to be used as the anchor for new dimensions.
    ''' </summary>
    Private Function PositionCursor_AboveExistingDistanceDimensionCommand(
        CM_DistanceDimCmd As ChangeManager_DistanceDimensionCommand) As PCDLRN.Command
        ' The result stays Nothing for a Nothing argument, for an exception, or when the step
        ' limit is reached.
        PositionCursor_AboveExistingDistanceDimensionCommand = Nothing

        Try
            Dim DimensionCmd As PCDLRN.Command = Nothing
            If (CM_DistanceDimCmd IsNot Nothing) Then

                ' Starts at the Command that owns the dimension. Prev is called on this same
                ' object and its Type is read again, so the object itself walks backward.
                DimensionCmd = CM_DistanceDimCmd.DimensionCmd.Parent
                Dim TmpCmd As PCDLRN.ICommand = DimensionCmd.Parent
                Dim CntTries As Integer = 1

                Do
                    DimensionCmd.Prev()
                    ' Dimension and GDT commands are skipped, and the first other command is
                    ' returned. Example: comment, X dimension, GDT, Y dimension — starting at Y,
                    ' the walk passes the GDT and X and returns the comment.
                    Select Case DimensionCmd.Type
                        Case PCDLRN.OBTYPE.obDIMENSION,
                             PCDLRN.OBTYPE.obGDT

                            ' CntTries starts at 1, so the loop stops and gives Nothing once 10
                            ' dimension or GDT commands have been passed.
                            CntTries += 1
                            If (CntTries > 10) Then
                                Exit Do
                            End If
                        Case Else
                            Return DimensionCmd
                    End Select

                Loop
            End If
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message,
                                                      "Module_Update_VA - PositionCursor_AboveExistingDistanceDimensionCommand()")
        End Try
    End Function

    ''' <summary>
    ''' Sets the tolerances from a CSV item, then sets Feat1 and Feat2 directly on the dimension,
    ''' first swapped and then in order, evaluating and redrawing after each. It always uses the
    ''' feature IDs and not the RefId fields.
    ''' </summary>
    Private Sub Add_MissingDistanceDimension(ByRef _CM_DistanceDimension As ChangeManager_DistanceDimensionCommand,
                                             Tol_Item As CSV_TOL)
        Try
            Dim DimensionCmd As PCDLRN.DimensionCmd = _CM_DistanceDimension.DimensionCmd
            ' Same parsing as in Update_DistanceDimension: CDbl uses the current culture, and the
            ' lower value is stored with its sign flipped.
            DimensionCmd.Plus = CDbl(Tol_Item.Upper)
            DimensionCmd.Minus = -CDbl(Tol_Item.Lower)

            DimensionCmd.Feat1 = _CM_DistanceDimension.Feat2.ID : DimensionCmd.Feat2 = _CM_DistanceDimension.Feat1.ID
            DimensionCmd.Evaluate()
            DimensionCmd.Parent.ReDraw()

            DimensionCmd.Feat1 = _CM_DistanceDimension.Feat1.ID : DimensionCmd.Feat2 = _CM_DistanceDimension.Feat2.ID
            DimensionCmd.Evaluate()
            DimensionCmd.Parent.ReDraw()
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message,
                                                      "Module_Update_VA - Add_MissingDistanceDimension()")
        End Try
    End Sub

    ''' <summary>
    ''' IXVIVAN variant of Update_VA, covering six dimensions: characteristic 1 belongs to 3D, 2 to
    ''' X, 3 to Y, 4 to Z, 5 to DA and 6 to DB. A missing dimension is added only when its
    ''' characteristic requests output.
    ''' </summary>
    Public Sub Update_VA_IXVIVANIpp(ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation, LocVWFeatures As VWFeatures)

        Try
            ' The VM object is cast directly to the CSV operation view model; a different type
            ' throws and ends up in the catch.
            Dim VM_CSVFeat As ViewModel_CSVFeature = DirectCast(VM_FeatOrOPR.VM, ViewModel_CSV_OPR).VM_CSVFeature
            If VM_CSVFeat Is Nothing Then
                Exit Sub
            End If
            ' Here the part program is read from the CSV feature's own PCD view model.
            Dim PPCommands As PCDLRN.Commands = DirectCast(VM_CSVFeat.VM_PCD.ActivePartProgramm, PCDLRN.IPartProgram) _
                .Commands
            ' No match by CSV feature name returns without changes, as in Update_VA.
            Dim VWFeature As ClsVWFeature = LocVWFeatures.FindByFeatureID(VM_CSVFeat.CSVFeatureName)
            If VWFeature Is Nothing Then
                Exit Sub
            End If
            VM_CSVFeat.VWFeature = VWFeature

            Dim IXVIVANIppProperties As ViewModel_IXVIVANIppProperties = VM_CSVFeat.VM_IXVIVANIppProperties
            Dim IsChangeFeature As ViewModel_IsChangeOnFeature = VM_CSVFeat.VM_IXVIVANIppProperties.VM_IsChangeFeature
            ' As in Update_VA, the With target is evaluated once, and additions are written
            ' through VWFeature.ChangeManagerDistanceDimensions.
            With VM_CSVFeat.VWFeature.ChangeManagerDistanceDimensions
                Dim AList() As ChangeManager_DistanceDimensionCommand = {
                    .DistanceAlongXAxis, .DistanceAlongYAxis, .DistanceAlongZAxis, .Distance3D, .DistanceDA, .DistanceDB
                }

                ' A dimension is rewritten when its value flag, its upper flag or its lower flag
                ' reports a change.
                If .Distance3D IsNot Nothing Then
                    If IsChangeFeature.IsChangeOn_1 OrElse IsChangeFeature.IsChangeOn_1_UpTol OrElse IsChangeFeature.IsChangeOn_1_LoTol Then
                        Update_DistanceDimensionIXVIVAN(.Distance3D,
                                                    IXVIVANIppProperties.Characteristic_1)
                    End If
                End If

                ' X is rewritten from characteristic 2.
                If .DistanceAlongXAxis IsNot Nothing Then
                    If IsChangeFeature.IsChangeOn_2 OrElse IsChangeFeature.IsChangeOn_2_UpTol OrElse IsChangeFeature.IsChangeOn_2_LoTol Then
                        Update_DistanceDimensionIXVIVAN(.DistanceAlongXAxis,
                                                    IXVIVANIppProperties.Characteristic_2)
                    End If
                End If

                If .DistanceAlongYAxis IsNot Nothing Then
                    If IsChangeFeature.IsChangeOn_3 OrElse IsChangeFeature.IsChangeOn_3_UpTol OrElse IsChangeFeature.IsChangeOn_3_LoTol Then
                        Update_DistanceDimensionIXVIVAN(.DistanceAlongYAxis,
                                                    IXVIVANIppProperties.Characteristic_3)
                    End If
                End If

                If .DistanceAlongZAxis IsNot Nothing Then
                    If IsChangeFeature.IsChangeOn_4 OrElse IsChangeFeature.IsChangeOn_4_UpTol OrElse IsChangeFeature.IsChangeOn_4_LoTol Then
                        Update_DistanceDimensionIXVIVAN(.DistanceAlongZAxis,
                                                    IXVIVANIppProperties.Characteristic_4)
                    End If
                End If

                ' DA is rewritten from characteristic 5, and DB below from characteristic 6.
                If .DistanceDA IsNot Nothing Then
                    If IsChangeFeature.IsChangeOn_5 OrElse IsChangeFeature.IsChangeOn_5_UpTol OrElse IsChangeFeature.IsChangeOn_5_LoTol Then
                        Update_DistanceDimensionIXVIVAN(.DistanceDA,
                                                    IXVIVANIppProperties.Characteristic_5)
                    End If
                End If

                If .DistanceDB IsNot Nothing Then
                    If IsChangeFeature.IsChangeOn_6 OrElse IsChangeFeature.IsChangeOn_6_UpTol OrElse IsChangeFeature.IsChangeOn_6_LoTol Then
                        Update_DistanceDimensionIXVIVAN(.DistanceDB,
                            IXVIVANIppProperties.Characteristic_6)
                    End If
                End If

                ' The cursor starts empty. The features are referenced by their IDs in the
                ' attached program, taken from the first two features of the OPR in execution
                ' order.
                Dim ExistingDimensionCommand As PCDLRN.Command = Nothing
                Dim FeatID1, FeatID2 As String
                FeatID1 = VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(0).IDInAttachPP
                FeatID2 = VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(1).IDInAttachPP

                ' Each axis block either adds the dimension when it is missing or moves the cursor
                ' after it when it exists. When X is added here, the cursor is not read again from
                ' the program, and the next block uses the value the writer left.
                If .DistanceAlongXAxis Is Nothing Then
                    If IXVIVANIppProperties.Characteristic_2.IsOutputRequested Then
                        If ExistingDimensionCommand Is Nothing Then
                            ' Anchor order for X: Y, Z, 3D, DA, DB; the first one that exists is
                            ' used.
                            Dim ExistingDimCmdExceptX As ChangeManager_DistanceDimensionCommand = Nothing
                            If .DistanceAlongYAxis IsNot Nothing Then
                                ExistingDimCmdExceptX = .DistanceAlongYAxis
                            ElseIf .DistanceAlongZAxis IsNot Nothing Then
                                ExistingDimCmdExceptX = .DistanceAlongZAxis
                            ElseIf .Distance3D IsNot Nothing Then
                                ExistingDimCmdExceptX = .Distance3D
                            ElseIf .DistanceDA IsNot Nothing Then
                                ExistingDimCmdExceptX = .DistanceDA
                            ElseIf .DistanceDB IsNot Nothing Then
                                ExistingDimCmdExceptX = .DistanceDB
                            End If
                            ExistingDimensionCommand =
                                PositionCursor_AboveExistingDistanceDimensionCommand(ExistingDimCmdExceptX)
                        End If
                        ' A dimension is added only when its characteristic requests output. The
                        ' axis tag is passed to Schreibe_AbstandIXVIVAN as given.
                        ClsWriteFeaturesToPP.Schreibe_AbstandIXVIVAN(ExistingDimensionCommand, "X_", FeatID1, FeatID2,
                                                                 VM_CSVFeat.CSVFeature, "2D", "XAXIS")
                        ' The X wrapper uses the XY workplane and is registered as
                        ' DistanceAlongXAxis.
                        Dim VWCommand As New ChangeManager_DistanceDimensionCommand(ExistingDimensionCommand,
                                                                                    PPCommands,
                                                                                    ENUM_WORKPLANE.
                                                                                        XY_WORKPLANE)
                        VWFeature.ChangeManagerDistanceDimensions.DistanceAlongXAxis = VWCommand
                    End If
                ' Moves the cursor to directly after the existing X dimension.
                ElseIf .DistanceAlongXAxis IsNot Nothing Then
                    ' MOVE Cursor
                    ExistingDimensionCommand =
                        PPCommands.FindByUniqueID(.DistanceAlongXAxis.Uid.Hi, .DistanceAlongXAxis.Uid.Lo)
                    PPCommands.InsertionPointAfter(ExistingDimensionCommand)
                End If

                If .DistanceAlongYAxis Is Nothing Then
                    ' Y is added for characteristic 3, anchored on Z, 3D, DA or DB when no cursor
                    ' is set yet.
                    If IXVIVANIppProperties.Characteristic_3.IsOutputRequested Then
                        If ExistingDimensionCommand Is Nothing Then
                            Dim ExistingDimCmdExceptXY As ChangeManager_DistanceDimensionCommand = Nothing
                            If .DistanceAlongZAxis IsNot Nothing Then
                                ExistingDimCmdExceptXY = .DistanceAlongZAxis
                            ElseIf .Distance3D IsNot Nothing Then
                                ExistingDimCmdExceptXY = .Distance3D
                            ElseIf .DistanceDA IsNot Nothing Then
                                ExistingDimCmdExceptXY = .DistanceDA
                            ElseIf .DistanceDB IsNot Nothing Then
                                ExistingDimCmdExceptXY = .DistanceDB
                            End If
                            ExistingDimensionCommand =
                                PositionCursor_AboveExistingDistanceDimensionCommand(ExistingDimCmdExceptXY)
                        End If
                        ' Written with the prefix "Y_", type "2D" and axis "YAXIS", between the
                        ' same two features.
                        ClsWriteFeaturesToPP.Schreibe_AbstandIXVIVAN(ExistingDimensionCommand, "Y_", FeatID1, FeatID2,
                                                                 VM_CSVFeat.CSVFeature, "2D", "YAXIS")

                        Dim VWCommand As New ChangeManager_DistanceDimensionCommand(ExistingDimensionCommand,
                                                                                    PPCommands,
                                                                                    ENUM_WORKPLANE.
                                                                                        XY_WORKPLANE)
                        VWFeature.ChangeManagerDistanceDimensions.DistanceAlongYAxis = VWCommand
                    End If
                ElseIf (.DistanceAlongYAxis IsNot Nothing) Then
                    ' Moves the cursor after the existing Y dimension.
                    ExistingDimensionCommand =
                        PPCommands.FindByUniqueID(.DistanceAlongYAxis.Uid.Hi, .DistanceAlongYAxis.Uid.Lo)
                    PPCommands.InsertionPointAfter(ExistingDimensionCommand)
                End If

                If .DistanceAlongZAxis Is Nothing Then
                    ' Z is added for characteristic 4, anchored on 3D, DA or DB, and is wrapped
                    ' with the YZ workplane.
                    If IXVIVANIppProperties.Characteristic_4.IsOutputRequested Then
                        If ExistingDimensionCommand Is Nothing Then
                            Dim ExistingDimCmdExceptZ As ChangeManager_DistanceDimensionCommand = Nothing
                            If .Distance3D IsNot Nothing Then
                                ExistingDimCmdExceptZ = .Distance3D
                            ElseIf .DistanceDA IsNot Nothing Then
                                ExistingDimCmdExceptZ = .DistanceDA
                            ElseIf .DistanceDB IsNot Nothing Then
                                ExistingDimCmdExceptZ = .DistanceDB
                            End If
                            ExistingDimensionCommand =
                                PositionCursor_AboveExistingDistanceDimensionCommand(ExistingDimCmdExceptZ)
                        End If
                        ClsWriteFeaturesToPP.Schreibe_AbstandIXVIVAN(ExistingDimensionCommand, "Z_", FeatID1, FeatID2,
                                                                 VM_CSVFeat.CSVFeature, "2D", "ZAXIS")

                        Dim VWCommand As New ChangeManager_DistanceDimensionCommand(ExistingDimensionCommand,
                                                                                    PPCommands,
                                                                                    ENUM_WORKPLANE.
                                                                                        YZ_WORKPLANE)

                        VWFeature.ChangeManagerDistanceDimensions.DistanceAlongZAxis = VWCommand
                    End If
                ElseIf (.DistanceAlongZAxis IsNot Nothing) Then
                    ' Moves the cursor after the existing Z dimension.
                    ExistingDimensionCommand =
                        PPCommands.FindByUniqueID(.DistanceAlongZAxis.Uid.Hi, .DistanceAlongZAxis.Uid.Lo)
                    PPCommands.InsertionPointAfter(ExistingDimensionCommand)
                End If

                ' 3D Distance
                If .Distance3D Is Nothing Then
                    ' The 3D dimension is added for characteristic 1, anchored on DA or DB, with
                    ' the prefix "3D_", type "3D" and axis "NONE".
                    If IXVIVANIppProperties.Characteristic_1.IsOutputRequested Then
                        If ExistingDimensionCommand Is Nothing Then
                            Dim ExistingDimCmdExceptXYZ3D As ChangeManager_DistanceDimensionCommand =
                                    Nothing
                            If .DistanceDA IsNot Nothing Then
                                ExistingDimCmdExceptXYZ3D = .DistanceDA
                            ElseIf .DistanceDB IsNot Nothing Then
                                ExistingDimCmdExceptXYZ3D = .DistanceDB
                            End If
                            ExistingDimensionCommand =
                                PositionCursor_AboveExistingDistanceDimensionCommand(
                                    ExistingDimCmdExceptXYZ3D)
                        End If

                        ClsWriteFeaturesToPP.Schreibe_AbstandIXVIVAN(ExistingDimensionCommand, "3D_", FeatID1, FeatID2,
                                                                 VM_CSVFeat.CSVFeature, "3D", "NONE")

                        Dim VWCommand As New ChangeManager_DistanceDimensionCommand(ExistingDimensionCommand,
                                                                                    PPCommands,
                                                                                    ENUM_WORKPLANE.
                                                                                        YZ_WORKPLANE)
                        VWFeature.ChangeManagerDistanceDimensions.Distance3D = VWCommand
                    End If
                ElseIf (.Distance3D IsNot Nothing) Then
                    ' Moves the cursor after the existing 3D dimension.
                    ExistingDimensionCommand =
                        PPCommands.FindByUniqueID(.Distance3D.Uid.Hi, .Distance3D.Uid.Lo)
                    PPCommands.InsertionPointAfter(ExistingDimensionCommand)
                End If

                If .DistanceDA Is Nothing Then

                    ' DA is added for characteristic 5, anchored only on DB. It is written only
                    ' when the OPR is marked IsAbstandDeltaA, even if output is requested.
                    If IXVIVANIppProperties.Characteristic_5.IsOutputRequested Then

                        If ExistingDimensionCommand Is Nothing Then
                            Dim ExistingDimCmdExceptA As ChangeManager_DistanceDimensionCommand = Nothing
                            If .DistanceDB IsNot Nothing Then
                                ExistingDimCmdExceptA = .DistanceDB
                            End If
                            ExistingDimensionCommand =
                            PositionCursor_AboveExistingDistanceDimensionCommand(ExistingDimCmdExceptA)
                        End If

                        If VM_CSVFeat.CSVFeature.OPR.IsAbstandDeltaA Then
                            ' First writes a constructed cast plane from the first feature with
                            ' that feature's arm assignment. The cursor then becomes the plane
                            ' command.
                            ExistingDimensionCommand =
                                Schreibe_CONST_CAST_PLANE(ExistingDimensionCommand,
                                                          VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(0),
                                                          VM_CSVFeat.CSVFeature.OPR.FeatureInExecutionOrder(0).
                                                              ArmAssignment)



                            ' The plane is named from the first feature ID, e.g. FeatID1 "K1"
                            ' gives "CP_K1". The DA dimension then measures from this plane to the
                            ' second feature.
                            ExistingDimensionCommand.ID = $"CP_{FeatID1}"
                            ClsWriteFeaturesToPP.Schreibe_AbstandIXVIVAN(ExistingDimensionCommand, "DA_", ExistingDimensionCommand.ID,
                                                                     FeatID2, VM_CSVFeat.CSVFeature,
                                                                     "3D", "NONE")


                            ' The DA wrapper is created with the YZ workplane and stored as
                            ' DistanceDA.
                            Dim VWCommand As New ChangeManager_DistanceDimensionCommand(ExistingDimensionCommand,
                                                                                        PPCommands,
                                                                                        ENUM_WORKPLANE.
                                                                                            YZ_WORKPLANE)
                            VWFeature.ChangeManagerDistanceDimensions.DistanceDA = VWCommand
                        End If
                    End If
                ElseIf (.DistanceDA IsNot Nothing) Then
                    ' Moves the cursor after the existing DA dimension. No block in this method
                    ' adds a missing DB dimension.
                    ExistingDimensionCommand =
                        PPCommands.FindByUniqueID(.DistanceDA.Uid.Hi, .DistanceDA.Uid.Lo)
                    PPCommands.InsertionPointAfter(ExistingDimensionCommand)
                End If

                ' ==============================================================================================
                ' Because the Dimension & GDT labeling & commenting were moved to the main FeatOrOpr group, we 
                ' need a new instance of ClsUpdate.
                Dim FeatureAndOperation As New ClsUpdate(CSVFeaturesPresenter)
                ' Labels are added before comments, after all dimensions have been written, so
                ' that newly added dimensions are included.
                FeatureAndOperation.Update_MissingFeatureLabelForIXVIVAN(VM_CSVFeat)
                FeatureAndOperation.Update_MissingFeatureCommentsForIXVIVAN(VM_CSVFeat)
                ' ==============================================================================================

                ChangeManagerCompare = VM_FeatOrOPR.VM_CSVFeatures.ChangeManagerCompare
                ' The compare manager is refreshed and the comparison is run after all edits;
                ' unchanged features are then unmarked from writing.
                ChangeManagerCompare.Compare_VA_Feature(VM_FeatOrOPR, LocVWFeatures)

                If Not VM_FeatOrOPR.IsChangeFeature Then
                    VM_FeatOrOPR.IsMarkedForWriteIt = False
                End If
            End With
        Catch ex As Exception
            ' An error shows a dialog and ends the method; changes already made stay in the part
            ' program.
            PresenterServices.DialogService.ShowError(ex.Message,
                                                      "Module_Update_VA - Update_VA_IXVIVANIpp()")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the dimension order array into a list and looks up the position of DimensionAxis in
    ''' it.
    ''' </summary>
    Private Function PreviousDimensionAxisFormList(
        DimensionAxisOrder() As ChangeManager_DistanceDimensionCommand,
        DimensionAxis As ChangeManager_DistanceDimensionCommand,
        ByRef IsAbove As Boolean) As ChangeManager_DistanceDimensionCommand

        PreviousDimensionAxisFormList = Nothing
        Try
            Dim TmpList As List(Of ChangeManager_DistanceDimensionCommand) = DimensionAxisOrder.ToList
            ' IndexOf compares with Equals and gives -1 when DimensionAxis is not in the list, for
            ' example when it is Nothing and no entry is Nothing.
            Dim IndexAct As Integer = TmpList.IndexOf(DimensionAxis)

        Catch ex As Exception
            Dim Method As String = $"{NameOf(ClsUpdateVA)} - {NameOf(PreviousDimensionAxisFormList)}"
            PresenterServices.DialogService.ShowError(ex.Message, Method)

        End Try
    End Function

End Class
