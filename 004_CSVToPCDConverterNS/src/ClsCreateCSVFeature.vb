' Compares a feature with comment data stored alongside it in the PCD and records any difference
' as change flags on the feature's view model. For the LANROMEX company setting,
' FromFidesLineIfPresent compares the stored Fides lines with the feature's current CSV input
' lines by position. It also parses the last Fides line and attaches the result to the VW feature.
' For BMW, ReadBMWIppFeatureLabelIfPresent flags a missing feature label. Both return False only
' when the expected comment is absent, and every method reports exceptions in a message box
' without rethrowing them.
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.LambdaExpressionBuilder
Imports Common.Localization
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib

Friend Class ClsCreateCSVFeature

#Region "Public Methods"
    ''' <summary>
    ''' Returns True when there is no PCD counterpart, for companies other than LANROMEX, and when
    ''' lines differ. Differences are reported only through the view-model flags, not through the
    ''' return value.
    ''' </summary>
    Public Function FromFidesLineIfPresent(ByRef VWFeature As ProcessINSFile.ClsVWFeature,
                                           ByRef VM_CSVFeature As ViewModel.ViewModel_CSVFeature) As Boolean

        Dim Result As Boolean = True

        Try
            If VWFeature.CM_VWFeatureInPCD Is Nothing Then
                Return Result
            End If

            ' Only LANROMEX is checked here. Every other company falls through and returns True
            ' without touching the change flags.
            Select Case VM_CSVFeature.VM_CSVFeatures.VM_CSVSettings.Firma
                Case ENUM_COMPANIES.LANROMEX

                    Dim CM_FidesComment As ChangeManager_CommentCmdClass = VWFeature.CM_VWFeatureInPCD.CM_FidesComment
                    ' A missing Fides comment is the only case that returns False. It is also the
                    ' only case here that calls UpdateChangeStatus to refresh the displayed
                    ' status.
                    If CM_FidesComment Is Nothing Then
                        VM_CSVFeature.IsChangeOn_FidesLines = True
                        VM_CSVFeature.IsChangeOn_FidesLines_Reason = VM_CSVFeature.VM_CSVFeatures.Localize.ToolTip.ChangeManager_FidesCommentIsMissing
                        VM_CSVFeature.IsChangeOn_FidesLines_MissingFidesLines = True
                        VM_CSVFeature.UpdateChangeStatus(VM_CSVFeature.VM_FeatOrOPR)
                        Return False
                    End If

                    Dim CSVFeature As New ClsCSVFeature(VM_CSVFeature.VM_CSVFeatures.CSVFeatures)

                    Dim CSV_InputLines As List(Of String) = New List(Of String)

                    ' Without a CSV view model the list stays empty. Any non-empty set of Fides
                    ' lines then fails the count check: with 3 Fides lines and no CSV, 0 differs
                    ' from 3.
                    If VM_CSVFeature.VM_FeatOrOPR.VM_CSV IsNot Nothing Then
                        CSV_InputLines = VM_CSVFeature.VM_FeatOrOPR.VM_CSV.CSVInputLines
                    End If
                    Dim FidesLines As List(Of String) = CM_FidesComment.CSVInputLines

                    ' If the counts differ, no line-by-line comparison runs, so
                    ' CSVFeature.CSVInputLines stays empty. After the loop, the reason holds the
                    ' last Fides line.
                    If CSV_InputLines.Count <> FidesLines.Count Then
                        VM_CSVFeature.IsChangeOn_FidesLines = True
                        For Each itm In FidesLines
                            VM_CSVFeature.IsChangeOn_FidesLines_Reason = itm
                        Next
                    Else
                        ' Lines are compared after trimming, so leading or trailing whitespace
                        ' alone never counts as a change. The first mismatch sets the flag and
                        ' ends the loop.
                        For LineIndex As Integer = 0 To FidesLines.Count - 1
                            Dim FidesLine As String = FidesLines.Item(LineIndex)

                            ' Each Fides line, including a repeated one, is compared against the
                            ' CSV line at the same position.
                            Dim CSVInputLine As String = CSV_InputLines.Item(LineIndex)

                            ' Fides lines are collected up to and including the first mismatching
                            ' line. When all lines match, every line is collected.
                            CSVFeature.CSVInputLines.Add(FidesLine)
                            If CSVInputLine.Trim().Equals(FidesLine.Trim()) = False Then
                                VM_CSVFeature.IsChangeOn_FidesLines = True
                                For Each itm In FidesLines
                                    VM_CSVFeature.IsChangeOn_FidesLines_Reason = itm
                                Next
                                Exit For
                            End If
                        Next
                    End If

                    ' Parsing runs whether or not the lines matched. It needs a CSV view model and
                    ' at least one Fides line.
                    If VM_CSVFeature.VM_FeatOrOPR.VM_CSV IsNot Nothing Then
                        If FidesLines IsNot Nothing AndAlso FidesLines.Count > 0 Then
                            Dim FirstLine As String = VM_CSVFeature.VM_FeatOrOPR.VM_CSV.CSVInputLines.LastOrDefault
                            ' Only the last Fides line is parsed. Einlesen_CSVZeile returns the
                            ' filled feature, which replaces the local one.
                            CSVFeature.CSVInputLine = FidesLines.Last
                            If String.IsNullOrEmpty(CSVFeature.CSVInputLine) = False Then
                                CSVFeature = ProcessINSFile.ClsCSVFeatures.Einlesen_CSVZeile(CSVFeature,
                                                                                         VM_CSVFeature.VM_CSVFeatures.VM_CSVSettings.CSVSettings,
                                                                                         Common.CommonEnumerations.ENUM_OPERATION.Find_Next_Operation,
                                                                                         Nothing)
                                ' Attaching the parsed feature and setting IsFidesFeature exposes
                                ' the Fides data on the VW feature for later use.
                                VWFeature.CSVFidesFeature = CSVFeature
                                VWFeature.IsFidesFeature = True
                            End If

                            Dim OPRLine As String = CM_FidesComment.OPRInputLine


                        End If
                    End If

            End Select


        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_CreateCSVFeature - FromFidesLine()", MessageBoxButton.OK, MessageBoxImage.Warning)
            ' An exception returns True, so the caller treats it like the no-difference case after
            ' the message box closes.
            Return True
        End Try
        Return Result
    End Function


    Public Function ReadBMWIppFeatureCommentsIfPresent(ByRef VWFeature As ProcessINSFile.ClsVWFeature,
                                                       ByRef VM_CSVFeature As ViewModel.ViewModel_CSVFeature) As Boolean
        Dim Result As Boolean = True
        Try
            Result = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ConstNameOfModule & " - ReadBMWIppFeatureCommentsIfPresent()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Result
    End Function

    Public Function ReadBMWIppFeatureLabelIfPresent(ByRef VWFeature As ProcessINSFile.ClsVWFeature,
                                                 ByRef VM_CSVFeature As ViewModel.ViewModel_CSVFeature) As Boolean
        Dim Result As Boolean = True
        Try
            ' Clearing the missing-label flag first removes any value left from an earlier call,
            ' even when the method returns early.
            VM_CSVFeature.IsChangeOn_BMWIpp_MissingFeatureLabel = False
            If VWFeature.CM_VWFeatureInPCD Is Nothing Then
                Return Result
            End If

            Select Case VM_CSVFeature.VM_CSVFeatures.VM_CSVSettings.Firma
                Case ENUM_COMPANIES.BMW
                    Dim CM_BMWIppFeatureLabel As ChangeManager_CommentCmdClass = VWFeature.CM_VWFeatureInPCD.CM_BMWIppFeatureLabel
                    ' A missing label marks the ID as changed with a localized reason. The status
                    ' is then refreshed before False is returned.
                    If CM_BMWIppFeatureLabel Is Nothing Then
                        VM_CSVFeature.IsChangeOn_ID = True
                        VM_CSVFeature.IsChangeOn_ID_Reason = VM_CSVFeature.VM_CSVFeatures.Localize.ToolTip.ChangeManager_BMWIppFeatureLabelIsMissing
                        VM_CSVFeature.IsChangeOn_BMWIpp_MissingFeatureLabel = True
                        VM_CSVFeature.UpdateChangeStatus(VM_CSVFeature.VM_FeatOrOPR)
                        Result = False
                    End If

            End Select


        Catch ex As Exception
            ' After an exception, the method returns whatever Result held at that point.
            CustomMessageBox.Show(ex.Message, ConstNameOfModule & " - ReadBMWIppFeatureLabelIfPresent()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return Result
    End Function

#End Region

#Region "Private Const"
    ''' <summary>
    ''' The module name is used in the message box titles of the two BMW methods.
    ''' </summary>
    Private Const ConstNameOfModule As String = "ClsCreateCSVFeature"

#End Region

End Class
