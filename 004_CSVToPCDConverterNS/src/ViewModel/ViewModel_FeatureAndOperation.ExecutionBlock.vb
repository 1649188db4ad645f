' Sets execution blocks and runs collision-detection paths in the active part program for one
' feature or operation. It also mirrors mapping identifiers between the Ipp views and
' IPEUidMappen, and reads alignment axes out of a comment line. Both Execute methods first look up
' the item's command by ID. They then look for named block-start, block-end and group commands:
' these names come from the ID, or from the feature labels for one company setting. Whatever range
' they find goes to the part program's SetExecutionBlock. IsSingleFeatureSelected gates
' CanExecute_SetExecutionBlock, and it also reconciles the list: items whose commands have gone
' from the program are cleaned up, then the list view is refreshed.
Imports BmwTeileSpezifischerCode.BMWExportIpp
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Input
Imports Common.BasisKlassen
Imports Common.Helper.UIBehaviours.ExpanderBehaviors
Imports IppDmsServiceLibrary
Imports Common.Math.ClsPCDMathStd
Imports Common.Math
Imports Common.PCDConnect.ViewModel
Imports Common.MTObservableCollection
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports CSVConverter.DataAccessFromXMLFile
Imports CSVConverter.Viewmodel.Base
Imports Common.PCDCommandsMVVM
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.PCDWrapperPresenter
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports Common.WpfCustomControlLib
Imports Common.BasisKlassen.Interfaces
Imports Common.SerializableCommentClasses.Interfaces
Imports GongSolutions.Wpf.DragDrop

Namespace ViewModel

    Partial Public Class ViewModel_FeatureAndOperation
        Inherits ViewModelBase_Feature
        Implements IViewModel_CSVFeature
        Implements Interface_AlignmentStatus
        Implements IMappenItem
        Implements IDropTarget
        Implements IHasIsExpanded

#Region "Commands and underlaying methods"

#Region "Command_RunCollisionDetection"

        ''' <summary>
        ''' Sets the feature's execution block and runs collision detection over it. If both the
        ''' block start and block end commands are found, they form the range. Otherwise the single
        ''' command named by ID is used on its own. If neither exists, nothing runs and only the
        ''' cursor is reset.
        ''' </summary>
        Private Sub Execute_RunCollisionDetection()

            Dim sFunctionName As String = $"{ConstClassName} - Command_RunCollisionDetection"

            Try
                ' With no PCD connection or no active part program, the method returns silently
                ' and the cursor is never changed.
                If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing OrElse VM_PCD.PCD.ActivePartProgram Is Nothing Then
                    Exit Sub
                End If

                Dim PCDCmds As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands
                Dim cmd As PCDLRN.Command = Nothing

                VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Wait
                ' This lookup may return Nothing. It is used only as the fallback when no
                ' start/end pair is found.
                cmd = PCDCmds.Item(ID)

                ' Lets the UI show the wait cursor before the automation calls that follow.
                PresenterServices.PumpEvents()

                Dim PCDPart As PCDLRN.PartProgram = PCDCmds.Parent
                ' Block commands are found by name. For ID "P1" that is "P1_S" to "P1_E" with the
                ' group "P1_TELRILIN". BMW uses "BMWIPP_P1" and "P1_GROUP" instead.
                Dim sNameOfRectangel As String = $"{ID}_S"
                Dim sNameOfRectangelEnd As String = $"{ID}_E"
                Dim Rectangelstart As PCDLRN.Command = PCDCmds.Item(sNameOfRectangel)
                Dim Rectangelend As PCDLRN.Command = PCDCmds.Item(sNameOfRectangelEnd)
                Dim sNameOfTELRILIN As String = $"{ID}_TELRILIN"
                Dim TELRILINRoutineFeature As PCDLRN.Command = PCDCmds.Item(sNameOfTELRILIN)
                Dim EnumCompany As Common.CommonEnumerations.ENUM_COMPANIES = VM_CSVFeatures.VM_CSVSettings.Firma
                ' In this company branch Rectangelend is forced to Nothing, so the range branch
                ' below can never run for it. Collision detection then falls back to the single
                ' command found by ID, if there is one.
                If EnumCompany = Common.CommonEnumerations.ENUM_COMPANIES.BMW Then
                    sNameOfRectangel = $"BMWIPP_{ID}"
                    sNameOfRectangelEnd = sNameOfRectangel
                    Rectangelstart = PCDCmds.Item(sNameOfRectangel)
                    Rectangelend = Nothing
                    sNameOfTELRILIN = $"{ID}_GROUP"
                    TELRILINRoutineFeature = PCDCmds.Item(sNameOfTELRILIN)

                End If
                ' Only a group command of type 752 is changed: its toggle field 2 is set to 0
                ' before the block is set. Commands of any other type are left as they are.
                If TELRILINRoutineFeature IsNot Nothing AndAlso TELRILINRoutineFeature.Type = 752 Then
                    TELRILINRoutineFeature.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.efValue, 0)
                End If


                If Rectangelstart IsNot Nothing AndAlso Rectangelend IsNot Nothing Then

                    ' The insertion point is moved behind the block start before the block is set,
                    ' so the program cursor sits at the start of the range.
                    PCDCmds.InsertionPointAfter(Rectangelstart)
                    ' The parent is cast to IPartProgram here. It is the same object that PCDPart
                    ' refers to.
                    CType(PCDCmds.Parent, PCDLRN.IPartProgram).SetExecutionBlock(Rectangelstart,
                                  Rectangelend)
                    PCDPart.DoCollisionDetectPath(Rectangelstart, Rectangelend)
                ElseIf cmd IsNot Nothing Then
                    PCDCmds.InsertionPointAfter(cmd)
                    PCDPart.SetExecutionBlock(cmd, cmd)
                    PCDPart.DoCollisionDetectPath(cmd, cmd)
                End If

                ' The cursor is reset both on the normal path and in the Catch block, because this
                ' method has no Finally.
                VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Arrow
                PresenterServices.PumpEvents()
            Catch ex As Exception
                VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Arrow
                ' Errors are shown to the user as a warning and are not rethrown, so the command
                ' fails quietly apart from the message box.
                CustomMessageBox.Show(ex.Message, sFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

#End Region

#Region "Command_SetExecutionBlock"

        ''' <summary>
        ''' Sets the execution block for this item and tries sources in a fixed order. First a group
        ''' command of type 752 selects its own block. Next comes the named start/end range. Then
        ''' the command range of the feature or operation view model. Last, the single command. The
        ''' parameter is not read; everything works on Me. The Finally block resets the cursor even
        ''' after the early Exit Sub calls.
        ''' </summary>
        Private Sub Execute_SetExecutionBlock(ByVal SelectedFeaturePresenter As ViewModel_FeatureAndOperation)

            Dim sFunctionName As String = $"{ConstClassName} - Command_SetExecutionBlock"

            Try
                If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing OrElse VM_PCD.PCD.ActivePartProgram Is Nothing Then
                    Exit Sub
                End If

                Dim PCDCmds As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands
                Dim cmd As PCDLRN.Command = Nothing

                VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Wait
                Dim VectorPointStartWrapped As ClsCommandWrapper = Nothing
                ' If no command carries the ID, a helper searches the program for this item's
                ' vector point command instead.
                Dim iCmd As PCDLRN.ICommand = PCDCmds.Item(ID)
                If iCmd Is Nothing Then
                    iCmd = ClsGiveMe.VectorPointCommandFromPP(PCDCmds, Me)
                End If
                cmd = iCmd

                ' When a command is found, it is scrolled into view and the program cursor is
                ' placed behind it.
                If cmd IsNot Nothing Then
                    VectorPointStartWrapped = New ClsCommandWrapper(cmd, Nothing)
                    VectorPointStartWrapped.Uid.ScrollCommandIntoViewAndPositionCursorBehindIt()
                End If

                PresenterServices.PumpEvents()

                Dim PCDPart As PCDLRN.PartProgram = PCDCmds.Parent
                Dim sNameOfRectangel As String = $"{ID}_S"
                Dim sNameOfRectangelEnd As String = $"{ID}_E"
                Dim Rectangelstart As PCDLRN.Command = PCDCmds.Item(sNameOfRectangel)
                Dim Rectangelend As PCDLRN.Command = PCDCmds.Item(sNameOfRectangelEnd)
                Dim sNameOfTELRILIN As String = $"{ID}_TELRILIN"
                Dim TELRILINRoutineFeature As PCDLRN.Command = PCDCmds.Item(sNameOfTELRILIN)
                Dim EnumCompany As Common.CommonEnumerations.ENUM_COMPANIES = VM_CSVFeatures.VM_CSVSettings.Firma
                Dim EndDimensionCommand As ClsCommandWrapper
                ' In this company branch the group and block names come from the feature labels
                ' instead of the ID. The block end is the vector point command, or its
                ' end-dimension command when that exists. Without a vector point, Rectangelend
                ' stays as looked up by the "_E" name.
                If EnumCompany = Common.CommonEnumerations.ENUM_COMPANIES.BMW Then
                    Dim ipplabels As ClsFeatureLabel = VM_CSV.CSVFeature.FeatureLabel
                    sNameOfTELRILIN = ipplabels.Label_Group
                    TELRILINRoutineFeature = PCDCmds.Item(sNameOfTELRILIN)
                    sNameOfRectangel = ipplabels.Label_BWMIppFeature
                    sNameOfRectangelEnd = sNameOfRectangel
                    Rectangelstart = PCDCmds.Item(sNameOfRectangel)

                    If VectorPointStartWrapped IsNot Nothing Then
                        Rectangelend = VectorPointStartWrapped.Command

                        ' The wrapper is built even if the lookup returns Nothing, which is why
                        ' its Command is checked before use.
                        EndDimensionCommand = New ClsCommandWrapper(VectorPointStartWrapped.WFeature.FindFeatureLocationEndDimensionCommand(), Nothing)

                        If EndDimensionCommand.Command IsNot Nothing Then
                            Rectangelend = EndDimensionCommand.Command
                        End If
                    End If

                End If
                ' A group of type 752 takes priority. Its own execution block is selected and the
                ' method ends, so none of the range or fallback paths run.
                If TELRILINRoutineFeature IsNot Nothing AndAlso TELRILINRoutineFeature.Type = 752 Then
                    Dim group As ClsCommandWrapper = New ClsCommandWrapper(TELRILINRoutineFeature, Nothing)
                    group.Uid.Group.SelectExecutionBlock()

                    Exit Sub
                End If


                ' A complete named start/end pair sets the block and ends the method. A start
                ' alone does not count.
                If Rectangelstart IsNot Nothing AndAlso Rectangelend IsNot Nothing Then

                    PCDCmds.InsertionPointAfter(Rectangelstart)
                    PCDPart.SetExecutionBlock(Rectangelstart,
                                  Rectangelend)
                    Exit Sub
                End If

                Dim WrappedCommandArr As ClsCommandWrapper() = Nothing
                Dim FindFidesAlignmentCommentCmd As ClsCommandWrapper = Nothing

                ' These two type checks are independent. If VM is neither type, WrappedCommandArr
                ' stays Nothing and the single-command fallback at the end is used.
                If TypeOf VM Is ViewModel_CSV_OPR Then
                    WrappedCommandArr = CType(VM, ViewModel_CSV_OPR).OPR.GetCommandRange(PCDCmds)
                End If

                If TypeOf VM Is ViewModel_CSVFeature Then
                    WrappedCommandArr = CType(VM, ViewModel_CSVFeature).CSVFeature.GetCommandRange(PCDCmds)
                    Dim enmCompany As Common.CommonEnumerations.ENUM_COMPANIES = VM_CSVFeatures.VM_CSVSettings.Firma
                    If enmCompany = Common.CommonEnumerations.ENUM_COMPANIES.Fides Then
                        ' For this company the block start is replaced by the alignment comment
                        ' command that belongs to the first command, when one is found. The block
                        ' then begins at that comment instead of at the feature itself.
                        FindFidesAlignmentCommentCmd = WrappedCommandArr(0).Uid.FindFidesCommentCommand
                        If FindFidesAlignmentCommentCmd IsNot Nothing Then
                            WrappedCommandArr(0) = FindFidesAlignmentCommentCmd
                        End If
                    End If
                End If

                If WrappedCommandArr IsNot Nothing Then
                    Try
                        ' Element 0 is treated as the block start and element 1 as the block end.
                        If FindFidesAlignmentCommentCmd IsNot Nothing Then
                            PCDPart.SetExecutionBlock(FindFidesAlignmentCommentCmd.Command, WrappedCommandArr(1).Command)
                        Else
                            PCDPart.SetExecutionBlock(WrappedCommandArr(0).Command, WrappedCommandArr(1).Command)
                        End If
                        Exit Sub
                    Catch ex As Exception
                        ' If setting the range throws, for example when the array has fewer than
                        ' two elements or a command is missing, the block is retried as element 0
                        ' alone. Only a failure of that retry is reported.
                        Try
                            PCDPart.SetExecutionBlock(WrappedCommandArr(0).Command, WrappedCommandArr(0).Command)
                        Catch ex0 As Exception
                            CustomMessageBox.Show(ex0.Message, sFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
                        End Try
                    End Try
                ElseIf cmd IsNot Nothing Then
                    PCDCmds.InsertionPointAfter(cmd)
                    PCDPart.SetExecutionBlock(cmd, cmd)
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, sFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Finally
                ' Runs on every path, including each Exit Sub, so the wait cursor never stays set.
                VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Arrow
                PresenterServices.PumpEvents()
            End Try
        End Sub


        ''' <summary>
        ''' The command is enabled only when exactly one item is selected and it is present in the
        ''' active measurement routine. IsSingleFeatureSelected has side effects: it can clean up
        ''' items and refresh the list view while this check is being evaluated.
        ''' </summary>
        Private Function CanExecute_SetExecutionBlock(ByVal SelectedFeaturePresenter As ViewModel_FeatureAndOperation) As Boolean


            If IsSingleFeatureSelected AndAlso (SelectedFeaturePresenter IsNot Nothing) Then
                Return SelectedFeaturePresenter.IsPresentInTheActiveMessurementRoutine()
            End If


            Return False

        End Function

#End Region

#End Region

#Region "Properties"

        ''' <summary>
        ''' Reading prefers the feature view, then the group view, then IPEUidMappen. Writing
        ''' updates IPEUidMappen and the feature view, never the group view. So a value written
        ''' while only a group view exists reads back as the group view's value.
        ''' </summary>
        Public Property SystemID As String Implements IMappenItem.SystemID
            Get
                If IppDmsFeatureView IsNot Nothing Then
                    Return IppDmsFeatureView.SystemID
                ElseIf IppDmsGroupFeatureView IsNot Nothing Then
                    Return IppDmsGroupFeatureView.SystemID
                Else
                    Return IPEUidMappen.IPESystemID
                End If
            End Get
            Set(value As String)
                IPEUidMappen.IPESystemID = value
                If IppDmsFeatureView IsNot Nothing Then
                    IppDmsFeatureView.SystemID = value
                End If
                MyBase.OnPropertyChanged(NameOf(SystemID))
            End Set
        End Property

        ''' <summary>
        ''' Unlike SystemID, this has no group-view step: without a feature view it falls back
        ''' straight to IPEUidMappen. Writes update both stores.
        ''' </summary>
        Public Property PCDUidLo As Integer Implements IMappenItem.PCDUidLo
            Get
                If IppDmsFeatureView IsNot Nothing Then
                    Return IppDmsFeatureView.PCDUidLo
                Else
                    Return IPEUidMappen.PCDUidLo
                End If
            End Get
            Set(value As Integer)
                IPEUidMappen.PCDUidLo = value
                If IppDmsFeatureView IsNot Nothing Then
                    IppDmsFeatureView.PCDUidLo = value
                End If
                MyBase.OnPropertyChanged(NameOf(PCDUidLo))
            End Set
        End Property

        ''' <summary>
        ''' Same read and write rules as PCDUidLo.
        ''' </summary>
        Public Property PCDUidHi As Integer Implements IMappenItem.PCDUidHi
            Get
                If IppDmsFeatureView IsNot Nothing Then
                    Return IppDmsFeatureView.PCDUidHi
                Else
                    Return IPEUidMappen.PCDUidHi
                End If
            End Get
            Set(value As Integer)
                IPEUidMappen.PCDUidHi = value
                If IppDmsFeatureView IsNot Nothing Then
                    IppDmsFeatureView.PCDUidHi = value
                End If
                MyBase.OnPropertyChanged(NameOf(PCDUidHi))
            End Set
        End Property

        ''' <summary>
        ''' Reads follow the same three-step order as SystemID. Writes also skip the group view.
        ''' </summary>
        Public Property Name As String Implements IMappenItem.Name
            Get
                If IppDmsFeatureView IsNot Nothing Then
                    Return IppDmsFeatureView.Name
                ElseIf IppDmsGroupFeatureView IsNot Nothing Then
                    Return IppDmsGroupFeatureView.Name
                Else
                    Return IPEUidMappen.IPEName
                End If
            End Get
            Set(value As String)
                IPEUidMappen.IPEName = value
                If IppDmsFeatureView IsNot Nothing Then
                    IppDmsFeatureView.Name = value
                End If
                ' The change notice is raised as "Name" and as "IPEName", so bindings listening to
                ' either name are refreshed.
                MyBase.OnPropertyChanged(NameOf(Name))
                MyBase.OnPropertyChanged("IPEName")
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Returns False for empty text, for text with no identifier match, or when an exception is
        ''' shown. Otherwise it stores the comment, records the feature number, and sets axis flags
        ''' from each main-alignment-axis match. The flags are only ever set to True here, never
        ''' cleared, so repeated calls add to them.
        ''' </summary>
        Private Function Assign_AlignmentAxisFromCommentLine(ByVal sTComment As String) As Boolean

            Try
                If String.IsNullOrEmpty(sTComment) Then
                    Return False
                End If
                Dim colMatches As MatchCollection = Nothing
                Dim RegexFeature As New Regex(SharedPattern.RegexPattern.RPSIndentifier)
                colMatches = RegexFeature.Matches(sTComment)
                Dim match As Match = Nothing
                If colMatches.Count = 0 Then
                    Return False
                End If
                ' The alignment comment is built from a one-element array that holds just this
                ' comment line.
                AusrichtKommentarAufT1 = Get_AlignmentCommentFromCSVFeature({sTComment})
                match = colMatches(0)
                Dim RegexFeatureAlignmentAxis As String = SharedPattern.RegexPattern.RPSMainAlignAxis
                Dim RegexRPSMainAlignAxis As New Regex(RegexFeatureAlignmentAxis)
                colMatches = RegexRPSMainAlignAxis.Matches(sTComment)
                ICSVFeatureItem.AlnAxis.RPSAlignmentComment = sTComment
                ' The text from the first identifier match onward is split on "_", and only
                ' exactly three parts are used. For example, a tail "A_25_B" gives number 25,
                ' which lies in 21..49, so the flag is set. "A_7_B" stores "7" without the flag.
                ' "A_25" is ignored.
                Dim iIndexOf As Integer = sTComment.IndexOf(match.Value)
                Dim arrData As String() = sTComment.Substring(iIndexOf).Split("_", StringSplitOptions.None)
                If arrData.Length = 3 Then
                    Try
                        ' A non-numeric middle part makes CInt throw before sRPSFeatureNummer is
                        ' assigned. The exception is swallowed, so neither value changes.
                        Dim ifeatureNummer As Integer = CInt(arrData(1))
                        ICSVFeatureItem.AlnAxis.sRPSFeatureNummer = arrData(1)

                        ' The range is 21 inclusive to 50 exclusive. The flag is only set here,
                        ' never reset.
                        If ifeatureNummer >= 21 AndAlso ifeatureNummer < 50 Then
                            ICSVFeatureItem.AlnAxis.IsNebenRPSFeatureInSymmetriepunkt = True
                        End If
                    Catch ex As Exception
                    End Try
                End If
                For Each item As Match In colMatches
                    Dim sAlnAxis As Char() = item.Value.ToCharArray

                    ' The first character of each match chooses the flag group: uppercase F, H, S
                    ' or T set the main axis flags, and lowercase f or h set the f-flags. Any
                    ' other first character is ignored. The remaining characters are read without
                    ' regard to case. For example, "Fxz" sets IsAln_X and IsAln_Z, and "hY" sets
                    ' IsAln_fy.
                    Select Case sAlnAxis(0)
                        Case "F"c, "H"c, "S"c, "T"c
                            For iIndex As Integer = 1 To sAlnAxis.Length - 1
                                Select Case sAlnAxis(iIndex)
                                    Case "X"c, "x"c
                                        IsAln_X = True
                                        Continue For
                                    Case "Y"c, "y"c
                                        IsAln_Y = True
                                        Continue For
                                    Case "Z"c, "z"c
                                        IsAln_Z = True
                                        Continue For
                                    Case Else
                                        Continue For
                                End Select
                            Next
                        Case "f"c, "h"c
                            For iIndex As Integer = 1 To sAlnAxis.Length - 1
                                Select Case sAlnAxis(iIndex)
                                    Case "X"c, "x"c
                                        IsAln_fx = True
                                        Continue For
                                    Case "Y"c, "y"c
                                        IsAln_fy = True
                                        Continue For
                                    Case "Z"c, "z"c
                                        IsAln_fz = True
                                        Continue For
                                    Case Else
                                        Continue For
                                End Select
                            Next
                    End Select
                Next
                Return True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"{NameOf(ViewModel_FeatureAndOperation)}() - Assign_AlignmentAxisFromCommentLine()" & ID, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Returns False when the selection count is known and is not exactly one, when a command
        ''' lookup throws, or when an error is shown. Otherwise it returns True, including when
        ''' nothing is selected. Along the way it checks, by unique ID, that the selected item's
        ''' commands still exist. It updates the item's presence flags and cleans up items whose
        ''' commands are gone.
        ''' </summary>
        Private Function IsSingleFeatureSelected() As Boolean

            Dim bModified As Boolean

            Try
                ' Dient nur der sicherheit falls es in der Oberfläche auf tauchen soll das mehrere Feature ausgewählt sind
                If VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing AndAlso
                   VM_FeaturesAndOperationsInExecutionOrder.SelectedIndexCollection IsNot Nothing AndAlso
                   VM_FeaturesAndOperationsInExecutionOrder.SelectedIndexCollection.Count <> 1 Then
                    Return False
                End If

                ' Here cmd is the selected list item, not a part program command.
                Dim cmd = VM_FeaturesAndOperationsInExecutionOrder?.SelectedItem
                If cmd IsNot Nothing AndAlso cmd.WrappedCmd IsNot Nothing AndAlso cmd.WrappedCmd.Uid IsNot Nothing Then
                    Dim uid As ClsUID = cmd.WrappedCmd.Uid
                    Dim Commandscol As PCDLRN.Commands = cmd.WrappedCmd.Commands

                    If uid Is Nothing OrElse Commandscol Is Nothing Then Return False

                    Dim Nativecmd As PCDLRN.Command
                    Try
                        ' A throwing lookup counts as "not selectable", and no cleanup is done.
                        Nativecmd = Commandscol.FindByUniqueID(uid.Hi, uid.Lo)
                    Catch ex As Exception
                        Return False
                    End Try

                    If Nativecmd IsNot Nothing Then
                        ' The same unique ID with the same ID counts as present. An ID that starts
                        ' with "_" or ends with "_PO" is treated as a vector point, and only that
                        ' one flag is set. The same unique ID with a different ID clears both
                        ' flags.
                        If String.Equals(Nativecmd.ID, cmd.WrappedCmd.ID) Then


                            If cmd.WrappedCmd.ID.StartsWith("_"c) OrElse cmd.WrappedCmd.ID.EndsWith("_PO") Then
                                cmd.IsVectorPointAlreadyPresentInPP = True
                            Else
                                cmd.IsAlreadyPresentInPP = True
                            End If
                        Else
                            cmd.IsAlreadyPresentInPP = False
                            cmd.IsVectorPointAlreadyPresentInPP = False
                        End If
                    End If

                    If Nativecmd Is Nothing Then 'Der Nutzer hat das Feature in der PCD Software entfernt.

                        bModified = True

                        cmd.CleanupAfterFeatureGotRemovedByUserInPCD()

                        ' The selected item was already cleaned, so its WrappedCmd is Nothing and
                        ' it drops out of this list. Every other item is checked against the
                        ' selected item's command collection.
                        Dim lstFeature As List(Of ViewModel_FeatureAndOperation) =
                                VM_FeaturesAndOperationsInExecutionOrder.Where(Function(x As ViewModel_FeatureAndOperation) x.WrappedCmd IsNot Nothing).ToList()

                        For Each item As ViewModel_FeatureAndOperation In lstFeature

                            uid = item.WrappedCmd.Uid
                            Nativecmd = Commandscol.FindByUniqueID(uid.Hi, uid.Lo)
                            If Nativecmd Is Nothing Then

                                item.CleanupAfterFeatureGotRemovedByUserInPCD()

                            End If

                        Next

                    End If
                End If

                ' Runs after the check above. If that check cleaned the item, POPunktWrapped is
                ' already Nothing and this block is skipped.
                If cmd IsNot Nothing AndAlso cmd.POPunktWrapped IsNot Nothing AndAlso cmd.POPunktWrapped.Uid IsNot Nothing Then
                    Dim uid As ClsUID = cmd.POPunktWrapped.Uid
                    Dim Commandscol As PCDLRN.Commands = cmd.POPunktWrapped.Commands

                    If uid Is Nothing OrElse Commandscol Is Nothing Then Return False

                    Dim Nativecmd As PCDLRN.Command
                    Try
                        Nativecmd = Commandscol.FindByUniqueID(uid.Hi, uid.Lo)
                    Catch ex As Exception
                        Return False
                    End Try

                    If Nativecmd IsNot Nothing Then
                        ' Only the vector point flag is updated for the PO point; the feature flag
                        ' is left as it is.
                        If String.Equals(Nativecmd.ID, cmd.POPunktWrapped.ID) Then

                            cmd.IsVectorPointAlreadyPresentInPP = True
                        Else

                            cmd.IsVectorPointAlreadyPresentInPP = False
                        End If
                    End If

                    If Nativecmd Is Nothing Then 'Der Nutzer hat das Feature in der PCD Software entfernt.

                        bModified = True

                        cmd.CleanupAfterFeatureGotRemovedByUserInPCD()

                        Dim lstFeature As List(Of ViewModel_FeatureAndOperation) =
                                VM_FeaturesAndOperationsInExecutionOrder.Where(Function(x As ViewModel_FeatureAndOperation) x.POPunktWrapped IsNot Nothing).ToList()

                        For Each item As ViewModel_FeatureAndOperation In lstFeature

                            uid = item.POPunktWrapped.Uid
                            Nativecmd = Commandscol.FindByUniqueID(uid.Hi, uid.Lo)
                            If Nativecmd Is Nothing Then
                                item.CleanupAfterFeatureGotRemovedByUserInPCD()
                            End If

                        Next

                    End If
                End If

                ' The list view is refreshed once, however many items were cleaned.
                If bModified = True Then
                    VM_CSVFeatures.Command_UpdateListCollectionView.Execute(Nothing)
                End If
                Return True

            Catch ex As Exception
                Dim s As String = String.Format("{0} - {1}", ConstClassName, NameOf(IsSingleFeatureSelected))
                CustomMessageBox.Show(ex.Message, s, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Detaches the item from the part program. Both wrappers are dropped, both presence flags
        ''' are cleared, the routine status is reset, and IndexInPP is set to INDEX_Int32MaxValue
        ''' instead of a real position.
        ''' </summary>
        Private Function CleanupAfterFeatureGotRemovedByUserInPCD() As Boolean

            Dim bResult As Boolean = False
            Dim sFunctionName As String = String.Format("{0} - {1}", ConstClassName, NameOf(CleanupAfterFeatureGotRemovedByUserInPCD))
            Try
                WrappedCmd = Nothing
                IndexInPP = INDEX_Int32MaxValue
                POPunktWrapped = Nothing
                IsVectorPointAlreadyPresentInPP = False
                IsAlreadyPresentInPP = False
                ResetFeatureInRoutineStatus()

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, sFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bResult
        End Function

        ''' <summary>
        ''' True only when exactly one wrapped part program is open. Zero or several give False.
        ''' </summary>
        Private Function IsSinglePartProgramOpen() As Boolean

            Dim iCount As Integer
            Dim bResult As Boolean = False

            iCount = VM_CSVFeatures.WrappedPPs.Count

            If iCount = 1 Then
                bResult = True
            End If
            Return bResult
        End Function

        ''' <summary>
        ''' Marks the currently selected program entry for writing if it is not yet present in the PCD.
        ''' All other previously marked entries are unmarked.
        ''' </summary>
        Private Sub MarkSelectedAndUnmarkFeaturesThatAreAlreadyPresentInMR()

            ' Here selectedItem is the list view model, and selectedFeature is its selected entry.
            Dim sFunctionDescription As String = $"{ConstClassName} - MarkSelectedAndUnmarkFeaturesThatAreAlreadyPresentInMR"

            Try

                Dim selectedItem = VM_FeaturesAndOperationsInExecutionOrder
                If selectedItem Is Nothing Then
                    Return
                End If

                Dim selectedFeature = selectedItem.SelectedItem

                Dim PCDCmds As PCDLRN.Commands = Nothing
                ' With no active part program the method returns before unmarking anything, so
                ' earlier marks stay as they were.
                If VM_PCD?.PCD?.ActivePartProgram IsNot Nothing Then

                    PCDCmds = VM_PCD.PCD.ActivePartProgram.Commands

                End If

                If PCDCmds Is Nothing Then
                    Return
                End If


                Dim selectedItems As New List(Of ViewModel_FeatureAndOperation)
                If selectedFeature IsNot Nothing Then selectedItems.Add(selectedFeature)


                ' Clear previously marked states if needed
                If selectedItem.MarkedItems IsNot Nothing AndAlso selectedItem.MarkedItems.Count > 0 Then
                    ' At most one ID ends up in this set, because only the single selected feature
                    ' is collected. Every other marked item gets unmarked.
                    Dim selectedIds As New HashSet(Of String)(StringComparer.Ordinal)
                    For Each feature In selectedItems
                        selectedIds.Add(feature.ID)
                    Next

                    ' The loop runs over a copy, so it is unaffected if clearing a mark removes
                    ' the item from MarkedItems.
                    Dim markedClone = New List(Of ViewModel_FeatureAndOperation)(selectedItem.MarkedItems)
                    For Each item As ViewModel_FeatureAndOperation In markedClone
                        If Not selectedIds.Contains(item.ID) Then
                            If item.IsMarkedForWriteIt Then
                                item.IsMarkedForWriteIt = False
                            End If
                        End If
                    Next
                End If

                ' With nothing selected, the method only unmarks.
                If selectedItems.Count = 0 Then
                    Return
                End If

                ' Update flags for selected items: mark those that are not yet present in the PCD
                For Each item As ViewModel_FeatureAndOperation In selectedItems
                    Dim foundCmd As PCDLRN.Command = Nothing
                    ' An item is marked exactly when it is not yet present in the active program.
                    ' The found command is not used here. The flag is assigned only when it
                    ' differs from the current value.
                    Dim shouldMark As Boolean = Not VerifyIf.IsFeaturePresentInActivePP(VM_Settings.Firma, PCDCmds, item.ID, foundCmd)
                    If item.IsMarkedForWriteIt <> shouldMark Then
                        item.IsMarkedForWriteIt = shouldMark
                    End If
                Next

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, sFunctionDescription, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub


#End Region


    End Class

End Namespace
