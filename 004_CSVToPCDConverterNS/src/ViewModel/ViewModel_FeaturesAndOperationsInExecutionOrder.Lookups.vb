' Looks up feature and operation entries of this ordered collection by ID, and keeps its grouped
' view, group expander states, selection and the mapping comment in the active PCD part program in
' step with each other. The ID searches scan the collection in order and return the first match.
' Most of them first normalise the ID by cutting a ".ITEM…" suffix and "_PO" markers, and they
' tell entry kinds apart by the type name of each entry's VM. StoreExpandedStatus records each
' group's expander state in DictionaryExpandedGroups, and RestoreExpandedStatus writes only what
' the last Store recorded back onto the first item of each group. Most members catch errors, show
' them through s_dialogService.ShowError and return a default result instead of throwing. Under
' Option Compare Text, the "=" and Select Case string tests ignore case, while String.Equals,
' StartsWith, Contains and EndsWith stay case-sensitive.
Option Compare Text

Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Data
Imports System.Linq
Imports System.Windows.Controls
Imports System.ComponentModel
Imports CSVToPCDConverter_NS.MeasuredFeatures.ViewModel
Imports Common.MTObservableCollection
Imports Common.CommonEnumerations
Imports Common.ProcessIPDFile
Imports Common.Localization
Imports Common.LambdaExpressionBuilder
Imports Common.PCDWrapper
Imports Common.Helper.ExListView
Imports Common.Helper
Imports Common.Helper.UIBehaviours.ExpanderBehaviors
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.Math
Imports CommonEnumerations
Imports INSFileClasses
Imports Common.PCDmis.PCD.ProbeData

Namespace ViewModel

    Partial Public Class ViewModel_FeaturesAndOperationsInExecutionOrder
        Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Implements IDisposable
        Implements AvalonDock.Presentation.ViewModel.IAvalonPane
        Implements INotifyPropertyChanged


        ''' <summary>
        ''' Rebuilds the company-specific filter and grouping of CollectionView_FeatureAndOperation,
        ''' then records its default view's sort descriptions in m_SortDescriptions under that
        ''' collection as key; when VM_CSVFeatures is not yet set nothing is recorded.
        ''' </summary>
        Public Sub CollectionView_FeatureAndOperation_UpdateSorting()
            Dim CurrentMethodeName = $"{ConstClassName} - {NameOf(CollectionView_FeatureAndOperation_UpdateSorting)}()"
            Dim MyCollectionView As ICollectionView

            Try
                If VM_CSVFeatures Is Nothing Then
                    'Der Durchgriff ist vorhanden aber undefiniert. D.h. der Durchgriff wird während des Ladens des CSV u/o PCD File
                    'gesetzt. D.h das sortierung wird erst vorgenommen, wenn der Durchgriff gesetzt wurde
                    Exit Sub
                End If

                ' Each automaker standard prepares the view differently. VW group companies are
                ' grouped and F9 is hidden. Lanromex is filtered before grouping. BMW is only filtered
                ' and F9 is shown. BRC uses the view unchanged. Lanromex and Evlelix keep whatever
                ' F9Visibility was set last. An unknown company throws, which ends in the error
                ' dialog and leaves the stored sort order untouched. After the Select, the view's
                ' SortDescriptions are copied into a new list keyed by the view, so later changes
                ' to the view do not alter the saved order.
                Select Case VM_CSVFeatures.VM_CSVSettings.Firma
                    Case ENUM_COMPANIES.GKN, ENUM_COMPANIES.TELRILIN, ENUM_COMPANIES.VWA
                        Call Me.Get_GroupedCollectionViewFromSelectedGroupFilterTELRILIN(SelectedGroupFilterTELRILIN)
                        F9Visibility = Visibility.Hidden
                        MyCollectionView = System.Windows.Data.CollectionViewSource.GetDefaultView(CollectionView_FeatureAndOperation)
                    Case ENUM_COMPANIES.LANROMEX
                        Call Me.Get_FilteredCollectionView()
                        Call Me.Get_GroupedCollectionViewFromSelectedLanromexGroupFilter(SelectedGroupFilterLanromex)
                        MyCollectionView = System.Windows.Data.CollectionViewSource.GetDefaultView(CollectionView_FeatureAndOperation)
                    Case ENUM_COMPANIES.EVLELIX, ENUM_COMPANIES.EVLELIX4000
                        Call Me.Get_GroupedCollectionViewFromSelectedEvlelixGroupFilter(SelectedGroupFilterEvlelix)
                        MyCollectionView = System.Windows.Data.CollectionViewSource.GetDefaultView(CollectionView_FeatureAndOperation)
                    Case ENUM_COMPANIES.BMW
                        Call Me.Get_FilteredCollectionView()
                        F9Visibility = Visibility.Visible
                        MyCollectionView = System.Windows.Data.CollectionViewSource.GetDefaultView(CollectionView_FeatureAndOperation)
                    Case ENUM_COMPANIES.BRC
                        MyCollectionView = System.Windows.Data.CollectionViewSource.GetDefaultView(CollectionView_FeatureAndOperation)
                    Case Else
                        Throw New Exception("Not yet supported - " & VM_CSVFeatures.VM_CSVSettings.Firma.ToString())
                End Select

                ' Dynamische Sortierung speichern
                m_SortDescriptions(CollectionView_FeatureAndOperation) = New List(Of SortDescription)(MyCollectionView.SortDescriptions)

            Catch ex As Exception
                ' Reached also for an unsupported company; m_SortDescriptions then keeps its
                ' earlier entry for this collection.
                s_dialogService.ShowError(ex.Message, CurrentMethodeName)
            End Try
        End Sub

        ''' <summary>
        ''' Returns a boxed Boolean: True when there are no groups or no stored states, because
        ''' there is nothing to restore, True after a complete pass, and False only when an
        ''' exception was shown.
        ''' </summary>
        Public Function CollectionView_FeatureAndOperation_RestoreExpandedStatus() As Object
            Dim Status = False

            Try
                ' Ensure non-null collection & groups
                If CollectionView_FeatureAndOperation?.Groups Is Nothing OrElse DictionaryExpandedGroups Is Nothing Then
                    Return True
                End If

                ' A group's expander state is carried by the IsExpanded of its first item, the
                ' same item that StoreExpandedStatus reads, so both methods must agree on which
                ' item stands for the group.
                For Each Gruppe As CollectionViewGroup In CollectionView_FeatureAndOperation.Groups
                    If Gruppe.Items Is Nothing OrElse Gruppe.Items.Count <= 0 Then Continue For

                    Dim FirstItem As ViewModel_FeatureAndOperation = TryCast(Gruppe.Items(0), ViewModel_FeatureAndOperation)
                    If FirstItem Is Nothing OrElse Gruppe.Name Is Nothing Then Continue For

                    ' Groups are matched by the text of their name, so a group that was renamed or
                    ' newly created keeps its current state instead of a stored one.
                    Dim GroupName = Gruppe.Name.ToString()
                    Dim GroupExpandedStatus As Boolean
                    If DictionaryExpandedGroups.TryGetValue(GroupName, GroupExpandedStatus) Then
                        FirstItem.IsExpanded = GroupExpandedStatus
                    End If
                Next

                Status = True
            Catch ex As Exception
                Dim CurrentMethodeName = $"{ConstClassName} - {NameOf(CollectionView_FeatureAndOperation_RestoreExpandedStatus)}()"
                s_dialogService.ShowError(ex.Message, CurrentMethodeName)
            End Try

            Return Status
        End Function

        ''' <summary>
        ''' Re-selects the current item after a re-sort so the view shows it again; with no
        ''' selection there is nothing to do.
        ''' </summary>
        Public Sub RefreshSelection()
            Try
                Dim PreviousSelection As ViewModel_FeatureAndOperation = Me.SelectedItem
                If PreviousSelection Is Nothing Then Return
                ' Background priority runs the reselect after pending higher-priority dispatcher
                ' work, such as applying the new sort. Without a running Application, nothing is
                ' scheduled.
                System.Windows.Application.Current?.Dispatcher.BeginInvoke(DispatcherPriority.Background, Sub()
                                                                                                              ' Nach dem Sortiervorgang: Auswahl beibehalten
                                                                                                              Me.SelectedItem = Nothing ' force update
                                                                                                              ' Setting Nothing first makes the second assignment
                                                                                                              ' a real change, so listeners are notified even
                                                                                                              ' though the same item comes back.
                                                                                                              Me.SelectedItem = PreviousSelection
                                                                                                          End Sub)
            Catch ex As Exception
                Dim CurrentMethodeName = $"{ConstClassName} - {NameOf(RefreshSelection)}()"
                s_dialogService.ShowError(ex.Message, CurrentMethodeName)
            End Try
        End Sub

        ''' <summary>
        ''' Wählt das erste Item der ersten geöffneten Gruppe aus.
        ''' Fallback: Index 0.
        ''' </summary>
        Public Sub SelectFirstItemOfLastOpenedGroup()
            Dim GroupsState As IDictionary(Of Object, Boolean)
            Try
                GroupsState = Me.ExpanderStateStore
                ' Selecting an item can open or close expanders; persisting is suppressed so those
                ' changes do not overwrite the stored states being read here.
                PersistGroupExpandedStateBehavior.BeginSuppressPersist()
                Try
                    If CollectionView_FeatureAndOperation?.Groups IsNot Nothing AndAlso GroupsState IsNot Nothing AndAlso GroupsState.Count > 0 Then

                        For Each Group As CollectionViewGroup In CollectionView_FeatureAndOperation.Groups
                            Dim GroupName As Object = Group.Name
                            If GroupName Is Nothing OrElse Group.Items Is Nothing OrElse Group.Items.Count = 0 Then Continue For

                            Dim GroupNameString = GroupName.ToString()
                            Dim Expanded As Boolean
                            ' The store is keyed by Object but looked up with the group name as a
                            ' String, so only string keys equal to the name's text are found.
                            If GroupsState.TryGetValue(GroupNameString, Expanded) AndAlso Expanded Then
                                Dim FirstItem As ViewModel_FeatureAndOperation = TryCast(Group.Items(0), ViewModel_FeatureAndOperation)
                                If FirstItem IsNot Nothing Then
                                    Me.SelectedItem = FirstItem
                                    ' Exit Try leaves the inner Try, which skips the index-0
                                    ' fallback but still runs the Finally.
                                    Exit Try
                                End If
                            End If
                        Next
                    End If

                    ' Fallback: oberstes Item auswählen
                    Me.SelectedIndex = 0
                Finally
                    ' Ending the suppression is deferred to Background priority, so expander
                    ' changes caused by the new selection are still processed while persisting is
                    ' off.
                    System.Windows.Application.Current?.Dispatcher.BeginInvoke(DispatcherPriority.Background, Sub() PersistGroupExpandedStateBehavior.EndSuppressPersist())
                End Try

            Catch ex As Exception
                ' When an exception escapes, suppression is ended at once instead of through the
                ' dispatcher.
                PersistGroupExpandedStateBehavior.EndSuppressPersist()
                Dim CurrentMethodeName = $"{ConstClassName} - {NameOf(SelectFirstItemOfLastOpenedGroup)}()"
                s_dialogService.ShowError(ex.Message, CurrentMethodeName)
            End Try
        End Sub

        ''' <summary>
        ''' Replaces DictionaryExpandedGroups with a fresh map from group name text to the
        ''' IsExpanded of the group's first item. Empty or unnamed groups are left out, and with no
        ''' groups the map stays empty. Returns False only when an exception was shown.
        ''' </summary>
        Public Function CollectionView_FeatureAndOperation_StoreExpandedStatus() As Boolean
            Dim Status = False
            Dim GroupName$

            Try
                DictionaryExpandedGroups = New Dictionary(Of String, Boolean)
                If CollectionView_FeatureAndOperation?.Groups IsNot Nothing Then
                    For Each Gruppe As CollectionViewGroup In CollectionView_FeatureAndOperation.Groups
                        If Gruppe.Items IsNot Nothing AndAlso Gruppe.Items.Count > 0 Then
                            Dim FirstItem As ViewModel_FeatureAndOperation = TryCast(Gruppe.Items(0), ViewModel_FeatureAndOperation)
                            If FirstItem IsNot Nothing Then
                                If Gruppe.Name IsNot Nothing Then
                                    GroupName = Gruppe.Name.ToString
                                    'merken, ob Expander FirstItem offen ist
                                    DictionaryExpandedGroups(GroupName) = FirstItem.IsExpanded
                                End If
                            End If
                        End If
                    Next
                End If

                Status = True

            Catch ex As Exception
                Dim CurrentMethodeName = $"{ConstClassName} - {NameOf(CollectionView_FeatureAndOperation_StoreExpandedStatus)}()"
                s_dialogService.ShowError(ex.Message, CurrentMethodeName)
            End Try

            Return Status
        End Function

        ''' <summary>
        ''' Finds the entry that either uses ID as one of the seven features of a CSV feature's
        ''' operation, or has ID itself. For an operation, ID can also match one of its feature
        ''' names. ID is only read, although it is passed ByRef.
        ''' </summary>
        Public Function Find_VM_FeatOrOPR_ByID(ByRef ID$) As ViewModel_FeatureAndOperation
            Dim VM_Feature1 As ViewModel_FeatureAndOperation = Nothing
            Dim Name$

            Try
                For Each VM_FeatureAndOperation As ViewModel_FeatureAndOperation In Me
                    ' Entries are told apart by the exact runtime type name, so a subclass of
                    ' either view-model type matches neither branch and is skipped.
                    Name = VM_FeatureAndOperation.VM.GetType.Name

                    If Name = "ViewModel_CSVFeature" Then
                        Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM_FeatureAndOperation.VM, ViewModel_CSVFeature)
                        'Abfrage nach VM_OPR.IsNothing erforderlich
                        If VM_CSVFeature IsNot Nothing AndAlso VM_CSVFeature.VM_OPR IsNot Nothing Then
                            ' A hit on any of the operation's feature slots returns
                            ' VM_CSVFeature.VM_FeatOrOPR rather than the entry being scanned.
                            If String.Equals(VM_CSVFeature.VM_OPR.VM_Feature1.ID, ID) Then
                                VM_Feature1 = VM_CSVFeature.VM_FeatOrOPR
                                Exit For
                            ElseIf String.Equals(VM_CSVFeature.VM_OPR.VM_Feature2.ID, ID) Then
                                VM_Feature1 = VM_CSVFeature.VM_FeatOrOPR
                                Exit For
                            ElseIf String.Equals(VM_CSVFeature.VM_OPR.VM_Feature3.ID, ID) Then
                                VM_Feature1 = VM_CSVFeature.VM_FeatOrOPR
                                Exit For
                            ElseIf String.Equals(VM_CSVFeature.VM_OPR.VM_Feature4.ID, ID) Then
                                VM_Feature1 = VM_CSVFeature.VM_FeatOrOPR
                                Exit For
                            ElseIf String.Equals(VM_CSVFeature.VM_OPR.VM_Feature5.ID, ID) Then
                                VM_Feature1 = VM_CSVFeature.VM_FeatOrOPR
                                Exit For
                            ElseIf String.Equals(VM_CSVFeature.VM_OPR.VM_Feature6.ID, ID) Then
                                VM_Feature1 = VM_CSVFeature.VM_FeatOrOPR
                                Exit For
                            ElseIf String.Equals(VM_CSVFeature.VM_OPR.VM_Feature7.ID, ID) Then
                                VM_Feature1 = VM_CSVFeature.VM_FeatOrOPR
                                Exit For
                            End If
                        End If

                        'wenn kein Treffer in VM_OPR, dann direkter String-Vergleich
                        If Not String.Equals(VM_FeatureAndOperation.ID, ID) Then
                            Continue For
                        End If

                        VM_Feature1 = VM_FeatureAndOperation
                        Exit For
                    ElseIf Name = "ViewModel_CSV_OPR" Then
                        If String.Equals(VM_FeatureAndOperation.ID, ID) Then
                            VM_Feature1 = VM_FeatureAndOperation
                            Exit For
                        Else
                            ' The type name has already matched, so this cast cannot fail on type.
                            Dim MyCSVOpr As ViewModel_CSV_OPR = CType(VM_FeatureAndOperation.VM, ViewModel_CSV_OPR)
                            If MyCSVOpr IsNot Nothing Then
                                For Each Ftr$ In MyCSVOpr.OPR.Features
                                    If String.Equals(Ftr, ID) Then
                                        VM_Feature1 = VM_FeatureAndOperation
                                        ' Exit Try leaves both the inner and the outer loop at
                                        ' once.
                                        Exit Try
                                    End If
                                Next
                            End If
                        End If
                    End If

                Next

            Catch ex As Exception
                ' After an exception the search stops and the value found so far, Nothing, is
                ' returned.
                s_dialogService.ShowError(ex.Message, "ViewModel_FeaturesAndOperationsInExecutionOrder - FindOPRByID()")
            End Try

            Return VM_Feature1
        End Function

        ''' <summary>
        ''' Returns the first feature in WhereIn whose ID equals ID exactly, without any
        ''' normalisation, or Nothing.
        ''' </summary>
        Public Shared Function FindByID(ByVal ID$, WhereIn As Common.ProcessINSFile.ProcessINSFile.ICSVFeatures) As Common.ProcessINSFile.ProcessINSFile.ICSVFeature
            Dim CSVFeat As Common.ProcessINSFile.ProcessINSFile.ICSVFeature = Nothing

            Try
                For Each Feature In WhereIn
                    If String.Equals(Feature.ID, ID) Then
                        'Featureliste: .TP2;ML_8_107_RF;ML_8_107_RF;ML_8_107_RF...
                        CSVFeat = Feature
                        Exit For
                    End If
                Next

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "ViewModel_FeaturesAndOperationsInExecutionOrder - FindByID()")
            End Try

            Return CSVFeat
        End Function

        ''' <summary>
        ''' Normalises ID before an exact, case-sensitive comparison with each entry's ID. For
        ''' example, "_ML_8_107_PO" becomes "ML_8_107_PO" and then "ML_8_107", and "ML_8_107.ITEM3"
        ''' becomes "ML_8_107". The "ITEM" test is case-sensitive, and the cut happens at the first
        ''' '.'.
        ''' </summary>
        Public Shared Function FindByID(ByVal ID$, WhereIn As MTObservableCollection(Of ViewModel_FeatureAndOperation)) As ViewModel_FeatureAndOperation
            Dim VM_Feature1 As ViewModel_FeatureAndOperation = Nothing

            Try
                'Featureliste: .TP2;ML_8_107_RF;ML_8_107_RF;ML_8_107_RF...
                If ID.Contains("ITEM") Then ID = ID.Split("."c)(0)
                ' Only the leading underscore is removed, so "_ML_8_107" becomes "ML_8_107".
                ' Only this shared overload strips it; the instance FindByID and
                ' Find_VM_FeatureAndOPR_ById keep it.
                If ID.StartsWith("_"c) Then ID = ID.Substring(1)
                ' Replace removes every "_PO" in the ID, not only the trailing one. For example,
                ' "A_PO_B_PO" becomes "A_B".
                If ID.EndsWith("_PO") Then ID = ID.Replace("_PO", "")
                ' This test is separate because an ID ending in "_PO_N" does not end in "_PO", so
                ' the line above leaves it unchanged.
                If ID.EndsWith("_PO_N") Then ID = ID.Replace("_PO_N", "")

                For Each FeatOrOPR As ViewModel_FeatureAndOperation In WhereIn
                    If String.Equals(FeatOrOPR.ID, ID) Then
                        VM_Feature1 = FeatOrOPR
                        Exit For
                    End If
                Next

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "ViewModel_FeaturesAndOperationsInExecutionOrder - FindByID()")
            End Try

            Return VM_Feature1
        End Function

        ''' <summary>
        ''' Same normalisation as the shared overload except that a leading underscore is kept. Only
        ''' CSV feature and CSV operation entries take part; entries whose VM has any other type
        ''' name are passed over.
        ''' </summary>
        Public Function FindByID(ByVal ID$) As ViewModel_FeatureAndOperation
            Dim VM_Feature1 As ViewModel_FeatureAndOperation = Nothing
            Dim CurrentMethodeName = $"{ConstClassName} - {NameOf(FindByID)}"

            Try
                'Featureliste: .TP2;ML_8_107_RF;ML_8_107_RF;ML_8_107_RF...
                If ID.Contains("ITEM") Then ID = ID.Split("."c)(0)
                If ID.EndsWith("_PO") Then ID = ID.Replace("_PO", "")
                If ID.EndsWith("_PO_N") Then ID = ID.Replace("_PO_N", "")

                For Each FeatOrOPR As ViewModel_FeatureAndOperation In Me

                    Select Case FeatOrOPR.VM.GetType.Name
                        Case "ViewModel_CSVFeature"
                            If String.Equals(FeatOrOPR.ID, ID) Then
                                VM_Feature1 = FeatOrOPR
                                Exit For
                            End If

                        Case "ViewModel_CSV_OPR"
                            If String.Equals(FeatOrOPR.ID, ID) Then
                                VM_Feature1 = FeatOrOPR
                                Exit For
                            Else
                                Dim MyViewModel_CSV_OPR As ViewModel_CSV_OPR = CType(FeatOrOPR.VM, ViewModel_CSV_OPR)
                                If MyViewModel_CSV_OPR IsNot Nothing Then
                                    ' For an operation whose own ID differs, any of its feature
                                    ' names that equals ID selects the operation.
                                    For Each Ftr$ In MyViewModel_CSV_OPR.OPR.Features
                                        If String.Equals(Ftr, ID) Then
                                            VM_Feature1 = FeatOrOPR
                                            Exit Try
                                        End If
                                    Next
                                End If
                            End If
                    End Select
                Next

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, CurrentMethodeName)
            End Try

            Return VM_Feature1
        End Function

        ''' <summary>
        ''' Looks up the presenter dictionary by exact ID first. On a miss, it returns the first CSV
        ''' feature across all entries whose ID starts with ID.
        ''' </summary>
        Public Function Find_VM_CSVFeature_ById(ByVal ID$) As ViewModel_CSVFeature

            Dim CurrentMethodeName = $"{ConstClassName} - {NameOf(Find_VM_CSVFeature_ById)}"
            Dim VM_CSVFeature1 As ViewModel_CSVFeature = Nothing
            Dim VM_CSVFeature2 As ViewModel_CSVFeature = Nothing

            If CSVFeaturePresenterDictionary.TryGetValue(ID, VM_CSVFeature2) Then
                VM_CSVFeature1 = VM_CSVFeature2
            Else
                For Each VM_FeatureAndOperation As ViewModel_FeatureAndOperation In Me
                    For Each VM_CSVFeature As ViewModel_CSVFeature In VM_FeatureAndOperation.VM_CSVFeatureList
                        If VM_CSVFeature Is Nothing OrElse VM_CSVFeature.CSVFeature.CSVSettings Is Nothing Then Debugger.Break()
                        If VM_CSVFeature.ID.StartsWith(ID) Then
                            Select Case VM_CSVFeature.CSVFeature.CSVSettings.Firma
                                ' For these companies, candidates containing "_01", "_02" or "_03"
                                ' are passed over and the scan goes on. For example, with ID
                                ' "ML_8" and features "ML_8_01" then "ML_8", the second is
                                ' returned.
                                Case ENUM_COMPANIES.GKN, ENUM_COMPANIES.TELRILIN, ENUM_COMPANIES.VWA
                                    If VM_CSVFeature.ID.Contains("_01") OrElse VM_CSVFeature.ID.Contains("_02") OrElse VM_CSVFeature.ID.Contains("_03") Then
                                    Else
                                        VM_CSVFeature1 = VM_CSVFeature
                                        Return VM_CSVFeature1
                                    End If
                                Case Else
                                    VM_CSVFeature1 = VM_CSVFeature
                                    Return VM_CSVFeature1
                            End Select
                        End If
                    Next
                Next
            End If
            Return VM_CSVFeature1
        End Function

        ''' <summary>
        ''' Matches features whose ID starts with ID.Substring(startIndex, length), and skips any
        ''' containing "_01", "_02" or "_03" whatever the company. A range outside ID throws
        ''' ArgumentOutOfRangeException to the caller, since nothing here catches it.
        ''' </summary>
        Public Function Find_VM_CSVFeature_ById(ByVal ID$, ByVal startIndex%, ByVal length%) As ViewModel_CSVFeature
            Dim VM_CSVFeature1 As ViewModel_CSVFeature = Nothing

            For Each VM_FeatureAndOperation As ViewModel_FeatureAndOperation In Me
                For Each VM_CSVFeature As ViewModel_CSVFeature In VM_FeatureAndOperation.VM_CSVFeatureList
                    Dim IDSubstring = ID.Substring(startIndex, length)
                    If VM_CSVFeature.ID.StartsWith(IDSubstring) Then
                        If VM_CSVFeature.ID.Contains("_01") OrElse VM_CSVFeature.ID.Contains("_02") OrElse VM_CSVFeature.ID.Contains("_03") Then
                            Continue For
                        End If

                        VM_CSVFeature1 = VM_CSVFeature
                        Return VM_CSVFeature1
                    End If
                Next
            Next
            Return VM_CSVFeature1
        End Function

        ''' <summary>
        ''' Returns the first CSV feature across all entries whose ID equals ID exactly, with no
        ''' prefix matching and no skipping of numbered variants.
        ''' </summary>
        Public Function FindAny_VMCSVFeat_ById(ByVal ID$) As ViewModel_CSVFeature
            Dim VM_CSVFeature1 As ViewModel_CSVFeature = Nothing

            For Each VM_FeatureAndOperation As ViewModel_FeatureAndOperation In Me
                For Each VM_CSVFeature As ViewModel_CSVFeature In VM_FeatureAndOperation.VM_CSVFeatureList
                    If String.Equals(VM_CSVFeature.ID, ID) Then
                        VM_CSVFeature1 = VM_CSVFeature
                        Return VM_CSVFeature1
                    End If
                Next
            Next

            Return VM_CSVFeature1

        End Function

        ''' <summary>
        ''' Predicate form for entries already present in the part program. de must be a
        ''' ViewModel_FeatureAndOperation; any other object gives Nothing from TryCast, and the
        ''' member access then throws.
        ''' </summary>
        Public Shared Function PresentInPPFeatures(ByVal de As Object) As Boolean
            Dim IsPresent As Boolean = False

            If TryCast(de, ViewModel_FeatureAndOperation).IsAlreadyPresentInPP Then
                IsPresent = True
            End If
            Return IsPresent
        End Function

        ''' <summary>
        ''' Returns the first entry with the normalised ID that is also already present in the part
        ''' program. Entries with a matching ID that are not yet present are passed over, so a later
        ''' duplicate can still be found.
        ''' </summary>
        Public Function Find_VM_FeatureAndOPR_ById(ByVal ID$) As ViewModel_FeatureAndOperation
            Dim VM_FeatureAndOPR1 As ViewModel_FeatureAndOperation = Nothing
            Dim CurrentMethodeName = $"{ConstClassName} - {NameOf(Find_VM_FeatureAndOPR_ById)}"

            Try
                Dim MyID$ = ID
                If MyID.Contains("ITEM") Then MyID = MyID.Split("."c)(0)
                If MyID.EndsWith("_PO") Then MyID = MyID.Replace("_PO", "")
                If MyID.EndsWith("_PO_N") Then MyID = MyID.Replace("_PO_N", "")

                For Each VM_FeatAndOPR As ViewModel_FeatureAndOperation In Me
                    If String.Equals(VM_FeatAndOPR.ID, MyID) Then
                        If VM_FeatAndOPR.IsAlreadyPresentInPP Then
                            VM_FeatureAndOPR1 = VM_FeatAndOPR
                            Exit For
                        End If
                    End If
                Next

            Catch ex As Exception
                ' The error text carries the ID as it was passed, before normalisation.
                s_dialogService.ShowError(ex.Message & vbNewLine & vbNewLine & ID, CurrentMethodeName)
            End Try

            Return VM_FeatureAndOPR1
        End Function

        ''' <summary>
        ''' Searches the entries reached through CollectionView_FeatureAndOperation rather than the
        ''' collection itself. Only the ".ITEM…" suffix is cut; "_PO" markers stay, and exceptions
        ''' reach the caller.
        ''' </summary>
        Public Function Find_VM_FeatureAndOPRInCSVList_ById(ByVal ID$) As ViewModel_FeatureAndOperation
            Dim VM_FeatureAndOPR1 As ViewModel_FeatureAndOperation = Nothing

            Dim MyID$ = ID
            If MyID.Contains("ITEM") Then MyID = MyID.Split("."c)(0)

            For Each VM_FeatAndOPR As ViewModel_FeatureAndOperation In Me.CollectionView_FeatureAndOperation
                If String.Equals(VM_FeatAndOPR.ID, MyID) Then
                    VM_FeatureAndOPR1 = VM_FeatAndOPR
                    Exit For
                End If
            Next
            Return VM_FeatureAndOPR1
        End Function

        ''' <summary>
        ''' Writes the serialised MappenItems into the mapping comment of the active part program,
        ''' creating the comment if it is missing. Returns False when there is no PCD, no active
        ''' part program or no MappenItems.
        ''' </summary>
        Public Function UpdateMappenComment() As Boolean
            Dim LokStatus As Boolean = False
            Dim CurrentMethodeName = $"{ConstClassName} - {NameOf(UpdateMappenComment)}"

            Try
                'Mit aktuellem Mappen aktualisieren
                Dim MyCommands As PCDLRN.Commands
                If Me.VM_PCD IsNot Nothing AndAlso Me.VM_PCD.PCD IsNot Nothing AndAlso Me.VM_PCD.PCD.ActivePartProgram IsNot Nothing Then
                    MyCommands = Me.VM_PCD.PCD.ActivePartProgram.Commands
                Else
                    LokStatus = False
                    Exit Try
                End If

                If Me.VM_CSVFeatures.MappenItems IsNot Nothing Then
                    Dim CommentText As String = XmlHelper.ToPCDComment(Me.VM_CSVFeatures.MappenItems)
                    Dim MappenComment As ClsCommandWrapper = ClsInspectionPlanMappen.GetMappenComment(MyCommands)
                    If MappenComment Is Nothing Then
                        MappenComment = ClsInspectionPlanMappen.CreateMappenComment(MyCommands, CommentText)
                    ElseIf Not String.Equals(MappenComment.CommentCommand.Comment, CommentText) Then
                        MappenComment.CommentCommand.Comment = CommentText
                        MappenComment.Command.ReDraw()
                    End If
                    LokStatus = True
                End If

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, CurrentMethodeName)
            End Try
            Return LokStatus
        End Function

        ''' <summary>
        ''' For every entry that has a PCD command UID, copies its Hi and Lo into the entry's
        ''' IPEUidMappen and puts that same object into the mapping list in place of the item with
        ''' the same ID. Entries without a list item are updated but not added.
        ''' </summary>
        Public Function MappenAllerElemente() As Boolean
            Dim LokStatus As Boolean = False
            Dim CurrentMethodeName = $"{ConstClassName} - {NameOf(MappenAllerElemente)}"

            Try
                'Alle Elemente mappen
                Dim VM_CSVFeatures As ViewModel_CSVFeatures = Me.VM_CSVFeatures
                For Each VM_FeatureAndOPR As ViewModel_FeatureAndOperation In Me
                    If VM_FeatureAndOPR.UidPCDCmd IsNot Nothing Then
                        VM_FeatureAndOPR.IPEUidMappen.PCDUidHi = VM_FeatureAndOPR.UidPCDCmd.Hi
                        VM_FeatureAndOPR.IPEUidMappen.PCDUidLo = VM_FeatureAndOPR.UidPCDCmd.Lo

                        ' SingleOrDefault throws when two list items share the ID; the exception
                        ' ends the loop with entries before it already changed, and the method
                        ' returns False.
                        Dim MyValue As ClsIPEMappenItem = (From item As ClsIPEMappenItem In VM_CSVFeatures.MappenItems.IPEMappedItemList
                                                           Where String.Equals(item.ID, VM_FeatureAndOPR.ID)).SingleOrDefault

                        If MyValue IsNot Nothing Then
                            Dim IX = VM_CSVFeatures.MappenItems.IPEMappedItemList.IndexOf(MyValue)
                            VM_CSVFeatures.MappenItems.IPEMappedItemList(IX) = VM_FeatureAndOPR.IPEUidMappen
                        End If
                    End If
                Next
                LokStatus = True

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, CurrentMethodeName)
            End Try
            Return LokStatus
        End Function

        ''' <summary>
        ''' Resets vector best-fit writeability, RPS alignment possibility and IsValidAlignment to
        ''' False. LokStatus is never set, so the result is False.
        ''' </summary>
        Public Function Verify_IsValidFixturingAdjustment() As Boolean
            Dim LokStatus As Boolean = False

            Try
                _VM_AlignmentFeatures.IsVectorBestFitWriteable = False
                _VM_AlignmentFeatures.IsRPSAlignmentPossible = False
                IsValidAlignment = False

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "ViewModel_FeaturesAndOperationsInExecutionOrder - Verify_IsValidFixturingAdjustment()")
            End Try
            Return LokStatus
        End Function

        ''' <summary>
        ''' Shared predicate that tells whether an entry's ID begins with "ML", compared ordinally
        ''' and therefore case-sensitively. de must be a ViewModel_FeatureAndOperation, otherwise
        ''' the member access on Nothing throws.
        ''' </summary>
        Public Overloads Shared Function Contains(ByVal de As Object) As Boolean
            Return TryCast(de, ViewModel_FeatureAndOperation).ID.StartsWith("ML", StringComparison.Ordinal)
        End Function

    End Class

End Namespace
