' Writes the edited table values of one CSV feature (thickness, tolerances, trace field text and
' translation offsets) back into the commands of the active PCD part program. Each method reaches
' the PCD commands through the feature's VWFeature and its change managers, which hold references
' to the commands created earlier. The methods change values in place, redraw what they touched
' and report any exception through DialogService.ShowError instead of rethrowing it. The change
' flags on the view model are cleared only where the method has dealt with them. With Option
' Compare Text, string "=" comparisons such as the role-name check are case-insensitive.
Option Compare Text

Imports CAI_CMM = Common.CommonSharedClasses.ClsCommon
Imports Common.CommonEnumerations
Imports Common.CommonEnumerations.ClsCommonEnumerations
Imports Common.ExcelExport.ExportDMEKataster
Imports Common.ExcelExport.NS_Excel_to_InsFiles
Imports Common.Math
Imports Common.PCDConnect.clsConnectPcdProgram
Imports Common.PCDInfo
Imports Common.PCDLRNFromIfaceDllImport
Imports Common.ProcessINSFile
Imports Common.ProcessIPDFile
Imports Common.ProcessThePPCommands.PCDKatalogAL
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.WriteToPCD
Imports CSVConverter.Viewmodel.MainWindowVM
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel.Services.PresenterServices
Imports PCDLRN

Partial Public Class ClsUpdate

#Region "Constants"

#End Region

#Region "PCDInputErfasser Do Table-Data --> change in PCD-Commands"

  ''' <summary>
  ''' Always writes Thick into the feature command first, then sets the Dimension4 toggle for DCC or
  ''' laser features. For features marked for flip vector, it rewrites the paired thickness
  ''' alignment offsets and adjusts the auto-feature thickness. Radius commands also get their
  ''' constant offset point updated. Returns True only when the whole body ran without an exception.
  ''' </summary>
  Private Function Update_Thickness(VM_CSVFeature As ViewModel.ViewModel_CSVFeature) As Boolean

    Dim IsChangePerformed As Boolean = False

    Dim MethodName As String = $"{ConstClassName} - {System.Reflection.MethodBase.GetCurrentMethod().Name}"

    Try

      With VM_CSVFeature.VWFeature

        Dim PCDLevelAxisOfFeature As ENUM_AXIS_TYPE = VM_CSVFeature.CSVFeature.Get_FeaturePCDLevelAxis()

        Dim newVector As New WAI.Vektor3
        Dim endVector As New WAI.Vektor3

        ' Level axis X, Y or Z keeps factor 1. Any other axis value gives -1, which inverts both
        ' alignment offsets below.
        Dim FaktorFlipVector As Double = 1
        Select Case PCDLevelAxisOfFeature
          Case ENUM_AXIS_TYPE.ZAXIS, ENUM_AXIS_TYPE.XAXIS, ENUM_AXIS_TYPE.YAXIS
            'nothing to do
          Case Else
            FaktorFlipVector = -1
        End Select

        .PCDFeatCmd.Thickness = VM_CSVFeature.Thick

        ' Toggle index chosen here: when not flip-marked, 3 for both DCC and laser. When
        ' flip-marked, 2, except a DCC feature with one of the two TELRILIN roles, which uses 3.
        If .IsCmdIsDCCFeature OrElse Common.ProcessINSFile.ProcessINSFile.VerifyIf.IsLaserFeature(.PCDCmd) Then

          If VM_CSVFeature.IsMarkedForFlipVector Then

            Dim roleName = VM_CSVFeature.RoleName
            If roleName = "TELRILIN_CUT_PT" OrElse roleName = "TELRILIN_PRE_PROBING_CUT_PT" Then

              If .IsCmdIsDCCFeature Then

                'use the normal x and y nominal- or actual -vector
                .PCDCmd.SetToggleString(3, ENUM_FIELD_TYPES.eFT_Dimension4, 0)

                Dim defaultAffiliation = .PCDCmd.[GetToggleValue](ENUM_FIELD_TYPES.eFT_Dimension4, 1)

                ' Refreshes the command after its toggle changed.
                .PCDCmd.ReDraw()

              Else

                'use the normal x and y nominal- or actual -vector
                .PCDCmd.SetToggleString(2, ENUM_FIELD_TYPES.eFT_Dimension4, 0)

                Dim defaultAffiliation = .PCDCmd.[GetToggleValue](ENUM_FIELD_TYPES.eFT_Dimension4, 1)

                .PCDCmd.ReDraw()

              End If

            Else

              .PCDCmd.SetToggleString(2, ENUM_FIELD_TYPES.eFT_Dimension4, 0)

              Dim defaultAffiliation = .PCDCmd.[GetToggleValue](ENUM_FIELD_TYPES.eFT_Dimension4, 1)

              .PCDCmd.ReDraw()

            End If

          Else

            ' Not flip-marked: DCC and laser features both use toggle index 3.
            .PCDCmd.SetToggleString(3, ENUM_FIELD_TYPES.eFT_Dimension4, 0)

          End If

        End If

        If VM_CSVFeature.IsMarkedForFlipVector Then

          ' Each thickness alignment change manager holds a TRANSOFF alignment whose parent
          ' command is repositioned and re-offset here.
          For Each ChangeManager_ThicknessAlignmentCommand In .ChangeManager_ThicknessAlignmentCommand

            With ChangeManager_ThicknessAlignmentCommand

              Dim arPCDIter As Command = .TRANSOFF_ALIGN.Parent

              ' Moves the program's insertion point directly after the command that owns the
              ' alignment before its offset is changed.
              arPCDIter.Parent.InsertionPointAfter(arPCDIter)

              ' Position in the list decides the sign. Example: ThicknessOffset 2 with factor -1
              ' gives -2 for index 0 and +2 for index 1. A third or later entry keeps its offset.
              ' IndexOf returns the first match, so an item listed twice is always treated as
              ' index 0.
              Select Case VM_CSVFeature.VWFeature.ChangeManager_ThicknessAlignmentCommand.IndexOf(ChangeManager_ThicknessAlignmentCommand)
                Case 0
                  .TRANSOFF_ALIGN.Offset = VM_CSVFeature.CSVFeature.ThicknessOffset * FaktorFlipVector
                Case 1
                  .TRANSOFF_ALIGN.Offset = -VM_CSVFeature.CSVFeature.ThicknessOffset * FaktorFlipVector
              End Select

              ' Steps arPCDIter back one command. Only when that previous command is a dimension
              ' is it redrawn.
              arPCDIter.Prev()

              If arPCDIter.Type = OBTYPE.eDimCmd Then

                arPCDIter.ReDraw()

              End If

            End With

          Next ChangeManager_ThicknessAlignmentCommand

          ' One alignment: the auto feature also carries Thick, and the feature's parent is
          ' redrawn. Two alignments: the auto feature thickness is set to 0, leaving the thickness
          ' to the opposite-signed offset pair. Any other count changes nothing here.
          Select Case .ChangeManager_ThicknessAlignmentCommand.Count

            Case 1

              If .PCDAutoFeatCmd IsNot Nothing Then .PCDAutoFeatCmd.Thickness = VM_CSVFeature.Thick

              .PCDFeatCmd.Parent.ReDraw()

            Case 2

              If .PCDAutoFeatCmd IsNot Nothing Then

                .PCDAutoFeatCmd.Thickness = 0

                .PCDAutoFeatCmd.Parent.ReDraw()

              End If

          End Select

        End If

        ' Only radius commands need the extra constant-offset-point update. Every other command
        ' type falls through unchanged.
        Select Case .PCDCmd.Type

          Case OBTYPE.eRadCmd

            Update_CONST_OFFSET_POINT(.PCDFeatCmd.Parent, VM_CSVFeature)

          Case Else

        End Select

      End With

      ' Cleared only after every step succeeded. After an exception the flag stays set, so the
      ' edit is still pending.
      VM_CSVFeature.IsChangeOn_Thick = False

      IsChangePerformed = True

    Catch ex As Exception

      ' Errors are shown, not rethrown. IsChangePerformed stays False and the caller sees failure.
      DialogService.ShowError(ex.Message, MethodName)

    End Try

    Return IsChangePerformed

  End Function

  ''' <summary>create Dimension, Tracefield commands if not exists; update <see cref="VM_CSVFeature.VWFeature"/>.ChangeManager_DimensionCommand if tolerances </summary>
  ''' <param name="VM_CSVFeature">
  ''' </param>
  ''' <remarks>feature can be feature of verlauf or topologie
  ''' toolkit can be add or subggon comman, they can not create at inittime</remarks>
  Private Sub Update_Toleranzen(VM_CSVFeature As ViewModel.ViewModel_CSVFeature,
                                IsToolkitCommand As Boolean)

    Dim Method As String = $"{ConstClassName} - {System.Reflection.MethodBase.GetCurrentMethod().Name}"

    Try

      ' i_Firma is a class field, so it is overwritten here. It selects the company branch in both
      ' switches below.
      i_Firma = VM_CSVFeature.VM_CSVFeatures.VM_CSVSettings.Firma

      With VM_CSVFeature.VWFeature

        ' Starts at the feature's own command. Each write step returns the command it created, and
        ' the next write is placed after it, so the new commands form a chain.
        Dim lastItemOfDMECommand = VM_CSVFeature.VWFeature.PCDCmd
        Dim PCDCommands = VM_CSVFeature.VM_PCD.PCD.ActivePartProgram.Commands

        ' Profile probing points are only handled for BMW_IPP; Teldaria_IPP and all other
        ' companies leave them unchanged.
        If .UpdateCase = Common.ProcessINSFile.ProcessINSFile.ENUM_UPDATE_CASE.PROFILE_PROBING_POINTS Then

          Select Case i_Firma

            Case ENUM_COMPANIES.BMW_IPP

              ' No profile dimension yet: the cursor is positioned by the settings, then a comment
              ' and the profile dimensions are written. All of this happens only when
              ' CreateDimensions is set. Storing the resulting change manager makes the next call
              ' take the tolerance-update branch instead of creating again.
              If .ChangeManagerProfileDimensions.Count = 0 Then '... Dimension not exist, just create, dont change tolerances

                Dim WritePCDCommandsFromCSVFeature As New Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature(VM_CSVFeature.CSVFeature, i_AsyncWorker)

                If i_VM_CSVFeatures.VM_CSVSettings.CreateDimensions = True Then

                  lastItemOfDMECommand = ProcessINSFile.PositionCursor.BasedOnSettings(PCDCommands, i_VM_CSVFeatures.VM_CSVSettings.CSVSettings, ProcessINSFile.PositionCursor.ENUM_FOR.DMIS_COMMAND)

                  lastItemOfDMECommand = WritePCDCommandsFromCSVFeature.Schreibe_DimensionComment(lastItemOfDMECommand)

                  lastItemOfDMECommand = WritePCDCommandsFromCSVFeature.Schreibe_ProfileDimensionsFürFRM(lastItemOfDMECommand)

                  VM_CSVFeature.VWFeature.ChangeManagerProfileDimensions.Add(WritePCDCommandsFromCSVFeature.CM_ProfileDimensionCommand)

                End If

              Else

                ' Tolerances come only from Characteristic_1. Minus is the negated lower
                ' tolerance, e.g. LoTol -0.5 gives Minus 0.5. The change manager then copies back
                ' what the dimension command holds.
                For Each ChangeManagerProfileDimension In .ChangeManagerProfileDimensions

                  With VM_CSVFeature.VM_BMWIppProperties

                    ChangeManagerProfileDimension.DimensionCmd.Plus = .Characteristic_1.UpTol
                    ChangeManagerProfileDimension.DimensionCmd.Minus = -.Characteristic_1.LoTol

                    ChangeManagerProfileDimension.UpTol = ChangeManagerProfileDimension.DimensionCmd.Plus
                    ChangeManagerProfileDimension.LoTol = ChangeManagerProfileDimension.DimensionCmd.Minus

                  End With

                Next ChangeManagerProfileDimension

              End If

            Case ENUM_COMPANIES.Teldaria_IPP


            Case Else


          End Select

        Else '...LOCATION (... this is location from gleitpunkte or from kontourpoint watch out)

          ' No location dimension yet: create one, unless the feature has no PCD command or is a
          ' toolkit command. In those cases nothing is created and no flags are cleared.
          If .ChangeManagerLocationDimensionCommands.Count = 0 Then '... Dimension not exist, just create, dont change tolerances

            If VM_CSVFeature.VWFeature.PCDCmd Is Nothing OrElse IsToolkitCommand Then

              'nothing to do

            Else

              Select Case i_Firma

                ' BMW_IPP writes a comment and then the dimension. The new dimension is registered
                ' both in ChangeManagerLocationDimensionCommands and, with its trace field
                ' commands, in CM_DimCmds, which is the list Update_TraceField walks later.
                Case ENUM_COMPANIES.BMW_IPP

                  Dim CreateDimensions As Boolean = i_VM_CSVFeatures.VM_CSVSettings.CreateDimensions

                  Dim WritePCDCommandsFromCSVFeature As New Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature(VM_CSVFeature.CSVFeature, i_AsyncWorker)

                  ' The writer is constructed before this check. With CreateDimensions off, Exit
                  ' Sub leaves the whole method and the tolerance flags stay set.
                  If CreateDimensions = False Then Exit Sub

                  lastItemOfDMECommand = ProcessINSFile.PositionCursor.BasedOnSettings(PCDCommands, i_VM_CSVFeatures.VM_CSVSettings.CSVSettings, ProcessINSFile.PositionCursor.ENUM_FOR.DMIS_COMMAND)

                  lastItemOfDMECommand = WritePCDCommandsFromCSVFeature.Schreibe_DimensionComment(lastItemOfDMECommand)

                  lastItemOfDMECommand = WritePCDCommandsFromCSVFeature.Schreibe_Dimension(lastItemOfDMECommand)

                  WritePCDCommandsFromCSVFeature.CM_DimensionCommand.Comments = New Common.ProcessINSFile.ProcessINSFile.ChangeManager_DimensionCommandBase.CommentCollection(WritePCDCommandsFromCSVFeature.CommentList)

                  VM_CSVFeature.VWFeature.ChangeManagerLocationDimensionCommand = WritePCDCommandsFromCSVFeature.CM_DimensionCommand

                  VM_CSVFeature.VWFeature.ChangeManagerLocationDimensionCommands.Add(.ChangeManagerLocationDimensionCommand)

                  'for each PCD-Dimension-command we need a ChangeManager_DimCmd to hold the reference to the pcd-dimension-command
                  .CM_VWFeatureInPCD.CM_DimCmds.Add(New Common.ProcessINSFile.ProcessINSFile.ChangeManager_DimCmd(WritePCDCommandsFromCSVFeature.DimensionCommand, .CM_VWFeatureInPCD, .CM_VWFeatureInPCD.CM_DimCmds) With {.TraceFields = WritePCDCommandsFromCSVFeature.TracfieldCommand})

                ' These companies write a trace field instead of a comment before the dimension.
                ' Unlike BMW_IPP, no Comments collection is attached to the dimension change
                ' manager.
                Case ENUM_COMPANIES.Jaguar_IPP, ENUM_COMPANIES.VW_IPP, ENUM_COMPANIES.Teldaria_IPP

                  Dim CreateDimensions As Boolean = i_VM_CSVFeatures.VM_CSVSettings.CreateDimensions

                  Dim WritePCDCommandsFromCSVFeature As New Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature(VM_CSVFeature.CSVFeature, i_AsyncWorker)

                  If CreateDimensions = False Then Exit Sub

                  lastItemOfDMECommand = ProcessINSFile.PositionCursor.BasedOnSettings(PCDCommands, i_VM_CSVFeatures.VM_CSVSettings.CSVSettings, ProcessINSFile.PositionCursor.ENUM_FOR.DMIS_COMMAND)

                  lastItemOfDMECommand = WritePCDCommandsFromCSVFeature.Schreibe_Tracefield(lastItemOfDMECommand)

                  lastItemOfDMECommand = WritePCDCommandsFromCSVFeature.Schreibe_Dimension(lastItemOfDMECommand)

                  VM_CSVFeature.VWFeature.ChangeManagerLocationDimensionCommand = WritePCDCommandsFromCSVFeature.CM_DimensionCommand

                  VM_CSVFeature.VWFeature.ChangeManagerLocationDimensionCommands.Add(.ChangeManagerLocationDimensionCommand)

                  'for each PCD-Dimension-command we need a ChangeManager_DimCmd to hold the reference to the pcd-dimension-command
                  .CM_VWFeatureInPCD.CM_DimCmds.Add(New Common.ProcessINSFile.ProcessINSFile.ChangeManager_DimCmd(WritePCDCommandsFromCSVFeature.DimensionCommand, .CM_VWFeatureInPCD, .CM_VWFeatureInPCD.CM_DimCmds) With {.TraceFields = WritePCDCommandsFromCSVFeature.TracfieldCommand})

                ' An empty location change manager is registered before anything is written. No
                ' cursor positioning happens here, so the quality criterion is inserted after the
                ' feature's own command and written without vector output.
                Case ENUM_COMPANIES.BMW_IPPExtended, ENUM_COMPANIES.BMW_IPP4Doors, ENUM_COMPANIES.VWBBPrueftechnik

                  VM_CSVFeature.VWFeature.ChangeManagerLocationDimensionCommand = New Common.ProcessINSFile.ProcessINSFile.ChangeManager_LocationDimensionCommand

                  VM_CSVFeature.VWFeature.ChangeManagerLocationDimensionCommands.Add(VM_CSVFeature.VWFeature.ChangeManagerLocationDimensionCommand)

                  PCDCommands.InsertionPointAfter(lastItemOfDMECommand)

                  Common.WriteToPCD.WriteFeaturesToPP.Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(lastItemOfDMECommand, VM_CSVFeature.CSVFeature, VM_CSVFeature.VWFeature, PCDLRN.ENUM_DIM_OUTPUTTYPE.KEINE_VEKTOREN, Nothing)

                Case Else

                  ' Any other company ends up in the Catch below and is shown as an error dialog.
                  Throw New Exception("Not yet supported company")

              End Select

            End If

          Else

            ' Existing dimensions: only those whose start location command is still in the active
            ' part program get tolerance updates.
            For Each changeManagerLocationDimensionCommand In VM_CSVFeature.VWFeature.ChangeManagerLocationDimensionCommands

              With changeManagerLocationDimensionCommand

                If .DIMENSION_START_LOCATION IsNot Nothing AndAlso
               ClsVerify.IsPCDCommandInActivePP(.DIMENSION_START_LOCATION.Parent, i_VM_CSVFeatures.VM_PCD.PCD.ActivePartProgram) Then

                  ' String.StartsWith is not affected by Option Compare Text, so the "ESP" prefix
                  ' test is case-sensitive. Dimensions whose ID starts with it keep their
                  ' tolerances.
                  If .DIMENSION_START_LOCATION Is Nothing OrElse Not .DIMENSION_START_LOCATION.ID.StartsWith("ESP") Then 'this means the DIMENSION_LOCATIONCommand is OWN DIMENSION_LOCATIONCommand may be not from Espacio-Export

                    Dim FertigeAchseMarkieren As ViewModel.ClsIppDMSFeaturePresenter = VM_CSVFeature.VM_FeatOrOPR.IppDmsFeatureView

                    Dim QCSinglesView = If(FertigeAchseMarkieren Is Nothing, Nothing, FertigeAchseMarkieren.QCSinglesView)

                    ' Each of the ten flags updates one axis item: True for the upper tolerance
                    ' and False for the lower one. Toolkit commands skip all ten.
                    If VM_CSVFeature.IsChangeOn_UpTolItem_1 AndAlso Not IsToolkitCommand Then Update_DimensionAxis(changeManagerLocationDimensionCommand, VM_CSVFeature.TolItem_1, True)

                    If VM_CSVFeature.IsChangeOn_LoTolItem_1 AndAlso Not IsToolkitCommand Then Update_DimensionAxis(changeManagerLocationDimensionCommand, VM_CSVFeature.TolItem_1, False)

                    If VM_CSVFeature.IsChangeOn_UpTolItem_2 AndAlso Not IsToolkitCommand Then Update_DimensionAxis(changeManagerLocationDimensionCommand, VM_CSVFeature.TolItem_2, True)

                    If VM_CSVFeature.IsChangeOn_LoTolItem_2 AndAlso Not IsToolkitCommand Then Update_DimensionAxis(changeManagerLocationDimensionCommand, VM_CSVFeature.TolItem_2, False)

                    If VM_CSVFeature.IsChangeOn_UpTolItem_3 AndAlso Not IsToolkitCommand Then Update_DimensionAxis(changeManagerLocationDimensionCommand, VM_CSVFeature.TolItem_3, True)

                    If VM_CSVFeature.IsChangeOn_LoTolItem_3 AndAlso Not IsToolkitCommand Then Update_DimensionAxis(changeManagerLocationDimensionCommand, VM_CSVFeature.TolItem_3, False)

                    If VM_CSVFeature.IsChangeOn_UpTolItem_4 AndAlso Not IsToolkitCommand Then Update_DimensionAxis(changeManagerLocationDimensionCommand, VM_CSVFeature.TolItem_4, True)

                    If VM_CSVFeature.IsChangeOn_LoTolItem_4 AndAlso Not IsToolkitCommand Then Update_DimensionAxis(changeManagerLocationDimensionCommand, VM_CSVFeature.TolItem_4, False)

                    If VM_CSVFeature.IsChangeOn_UpTolItem_5 AndAlso Not IsToolkitCommand Then Update_DimensionAxis(changeManagerLocationDimensionCommand, VM_CSVFeature.TolItem_5, True)

                    If VM_CSVFeature.IsChangeOn_LoTolItem_5 AndAlso Not IsToolkitCommand Then Update_DimensionAxis(changeManagerLocationDimensionCommand, VM_CSVFeature.TolItem_5, False)

                  End If

                End If

              End With ' changeManagerLocationDimensionCommand

            Next changeManagerLocationDimensionCommand

            ' Reset after the loop regardless of how many dimensions qualified. Edits skipped for
            ' toolkit commands or filtered dimensions are therefore not retried on the next call.
            VM_CSVFeature.IsChangeOn_UpTolItem_1 = False : VM_CSVFeature.IsChangeOn_UpTolItem_2 = False : VM_CSVFeature.IsChangeOn_UpTolItem_3 = False : VM_CSVFeature.IsChangeOn_UpTolItem_4 = False : VM_CSVFeature.IsChangeOn_UpTolItem_5 = False

            VM_CSVFeature.IsChangeOn_LoTolItem_1 = False : VM_CSVFeature.IsChangeOn_LoTolItem_2 = False : VM_CSVFeature.IsChangeOn_LoTolItem_3 = False : VM_CSVFeature.IsChangeOn_LoTolItem_4 = False : VM_CSVFeature.IsChangeOn_LoTolItem_5 = False

          End If

        End If

      End With

    Catch ex As Exception

      ' Any failure, including the unsupported-company exception, ends here as a dialog.
      DialogService.ShowError(ex.Message, Method)

    End Try

  End Sub

  ''' <summary>
  ''' Acts only for Jaguar_IPP. For each registered dimension it makes the trace field command match
  ''' the feature's KFields value: it creates a trace field before the dimension when none is
  ''' tracked, and otherwise rewrites or removes the single one. Returns True when the loop finished
  ''' without an exception.
  ''' </summary>
  Private Function Update_TraceField(VM_CSVFeature As ViewModel.ViewModel_CSVFeature) As Boolean

    Dim IsChangePerformed As Boolean = False

    Dim MethodName As String = $"{ConstClassName} - {System.Reflection.MethodBase.GetCurrentMethod().Name}"

    Try

      With VM_CSVFeature.VWFeature

        With VM_CSVFeature.VM_CSVFeatures

          Select Case .VM_CSVSettingsCoreView.Firma

            Case ENUM_COMPANIES.Jaguar_IPP

            Case Else

              ' In a Boolean function, Return Nothing yields False, so other companies report no
              ' change.
              Return Nothing '  Nichts machen

          End Select

          Dim VM_FeaturesAndOperations = .VM_FeaturesAndOperationsInExecutionOrder

          Dim FertigeAchseMarkieren = VM_CSVFeature.VM_FeatOrOPR

          Dim changeManager_VWFeatureInPCD = VM_CSVFeature.VWFeature.CM_VWFeatureInPCD

          With changeManager_VWFeatureInPCD

            With .CM_VWFeatureCommands

              Dim OriginalCSVFeatureName As String = String.Empty

              Dim changeManagerDimCmds = changeManager_VWFeatureInPCD.CM_DimCmds

              ' Skips dimension entries that hold no command or whose first command is no longer
              ' in the active part program.
              For Each ChangeManagerDimCmd In changeManagerDimCmds

                With ChangeManagerDimCmd

                  If .Count = 0 Then Continue For
                  'here I throw an exeption in PCDLib
                  If ClsVerify.IsPCDCommandInActivePP(.Item(0), VM_CSVFeature.VM_CSVFeatures.VM_PCD.PCD.ActivePartProgram) = False Then Continue For

                  'Jetzt erst das TaceField schreiben:

                  Dim traceField = String.Empty

                  ' traceField stays empty when the feature has no LanromexIDAttributes or no
                  ' KFieldsPerFeature.
                  If VM_CSVFeature.CSVFeature.LanromexIDAttributes IsNot Nothing AndAlso VM_CSVFeature.CSVFeature.LanromexIDAttributes.KFieldsPerFeature IsNot Nothing Then traceField = VM_CSVFeature.CSVFeature.LanromexIDAttributes.KFieldsPerFeature.GetTraceFieldValue

                  ' No trace field tracked yet: find the dimension by ID in its parent command
                  ' list, step one back, and insert the new trace field after that point, which
                  ' puts it directly before the dimension. This branch writes a trace field even
                  ' when traceField is empty.
                  If ChangeManagerDimCmd.TraceFields Is Nothing Then

                    Dim WritePCDCommandsFromCSVFeature As New Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature(VM_CSVFeature.CSVFeature, i_AsyncWorker)

                    Dim CommandsArbeitsgang = .cmdPCD.Parent

                    Dim tempPCDCommand = CommandsArbeitsgang.Item(ChangeManagerDimCmd.Item(0).ID)

                    tempPCDCommand.Prev()

                    CommandsArbeitsgang.InsertionPointAfter(tempPCDCommand)

                    tempPCDCommand = WritePCDCommandsFromCSVFeature.Schreibe_Tracefield(tempPCDCommand)

                    ChangeManagerDimCmd.TraceFields = New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass

                    ChangeManagerDimCmd.TraceFields.Add(tempPCDCommand)

                  ' With exactly one trace field, an empty value deletes the PCD command and
                  ' tracks an empty collection instead. Later calls then take the Count = 0 branch
                  ' and never recreate it.
                  ElseIf .TraceFields.Count = 1 Then

                    If String.IsNullOrEmpty(traceField) Then

                      ChangeManagerDimCmd.TraceFields.Item(0).Remove()

                      ChangeManagerDimCmd.TraceFields = New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass

                    Else

                      ' The text is read again from KFieldsPerFeature rather than reusing
                      ' traceField.
                      OriginalCSVFeatureName = VM_CSVFeature.CSVFeature.LanromexIDAttributes.KFieldsPerFeature.GetTraceFieldValue

                      Dim tempPCDCommand = ChangeManagerDimCmd.TraceFields.Item(0)

                      tempPCDCommand.PutText(OriginalCSVFeatureName, ENUM_FIELD_TYPES.eFT_Row1, 0)

                      ' Example: CSVFeatureName P1 gives the feature text "QDAS_FLAG P1".
                      Dim FeatureName = $"QDAS_FLAG {VM_CSVFeature.CSVFeature.CSVFeatureName}"

                      tempPCDCommand.PutText(FeatureName, ENUM_FIELD_TYPES.eFT_Feature1, 0)

                      tempPCDCommand.ReDraw()

                    End If

                  ' Count 0 occurs after the removal above. A later non-empty value is not written
                  ' back here.
                  ElseIf .TraceFields.Count = 0 Then

                    'nothing to do

                  Else

                    ' More than one trace field stops the loop. The exception is shown by the
                    ' Catch, and the remaining dimensions are left unprocessed.
                    Throw New Exception($"CM_DimCmd.TraceFields.Count <> 1{vbCrLf}{vbCrLf}{ChangeManagerDimCmd.PCDCmd.ID}")

                  End If

                End With ' ChangeManagerDimCmd

              Next ChangeManagerDimCmd

            End With

          End With

        End With

      End With

      ' Set only when the loop completed. The non-Jaguar early return skips it.
      IsChangePerformed = True

    Catch ex As Exception

      DialogService.ShowError(ex.Message, MethodName)

    End Try

    Return IsChangePerformed

  End Function

  ''' <summary>thi function will be call form FindPCDCmdieAndSetDataOfDimensionCommand(aus Klasse ClsTableDataOf_DMECommand)
  ''' </summary>
  ''' <param name="VM_CSVFeature"></param>
  ''' <param name="VW_Feature"></param>
  ''' <returns></returns>
  Private Function Update_TransOffsetAlignment(ByRef VM_CSVFeature As ViewModel.ViewModel_CSVFeature, VW_Feature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature) As Boolean

    Dim IsChangePerformed As Boolean = False

    Dim MethodName As String = $"{ConstClassName} - {System.Reflection.MethodBase.GetCurrentMethod().Name}"

    Try

      ' Runs only when the contour point TRANSOFF collection exists. Each dictionary key is looked
      ' up by axis, and keys with no found alignment are skipped.
      If VW_Feature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint Is Nothing = False Then

        For Each Kvp In VW_Feature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint.TransOffsetAlignDictionary

          Dim arPCDTransOffsetAlign As PCDLRN.Command = VW_Feature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint.Find_TransOffsetAlign_ByAxis(Kvp.Key)

          If arPCDTransOffsetAlign Is Nothing = False Then

            ' The offset is the negated deviation for the matching axis, e.g. DX 1.2 gives offset
            ' -1.2. Axes other than the X, Y and Z groups are left unchanged.
            Select Case arPCDTransOffsetAlign.AlignmentCommand.AXIS

              Case PCDLRN.ENUM_AXIS_TYPE.XAXIS, PCDLRN.ENUM_AXIS_TYPE.VXX

                arPCDTransOffsetAlign.AlignmentCommand.Offset = -VM_CSVFeature.DX

              Case PCDLRN.ENUM_AXIS_TYPE.YAXIS, PCDLRN.ENUM_AXIS_TYPE.VYY

                arPCDTransOffsetAlign.AlignmentCommand.Offset = -VM_CSVFeature.DY

              Case PCDLRN.ENUM_AXIS_TYPE.ZAXIS, PCDLRN.ENUM_AXIS_TYPE.VZZ

                arPCDTransOffsetAlign.AlignmentCommand.Offset = -VM_CSVFeature.DZ
            End Select

          End If

        Next Kvp

      End If

      ' True even when no alignment was found or changed. Only an exception makes the result
      ' False.
      IsChangePerformed = True

    Catch ex As Exception

      DialogService.ShowError(ex.Message, MethodName)

    End Try

    Return IsChangePerformed

  End Function

#End Region

End Class
