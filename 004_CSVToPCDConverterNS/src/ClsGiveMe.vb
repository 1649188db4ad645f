' Resolves standard-part names and PCDLRN commands for the CSV features held in the view models,
' and writes the results back into those view models. NormteilFromPP works out which command
' describes a feature, reads the standard-part name from it or from the commands before it, and
' links the matching standard part to the feature. The other shared functions read the
' inspection-file comment, parse standard-part names out of comment text, and search attached part
' programs for a command by ID. Each function catches its own exceptions, reports them through
' DialogService.ShowError and returns its default value. The only state kept between calls is the
' cached comment wrapper.
Option Strict On
Option Explicit On
Option Infer Off
Imports Common.PCDWrapper.SharedClasses
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services.PresenterServices
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses.IPP_DMS
Imports PCDLRN

Public Class ClsGiveMe
  Private Const ConstClassName As String = "ClsGiveMe"
  Public Sub New(ByRef _FeatureAndOprPresenter As ViewModel_FeatureAndOperation, _VerifyIfIsFlipped As ClsVerifyIfIsFlipped)
  End Sub
#Region "Normteile"
  ''' <summary>
  ''' Returns True whenever a non-empty name is found, even if the layout document holds no standard
  ''' part with that name. It returns False when no name is found or when an exception is caught.
  ''' </summary>
  Public Shared Function NormteilFromPP(cmd As Command, VM_FeatureAndOPR As ViewModel_FeatureAndOperation) As Boolean
    Const sBaseMethodName As String = "NormteilFromPP"
    Dim sMethodName As String = $"{ConstClassName} - {ConstClassName}.{sBaseMethodName} : {VM_FeatureAndOPR.ID}"
    Dim bResult As Boolean = False

    Try
      Dim Cmds As Commands = cmd.Parent

      Dim x As ViewModel_CSVFeature = TryCast(VM_FeatureAndOPR.VM, ViewModel_CSVFeature)
      Dim sCmd As Command
      sCmd = cmd
      ' For a command of type 515, text fields 1 and 2 hold two candidate IDs. The command named
      ' by the first ID is used only if its type is 615 or 616. Otherwise the command named by the
      ' second ID is used if it exists. If the first ID finds nothing, the original command is
      ' kept.
      Select Case sCmd.Type
        Case CType(515, OBTYPE)
          Dim sID As String
          sID = CStr(sCmd.GetText(CType(3, ENUM_FIELD_TYPES), 1))
          Dim sTextINsertByFAndPGetNormteil As String
          sTextINsertByFAndPGetNormteil = CStr(sCmd.GetText(CType(3, ENUM_FIELD_TYPES), 2))


          Dim sCmdA As Command
          sCmdA = Cmds.Item(sID)
          If (sCmdA IsNot Nothing) Then
            Select Case sCmdA.Type
              Case CType(615, OBTYPE), CType(616, OBTYPE)
                sCmd = sCmdA
              Case Else
                'Search for the command having ID = sTextINsertByFAndPGetNormteil
                sCmdA = Cmds.Item(sTextINsertByFAndPGetNormteil)
                If (sCmdA IsNot Nothing) Then
                  sCmd = sCmdA
                End If
            End Select 'Case sCmdA.Type
          End If 'If (sCmdA IsNot Nothing) Then


      End Select
      'Try to get it by searching up
      Dim Normteil As String = String.Empty
      ' An ES feature takes its name from the "Artifact" toolkit data. Any other command is
      ' stepped back through at most four preceding commands.
      If (Common.ProcessINSFile.ProcessINSFile.VerifyIf.IsESFeatureForVW(sCmd)) Then
        Normteil = CStr(sCmd.GetToolkitData("Artifact"))
      Else
        For i As Integer = 1 To 4
          sCmd.Prev()
          If (sCmd.Type = CType(195, OBTYPE)) Then
            Dim sTemp As String = TryCast(sCmd.GetFieldValue(CType(133, ENUM_FIELD_TYPES), 1), String)
            ' The loop stops at the first command of type 195, whether it matches or not. A
            ' match needs field 133 to equal "TELRILIN_STANDARDPART" exactly, case included.
            If ((sTemp Is Nothing) OrElse (Not String.Equals(sTemp, "TELRILIN_STANDARDPART"))) Then Exit For
            ' Quote characters are removed, so a field value of "M8" wrapped in double quotes
            ' becomes M8.
            Normteil = CStr(sCmd.GetFieldValue(CType(134, ENUM_FIELD_TYPES), 1)).Replace("""", "")
            Exit For
          End If
        Next
      End If
      If (Not String.IsNullOrEmpty(Normteil)) Then
        Dim _Normteil As ViewModel_StandardPart
        bResult = True
        Dim Features As ViewModel_CSVFeatures = x.VM_FeatOrOPR.VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures
        Dim FEATOPR_List As ViewModel_FeaturesAndOperationsInExecutionOrder = Features.VM_FeaturesAndOperationsInExecutionOrder
        _Normteil = Features.VM_StandardParts_LayoutDocument.VM_VorhandeneNormteile.FindByID(Normteil)
        ' If the feature already has a standard part, the found part inherits its FuerCSVFeature
        ' and replaces it. It is then linked to the feature whose ID equals that value.
        ' SingleOrDefault throws if two features share that ID, and the error ends up in the
        ' dialog handler.
        If ((_Normteil IsNot Nothing) AndAlso (x.VM_StandardPart IsNot Nothing)) Then
          _Normteil.FuerCSVFeature = x.VM_StandardPart.FuerCSVFeature
          x.VM_StandardPart = _Normteil

          Dim FeatureCSV As ViewModel_FeatureAndOperation = (From f As ViewModel_FeatureAndOperation In FEATOPR_List Where String.Equals(f.ID, _Normteil.FuerCSVFeature)).SingleOrDefault
          x.VM_StandardPart.FeatAndOprView = FeatureCSV

          For Each item As ViewModel_StandardPart In Features.VM_StandardParts_LayoutDocument.VM_BenötigteNormteile
            If String.Equals(item.FuerCSVFeature, VM_FeatureAndOPR.ID) Then
              Dim sTest As ViewModel_StandardPart = _Normteil
            End If
          Next

          'Update the CSV representation in LayoutDocument
          x.UpdateRelatedLists()
        ElseIf ((_Normteil IsNot Nothing) And (x.VM_StandardPart Is Nothing)) Then
          ' If the feature has no standard part yet, a new one is built from the found part's name
          ' and collection and bound to this feature's ID.
          x.VM_StandardPart = New ViewModel_StandardPart(_Normteil.Normteil, _Normteil.VM_StandardParts, Features)
          x.VM_StandardPart.FuerCSVFeature = VM_FeatureAndOPR.ID
        End If

        ' Keeps the TELRILIN_STANDARDPART parameter in the CSV view equal to the name found. This
        ' runs even when no standard part matched.
        Dim _NormteilView As ViewModel_CSV_MSTParamPair = New Finder_ViewModel_CSV_MSTParamPair(x.VM_CSV_MST.VM_MSTParamPairs, "TELRILIN_STANDARDPART").Found
        If (_NormteilView IsNot Nothing) Then
          _NormteilView.ParamValue = Normteil
        End If
      End If ' If (Not String.IsNullOrEmpty(Normteil)) Then

    Catch ex As Exception
      DialogService.ShowError(ex.Message, sMethodName)
    End Try

    Return bResult
  End Function
  ''' <summary>
  ''' Filled on the first successful lookup and returned unchanged on every later call, whatever
  ''' Cmds is passed after that.
  ''' </summary>
  Public Shared Property _WrappedFileContentComment As ClsCommandWrapper
  Public Shared Function InspectionFileCommentFromMR(Cmds As Commands) As ClsCommandWrapper
    Dim sMethodName As String = $"{ConstClassName} - {"InspectionFileCommentFromMR"}"
    InspectionFileCommentFromMR = Nothing
    Try
      If (Cmds IsNot Nothing) Then
        ' The comment is expected directly after the command whose ID is the inspection-files
        ' marker. c.Next() moves to that following command before the IsComment check.
        Dim c As Command = Cmds.Item(ClsInspectionFiles.Const_InspectionFiles_Comment)
        If (c IsNot Nothing) Then
          c.Next()
          If (c.IsComment) Then
            If (_WrappedFileContentComment Is Nothing) Then
              _WrappedFileContentComment = New ClsCommandWrapper(c, Cmds)
            End If 'If (_WrappedFileContentComment Is Nothing) Then
            InspectionFileCommentFromMR = _WrappedFileContentComment
          End If 'If (c.IsComment) Then
        End If
      End If 'If (Cmds IsNot Nothing) Then

    Catch ex As Exception
      DialogService.ShowError(ex.Message, sMethodName)
    End Try
  End Function
  ''' <summary>
  ''' For example, "A;STANDARTPART[M8];B" splits on semicolons, and the segment "STANDARTPART[M8]"
  ''' loses its token to become "[M8]". Splitting that on the brackets leaves "", "M8" and "", so M8
  ''' is returned. The token is matched as spelled here, and Contains also matches it inside longer
  ''' text.
  ''' </summary>
  Public Shared Function NormteilFromFeatureComment(sFeatureComment As String) As String
    Const sBaseMethodName As String = "NormteilFromFeatureComment"
    Dim sMethodName As String = $"{ConstClassName} - {ConstClassName}.{sBaseMethodName}"
    NormteilFromFeatureComment = String.Empty

    Try
      If (String.IsNullOrEmpty(sFeatureComment)) Then
        NormteilFromFeatureComment = String.Empty
        Exit Function
      End If
      Dim sValues() As String = sFeatureComment.Split(";"c)
      ' If two segments contain the token, SingleOrDefault throws. The error is reported and the
      ' result stays empty.
      Dim sValueContainedNormteil As String = (From x In sValues Where x.Contains("STANDARTPART")).SingleOrDefault
      If (sValueContainedNormteil IsNot Nothing) Then
        Dim arrValues() As String = sValueContainedNormteil.Replace("STANDARTPART", "").Split("["c, "]"c)
        Dim sNormteil As String = (From x In arrValues Where Not String.IsNullOrEmpty(x)).SingleOrDefault
        If (sNormteil IsNot Nothing) Then
          NormteilFromFeatureComment = sNormteil
        End If
      End If
    Catch ex As Exception
      DialogService.ShowError(ex.Message, sMethodName)
    End Try
  End Function

#End Region


  Public Shared Function VectorPointCommandFromPP(Cmds As ICommands, VM_FeatureAndOPR As ViewModel_FeatureAndOperation) As ICommand
    Dim IcmdResult As ICommand = Nothing
    Dim sMethodName As String = $"{ConstClassName} - {"VectorPointCommandFromPP"}"
    Try
      Dim _Features As ViewModel_CSVFeatures = VM_FeatureAndOPR.VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures
      ' Delegates to the shared library function of the same name, passing the feature ID and the
      ' Firma value from the CSV settings. If the result is not a Command, the CType conversion
      ' throws and Nothing is returned.
      IcmdResult = CType(Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(Cmds, VM_FeatureAndOPR.ID, _Features.VM_CSVSettings.CSVSettings.Firma), Command)
    Catch ex As Exception
      ' The feature ID is added to the name only on the error path. The ?. keeps a Nothing view
      ' model from raising a second exception here.
      sMethodName = $"{sMethodName} : {VM_FeatureAndOPR?.ID}"
      DialogService.ShowError(ex.Message, sMethodName)
    End Try
    Return IcmdResult
  End Function


  ''' <summary>
  ''' Attached part programs are searched in list order. A wrapper without a part program or command
  ''' list falls back to the active program or to that program's commands.
  ''' </summary>
  Public Shared Function FeatureCmdFromAnyAttachedPP(VM_FeatAndOPR As ViewModel_FeatureAndOperation, sID As String, PCD As PCDLRN.Application) As Command
    FeatureCmdFromAnyAttachedPP = Nothing
    Try
      Dim AttachedPPs As ViewModel_AttachPPs = VM_FeatAndOPR.VM_CSVFeatures.VM_Funktionsmasse.VM_AttachPPs
      For Each item As ViewModel_AttachPP In AttachedPPs
        Dim PP As PartProgram = If(item.AttachPP.WPp.PP, PCD.ActivePartProgram)
        Dim Cmds As Commands = If(item.AttachPP.WPp.Cmds, PP.Commands)
        Dim CmdFound As Command = Cmds.Item(sID)
        If (CmdFound IsNot Nothing) Then
          ' Each hit moves the insertion point and rewrites the feature's file info, wrapper,
          ' index and IDInAttachPP. This happens even when the hit is flow control, in which case
          ' the search continues. If only flow-control commands match, Nothing is returned but the
          ' view model keeps the last hit's data.
          Cmds.InsertionPointAfter(CmdFound)
          VM_FeatAndOPR.FileInfoPP = item.FileInfo
          VM_FeatAndOPR.WrappedCmd = New ClsCommandWrapper(CmdFound, Cmds)
          VM_FeatAndOPR.IndexInPP = VM_FeatAndOPR.WrappedCmd.IndexInPP
          If (Not String.IsNullOrEmpty(item.ID)) Then
            ' For example, attach ID "PP2" with command ID "PNT5" gives "PP2:PNT5".
            VM_FeatAndOPR.IDInAttachPP = $"{item.ID}:{CmdFound.ID}"
          Else
            VM_FeatAndOPR.IDInAttachPP = CmdFound.ID
          End If
          If (Not CmdFound.IsFlowControl) Then
            Return CmdFound
          End If
        End If
      Next 'For Each item As ViewModel_AttachPP In AttachedPPs 
    Catch ex As Exception
      Dim sMethodName As String = $"{ConstClassName} - {"FeatureCmdFromAnyAttachedPP"} (1)"
      DialogService.ShowError(ex.Message, sMethodName)
    End Try
  End Function
  ''' <summary>
  ''' Tries each ID in order and returns the first non-flow-control match. Earlier IDs that hit only
  ''' flow control still leave their data in the view model.
  ''' </summary>
  Public Shared Function FeatureCmdFromAnyAttachedPP(_FeatAndOPRView As ViewModel_FeatureAndOperation, sIDs As String(), _PCD As PCDLRN.Application) As Command
    FeatureCmdFromAnyAttachedPP = Nothing
    Try
      For Each item As String In sIDs
        Dim _CmdFound As Command = FeatureCmdFromAnyAttachedPP(_FeatAndOPRView, item, _PCD)
        If (_CmdFound IsNot Nothing) Then
          Return _CmdFound
        End If
      Next
      Return Nothing
    Catch ex As Exception
      Dim sMethodName As String = $"{ConstClassName} - {"FeatureCmdFromAnyAttachedPP"} (2)"
      DialogService.ShowError(ex.Message, sMethodName)
    End Try
  End Function
  ''' <summary>
  ''' Looks up each part program by file name and uses the active program when that name is not
  ''' found. Unlike the first overload, it changes no view model or insertion point and accepts
  ''' flow-control commands.
  ''' </summary>
  Public Shared Function FeatureCmdFromAnyAttachedPP(VM_AttachPPs As ViewModel_AttachPPs, sID As String, PCD As PCDLRN.Application) As Command
    FeatureCmdFromAnyAttachedPP = Nothing
    Try
      If (PCD Is Nothing) Then
        Return Nothing
      End If

      Dim PPs As PartPrograms = PCD.PartPrograms
      For Each item As String In (From _item As ViewModel_AttachPP In VM_AttachPPs Select _item.FileName)
        Dim PP As PartProgram = PPs.Item(item)
        If (PP Is Nothing) Then PP = PCD.ActivePartProgram
        Dim Cmds As Commands = PP.Commands
        Dim _Cmd As Command = Cmds.Item(sID)
        If (_Cmd IsNot Nothing) Then Return _Cmd
      Next
    Catch ex As Exception
      Dim sMethodName As String = $"{ConstClassName} - {"FeatureCmdFromAnyAttachedPP"} (3)"
      DialogService.ShowError(ex.Message, sMethodName)
    End Try
  End Function
  ''' <summary>
  ''' An exception from the lookup, including one caused by a Nothing wrapper, is reported and
  ''' Nothing is returned.
  ''' </summary>
  Public Shared Function FeatureWCmdFromWrappedCommands(_WrappedPPs As ClsPPsWrapper, sID As String) As ClsCommandWrapper
    FeatureWCmdFromWrappedCommands = Nothing
    Try
      Return _WrappedPPs.FindFeatureByID(sID)
    Catch ex As Exception
      Dim sMethodName As String = $"{ConstClassName} - {"FeatureWCmdFromWrappedCommands"} (3)"
      DialogService.ShowError(ex.Message, sMethodName)
    End Try
  End Function


End Class
