' Holds the property logic that marks a feature-or-operation view model for writing or for vector
' flipping, and that reports whether it carries pending changes. The write-mark setter pushes its
' value down to FeatureOrOperation, CSVFeature and the _IOPR operation with its pairs. It also
' keeps the marked lists and HasMarkedItems flags of the execution-order parent, its
' VM_Einstellpunkte and VM_ESF in step. The change-flag getters check up to seven linked feature
' view models when VM is an operation, then VM itself as a feature. The remaining properties pass
' through to VM, FeatureOrOperation or FileInfoPP. Option Compare Text makes every string
' comparison in this file, including the Select Case on strategy names, case-insensitive.
Option Compare Text

Imports System.Runtime.CompilerServices
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Interfaces
Imports Common.Helper
Imports Common.Helper.UIBehaviours.ExpanderBehaviors
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.SerializableCommentClasses.Interfaces
Imports Common.WpfCustomControlLib
Imports CSVConverter.DataAccessFromXMLFile
Imports CSVConverter.Viewmodel.Base
Imports GongSolutions.Wpf.DragDrop

Namespace ViewModel
    Partial Public Class ViewModel_FeatureAndOperation
        Inherits ViewModelBase_Feature
        Implements IViewModel_CSVFeature, Interface_AlignmentStatus, IMappenItem,
                   IDropTarget, IHasIsExpanded


#Region "Fields"

#End Region

#Region "Properties"

        ''' <summary>
        ''' For multiple change notifications
        ''' </summary>
        ''' <param name="value"></param>
        Public Overrides Property IsMarkedForWriteIt As Boolean
            Get
                ' Returns only the local backing field. The setter keeps this field and
                ' FeatureOrOperation.IsMarkedForWriteIt equal after each assignment: both False
                ' when the guard refuses, both equal to value otherwise.
                Return _IsMarkedForWriteIt
            End Get
            Set
                ' The underlying item takes the requested value before the guard below runs. When
                ' the guard refuses the mark, the item is set back to False there.
                FeatureOrOperation.IsMarkedForWriteIt = value
                ' The guard only refuses True. Assigning False always passes, so an incompletely
                ' defined item or one with a missing Normteil can still be unmarked and removed
                ' from the parent lists.
                If IsIncompletlyDefined OrElse
                   IsNormteilMissing Then
                    If value Then
                        FeatureOrOperation.IsMarkedForWriteIt = False
                        _IsMarkedForWriteIt = False
                        ' The notification goes out even though the stored value ends up False.
                        ' Bindings then re-read False instead of keeping the True the view just
                        ' pushed.
                        MyBase.OnPropertyChanged(NameOf(IsMarkedForWriteIt))
                        ' Leaving here skips the Try block below. No parent list, HasMarkedItems
                        ' flag or linked CSV feature is touched for a refused mark.
                        Exit Property
                    End If
                End If

                ' The field is set before the collection views below are refreshed. The views then
                ' re-evaluate their items against the new value.
                _IsMarkedForWriteIt = value

                ' Any exception raised while propagating is caught and shown to the user. The
                ' field keeps its new value and the final notification still runs, so the parent
                ' lists can be left partly updated after a failure.
                Try
                    ' The execution-order parent is optional. When it is Nothing, none of its
                    ' lists, views or flags are touched, but VM_ESF, CSVFeature and _IOPR below
                    ' are still updated.
                    If VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                        VM_FeaturesAndOperationsInExecutionOrder.CollectionView_POPointFeaturesMarked.Refresh()
                        VM_FeaturesAndOperationsInExecutionOrder.ListCollectionView_MarkedUpdateCandidates.Refresh()
                        If value Then
                            ' When marking, change features and items marked for replacement with
                            ' an ATK feature go to MarkedUpdateCandidates, and every other item
                            ' goes to MarkedItems. Unmarking removes the item from both lists, so
                            ' it is cleared whichever list it landed in.
                            If IsChangeFeature OrElse
                           Me.IsMarkedToReplaceWithATKFeature Then
                                ' The Contains check keeps MarkedUpdateCandidates free of
                                ' duplicates when True is assigned more than once.
                                If Not VM_FeaturesAndOperationsInExecutionOrder.MarkedUpdateCandidates.Contains(Me) Then
                                    VM_FeaturesAndOperationsInExecutionOrder.MarkedUpdateCandidates.Add(Me)
                                End If
                            Else
                                Dim tmpNr As Integer = VM_FeaturesAndOperationsInExecutionOrder.MarkedItems.IndexOf(Me)
                                ' IndexOf returning -1 means the item is not yet in MarkedItems.
                                ' This is the same duplicate guard as for the update candidates.
                                If VM_FeaturesAndOperationsInExecutionOrder.MarkedItems.IndexOf(Me) = -1 Then
                                    VM_FeaturesAndOperationsInExecutionOrder.MarkedItems.Add(Me)
                                End If
                            End If
                        Else
                            ' Removing an item a list does not hold just returns False, so
                            ' unmarking an item that was never marked leaves both lists unchanged.
                            VM_FeaturesAndOperationsInExecutionOrder.MarkedUpdateCandidates.Remove(Me)
                            VM_FeaturesAndOperationsInExecutionOrder.MarkedItems.Remove(Me)
                        End If
                        ' HasMarkedItems is recomputed from MarkedItems alone. Example: with a
                        ' single change feature marked, MarkedUpdateCandidates holds 1 item and
                        ' MarkedItems holds 0, so HasMarkedItems becomes False.
                        If VM_FeaturesAndOperationsInExecutionOrder.MarkedItems.Count > 0 Then
                            VM_FeaturesAndOperationsInExecutionOrder.HasMarkedItems = True
                        Else
                            VM_FeaturesAndOperationsInExecutionOrder.HasMarkedItems = False
                        End If

                        If VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte IsNot Nothing Then
                            ' The Einstellpunkte flag is recomputed only when this item belongs to
                            ' that collection. Other items leave it as it was.
                            If VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.IndexOf(Me) <> -1 Then
                                ' Each unmarked item sets the flag to False, and the first marked
                                ' item sets it to True and stops the loop. Example: for [A
                                ' unmarked, B marked], A sets False, then B sets True and exits.
                                ' With no item marked, the loop ends on False. This item's own
                                ' field is already updated, so it counts with its new value.
                                For Each tmpVM As ViewModel_FeatureAndOperation In VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte
                                    If tmpVM.IsMarkedForWriteIt Then
                                        VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.HasMarkedItems = True
                                        Exit For
                                    End If
                                    VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.HasMarkedItems = False
                                Next
                            End If
                        End If
                    End If

                    ' VM_ESF is handled independently of the execution-order parent, so one
                    ' assignment can update both when both are set.
                    If VM_ESF IsNot Nothing Then
                        If value Then
                            ' The Contains check keeps VM_ESF.MarkedItems free of duplicates.
                            ' Unmarking below removes the item, or does nothing if it is absent.
                            If Not VM_ESF.MarkedItems.Contains(Me) Then
                                VM_ESF.MarkedItems.Add(Me)
                            End If
                        Else
                            VM_ESF.MarkedItems.Remove(Me)
                        End If

                        ' As for the execution-order parent, the ESF flag follows the count of
                        ' MarkedItems after this add or remove.
                        If VM_ESF.MarkedItems.Count > 0 Then
                            VM_ESF.HasMarkedItems = True
                        Else
                            VM_ESF.HasMarkedItems = False
                        End If
                    End If

                    ' The mark is mirrored onto the underlying CSV feature so its state matches
                    ' this view model.
                    If CSVFeature IsNot Nothing Then
                        CSVFeature.IsMarkedForWriteIt = value
                    End If

                    ' For an operation, the same value goes to the operation itself, to the CSV
                    ' feature of each of its pairs and to the operation's own CSV feature, in that
                    ' order.
                    If _IOPR IsNot Nothing Then
                        _IOPR.IsMarkedForWriteIt = value

                        For Each p As oPair In _IOPR.Pairs
                            p.CSVFeature.IsMarkedForWriteIt = value
                        Next

                        If _IOPR.CSVFeature IsNot Nothing Then
                            _IOPR.CSVFeature.IsMarkedForWriteIt = value
                        End If

                        ' A feature only receives the value here when it is not yet present in PP,
                        ' its view model is found in the execution-order list, and that view model
                        ' is not itself marked. A feature whose own view model is marked is
                        ' skipped, so unmarking this operation leaves it marked.
                        For Each tmpFeature As ClsCSVFeature In _IOPR.FeatureInExecutionOrder
                            ' fehlende Pendant-Operations-Features müssen mitmarkiert werden.
                            If Not tmpFeature.IsAlreadyPresentInPP AndAlso
                               Me.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                                ' The lookup goes by CSVFeatureName. When no view model matches,
                                ' the feature is skipped.
                                Dim tmpFoundVM As ViewModel_FeatureAndOperation = Me.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_FeatOrOPR_ByID(tmpFeature.CSVFeatureName)
                                If tmpFoundVM IsNot Nothing AndAlso
                                   tmpFoundVM.IsMarkedForWriteIt = False Then
                                    tmpFeature.IsMarkedForWriteIt = value
                                End If
                            End If

                        Next
                    End If

                Catch ex As Exception
                    ' ID is appended to the message so the failing item can be identified, and the
                    ' title names this class and property.
                    CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID, $"{ConstClassName} - {NameOf(Me.IsMarkedForWriteIt)}", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try
                ' This notification runs after both the success and the failure path of the Try
                ' block. Only the refused-mark path above returns earlier.
                MyBase.OnPropertyChanged(NameOf(IsMarkedForWriteIt))
            End Set
        End Property

        ''' <summary>
        ''' Mark feature to flip vector
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Public Property IsMarkedForFlipVector As Boolean
            Get
                ' Returns the stored flag only. Whether the vector is actually flipped depends on
                ' the strategy or operation kind handled in the setter.
                Return _IsMarkedForFlipVector
            End Get
            Set
                ' The flag is stored before the type checks below, so it holds even when VM is
                ' neither a feature view model nor an operation view model.
                _IsMarkedForFlipVector = value
                ' VM is cast to each of the two view-model types in turn. Each block below does
                ' its work only when the cast to its own type succeeds.
                Dim tmpVM_Feature As ViewModel_CSVFeature = TryCast(Me.VM, ViewModel_CSVFeature)
                If tmpVM_Feature IsNot Nothing Then
                    'mark or unmark feature
                    tmpVM_Feature.IsMarkedForFlipVector = value

                    ' The command is read only when a VW feature is attached. Nothing else in
                    ' this setter depends on it.
                    If tmpVM_Feature.VWFeature IsNot Nothing Then
                        Dim tmpPCDCmd As PCDLRN.Command = tmpVM_Feature.VWFeature.PCDCmd
                    End If

                    'flip or unflip vector
                    Dim tmpMessStrategy As String = tmpVM_Feature.CSVFeature.GetMessStrategyName
                    ' Under Option Compare Text the names match regardless of case. For the listed
                    ' strategies only the feature's flag is set and the vector stays as it is. Any
                    ' other strategy flips the vector on True and resets it on False.
                    Select Case tmpMessStrategy
                        Case "TELRILIN_II",
                             "TELRILIN_CA",
                             "TELRILIN_CB",
                             "TELRILIN_CD",
                             "TELRILIN_DG",
                             "TELRILIN_DH",
                             "TELRILIN_DI",
                             "TELRILIN_EG",
                             "TELRILIN_EH",
                             "TELRILIN_EI",
                             "TELRILIN_GA",
                             "TELRILIN_GB",
                             "TELRILIN_GD",
                             "TELRILIN_GK",
                             "TELRILIN_HA",
                             "TELRILIN_HB",
                             "TELRILIN_HD",
                             "TELRILIN_IG",
                             "TELRILIN_IH",
                             "TELRILIN_LE",
                             "TELRILIN_AA"
                        Case Else
                            ' The field read here was just set to value, so this branch follows
                            ' the assignment.
                            If _IsMarkedForFlipVector Then
                                tmpVM_Feature.FlipVector()
                            Else
                                tmpVM_Feature.ResetToUnflippedVector()
                            End If
                    End Select
                End If

                ' Operations take a separate path. Their vector flip depends on the kind of the
                ' linked CSV feature, not on a strategy name.
                Dim tmpVM_OPR As ViewModel_CSV_OPR = TryCast(Me.VM, ViewModel_CSV_OPR)
                If tmpVM_OPR IsNot Nothing Then
                    'flip or unflip vector
                    Dim normaleOPR_Toleranz As Boolean = True
                    ' Without a linked feature view model, the operation is treated as normal and
                    ' its vector is flipped or reset below.
                    If tmpVM_OPR.VM_CSVFeature IsNot Nothing Then
                        ' For the six listed EnumVWMP kinds, the flag is passed to the linked
                        ' CSVFeature instead and the operation's own vector is left untouched.
                        Select Case tmpVM_OPR.VM_CSVFeature.CSVFeature.EnumVWMP
                            Case ENUM_VWMP.TELRILIN_CF,
                                 ENUM_VWMP.TELRILIN_XA,
                                 ENUM_VWMP.TELRILIN_GC,
                                 ENUM_VWMP.TELRILIN_XB,
                                 ENUM_VWMP.TELRILIN_XC,
                                 ENUM_VWMP.TELRILIN_XD
                                'freie OPR
                                normaleOPR_Toleranz = False
                                tmpVM_OPR.VM_CSVFeature.CSVFeature.IsMarkedForFlipVector = value
                        End Select
                    End If

                    ' Example: with value True and a linked feature of kind TELRILIN_CF,
                    ' normaleOPR_Toleranz is False and FlipVector is not called. With any other
                    ' kind, or no linked feature, FlipVector runs.
                    If normaleOPR_Toleranz Then
                        If value Then
                            tmpVM_OPR.FlipVector()
                        Else
                            tmpVM_OPR.ResetToUnflippedVector()
                        End If
                    End If
                End If
                ' The notification runs on both type paths and also when VM matched neither type.
                MyBase.OnPropertyChanged(NameOf(IsMarkedForFlipVector))
            End Set
        End Property

        ''' <summary>
        ''' Reports whether the item is already present in PP. Setting it to True also clears the
        ''' write mark and the vector-point presence flag.
        ''' </summary>
        Public Overrides Property IsAlreadyPresentInPP As Boolean Implements IViewModel_CSVFeature.IsAlreadyPresentInPP
            Get
                ' Reads the local field. The setter mirrors the value to VM when VM is set.
                Return _IsAlreadyPresentInPP
            End Get
            Set
                ' Assigning the current value does nothing. It fires no event and sends no
                ' notification, so repeated assignments cause no extra tracking work.
                If _IsAlreadyPresentInPP <> value Then

                    _IsAlreadyPresentInPP = value

                    ' When an item becomes present in PP, the vector-point flag and the write mark
                    ' are cleared. Clearing goes through the IsMarkedForWriteIt setter, so the
                    ' item also leaves the parent marked lists. Becoming not present restores
                    ' neither flag.
                    If value Then
                        IsVectorPointAlreadyPresentInPP = False
                        IsMarkedForWriteIt = False
                    End If

                    ' The value is mirrored to VM only when VM is set. The local field is already
                    ' updated either way.
                    If VM IsNot Nothing Then
                        VM.IsAlreadyPresentInPP = value
                    End If

                    ' The tracking event is raised before the property notifications, so handlers
                    ' see the new field value.
                    RaiseEvent EventTrackIsAlreadyPresent(Me, New EventArgs)
                    MyBase.OnPropertyChanged(NameOf(IsAlreadyPresentInPP))
                    ' UpdateStatus is announced as well, so bindings to it re-read after the
                    ' presence changes.
                    MyBase.OnPropertyChanged(NameOf(UpdateStatus))
                End If
            End Set
        End Property

        Public Overrides Property IsAlreadyPresentPartially As Boolean Implements IViewModel_CSVFeature.IsAlreadyPresentPartially
            Get

                ' Full presence takes precedence. Partial presence reads False while the item is
                ' fully present, whatever VM reports.
                If IsAlreadyPresentInPP Then
                    Return False
                Else
                    Return VM.IsAlreadyPresentPartially

                End If

            End Get
            Set
                ' The value is written through to VM. Example: assigning True while
                ' IsAlreadyPresentInPP is True still makes the getter return False.
                VM.IsAlreadyPresentPartially = value
                MyBase.OnPropertyChanged(NameOf(IsAlreadyPresentPartially))
            End Set
        End Property

        ''' <summary>
        ''' Is True when the linked view model reports an XYZ change. For an operation, each of its
        ''' up to seven linked feature view models is asked, from Feature1 to Feature7, and the
        ''' first True returns. VM itself is asked when VM is a feature view model.
        ''' </summary>
        Public Property IsChangeOn_XYZFeature As Boolean Implements IViewModel_CSVFeature.IsChangeOn_XYZFeature
            Get
                ' An exception while scanning is shown to the user and the getter falls through to
                ' return False.
                Try
                    ' OPR Bemaßung
                    Dim tmpVMoperation As ViewModel_CSV_OPR = TryCast(Me.VM, ViewModel_CSV_OPR)
                    If tmpVMoperation IsNot Nothing Then
                        Dim tmpVMFeatureToCheck As ViewModel_CSVFeature
                        If tmpVMoperation.VM_Feature1 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature1
                            ' Returns as soon as one linked feature reports a change, so later
                            ' features are not checked.
                            If tmpVMFeatureToCheck.IsChangeOn_XYZFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature2 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature2
                            If tmpVMFeatureToCheck.IsChangeOn_XYZFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature3 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature3
                            If tmpVMFeatureToCheck.IsChangeOn_XYZFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature4 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature4
                            If tmpVMFeatureToCheck.IsChangeOn_XYZFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature5 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature5
                            If tmpVMFeatureToCheck.IsChangeOn_XYZFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature6 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature6
                            If tmpVMFeatureToCheck.IsChangeOn_XYZFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature7 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature7
                            If tmpVMFeatureToCheck.IsChangeOn_XYZFeature Then
                                Return True
                            End If
                        End If
                    End If

                    ' This check is reached when no linked feature reported a change, and it
                    ' applies when VM is a feature view model.
                    Dim tmpVMFeature As ViewModel_CSVFeature = TryCast(Me.VM, ViewModel_CSVFeature)
                    If tmpVMFeature IsNot Nothing Then
                        If tmpVMFeature.IsChangeOn_XYZFeature Then
                            Return True
                        End If
                    End If

                Catch ex As Exception
                    CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID, $"ViewModel_FeatureAndOperation - {NameOf(Me.IsChangeOn_XYZFeature)}()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try

                ' False is returned when VM is neither type, no linked feature reports a change,
                ' or an exception occurred.
                Return False

            End Get
            Set
                ' The assigned value is not stored. Assigning only raises the notification, so
                ' bindings re-run the getter and recompute from the linked features.
                MyBase.OnPropertyChanged(NameOf(IsChangeOn_XYZFeature))
            End Set
        End Property

        ''' <summary>
        ''' Uses the same scan as IsChangeOn_XYZFeature for the IJK flag: up to seven linked
        ''' features of an operation, then VM as a feature, with the first True winning.
        ''' </summary>
        Public Property IsChangeOn_IJKFeature As Boolean Implements IViewModel_CSVFeature.IsChangeOn_IJKFeature
            Get
                ' On an exception, the message is shown and the getter returns False.
                Try
                    ' OPR Bemaßung
                    Dim tmpVMoperation As ViewModel_CSV_OPR = TryCast(Me.VM, ViewModel_CSV_OPR)
                    If tmpVMoperation IsNot Nothing Then
                        Dim tmpVMFeatureToCheck As ViewModel_CSVFeature
                        If tmpVMoperation.VM_Feature1 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature1
                            If tmpVMFeatureToCheck.IsChangeOn_IJKFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature2 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature2
                            If tmpVMFeatureToCheck.IsChangeOn_IJKFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature3 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature3
                            If tmpVMFeatureToCheck.IsChangeOn_IJKFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature4 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature4
                            If tmpVMFeatureToCheck.IsChangeOn_IJKFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature5 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature5
                            If tmpVMFeatureToCheck.IsChangeOn_IJKFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature6 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature6
                            If tmpVMFeatureToCheck.IsChangeOn_IJKFeature Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature7 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature7
                            If tmpVMFeatureToCheck.IsChangeOn_IJKFeature Then
                                Return True
                            End If
                        End If
                    End If

                    Dim tmpVMFeature As ViewModel_CSVFeature = TryCast(Me.VM, ViewModel_CSVFeature)
                    If tmpVMFeature IsNot Nothing Then
                        If tmpVMFeature.IsChangeOn_IJKFeature Then
                            Return True
                        End If
                    End If

                Catch ex As Exception
                    CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID, $"ViewModel_FeatureAndOperation - {NameOf(Me.IsChangeOn_IJKFeature)}()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try

                ' False is returned when nothing reports an IJK change.
                Return False

            End Get
            Set
                ' As with the XYZ flag, the value is discarded and only the notification is
                ' raised.
                MyBase.OnPropertyChanged(NameOf(IsChangeOn_IJKFeature))
            End Set
        End Property

        ''' <summary>
        ''' Aggregates the missing-Fides-lines flag the same way. Any linked feature of an
        ''' operation, or VM as a feature, reporting True makes this True.
        ''' </summary>
        Public Property IsChangeOn_FidesLines_MissingFidesLines As Boolean Implements IViewModel_CSVFeature.IsChangeOn_FidesLines_MissingFidesLines
            Get
                ' On an exception, the message is shown and the getter returns False.
                Try
                    ' OPR Bemaßung
                    Dim tmpVMoperation As ViewModel_CSV_OPR = TryCast(Me.VM, ViewModel_CSV_OPR)
                    If tmpVMoperation IsNot Nothing Then
                        Dim tmpVMFeatureToCheck As ViewModel_CSVFeature
                        If tmpVMoperation.VM_Feature1 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature1
                            If tmpVMFeatureToCheck.IsChangeOn_FidesLines_MissingFidesLines Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature2 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature2
                            If tmpVMFeatureToCheck.IsChangeOn_FidesLines_MissingFidesLines Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature3 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature3
                            If tmpVMFeatureToCheck.IsChangeOn_FidesLines_MissingFidesLines Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature4 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature4
                            If tmpVMFeatureToCheck.IsChangeOn_FidesLines_MissingFidesLines Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature5 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature5
                            If tmpVMFeatureToCheck.IsChangeOn_FidesLines_MissingFidesLines Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature6 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature6
                            If tmpVMFeatureToCheck.IsChangeOn_FidesLines_MissingFidesLines Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature7 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature7
                            If tmpVMFeatureToCheck.IsChangeOn_FidesLines_MissingFidesLines Then
                                Return True
                            End If
                        End If
                    End If

                    Dim tmpVMFeature As ViewModel_CSVFeature = TryCast(Me.VM, ViewModel_CSVFeature)
                    If tmpVMFeature IsNot Nothing Then
                        If tmpVMFeature.IsChangeOn_FidesLines_MissingFidesLines Then
                            Return True
                        End If
                    End If

                Catch ex As Exception
                    CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID, $"ViewModel_FeatureAndOperation - {NameOf(Me.IsChangeOn_FidesLines_MissingFidesLines)}()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try

                Return False

            End Get
            Set
                ' Assigning only triggers a re-read of the getter and stores nothing.
                MyBase.OnPropertyChanged(NameOf(IsChangeOn_FidesLines_MissingFidesLines))
            End Set
        End Property


        ''' <summary>
        ''' Aggregates the missing-feature-label flag with the same seven-feature scan, followed by
        ''' the feature check on VM.
        ''' </summary>
        Public Property IsChangeOn_BMWIpp_MissingFeatureLabel As Boolean Implements IViewModel_CSVFeature.IsChangeOn_BMWIpp_MissingFeatureLabel
            Get
                ' On an exception, the message is shown and the getter returns False.
                Try
                    ' OPR Bemaßung
                    Dim tmpVMoperation As ViewModel_CSV_OPR = TryCast(Me.VM, ViewModel_CSV_OPR)
                    If tmpVMoperation IsNot Nothing Then
                        Dim tmpVMFeatureToCheck As ViewModel_CSVFeature
                        If tmpVMoperation.VM_Feature1 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature1
                            If tmpVMFeatureToCheck.IsChangeOn_BMWIpp_MissingFeatureLabel Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature2 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature2
                            If tmpVMFeatureToCheck.IsChangeOn_BMWIpp_MissingFeatureLabel Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature3 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature3
                            If tmpVMFeatureToCheck.IsChangeOn_BMWIpp_MissingFeatureLabel Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature4 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature4
                            If tmpVMFeatureToCheck.IsChangeOn_BMWIpp_MissingFeatureLabel Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature5 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature5
                            If tmpVMFeatureToCheck.IsChangeOn_BMWIpp_MissingFeatureLabel Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature6 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature6
                            If tmpVMFeatureToCheck.IsChangeOn_BMWIpp_MissingFeatureLabel Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature7 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature7
                            If tmpVMFeatureToCheck.IsChangeOn_BMWIpp_MissingFeatureLabel Then
                                Return True
                            End If
                        End If
                    End If

                    Dim tmpVMFeature As ViewModel_CSVFeature = TryCast(Me.VM, ViewModel_CSVFeature)
                    If tmpVMFeature IsNot Nothing Then
                        If tmpVMFeature.IsChangeOn_BMWIpp_MissingFeatureLabel Then
                            Return True
                        End If
                    End If

                Catch ex As Exception
                    CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID, $"ViewModel_FeatureAndOperation - {NameOf(Me.IsChangeOn_BMWIpp_MissingFeatureLabel)}()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try

                Return False

            End Get
            Set
                ' Assigning only triggers a re-read of the getter and stores nothing.
                MyBase.OnPropertyChanged(NameOf(IsChangeOn_BMWIpp_MissingFeatureLabel))
            End Set
        End Property

        ''' <summary>
        ''' Is True when any linked feature of an operation, or VM itself as a feature, reports a
        ''' tolerance change. The first True found returns.
        ''' </summary>
        Public Property IsChangeOn_Tolerance As Boolean Implements IViewModel_CSVFeature.IsChangeOn_Tolerance
            Get
                ' On an exception, the message is shown and the getter returns False.
                Try
                    ' OPR Toleranz
                    Dim tmpVMoperation As ViewModel_CSV_OPR = TryCast(Me.VM, ViewModel_CSV_OPR)
                    If tmpVMoperation IsNot Nothing Then
                        Dim tmpVMFeatureToCheck As ViewModel_CSVFeature
                        If tmpVMoperation.VM_Feature1 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature1
                            If tmpVMFeatureToCheck.IsChangeOn_Tolerance Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature2 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature2
                            If tmpVMFeatureToCheck.IsChangeOn_Tolerance Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature3 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature3
                            If tmpVMFeatureToCheck.IsChangeOn_Tolerance Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature4 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature4
                            If tmpVMFeatureToCheck.IsChangeOn_Tolerance Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature5 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature5
                            If tmpVMFeatureToCheck.IsChangeOn_Tolerance Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature6 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature6
                            If tmpVMFeatureToCheck.IsChangeOn_Tolerance Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature7 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature7
                            If tmpVMFeatureToCheck.IsChangeOn_Tolerance Then
                                Return True
                            End If
                        End If
                    End If

                    ' Feature Toleranz
                    Dim tmpVMFeature As ViewModel_CSVFeature = TryCast(Me.VM, ViewModel_CSVFeature)
                    If tmpVMFeature IsNot Nothing Then
                        If tmpVMFeature.IsChangeOn_Tolerance Then
                            Return True
                        End If
                    End If

                Catch ex As Exception
                    CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID, $"ViewModel_FeatureAndOperation - {NameOf(Me.IsChangeOn_Tolerance)}()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try
                Return False

            End Get
            Set
                ' Assigning only triggers a re-read of the getter and stores nothing.
                MyBase.OnPropertyChanged(NameOf(IsChangeOn_Tolerance))
            End Set
        End Property

        ''' <summary>
        ''' Aggregates the K-field change flag with the same scan: Feature1 to Feature7 of an
        ''' operation, then VM as a feature.
        ''' </summary>
        Public Property IsChangeOn_KField As Boolean Implements IViewModel_CSVFeature.IsChangeOn_KField
            Get
                ' On an exception, the message is shown and the getter returns False.
                Try
                    ' OPR K Feld
                    Dim tmpVMoperation As ViewModel_CSV_OPR = TryCast(Me.VM, ViewModel_CSV_OPR)
                    If tmpVMoperation IsNot Nothing Then
                        Dim tmpVMFeatureToCheck As ViewModel_CSVFeature
                        If tmpVMoperation.VM_Feature1 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature1
                            If tmpVMFeatureToCheck.IsChangeOn_KField Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature2 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature2
                            If tmpVMFeatureToCheck.IsChangeOn_KField Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature3 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature3
                            If tmpVMFeatureToCheck.IsChangeOn_KField Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature4 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature4
                            If tmpVMFeatureToCheck.IsChangeOn_KField Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature5 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature5
                            If tmpVMFeatureToCheck.IsChangeOn_KField Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature6 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature6
                            If tmpVMFeatureToCheck.IsChangeOn_KField Then
                                Return True
                            End If
                        End If
                        If tmpVMoperation.VM_Feature7 IsNot Nothing Then
                            tmpVMFeatureToCheck = tmpVMoperation.VM_Feature7
                            If tmpVMFeatureToCheck.IsChangeOn_KField Then
                                Return True
                            End If
                        End If

                    End If

                    ' K Feld in Feature
                    Dim tmpVMFeature As ViewModel_CSVFeature = TryCast(Me.VM, ViewModel_CSVFeature)
                    If tmpVMFeature IsNot Nothing Then
                        If tmpVMFeature.IsChangeOn_KField Then
                            Return True
                        End If
                    End If

                Catch ex As Exception
                    CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID, $"ViewModel_FeatureAndOperation - {NameOf(Me.IsChangeOn_KField)}()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try

                Return False
            End Get
            Set
                ' Assigning only triggers a re-read of the getter and stores nothing.
                MyBase.OnPropertyChanged(NameOf(IsChangeOn_KField))
            End Set
        End Property

        ''' <summary>
        ''' Passes VM's alignment ID through, or returns an empty string when VM is Nothing.
        ''' </summary>
        Public ReadOnly Property Alignment_ID As String Implements IViewModel_CSVFeature.Alignment_ID
            Get
                If Me.VM IsNot Nothing Then
                    Return VM.Alignment_ID
                End If
                Return String.Empty
            End Get
        End Property


        ''' <summary>
        ''' The getter returns an empty string when VM is Nothing. The setter writes straight to VM
        ''' and then notifies.
        ''' </summary>
        Public Property SetID As String Implements IViewModel_CSVFeature.SetID
            Get
                If Me.VM IsNot Nothing Then
                    Return VM.SetID
                End If
                Return String.Empty
            End Get
            Set
                VM.SetID = value
                MyBase.OnPropertyChanged(NameOf(SetID))
            End Set
        End Property


        ''' <summary>
        ''' Passes VM's feature type through, or returns an empty string when VM is Nothing.
        ''' </summary>
        Public ReadOnly Property FeatureType As String Implements IViewModel_CSVFeature.FeatureType
            Get
                If VM IsNot Nothing Then
                    Return VM.FeatureType
                End If
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Unlike the neighbouring pass-throughs, this reads FeatureOrOperation rather than VM.
        ''' </summary>
        Public ReadOnly Property CSVFileName As String Implements IViewModel_CSVFeature.CSVFileName
            Get
                Return FeatureOrOperation.CSVFileName
            End Get
        End Property


        ''' <summary>
        ''' Uses the Name of FileInfoPP as the PP identifier, or an empty string when FileInfoPP is
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property PP_ID As String
            Get
                Dim retVal As String = String.Empty
                If Me.FileInfoPP IsNot Nothing Then
                    retVal = Me.FileInfoPP.Name
                End If
                Return retVal
            End Get
        End Property
#End Region

    End Class
End Namespace
