' Links one CSV feature to a ClsFeatureAndOprInAlignmentView. The constructor records the other
' CSV features of the same FeatureAndOprView as dependents, appends itself to the wrapper's list,
' creates its status object, and registers with the presenter's list unless an entry with the same
' ID is already there. Two reader functions then set the X/Y/Z alignment flags on that status: one
' parses an "ESP[...]" comment, the other walks the command sequence between two labels. Most
' properties reach the feature through FeatureAndOprInAlignmentView. Option Compare Text makes
' every = string test case-insensitive, but String.Equals, StartsWith and EndsWith are not
' affected by it.
Option Compare Text

Imports System.Collections.ObjectModel
Imports System.Windows
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CSVConverter.Viewmodel
Imports Common.WpfCustomControlLib
Imports Common.PCDWrapper.SharedClasses


Namespace ViewModel
    ''' <summary>
    ''' Contains a CSV - and a PCDFeature.
    ''' -> Here for each Feature in CSV-File refers a ViewModel_CSVFeature.
    ''' If this Feature has an Assignment in PCD, then we want to find out, if it 
    ''' is an alignment of the feature itself (which is not specified in CSV, only in PCD), 
    ''' or if it is only a dependency, which is mandatory to fit the alignment 
    ''' specified in CSV.
    ''' Example:
    ''' Outer_LSB_Y -> dependent Feature: PO1, PO2, PO3
    ''' CSV-Positioned Feature (in PCD only A_Ebene + A_Kreis: PO1: found in PCD as Outer*_Z
    ''' Also in PCD has to be the dependent Features found: PO2 and PO3 as dependent Features, 
    ''' but they do not refer to any CSVFeature or have a FeatureInAlignment-Object 
    ''' (List(Of ClsCSVFeatureInAlignmentView))
    '''  </summary>
    Public Class ClsCSVFeatureInAlignmentView
        Inherits ObservableObject
        ''' <summary>
        ''' Computed once in the constructor and not refreshed if the feature's CSV list changes
        ''' later.
        ''' </summary>
        Private _DependentFeatures As List(Of ViewModel_CSVFeature)
        Public ReadOnly Property DependentFeatures As List(Of ViewModel_CSVFeature)
            Get
                Return _DependentFeatures
            End Get
        End Property
        Public Sub New(ByVal _CSVFeatureView As ViewModel_CSVFeature,
                       _FeatureAndOprInAlignmentView As ClsFeatureAndOprInAlignmentView,
                       _ALGCommandView As ClsALGCommandPresenter)
            Dim Method As String = $"{NameOf(ClsCSVFeatureInAlignmentView)} - Sub New()"
            Try
                Me.CSVFeatureView = _CSVFeatureView
                Me.FeatureAndOprInAlignmentView = _FeatureAndOprInAlignmentView


                ' Me.ID reads CSVFeatureView, so the assignment just above must come first.
                ' Example: a CSV list of A, B, C with this object being B gives dependents A and
                ' C; every entry whose ID equals B is excluded.
                _DependentFeatures = FeatureAndOprInAlignmentView.FeatureAndOprView _
                                    .VM_CSVFeatureList.Where(Function(x) Not String.Equals(x.ID, Me.ID)).ToList

                ' The add is unconditional, so constructing twice for the same pair puts two
                ' entries into the wrapper's list.
                FeatureAndOprInAlignmentView.CSVFeatureInAlignmentListView.Add(Me)
                Me.StatusAlignmentFeatureView = New ViewModel_StatusAlignmentFeature(Me)

                ' SingleOrDefault throws if two entries already share this ID, and a Nothing
                ' presenter also throws; either exception is caught below, after this object has
                ' already been added to the wrapper's list.
                Dim existing = _ALGCommandView.CSVFeatureInALGAlignmentViewList.
                                                Where(Function(x) String.Equals(x.ID, Me.ID)).
                                                SingleOrDefault
                ' The first instance with a given ID stays in the presenter list, and later
                ' instances with the same ID are not registered there.
                If existing Is Nothing Then
                    _ALGCommandView.CSVFeatureInALGAlignmentViewList.Add(Me)
                End If
            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}", Method, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


        Public ReadOnly Property ID As String
            Get
                If Me.CSVFeatureView IsNot Nothing Then
                    Return Me.CSVFeatureView.ID
                End If
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Delegates to the shared feature, so all CSV features under one FeatureAndOprView read
        ''' and write the same index.
        ''' </summary>
        Public Property IndexInList As Integer
            Get
                If Me.FeatureAndOprView IsNot Nothing Then
                    Return Me.FeatureAndOprView.IndexInList
                End If
                Return -1
            End Get
            Set(value As Integer)
                If Me.FeatureAndOprView IsNot Nothing Then
                    Me.FeatureAndOprView.IndexInList = value
                End If
                OnPropertyChanged("IndexInList")
            End Set
        End Property

        ''' <summary>
        ''' Returns False whenever the wrapper or its feature is missing, instead of throwing.
        ''' </summary>
        Public ReadOnly Property IsMarkedForWriteIt As Boolean
            Get
                If Me.FeatureAndOprInAlignmentView Is Nothing OrElse
                    Me.FeatureAndOprInAlignmentView.FeatureAndOprView Is Nothing Then Return False
                Return Me.FeatureAndOprInAlignmentView.FeatureAndOprView.IsMarkedForWriteIt
            End Get
        End Property

        Public ReadOnly Property AlignmentFeaturesView As ViewModel_AlignmentFeatures
            Get
                If Me.FeatureAndOprInAlignmentView Is Nothing Then Return Nothing
                Return Me.FeatureAndOprInAlignmentView.AlignmentFeaturesView
            End Get
        End Property

        Public Property StatusAlignmentFeatureView As ViewModel_StatusAlignmentFeature

        Public Property FeatureAndOprInAlignmentView As ClsFeatureAndOprInAlignmentView

        Public Property CSVFeatureView As ViewModel_CSVFeature

        Public ReadOnly Property FeatureAndOprView As ViewModel_FeatureAndOperation
            Get
                If Me.FeatureAndOprInAlignmentView Is Nothing Then Return Nothing
                Return Me.FeatureAndOprInAlignmentView.FeatureAndOprView
            End Get
        End Property

        ''' <summary>
        ''' Example: "ESP[fx|fz]" loses "ESP" and the brackets, becoming "fx|fz", which splits into
        ''' fx and fz, so IsAln_X and IsAln_Z are set and the result is True. Flags are only ever
        ''' set here, never cleared. A null comment throws, the exception is shown and the result is
        ''' False.
        ''' </summary>
        Public Function ReadAlignmentFeatureStatusFromFeatureCommentInMR(ByRef sComment As String) As Boolean

            Dim Method As String = $"{NameOf(ViewModel_FeatureAndOperation)} - {NameOf(ReadAlignmentFeatureStatusFromFeatureCommentInMR)}"
            ' The default is set before the Try, so the exception path returns False.
            ReadAlignmentFeatureStatusFromFeatureCommentInMR = False
            Try
                If Not sComment.StartsWith("ESP") Then
                    Return False
                End If
                ' ESP[fx|fy|fz]
                Dim AsSplit As String() = sComment.Replace("ESP", String.Empty).
                                                   Replace("[", "").
                                                   Replace("]", "").
                                                   Split("|"c)
                For iCnt = 0 To AsSplit.Count - 1
                    Dim sPart As String = AsSplit(iCnt)
                    If sPart = "fx" Then
                        StatusAlignmentFeatureView.IsAln_X = True
                    ElseIf sPart = "fy" Then
                        StatusAlignmentFeatureView.IsAln_Y = True
                    ElseIf sPart = "fz" Then
                        StatusAlignmentFeatureView.IsAln_Z = True
                    End If
                Next
                ' Uses the same test as the loop, so the result is True exactly when at least one
                ' flag was set here.
                ReadAlignmentFeatureStatusFromFeatureCommentInMR = AsSplit.Any(Function(p) p = "fx" OrElse p = "fy" OrElse p = "fz")
            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}", Method, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Walks the commands from the ESP dimension label to the DoEnd label. Each flow-control
        ''' command whose left side starts with CHK_ followed by the dimension ID and an underscore
        ''' sets the flag named by its last letter. Example: with ID D1, "CHK_D1_Y" sets IsAln_Y.
        ''' </summary>
        Public Function ReadAlignmentFeatureStatusForEinstellpunktFromAssignments(_FeatureLabel As ClsFeatureLabel) As Boolean
            ' Stays False when no matching command is found or either label is missing.
            ReadAlignmentFeatureStatusForEinstellpunktFromAssignments = False
            Dim Method As String = $"{NameOf(ViewModel_FeatureAndOperation)} - {NameOf(ReadAlignmentFeatureStatusForEinstellpunktFromAssignments)}"
            Try
                If _FeatureLabel.uidLabel_ESPDimension Is Nothing OrElse
                    _FeatureLabel.uidLabel_DoEnd Is Nothing Then
                    Return False
                End If
                Dim myCmd = _FeatureLabel.uidLabel_ESPDimension.FindCommandAndPositionCursorBehindIt
                Dim iCnt As Integer = 0
                ' The end check happens before each Next, so every command tested is the one just
                ' reached by Next.
                While Not (String.Equals(myCmd.ID, _FeatureLabel.uidLabel_DoEnd.ID))
                    myCmd.Next()
                    If CInt(myCmd.Type) = 195 Then
                        Dim sComparison As String = myCmd.FlowControlCommand.GetLeftSideOfExpression
                        If sComparison.StartsWith($"CHK_{_FeatureLabel.uidLabel_ESPDimension.ID}_") Then
                            If sComparison.EndsWith("X") Then
                                StatusAlignmentFeatureView.IsAln_X = True
                                ReadAlignmentFeatureStatusForEinstellpunktFromAssignments = True
                            ElseIf sComparison.EndsWith("Y") Then
                                StatusAlignmentFeatureView.IsAln_Y = True
                                ReadAlignmentFeatureStatusForEinstellpunktFromAssignments = True
                            ElseIf sComparison.EndsWith("Z") Then
                                StatusAlignmentFeatureView.IsAln_Z = True
                                ReadAlignmentFeatureStatusForEinstellpunktFromAssignments = True
                            End If
                        End If
                    End If
                    iCnt += 1
                    ' Stops after 31 steps without reaching DoEnd; any flags and True result
                    ' already set remain in place when the message is shown.
                    If iCnt > 30 Then Throw New Exception("iCnt > 30")
                End While
            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}", Method, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        Public Overrides Function ToString() As String
            ' Prefixes the base string with the ID so list entries can be told apart in debug
            ' output.
            Return $"{Me.ID}: {MyBase.ToString}"
        End Function

    End Class

    ''' <summary>
    ''' because it is a Collection one could bind to it
    ''' </summary>
    Public Class ClsCSVFeaturesInAlignmentView
        Inherits ObservableCollection(Of ClsCSVFeatureInAlignmentView)
        ''' <summary>
        ''' Copies the items in list order into this bindable collection; if the list is Nothing,
        ''' the error is shown and PcdAxisType keeps its default value.
        ''' </summary>
        Public Sub New(ByRef _clsCSVFeatureInAlignmentViewList As List(Of ClsCSVFeatureInAlignmentView),
                       _PcdAxisType As PCDLRN.ENUM_AXIS_TYPE)
            Dim Method As String = $"{NameOf(ClsCSVFeatureInAlignmentView)} - Sub New()"
            Try
                For Each CSVFeatureInAlignmentView In _clsCSVFeatureInAlignmentViewList
                    Me.Add(CSVFeatureInAlignmentView)
                Next
                Me.PcdAxisType = _PcdAxisType
            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}", Method, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Only stored here; nothing in this class reads it.
        ''' </summary>
        Public Property PcdAxisType As PCDLRN.ENUM_AXIS_TYPE
    End Class
End Namespace
