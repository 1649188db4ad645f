Option Compare Text

Imports System.Windows
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports GongSolutions.Wpf.DragDrop
Imports Common.Math
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.WpfCustomControlLib
Imports Common.Math.WAI
Imports CSVToPCDConverter_NS.Dialogs
Imports CommunityToolkit.Mvvm.ComponentModel
Imports PCDLRN
Imports Common.Helper.UIBehaviours
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports Common.PCDWrapper
Imports Common.CADAccessLibrary
Imports Common.BasisKlassen.Interfaces
Imports Common.SerializableCommentClasses.Interfaces

Namespace ViewModel
    Partial Public Class ViewModel_FeatureAndOperation
        Inherits ViewModelBase_Feature
        Implements IViewModel_CSVFeature, Interface_AlignmentStatus, IMappenItem, IDropTarget, Common.Helper.UIBehaviours.ExpanderBehaviors.IHasIsExpanded

#Region "Functions - Public"

        ''' <summary>
        ''' Update the checkbox properties for this concrete item to determine, where the alignment commands should  be added
        ''' </summary>
        ''' <param name="_CSVFeatureInAlignmentView">the concrete alignment feature to extract the information from</param>
        ''' <returns></returns>
        Public Function UpdateAlignmentStatusWithInformationFromAlignmentFeatureInCSVFile(_CSVFeatureInAlignmentView As ClsCSVFeatureInAlignmentView, _IsDependentFeature As Boolean) As Boolean
            Dim _bIsOperationOK As Boolean
            Dim _sCurrentProcedure As String

            _sCurrentProcedure = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}",
                ConstClassName, "UpdateAlignmentStatusWithInformationFromAlignmentFeatureInCSVFile")

            ' False is returned only when an exception was caught and shown to the user.
            _bIsOperationOK = False

            Try
                Dim _StatusAlignmentFeature As ViewModel_StatusAlignmentFeature = _CSVFeatureInAlignmentView.StatusAlignmentFeatureView

                ' Dependent features always take the axis flags into the IsAln_f* set, whatever
                ' the alignment type is.
                If _IsDependentFeature Then
                    IsAln_fx = _StatusAlignmentFeature.IsAln_X
                    IsAln_fy = _StatusAlignmentFeature.IsAln_Y
                    IsAln_fz = _StatusAlignmentFeature.IsAln_Z
                Else
                    ' ITERATION fills the IsAln_f* flags, while RPS and 3-2-1 fill IsAln_X/Y/Z. For
                    ' any other alignment type, both sets keep their previous values.
                    Select Case _CSVFeatureInAlignmentView.StatusAlignmentFeatureView.AlGCommandView.AlignmentType
                        Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.ITERATION
                            IsAln_fx = _StatusAlignmentFeature.IsAln_X
                            IsAln_fy = _StatusAlignmentFeature.IsAln_Y
                            IsAln_fz = _StatusAlignmentFeature.IsAln_Z
                        Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.RPS, ENUM_ALIGNMENT_FROMCSVFILE_TYPE.DREI_ZWEI_EINS
                            IsAln_X = _StatusAlignmentFeature.IsAln_X
                            IsAln_Y = _StatusAlignmentFeature.IsAln_Y
                            IsAln_Z = _StatusAlignmentFeature.IsAln_Z
                    End Select
                End If

                ' All comment lines of the CSV item are searched. The alignment comment is the
                ' first line that matches RPSIndentifier, taken from the match to the end of the
                ' line, or empty if no line matches.
                Dim _sCommentArr As String() = Me.ICSVFeatureItem.TXT.AllItems.ToArray
                AusrichtKommentarAufT1 = Me.Get_AlignmentCommentFromCSVFeature(_sCommentArr)

                _bIsOperationOK = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _sCurrentProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK
        End Function

        ''' <summary>
        ''' Update the view with information of a newly created view VM (ViewModel.ViewModel_Feature)
        ''' </summary>
        ''' <returns></returns>
        Public Function UpdateLayerInViewModel() As Boolean Implements IViewModel_CSVFeature.UpdateLayerInViewModel

            Dim _bIsOperationOK As Boolean = False
            Try
                ' VM holds either an operation or a single CSV feature. Each cast that succeeds
                ' forwards the call to that view model.
                Dim _VM_Operation As ViewModel_CSV_OPR = TryCast(VM, ViewModel_CSV_OPR)
                If _VM_Operation IsNot Nothing Then
                    _VM_Operation.UpdateLayerInViewModel()
                End If

                Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                If VM_CSVFeature IsNot Nothing Then
                    VM_CSVFeature.UpdateLayerInViewModel()
                End If

                ' The symmetry flag is copied to the update candidate with the same ID, if one
                ' exists.
                Dim _VWFeat = VM_CSVFeatures.UpdateCandidates.FindByFeatureID(ID)
                If _VWFeat IsNot Nothing Then
                    _VWFeat.IsSymmetrical = IsSymmetrical
                End If

                _bIsOperationOK = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FeatureAndOperation() - UpdateLayerInViewModel()" & ID, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK
        End Function


        ''' <summary>
        ''' This function must be called from the main window once the user has loaded or saved a PartProgramm
        ''' In the function we will make sure, that all feature in the view will be updated,
        ''' so that the status information represent the current status
        ''' </summary>
        ''' <returns></returns>
        Public Function UpdateViewWithFeatureStatusInPartProgram(ByVal Cmds As PCDLRN.Commands) As Boolean Implements IViewModel_CSVFeature.UpdateViewWithFeatureStatusInPartProgram
            Dim _bIsOperationOK As Boolean = False
            Dim _sCurrentProcedure As String = String.Empty

            Try
                ' Without commands the method returns False and shows no message.
                If Cmds Is Nothing Then
                    _bIsOperationOK = False
                    Return _bIsOperationOK
                End If

                ' This only ever sets the presence flag. Clearing it is left to
                ' ResetFeatureInRoutineStatus, which is meant to run before this on a newly loaded
                ' program.
                Dim _cmd As Command = Cmds.Item(ID)
                If _cmd IsNot Nothing Then
                    Me.IsAlreadyPresentInPP = True
                End If

                ' update the inner part of the current class. This type of view docks in the view OperationsNotIterated
                Dim _VM_Operation As ViewModel_CSV_OPR = TryCast(VM, ViewModel_CSV_OPR)
                If _VM_Operation IsNot Nothing Then
                    _VM_Operation.UpdateViewWithFeatureStatusInPartProgram(Cmds)
                End If

                Dim _VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                If _VM_CSVFeature IsNot Nothing Then
                    _VM_CSVFeature.UpdateViewWithFeatureStatusInPartProgram(Cmds)
                End If

                _bIsOperationOK = True
            Catch ex As Exception
                _sCurrentProcedure = String.Format("Class {0} - {1}", ConstClassName, "UpdateViewWithFeatureStatusInPartProgram")
                ' The ID is appended so the message names the feature that failed.
                CustomMessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & ID, _sCurrentProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK
        End Function

        ''' <summary>
        ''' Write the value of all properties of the class to stream, 
        ''' which is implicitely the file CVSOutput.txt
        ''' </summary>
        ''' <param name="SW"></param>
        ''' <returns></returns>
        Public Function Write_ToCSVFile(ByVal SW As StreamWriter) As Boolean Implements IViewModel_CSVFeature.Write_ToCSVFile
            Dim _bIsOperationOK As Boolean = False

            Try
                ' Writing is delegated to the inner view model. If VM is neither type, nothing is
                ' written and True is still returned.
                Dim _VM_Operation As ViewModel_CSV_OPR = TryCast(VM, ViewModel_CSV_OPR)
                If _VM_Operation IsNot Nothing Then
                    _VM_Operation.Write_ToCSVFile(SW)
                End If

                Dim _VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                If _VM_CSVFeature IsNot Nothing Then
                    _VM_CSVFeature.Write_ToCSVFile(SW)
                End If

                _bIsOperationOK = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FeatureAndOperation() - Write_ToCSVFile()" & ID, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK
        End Function

        ''' <summary>
        ''' Remove the CSV comments from part program
        ''' </summary>
        ''' <param name="cmds"></param>
        ''' <returns></returns>
        Public Function Remove_CommentCommands(ByVal cmds As Commands) As Boolean
            Dim _bIsOperationOK As Boolean = False

            Try
                Const MAXNUMBEROFCOMMANDSFORCOMMENTSLINES As Integer = 20

                ' Theoretically  the cmd should not be deleted already, 
                ' because all individual key lines must already been replaced by command things should  be deleted
                ' This objects will be removed from the command structure
                Dim c As Command = Module_ReadFromPP.GetFeature(Me, cmds.CurrentCommand)
                Dim cmdName As String = c.ID

                ' The comment block in front of a feature is found by the feature ID with "_SK"
                ' appended.
                Dim CSV_SK As Command = cmds.Item(cmdName & "_SK") ' start

                ' Are you sure you wanted to assign the start command to End of CSV comment as well ?
                ' Isn't the end of CSV comment and start of CSV comment the same ?
                Dim CSV_SK_End As Command = cmds.Item(cmdName & "_SK")

                ' check if the start command of the range does exisit or not
                If CSV_SK Is Nothing OrElse CSV_SK_End Is Nothing Then
                    _bIsOperationOK = False
                    Return _bIsOperationOK
                End If

                Dim Cmd_CSVIDAsString As String = CSV_SK.ID
                CSV_SK.Next()                       ' Makes CmdCSVstart first command in range

                ' If the start ID equals the feature name, there is no comment block in front of
                ' the feature, so nothing is removed and the call counts as successful.
                If String.Equals(CSV_SK.ID, cmdName) Then
                    _bIsOperationOK = True
                    Return _bIsOperationOK
                End If

                Dim CommentsCount As Integer = 1
                Do
                    CSV_SK_End.Next()
                    ' Walk forward until the command whose ID equals the feature name. Then step
                    ' back one, so the range ends on the last command before the feature. The
                    ' range is removed only when that command is not the start command itself.
                    If String.Equals(CSV_SK_End.ID, cmdName) Then
                        CSV_SK_End.Prev()
                        If Not String.Equals(CSV_SK_End.ID, Cmd_CSVIDAsString) Then
                            ' The loop starts with CommentsCount at 1 and adds one after each
                            ' step, so it exits after 20 Next() calls (1 + 20 > 20). In that case
                            ' nothing is removed, yet the method still returns True.
                            cmds.RemoveCommandRange(CSV_SK, CSV_SK_End)     ' wenn hier auch nur der ID des ersten KommentareKomplex angegeben wird, 
                            Exit Do                                         ' dann wird der erste und alle Folgenden gelöscht.
                        End If
                    End If
                    CommentsCount += 1

                    If CommentsCount > MAXNUMBEROFCOMMANDSFORCOMMENTSLINES Then ' Es dürfen nicht mehr als 20 Kommentarzeilen im in einem Block vorhanden sein. 
                        Exit Do
                    End If

                Loop

                _bIsOperationOK = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FeatureAndOperation - Remove_CommentCommands()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK

        End Function


        ''' <summary>
        ''' Write the comment line as PCD comment to the part program
        ''' </summary>
        ''' <param name="cmds"></param>
        ''' <returns></returns>
        Public Function Write_CommentCommands(ByVal cmds As Commands) As Boolean
            Dim _bIsOperationOK As Boolean = False

            Try
                ' Step back one command and set the insertion point after it, so the comment
                ' commands are written directly in front of the feature command.
                Dim cmd As Command = cmds.Item(ID)                                   ' because the comment of the csv-file must be inserted before the first command, 
                cmd.Prev()                                                           ' we have to get the PREVIUOS command in the PCD.
                cmds.InsertionPointAfter(cmd)

                Dim csvKomment_Start As String
                Dim akt_Command As Command
                Dim _Listsrings As New List(Of String)

                akt_Command = cmd
                csvKomment_Start = SharedStrings.CSVFidesLineIndicator & " " & CSVInputLine
                _Listsrings.Add(csvKomment_Start)

                Dim M_OPR As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature = VM_CSV.CSVFeature
                Dim MMWFeat As New ClsWritePCDCommandsFromCSVFeature(M_OPR, New BackgroundWorker)
                ' The comment commands are written from the model behind VM_CSV, starting at the
                ' command in front of the feature.
                MMWFeat.Schreibe_FeatureComment(akt_Command)

                _bIsOperationOK = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FeatureAndOperation - Write_CommentCommands()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK
        End Function

        Public Function PreAssign_AlignmentAxisFromTComment() As Boolean
            Dim _bIsOperationOK As Boolean = False

            Try
                Dim _VM_CSVFeature As ViewModel_CSVFeature = Nothing

                Dim _VM_Operation As ViewModel_CSV_OPR = TryCast(VM, ViewModel_CSV_OPR)

                ' For an operation, the common feature is applied first. VC operations stop after
                ' it. Otherwise features 1 to 7 follow in that order, and any that are missing are
                ' skipped.
                If _VM_Operation IsNot Nothing Then
                    If _VM_Operation.VM_CSVFeature IsNot Nothing Then
                        Assign_AlignmentAxisFromCSVFeature(_VM_Operation.VM_CSVFeature)
                    End If

                    If VerifyIf.IsVC(_VM_Operation.ID) Then
                        _bIsOperationOK = True
                        Return _bIsOperationOK
                    End If

                    If _VM_Operation.VM_Feature1 IsNot Nothing Then
                        Assign_AlignmentAxisFromCSVFeature(_VM_Operation.VM_Feature1)
                    End If
                    If _VM_Operation.VM_Feature2 IsNot Nothing Then
                        Assign_AlignmentAxisFromCSVFeature(_VM_Operation.VM_Feature2)
                    End If
                    If _VM_Operation.VM_Feature3 IsNot Nothing Then
                        Assign_AlignmentAxisFromCSVFeature(_VM_Operation.VM_Feature3)
                    End If
                    If _VM_Operation.VM_Feature4 IsNot Nothing Then
                        Assign_AlignmentAxisFromCSVFeature(_VM_Operation.VM_Feature4)
                    End If
                    If _VM_Operation.VM_Feature5 IsNot Nothing Then
                        Assign_AlignmentAxisFromCSVFeature(_VM_Operation.VM_Feature5)
                    End If
                    If _VM_Operation.VM_Feature6 IsNot Nothing Then
                        Assign_AlignmentAxisFromCSVFeature(_VM_Operation.VM_Feature6)
                    End If
                    If _VM_Operation.VM_Feature7 IsNot Nothing Then
                        Assign_AlignmentAxisFromCSVFeature(_VM_Operation.VM_Feature7)
                    End If
                Else

                    ' TryCast gives Nothing when VM is neither type.
                    ' Assign_AlignmentAxisFromCSVFeature then does nothing and still reports
                    ' success.
                    _VM_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                    Assign_AlignmentAxisFromCSVFeature(_VM_CSVFeature)

                End If

                _bIsOperationOK = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FeatureAndOperation() - PreAssign_AlignmentAxisFromTComment()" & ID, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK
        End Function



        ''' <summary>
        ''' Reset for a featureandoperation class the status IsPresent, IsPresentPartially, Ischanged, to False
        ''' </summary>
        ''' <returns></returns>
        Public Function ResetFeatureInRoutineStatus() As Boolean
            Dim _bIsOperationOK As Boolean = False

            Try
                IsAlreadyPresentInPP = False
                IsAlreadyPresentPartially = False
                IsVectorPointAlreadyPresentInPP = False
                IsFoundInPPButNotPresentInCSVList = False
                IsMarkedToReplaceWithATKFeature = False

                IsChangeFeature = False

                IsExChangeNormteil = False
                IsPCDAutoFeatureByUser = False
                IsNotChangeManagementSupported = False
                IsVerified = False

                ' The inner view model is reset as well, if there is one.
                VM?.ResetChangeStatus()

                _bIsOperationOK = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FeatureAndOperation - ResetFeatureInRoutineStatus() ", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK
        End Function

        Public Function VerifyAndAssignNormteilIfRequested() As Boolean
            Dim _bIsOperationOK As Boolean = False
            Dim _sCurrentProcedure As String = String.Format("{0} - {1}", ConstClassName, "VerifyAndAssignNormteilIfRequested")

            Try

                ' Only holes get a standard part. For other features, Exit Try skips the success
                ' assignment, so False is returned without a message.
                If Me.IsHole = False Then
                    _bIsOperationOK = False
                    Exit Try
                End If


                Dim _VM_StandardParts = VM_CSVFeatures.VM_StandardParts_LayoutDocument.VM_VorhandeneNormteile

                Dim _ViewModel_CSVFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)

                ' Standard parts only apply to a single CSV feature. For an operation, False is
                ' returned without a message.
                If _ViewModel_CSVFeature Is Nothing Then
                    _bIsOperationOK = False
                    Exit Try
                End If

                ' Check if we've already the standard part in the Povektorpunkt
                If IsVectorPointAlreadyPresentInPP AndAlso UidPOVektorPunkt IsNot Nothing Then
                    Dim _NormteilIDIfExist As String = ClsGiveMe.NormteilFromFeatureComment(New ClsCommandWrapper(UidPOVektorPunkt.FindCommandFromUid(), UidPOVektorPunkt.Cmds).WFeature.FeatureComment)
                    Dim _VM_StandardPart As ViewModel_StandardPart = _VM_StandardParts.FindByID(_NormteilIDIfExist)
                    If _VM_StandardPart IsNot Nothing Then
                        _ViewModel_CSVFeature.VM_StandardPart = _VM_StandardPart
                        _ViewModel_CSVFeature.IsChangeOn_Normteil = False
                    End If
                End If

                ' Check if we've already the standard part in csv-feature line
                Dim _ClsCSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature = FeatureOrOperation.GetCSVFeature

                If _ClsCSVFeature.Normteil IsNot Nothing Then
                    If Not String.IsNullOrWhiteSpace(_ClsCSVFeature.Normteil.ID) Then
                        Dim _VM_StandardPart As ViewModel_StandardPart = _VM_StandardParts.FindByID(_ClsCSVFeature.Normteil.ID)


                        If _VM_StandardPart IsNot Nothing Then
                            _ViewModel_CSVFeature.VM_StandardPart = _VM_StandardPart
                            _ViewModel_CSVFeature.IsChangeOn_Normteil = False
                        Else
                            ' An unknown part ID marks the part as missing only while the feature
                            ' is not yet in the part program. This method never sets
                            ' IsNormteilMissing back to False.
                            If Me.IsAlreadyPresentInPP = False Then
                                IsNormteilMissing = True
                            End If
                        End If ' If _VM_StandardPart IsNot Nothing Then
                    Else
                        ' An empty part ID counts as missing only when neither the feature nor its
                        ' vector point is in the part program and the feature can't be measured
                        ' from the MST parameters.
                        If Me.IsAlreadyPresentInPP = False AndAlso Me.IsVectorPointAlreadyPresentInPP = False AndAlso Me.IsMeasureableFromMSTParameters = False Then
                            IsNormteilMissing = True
                        End If
                    End If 'If Not String.IsNullOrWhiteSpace(_ClsCSVFeature.Normteil.ID) Then
                Else
                    ' Without a Normteil object in the CSV line, any part assigned earlier,
                    ' including one from the vector point, is cleared.
                    _ViewModel_CSVFeature.VM_StandardPart = Nothing
                End If ' If _ClsCSVFeature.Normteil IsNot Nothing Then

                _bIsOperationOK = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _sCurrentProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK
        End Function
#End Region

#Region "Change Management"
        Public Function ResetChangeStatus() As Boolean Implements IViewModel_CSVFeature.ResetChangeStatus
            Dim _bIsOperationOK As Boolean = False

            Try

                If IppDmsFeatureView IsNot Nothing Then
                    IppDmsFeatureView.ResetChangeStatus()
                End If

                IsChangeFeature = False

                '[RefactorNote]: We had this requrement and such classes should no longer exists 
                'True -> it is not necessary to update the presenter, VM_ and the CSVFeatureItem objects
                ' not need to check this as we are reseting everything ( optimize workflow not needed till we get performance issue from profiler)
                Dim _VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                ' For an operation, the common feature is reset first, but its result is ignored;
                ' only the operation's reset result is returned. If VM is neither type, the result
                ' stays False and no message is shown.
                If _VM_CSVFeature IsNot Nothing Then
                    _bIsOperationOK = _VM_CSVFeature.ResetChangeStatus()
                Else
                    Dim _VM_Operation As ViewModel_CSV_OPR = TryCast(VM, ViewModel_CSV_OPR)
                    If _VM_Operation IsNot Nothing Then
                        ' an operation contains two features and the common feature
                        '[RefactorNote]: this IF should not be necessary but lets keep for the moment 
                        If _VM_Operation.VM_CSVFeature IsNot Nothing Then
                            _VM_Operation.VM_CSVFeature.ResetChangeStatus()
                        End If
                        _bIsOperationOK = _VM_Operation.ResetChangeStatus()
                    End If
                End If

            Catch ex As Exception
                Dim _sCurrentProcedure As String = String.Format("{0} - {1}", ConstClassName, "ResetChangeStatus")
                CustomMessageBox.Show(ex.Message, _sCurrentProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try


            Return _bIsOperationOK
        End Function

        Public Function UpdateChangeStatus(ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation) As Boolean Implements IViewModel_CSVFeature.UpdateChangeStatus
            Dim _sCurrentProcedure = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "UpdateChangeStatus")
            Dim _bIsOperationOK As Boolean = False

            Try
                ' The IppDms change status is reset before the inner view model computes the new
                ' change status.
                If IppDmsFeatureView IsNot Nothing Then
                    IppDmsFeatureView.ResetChangeStatus()
                End If

                ' Dispatch is by the exact runtime type name. A type derived from
                ' ViewModel_CSVFeature or ViewModel_CSV_OPR would match neither case, and the
                ' method returns False.
                Select Case VM.GetType.Name
                    Case "ViewModel_CSVFeature"
                        _bIsOperationOK = CType(VM, ViewModel_CSVFeature).UpdateChangeStatus(VM_FeatOrOPR)
                    Case "ViewModel_CSV_OPR"
                        _bIsOperationOK = CType(VM, ViewModel_CSV_OPR).UpdateChangeStatus(VM_FeatOrOPR)
                End Select
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _sCurrentProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK
        End Function
#End Region

#Region "align the viewmodel with the classmodel"

        ''' <summary>
        ''' Get the center point of the feature or operation from the model behind the Viewmodel
        ''' </summary>
        ''' <returns></returns>
        Public Function GetCenterPoint() As Common.Math.WAI.Point

            Dim _centerPoint As New Common.Math.WAI.Point
            Dim _sCurrentProcedure As String = String.Format("{0} - {1}", "ViewModel_FeaturesAndOperationsInExecutionOrder", "GetCenterPoint")

            Try

                ' TypeName gives the exact type name, and "Nothing" for an empty VM. Any other
                ' value returns the default Point created above.
                Select Case TypeName(VM)

                    Case "ViewModel_CSVFeature"
                        ' retrieve the point from the model of the viewmodel
                        _centerPoint = TryCast(VM, ViewModel_CSVFeature).CSVFeature.Point
                    Case "ViewModel_CSV_OPR"
                        ' retrieve the point from the model of the viewmodel
                        _centerPoint = TryCast(VM, ViewModel_CSV_OPR).OPR.CSVFeature.Point
                End Select
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _sCurrentProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _centerPoint
        End Function

#End Region

#Region "Overriden Methods"
        Public Overrides Function ToString() As String
            ' The ID is used as display text wherever the item is shown as a string.
            Return ID
        End Function
#End Region

#Region "Shared Functions"
        Public Shared Function UpdateExistingItemPresenter(_FeatOrOprPresenter As ViewModel_FeatureAndOperation, ByVal _Cmd As Command,
                                                       _FeatureType As ENUM_FEATURE_TYPE
                                                       ) As Boolean
            Dim _bIsOperationOK = False
            Dim _sCurrentProcedure = String.Format("{0} - {1}", ConstClassName, "UpdateExistingItemPresenter")

            Try

                Select Case _FeatureType
                    Case ENUM_FEATURE_TYPE.PO_POINT
                        _FeatOrOprPresenter.IsVectorPointAlreadyPresentInPP = True

                        ' An existing wrapper is kept. A new one is created from _Cmd without its
                        ' Commands collection.
                        If _FeatOrOprPresenter.POPunktWrapped Is Nothing Then
                            _FeatOrOprPresenter.POPunktWrapped = New ClsCommandWrapper(_Cmd, Nothing)
                        End If


                        If _FeatOrOprPresenter.WrappedCmd Is Nothing Then
                            _FeatOrOprPresenter.WrappedCmd = _FeatOrOprPresenter.POPunktWrapped
                        End If


                    ' For a real feature, WrappedCmd only falls back to the PO point wrapper, so
                    ' it stays Nothing when neither is set.
                    Case ENUM_FEATURE_TYPE.REAL_FEATURE
                        _FeatOrOprPresenter.IsAlreadyPresentInPP = True


                        If _FeatOrOprPresenter.WrappedCmd Is Nothing Then
                            _FeatOrOprPresenter.WrappedCmd = _FeatOrOprPresenter.POPunktWrapped
                        End If
                End Select
                ' this assignment is just to be safe that the member is filled
                If _FeatOrOprPresenter.FileInfoPP Is Nothing Then
                    Dim _PartProgramm As PartProgram = _Cmd.Parent.Parent
                    _FeatOrOprPresenter.FileInfoPP = New System.IO.FileInfo(_PartProgramm.FullName)

                End If

                ' A failed index lookup is ignored, so the flags set above still stand. IndexInPP
                ' then keeps its previous value.
                Try
                    _FeatOrOprPresenter.IndexInPP = _Cmd.Parent.IndexOf(_Cmd)
                Catch ex As Exception

                End Try

                _bIsOperationOK = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _sCurrentProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK
        End Function
#End Region

#Region "Handlers"
        Public Sub TrackStatusOfIsAlreadyPresent(sender As ICSVFeature, e As EventArgs)
            Try
                ' nothing specific since all properties for tracking are handled in base class
                Me.IsAlreadyPresentInPP = sender.IsAlreadyPresentInPP
            Catch ex As Exception
                Dim _sCurrentProcedure = String.Format("{0} - {1}", ConstClassName, "TrackStatusOfIsAlreadyPresent")
                CustomMessageBox.Show(ex.Message, _sCurrentProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private Sub POPointWasAddedHandler(sender As Object, e As EventArgs)
            Dim _sCurrentMethod As String = String.Format("{0} - {1}", ConstClassName, "POPointWasAddedHandler")

            Try
                Dim featOrOPR As ViewModel_FeatureAndOperation = TryCast(sender, ViewModel_FeatureAndOperation)
                ' Events from senders that are not a ViewModel_FeatureAndOperation are ignored.
                If featOrOPR Is Nothing Then Return

                ' Maybe UidPCDCmd is not already filled so lets instantiate it
                If featOrOPR.UidPCDCmd Is Nothing AndAlso featOrOPR.POPunktWrapped IsNot Nothing Then
                    featOrOPR.UidPCDCmd = featOrOPR.POPunktWrapped.Uid
                End If

                ' Presenter flags are updated only when the PO point wrapper actually holds a
                ' command.
                If featOrOPR.POPunktWrapped IsNot Nothing AndAlso featOrOPR.POPunktWrapped.Command IsNot Nothing Then
                    ' The item exist in the command line so lets update properties like timestamp
                    UpdateExistingItemPresenter(featOrOPR, featOrOPR.POPunktWrapped.Command, ENUM_FEATURE_TYPE.PO_POINT)
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _sCurrentMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private Sub RmeasFeatureOnPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Try
                ' Changes to HasErrors and IsOk are ignored.
                If e.PropertyName = "HasErrors" OrElse e.PropertyName = "IsOk" Then Exit Try

                If e.PropertyName = "IsNormteilMissing" Then
                    If VM_CSV.VM_RmeasFeature IsNot Nothing Then
                        Me.IsNormteilMissing = VM_CSV.VM_RmeasFeature.IsNormteilMissing
                    End If
                End If

                ' For an operation with both feature 1 and feature 2, the summary flag is True as
                ' soon as either feature misses its standard part. This overrides the value copied
                ' above.
                If e.PropertyName = "IsNormteilMissing" OrElse e.PropertyName = "IsNormteilMissing" Then ' Not necessary "OrElse e.PropertyName = "IsPCDAutoFeatureByUser"
                    ' Entpricht unserer Logik für die Zusammenfassung. Wenn nicht beide Features einer 2PUK mit Normteil ohne Fehler sind,
                    ' dann sollte die Message box "Ein fehlendes Normteil ist definiert" angezeigt werden
                    ' Ansonsten wenn beide Messmerkmale kein Fehler und kein Normteil fehlt, Norm teil ist schon definiert.
                    If Me.VM_Operation IsNot Nothing AndAlso Me.VM_Operation.VM_Feature1 IsNot Nothing AndAlso Me.VM_Operation.VM_Feature2 IsNot Nothing Then
                        If Me.VM_Operation.VM_Feature1.IsNormteilMissing = False AndAlso Me.VM_Operation.VM_Feature2.IsNormteilMissing = False Then
                            Me.IsNormteilMissing = False
                        Else
                            Me.IsNormteilMissing = True
                        End If
                    End If
                End If 'If e.PropertyName = "IsNormteilMissing" OrElse e.PropertyName = "IsNormteilMissing" Then
            Catch ex As Exception
                Dim _sCurrentProcedure As String = String.Format("{0} - {1}", ConstClassName, "RmeasFeatureOnPropertyChanged")
                CustomMessageBox.Show(ex.Message, _sCurrentProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
#End Region

#Region "Get Comments and Alignment Axis"


        ' Die Zeichen, Achsbezeichnungen, die für die Iteration oder als Kommentarzeichen für die DKF, EZ und Iteration 
        ' eingesetzt werden, werden hier nur durch Leerstellen ersetzt.
        Private Function Get_AlignmentCommentFromCSVFeature(_sCommentArr As String()) As String
            Dim _sCurrentProcedure As String = String.Format("{0} - {1}", ConstClassName, "Get_AlignmentCommentFromCSVFeature")
            Dim _sAlign_Bsp As String = String.Empty
            Dim _CSVFeatureComment As String
            Dim _Matchcollection As MatchCollection = Nothing

            Try

                For Each _CSVFeatureComment In _sCommentArr

                    ' Empty and Nothing lines are skipped. Any exception is shown to the user and
                    ' yields the value found so far, which is empty.
                    If Not String.IsNullOrEmpty(_CSVFeatureComment) Then
                        _Matchcollection = Nothing

                        Dim _regexIteration As New Regex(CStr(RegexPattern.RPSIndentifier))
                        _Matchcollection = _regexIteration.Matches(_CSVFeatureComment)
                        ' We extract the first alignment comment found in the comment lines
                        If _Matchcollection.Count > 0 Then

                            Dim _SingleCommentMatch As Match = _Matchcollection(0)

                            Dim _pos As Integer = _CSVFeatureComment.IndexOf(_SingleCommentMatch.Value)
                            _sAlign_Bsp = _CSVFeatureComment.Substring(_pos)
                            Exit For

                        End If

                    End If
                Next
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _sCurrentProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _sAlign_Bsp

        End Function

        Private Function Assign_AlignmentAxisFromCSVFeature(VM_CSVFeature As ViewModel_CSVFeature) As Boolean
            Dim _bIsOperationOK As Boolean = False

            Try
                If VM_CSVFeature IsNot Nothing Then

                    ' Comment lines are applied in the order T1, T2, T3. Empty ones are skipped.
                    If Not String.IsNullOrEmpty(VM_CSVFeature.T1) Then
                        Assign_AlignmentAxisFromCommentLine(VM_CSVFeature.T1)
                    End If
                    If Not String.IsNullOrEmpty(VM_CSVFeature.T2) Then
                        Assign_AlignmentAxisFromCommentLine(VM_CSVFeature.T2)
                    End If
                    If Not String.IsNullOrEmpty(VM_CSVFeature.T3) Then
                        Assign_AlignmentAxisFromCommentLine(VM_CSVFeature.T3)
                    End If

                End If
                ' This also returns True when no view model was passed.
                _bIsOperationOK = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FeatureAndOperation() - Assign_AlignmentAxisFromCSVFeature()" & ID, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _bIsOperationOK
        End Function
#End Region

    End Class

End Namespace
