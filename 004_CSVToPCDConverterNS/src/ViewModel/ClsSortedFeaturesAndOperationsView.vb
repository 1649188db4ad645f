' Builds several grouped, sorted views over the presenter's features and operations, and provides
' commands that mark them, send them to the alignment or setting-point panes, or delete them from
' the part program. The constructor copies the presenter's default view once into a list that
' every view wraps, so all groupings show the same item objects. A mark set in one grouping
' therefore appears in all of them. The alignment, setting-point and delete commands read these
' marks and update the presenter's collections, the workspace panes or the PCDLRN program. Option
' Compare Text makes = and Select Case string tests in this file case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Windows
Imports Common.CommonEnumerations
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.PCDWrapper

Imports AvalonDock.Presentation.ViewModel
Imports System.Windows.Media
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports System.Windows.Data
Imports System.Globalization

Namespace ViewModel
    ''' <summary>
    ''' Implements IAvalonPane so the workspace can dock it as a pane, and INotifyPropertyChanged so
    ''' bindings see changes to selection and pane state.
    ''' </summary>
    Public Class ClsSortedFeaturesAndOperationsView
        Implements IAvalonPane
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Set once in the constructor from the CSV features presenter. Its _files collection holds
        ''' the open panes, and the alignment and setting-point commands search it by type before
        ''' they add a pane.
        ''' </summary>
        Protected WorkspacePresenter As ViewModel_Workspace

        Protected i_CollectionView_FeatureAndOperation As System.Windows.Data.ListCollectionView
        ''' <summary>
        ''' Used as a prefix in the captions of the warning boxes, so an error message shows which
        ''' class raised it.
        ''' </summary>
        Const ConstClassName As String = "ClsSortedFeaturesAndOperationsView"

        Private i_PCD As PCDLRN.Application
        Private i_Pp As PCDLRN.PartProgram
        ''' <summary>
        ''' Of the PCDLRN handles, i_Cmds is the one read here: Command_UseMarkedForAlignment runs
        ''' the RMEAS verification only when it is not Nothing.
        ''' </summary>
        Private i_Cmds As PCDLRN.Commands
        Private i_Cmd As PCDLRN.Command

        ''' <summary>
        ''' These four read-only fields are set only in the constructor, all derived from the single
        ''' presenter passed in. If the constructor fails early, the ones after the failing step
        ''' stay Nothing.
        ''' </summary>
        Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
        Private ReadOnly FeaturesAndOprPresenter As ViewModel_FeaturesAndOperationsInExecutionOrder
        Private ReadOnly SettingsPresenter As ViewModel_Settings
        Private ReadOnly WritePCDCommands As ClsWritePCDCommands

        ''' <summary>
        ''' Backing field for one of four views whose group keys are *_ID properties. Unlike the
        ''' SetID, VWMP, File_ID, Layer, RMeas and Alignment views, these sort only by their group
        ''' key and have no secondary ID sort.
        ''' </summary>
        Protected _LanromexLastThreeDigitsOfThePartNumber As System.Windows.Data.ListCollectionView
        ''' <summary>
        ''' Für Lanromex
        ''' </summary>
        Public Property LanromexLastThreeDigitsOfThePartNumber As System.Windows.Data.ListCollectionView
            Get
                Return _LanromexLastThreeDigitsOfThePartNumber
            End Get
            Set(value As System.Windows.Data.ListCollectionView)
                _LanromexLastThreeDigitsOfThePartNumber = value
            End Set
        End Property

        Protected _LanromexGroupedByMeasuringTask As System.Windows.Data.ListCollectionView
        ''' <summary>
        ''' Für Lanromex
        ''' </summary>
        Public Property LanromexGroupedByMeasuringTask As System.Windows.Data.ListCollectionView
            Get
                Return _LanromexGroupedByMeasuringTask
            End Get
            Set(value As System.Windows.Data.ListCollectionView)
                _LanromexGroupedByMeasuringTask = value
            End Set
        End Property

        Protected _LanromexGroupedByDirectionOfCheck As System.Windows.Data.ListCollectionView
        ''' <summary>
        ''' Für Lanromex
        ''' </summary>
        Public Property LanromexGroupedByDirectionOfCheck As System.Windows.Data.ListCollectionView
            Get
                Return _LanromexGroupedByDirectionOfCheck
            End Get
            Set(value As System.Windows.Data.ListCollectionView)
                _LanromexGroupedByDirectionOfCheck = value
            End Set
        End Property

        Protected _LanromexGroupedBySection As System.Windows.Data.ListCollectionView
        ''' <summary>
        ''' Für Lanromex
        ''' </summary>
        Public Property LanromexGroupedBySection As System.Windows.Data.ListCollectionView
            Get
                Return _LanromexGroupedBySection
            End Get
            Set(value As System.Windows.Data.ListCollectionView)
                _LanromexGroupedBySection = value
            End Set
        End Property

        ''' <summary>
        ''' The feature-type, touch-direction and area views also sort only by their group key, with
        ''' no ID tie-break.
        ''' </summary>
        Protected _GroupedByFeatureType As System.Windows.Data.ListCollectionView
        Public Property GroupedByFeatureType As System.Windows.Data.ListCollectionView
            Get
                Return _GroupedByFeatureType
            End Get
            Set(value As System.Windows.Data.ListCollectionView)
                _GroupedByFeatureType = value
            End Set
        End Property

        Protected _GroupedByTouchDirection As System.Windows.Data.ListCollectionView
        Public Property GroupedByTouchDirection As System.Windows.Data.ListCollectionView
            Get
                Return _GroupedByTouchDirection
            End Get
            Set(value As System.Windows.Data.ListCollectionView)
                _GroupedByTouchDirection = value
            End Set
        End Property

        ''' <summary>
        ''' Grouped by SetID and sorted by SetID and then ID. Command_MarkGroup and
        ''' Command_MarkGroupExclusive recognise this view by its first sort property.
        ''' </summary>
        Protected _GroupedBySets As System.Windows.Data.ListCollectionView
        Public Property GroupedBySets As System.Windows.Data.ListCollectionView
            Get
                Return _GroupedBySets
            End Get
            Set(value As System.Windows.Data.ListCollectionView)
                _GroupedBySets = value
            End Set
        End Property

        Protected _GroupedByVWMP As System.Windows.Data.ListCollectionView
        Public Property GroupedByVWMP As System.Windows.Data.ListCollectionView
            Get
                Return _GroupedByVWMP
            End Get
            Set(value As System.Windows.Data.ListCollectionView)
                _GroupedByVWMP = value
            End Set
        End Property

        Protected _GroupedByLayers As System.Windows.Data.ListCollectionView
        ''' <summary>
        ''' The property is exposed as ICollectionView, but the setter uses DirectCast, so assigning
        ''' any view that is not a ListCollectionView throws InvalidCastException.
        ''' </summary>
        Public Property GroupedByLayers As System.ComponentModel.ICollectionView
            Get
                Return _GroupedByLayers
            End Get
            Set(value As System.ComponentModel.ICollectionView)
                _GroupedByLayers = DirectCast(value, System.Windows.Data.ListCollectionView)
            End Set
        End Property

        Protected _GroupedByFiles As System.Windows.Data.ListCollectionView
        Public Property GroupedByFiles As System.Windows.Data.ListCollectionView
            Get
                Return _GroupedByFiles
            End Get
            Set(value As System.Windows.Data.ListCollectionView)
                _GroupedByFiles = value
            End Set
        End Property

        Protected _GroupedByRMeas As System.Windows.Data.ListCollectionView
        ''' <summary>
        ''' Same pattern as GroupedByLayers: typed as ICollectionView outward and cast back to
        ''' ListCollectionView when set.
        ''' </summary>
        Public Property GroupedByRMeas As System.ComponentModel.ICollectionView
            Get
                Return _GroupedByRMeas
            End Get
            Set(value As System.ComponentModel.ICollectionView)
                _GroupedByRMeas = DirectCast(value, System.Windows.Data.ListCollectionView)
            End Set
        End Property

        Protected _GroupedByAlignment As System.Windows.Data.ListCollectionView
        Public Property GroupedByAlignment As System.ComponentModel.ICollectionView
            Get
                Return _GroupedByAlignment
            End Get
            Set(value As System.ComponentModel.ICollectionView)
                _GroupedByAlignment = DirectCast(value, System.Windows.Data.ListCollectionView)
            End Set
        End Property

        ''' <summary>
        ''' This field alone is typed as ICollectionView, so the setter takes any view with no cast.
        ''' The constructor still fills it with a ListCollectionView.
        ''' </summary>
        Protected _GroupedByArea As System.ComponentModel.ICollectionView
        Public Property GroupedByArea As System.ComponentModel.ICollectionView
            Get
                Return _GroupedByArea
            End Get
            Set(value As System.ComponentModel.ICollectionView)
                _GroupedByArea = value
            End Set
        End Property


        ''' <summary>
        ''' This instance's selection, raised to bindings through PropertyChanged. The group
        ''' commands read the selection held in the presenter's VM_SortedLists rather than this one.
        ''' </summary>
        Protected _SelectedItem As ViewModel_FeatureAndOperation
        Public Property SelectedItem As ViewModel_FeatureAndOperation
            Get
                Return _SelectedItem
            End Get
            Set(value As ViewModel_FeatureAndOperation)
                _SelectedItem = value
                OnPropertyChanged("SelectedItem")
            End Set
        End Property



#Region "Localization"
        ''' <summary>
        ''' Delegates on each read to the CSV features presenter reached through
        ''' FeaturesAndOprPresenter, so localized texts always follow that presenter's current
        ''' Localize object.
        ''' </summary>
        Public ReadOnly Property Localize As LocalizeCSV
            Get
                Return FeaturesAndOprPresenter.VM_CSVFeatures.Localize
            End Get
        End Property
#End Region

#Region "Commands"
        ''' <summary>
        ''' Wires the presenters and then builds every grouped view from a single snapshot. Any
        ''' exception is shown as a warning and not rethrown, so a failure leaves the object partly
        ''' built: views created after the failing step stay Nothing.
        ''' </summary>
        Public Sub New(_FeaturesAndOprPresenter As ViewModel_FeaturesAndOperationsInExecutionOrder)

            Dim PropertyName As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
            Try

                FeaturesAndOprPresenter = _FeaturesAndOprPresenter
                ' The settings and workspace presenters are reached through the CSV features
                ' presenter. FeaturesAndOprPresenter must therefore be assigned first, and its
                ' VM_CSVFeatures must not be Nothing.
                CSVFeaturesPresenter = FeaturesAndOprPresenter.VM_CSVFeatures
                SettingsPresenter = CSVFeaturesPresenter.VM_CSVSettings
                WorkspacePresenter = CSVFeaturesPresenter.VM_AvalonWorkspace
                WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)

                Dim otherEnumerable2 As ICollectionView
                ' GetDefaultView returns the default view of the presenter's collection, so the
                ' copy below takes its items in that view's current order and filtering.
                otherEnumerable2 = System.Windows.Data.CollectionViewSource.GetDefaultView(FeaturesAndOprPresenter.CollectionView_FeatureAndOperation)

                ' A plain List copy, so items added to or removed from the presenter later do not
                ' reach these views until a new instance is built. All views wrap this same list,
                ' so they share the item objects.
                Dim ListenV1 As New List(Of ViewModel_FeatureAndOperation)

                ' If there is no default view, ListenV1 stays empty and every view below is built
                ' over an empty list. The views still exist, so bindings do not get Nothing.
                If Not otherEnumerable2 Is Nothing Then
                    For Each featureAndOpr As ViewModel_FeatureAndOperation In otherEnumerable2
                        ListenV1.Add(featureAndOpr)
                    Next
                End If

                _GroupedBySets = New ListCollectionView(ListenV1)

                ' The first sort description is the group key. The mark-group commands read
                ' SortDescriptions(0) to learn which property a view is grouped by, so the key
                ' must stay first.
                Me._GroupedBySets.SortDescriptions.Add(New SortDescription("SetID", ListSortDirection.Ascending))
                ' ID is the tie-break, so items within each SetID group appear in ID order.
                _GroupedBySets.SortDescriptions.Add(New SortDescription("ID", ListSortDirection.Ascending))

                ' PropertyGroupDescription makes each distinct SetID value a CollectionViewGroup
                ' whose Name is that value, which the mark-group commands compare against.
                _GroupedBySets.GroupDescriptions.Add(New PropertyGroupDescription("SetID"))


                _GroupedByVWMP = New ListCollectionView(ListenV1)

                Me._GroupedByVWMP.SortDescriptions.Add(New SortDescription("VWMP", ListSortDirection.Ascending))
                _GroupedByVWMP.SortDescriptions.Add(New SortDescription("ID", ListSortDirection.Ascending))

                _GroupedByVWMP.GroupDescriptions.Add(New PropertyGroupDescription("VWMP"))


                _GroupedByFiles = New ListCollectionView(ListenV1)

                ' Grouped by File_ID. In the mark-group commands, however, a File_ID view is
                ' matched against the selected item's CSVFileName, so group names must equal that
                ' file name for a match.
                Me._GroupedByFiles.SortDescriptions.Add(New SortDescription("File_ID", ListSortDirection.Ascending))
                _GroupedByFiles.SortDescriptions.Add(New SortDescription("ID", ListSortDirection.Ascending))

                _GroupedByFiles.GroupDescriptions.Add(New PropertyGroupDescription("File_ID"))


                _GroupedByLayers = New ListCollectionView(ListenV1)

                Me._GroupedByLayers.SortDescriptions.Add(New SortDescription("Layer", ListSortDirection.Ascending))
                _GroupedByLayers.SortDescriptions.Add(New SortDescription("ID", ListSortDirection.Ascending))

                _GroupedByLayers.GroupDescriptions.Add(New PropertyGroupDescription("Layer"))


                _GroupedByRMeas = New ListCollectionView(ListenV1)

                Me._GroupedByRMeas.SortDescriptions.Add(New SortDescription("RMeas", ListSortDirection.Ascending))
                _GroupedByRMeas.SortDescriptions.Add(New SortDescription("ID", ListSortDirection.Ascending))

                _GroupedByRMeas.GroupDescriptions.Add(New PropertyGroupDescription("RMeas"))


                _GroupedByAlignment = New ListCollectionView(ListenV1)

                Me._GroupedByAlignment.SortDescriptions.Add(New SortDescription("Alignment_ID", ListSortDirection.Ascending))
                _GroupedByAlignment.SortDescriptions.Add(New SortDescription("ID", ListSortDirection.Ascending))

                _GroupedByAlignment.GroupDescriptions.Add(New PropertyGroupDescription("Alignment_ID"))


                ' Für Lanromex.
                _LanromexGroupedBySection = New ListCollectionView(ListenV1)
                ' Sorting by the grouping property keeps each group's items together, in the same
                ' order as the groups themselves.
                Me._LanromexGroupedBySection.SortDescriptions.Add(New SortDescription("Section_ID", ListSortDirection.Ascending))
                _LanromexGroupedBySection.GroupDescriptions.Add(New PropertyGroupDescription("Section_ID"))

                _LanromexGroupedByDirectionOfCheck = New ListCollectionView(ListenV1)
                Me._LanromexGroupedByDirectionOfCheck.SortDescriptions.Add(New SortDescription("DirectionOfCheck_ID", ListSortDirection.Ascending))
                _LanromexGroupedByDirectionOfCheck.GroupDescriptions.Add(New PropertyGroupDescription("DirectionOfCheck_ID"))

                _LanromexGroupedByMeasuringTask = New ListCollectionView(ListenV1)
                Me._LanromexGroupedByMeasuringTask.SortDescriptions.Add(New SortDescription("MeasuringTask_ID", ListSortDirection.Ascending))
                _LanromexGroupedByMeasuringTask.GroupDescriptions.Add(New PropertyGroupDescription("MeasuringTask_ID"))

                _LanromexLastThreeDigitsOfThePartNumber = New ListCollectionView(ListenV1)
                Me._LanromexLastThreeDigitsOfThePartNumber.SortDescriptions.Add(New SortDescription("LastThreeDigitsOfThePartNumber_ID", ListSortDirection.Ascending))
                _LanromexLastThreeDigitsOfThePartNumber.GroupDescriptions.Add(New PropertyGroupDescription("LastThreeDigitsOfThePartNumber_ID"))


                _GroupedByFeatureType = New ListCollectionView(ListenV1)
                Me._GroupedByFeatureType.SortDescriptions.Add(New SortDescription("FeatureType", ListSortDirection.Ascending))
                _GroupedByFeatureType.GroupDescriptions.Add(New PropertyGroupDescription("FeatureType"))


                _GroupedByTouchDirection = New ListCollectionView(ListenV1)
                Me._GroupedByTouchDirection.SortDescriptions.Add(New SortDescription("TouchDirection", ListSortDirection.Ascending))
                _GroupedByTouchDirection.GroupDescriptions.Add(New PropertyGroupDescription("TouchDirection"))

                ' The area view groups on the property named Bereich. Property names are given as
                ' strings, so a renamed property silently yields one group with a null Name and no
                ' sorting effect.
                _GroupedByArea = New ListCollectionView(ListenV1)
                Me._GroupedByArea.SortDescriptions.Add(New SortDescription("Bereich", ListSortDirection.Ascending))
                _GroupedByArea.GroupDescriptions.Add(New PropertyGroupDescription("Bereich"))


            Catch ex As Exception
                ' The exception text goes to a warning box captioned with the class name and "Sub
                ' New()". Construction then goes on, with the remaining fields left as they were.
                Dim text As String = ex.Message
                CustomMessageBox.Show(text, PropertyName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


        ''' <summary>
        ''' Created lazily on first read and cached, so every binding gets the same command
        ''' instance. CanExecute always returns True.
        ''' </summary>
        Protected _Command_UnMarkAll As RelayCommand.RelayCommand
        Public ReadOnly Property Command_UnMarkAll() As RelayCommand.RelayCommand
            Get
                If _Command_UnMarkAll Is Nothing Then
                    _Command_UnMarkAll = New RelayCommand.RelayCommand(AddressOf OnClickExecute_Command_UnMarkAll, Function() True)
                End If
                Return _Command_UnMarkAll
            End Get
        End Property
        ''' <summary>
        ''' Clears the write mark on every item the presenter enumerates, whether or not it is shown
        ''' or selected in any grouped view.
        ''' </summary>
        Private Sub OnClickExecute_Command_UnMarkAll()
            Try
                For Each Fao As ViewModel_FeatureAndOperation In Me.FeaturesAndOprPresenter
                    Fao.IsMarkedForWriteIt = False
                Next


            Catch ex As Exception
                Dim text As String = ex.Message
                CustomMessageBox.Show(text, "Command_UnMarkAll()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        'Markiert 

        Protected _Command_MarkSelected As RelayCommand.RelayCommand
        ''' <summary>
        ''' Lazily created, with the parameterised handler. The parameter the binding passes is
        ''' ignored by the handler.
        ''' </summary>
        Public ReadOnly Property Command_MarkSelected() As RelayCommand.RelayCommand
            Get
                If Me._Command_MarkSelected Is Nothing Then
                    Me._Command_MarkSelected = New RelayCommand.RelayCommand(AddressOf OnClickExecute_Command_MarkSelected, Function() True)
                End If
                Return Me._Command_MarkSelected
            End Get
        End Property
        ''' <summary>
        ''' Marks every item whose IsSelected is True across the whole presenter, so a selection
        ''' made in any view that sets IsSelected counts. Items already marked stay marked.
        ''' </summary>
        Private Sub OnClickExecute_Command_MarkSelected(ByVal Parameter As Object)
            Try
                For Each Fao As ViewModel_FeatureAndOperation In Me.FeaturesAndOprPresenter
                    If Fao.IsSelected Then
                        Fao.IsMarkedForWriteIt = True
                    End If
                Next
            Catch ex As Exception
                Dim text As String = ex.Message
                CustomMessageBox.Show(text, "Command_MarkSelected()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub


        Protected _Command_UnMarkSelected As RelayCommand.RelayCommand
        Public ReadOnly Property Command_UnMarkSelected() As RelayCommand.RelayCommand
            Get
                If Me._Command_UnMarkSelected Is Nothing Then
                    Me._Command_UnMarkSelected = New RelayCommand.RelayCommand(AddressOf OnClickExecute_Command_UnMarkSelected, Function() True)
                End If
                Return Me._Command_UnMarkSelected
            End Get
        End Property
        ''' <summary>
        ''' Mirror of the mark-selected handler: only selected items lose their mark, and unselected
        ''' marked items keep it.
        ''' </summary>
        Private Sub OnClickExecute_Command_UnMarkSelected(ByVal Parameter As Object)
            Try
                For Each Fao As ViewModel_FeatureAndOperation In Me.FeaturesAndOprPresenter
                    If Fao.IsSelected Then
                        Fao.IsMarkedForWriteIt = False
                    End If
                Next
            Catch ex As Exception
                Dim text As String = ex.Message
                CustomMessageBox.Show(text, "Command_UnMarkSelected()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Marks every item in the group that the presenter's current selection falls in, within
        ''' the view passed as the command parameter. Other marks are left as they are.
        ''' </summary>
        Private _Command_MarkGroup As RelayCommand.RelayCommand
        Public ReadOnly Property Command_MarkGroup() As RelayCommand.RelayCommand
            Get
                If _Command_MarkGroup Is Nothing Then
                    _Command_MarkGroup = New RelayCommand.RelayCommand(
                        Sub(Parameter As Object)
                            Try
                                ' Precondition: the parameter must be a ListCollectionView.
                                ' Otherwise the
                                ' cast yields Nothing, the next member access throws, and the
                                ' catch shows the message.
                                Dim CollectionView As ListCollectionView = TryCast(Parameter, ListCollectionView)
                                ' The selected item is read through VM_SortedLists of the
                                ' presenter, not from this instance's SelectedItem.
                                Dim SelectedItem As ViewModel_FeatureAndOperation = FeaturesAndOprPresenter.VM_SortedLists.SelectedItem
                                ' SortDescriptions(0) throws if the view has no sort descriptions.
                                ' The catch then reports it, and nothing is marked.
                                Dim SD As SortDescription = CollectionView.SortDescriptions.Item(0)
                                Dim PropertyName As String = SD.PropertyName
                                Dim SelectedValue As String = String.Empty


                                ' Select Case on strings follows Option Compare Text, so the
                                ' property names match regardless of case. Only the SetID, VWMP,
                                ' File_ID and Layer views get a value taken from the selected
                                ' item. If SelectedItem is Nothing, these member reads throw and
                                ' the catch reports it.
                                Select Case PropertyName
                                    Case "SetID"
                                        SelectedValue = SelectedItem.SetID
                                    Case "VWMP"
                                        SelectedValue = SelectedItem.VWMP
                                    Case "File_ID"
                                        SelectedValue = SelectedItem.CSVFileName
                                    Case "Layer"
                                        SelectedValue = SelectedItem.Layer
                                    Case Else
                                End Select

                                ' Object.Equals compares by type and value, unaffected by Option
                                ' Compare Text. A group matches only when its Name is a String
                                ' equal to SelectedValue, e.g. Name "S1" and SetID "S1", and the
                                ' match is exact in case.
                                For Each grp As CollectionViewGroup In CollectionView.Groups
                                    If Object.Equals(grp.Name, SelectedValue) Then
                                        For Each fao As Object In grp.Items
                                            TryCast(fao, ViewModel_FeatureAndOperation).IsMarkedForWriteIt = True
                                        Next
                                        ' Group names in one PropertyGroupDescription are
                                        ' distinct, so the search stops at the first match.
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception
                                Dim text As String = ex.Message
                                CustomMessageBox.Show(text, "Command_MarkGroup()", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try

                        End Sub, Function() True)
                End If
                Return _Command_MarkGroup
            End Get
        End Property

        ''' <summary>
        ''' Like Command_MarkGroup, but it first clears the mark on every item of the passed view.
        ''' Afterwards only the selected item's group is marked, as far as that view's items go.
        ''' </summary>
        Private _Command_MarkGroupExclusive As RelayCommand.RelayCommand
        Public ReadOnly Property Command_MarkGroupExclusive() As RelayCommand.RelayCommand
            Get
                If _Command_MarkGroupExclusive Is Nothing Then
                    _Command_MarkGroupExclusive = New RelayCommand.RelayCommand(
                        Sub(Parameter As Object)
                            Try
                                Dim CollectionView As ListCollectionView = TryCast(Parameter, ListCollectionView)
                                ' The clear runs over the view's items, which are the shared
                                ' snapshot items. Marks on presenter items not in the snapshot are
                                ' not cleared here.
                                For Each Fao As ViewModel_FeatureAndOperation In CollectionView
                                    Fao.IsMarkedForWriteIt = False
                                Next
                                ' The clear above has already run, so if the selection or sort
                                ' lookup throws from here on, the view is left with all marks
                                ' cleared.
                                Dim SelectedItem As ViewModel_FeatureAndOperation = FeaturesAndOprPresenter.VM_SortedLists.SelectedItem

                                Dim SD As SortDescription = CollectionView.SortDescriptions.Item(0)
                                Dim PropertyName As String = SD.PropertyName
                                Dim SelectedValue As String = String.Empty


                                ' Same property-to-value mapping as in Command_MarkGroup. Any
                                ' change here must be kept in step with it, or the two commands
                                ' will pick different groups.
                                Select Case PropertyName
                                    Case "SetID"
                                        SelectedValue = SelectedItem.SetID
                                    Case "VWMP"
                                        SelectedValue = SelectedItem.VWMP
                                    Case "File_ID"
                                        SelectedValue = SelectedItem.CSVFileName
                                    Case "Layer"
                                        SelectedValue = SelectedItem.Layer
                                    Case Else
                                End Select


                                ' If no group matches, the net effect is just the clear above:
                                ' every item of the view ends up unmarked.
                                For Each grp As CollectionViewGroup In CollectionView.Groups
                                    If Object.Equals(grp.Name, SelectedValue) Then
                                        For Each fao As Object In grp.Items
                                            TryCast(fao, ViewModel_FeatureAndOperation).IsMarkedForWriteIt = True
                                        Next
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception
                                Dim text As String = ex.Message
                                CustomMessageBox.Show(text, "Command_MarkGroupExclusive()", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try


                        End Sub, Function() True)
                End If
                Return _Command_MarkGroupExclusive
            End Get
        End Property

        ''' <summary>
        ''' Lazily created. The handler has no parameter, so any command parameter is ignored.
        ''' </summary>
        Private _Command_UseSelectedForAlignment As RelayCommand.RelayCommand
        Public ReadOnly Property Command_UseSelectedForAlignment() As RelayCommand.RelayCommand
            Get
                If _Command_UseSelectedForAlignment Is Nothing Then
                    _Command_UseSelectedForAlignment = New RelayCommand.RelayCommand(AddressOf OnClickExecute_Command_UseSelectedForAlignment, Function() True)
                End If
                Return _Command_UseSelectedForAlignment
            End Get
        End Property
        ''' <summary>
        ''' Selektierte zur Antast-Achsausrichtung verwenden für Alignment/Schablone
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub OnClickExecute_Command_UseSelectedForAlignment()
            Try
                ' For each selected item, it hands over to the presenter's
                ' Add_FeatureOrOperation_ToAlignment, skipping items whose vector point is already
                ' in the part program. Items already present in other ways are not filtered here.
                For Each Fao As ViewModel_FeatureAndOperation In Me.FeaturesAndOprPresenter
                    If Fao.IsSelected AndAlso Not Fao.IsVectorPointAlreadyPresentInPP Then

                        FeaturesAndOprPresenter.Add_FeatureOrOperation_ToAlignment(Fao)

                    End If

                Next

                ' The trace line is written only when the loop completes, because an exception
                ' jumps to the catch first.
                Trace.WriteLine("Command_UseSelectedForAlignment")
            Catch ex As Exception
                Dim text As String = ex.Message
                CustomMessageBox.Show(text, "OnClickExecute_Command_UseSelectedForAlignment", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Collects features either from an explicit parameter list or from the current marks,
        ''' verifies them when a command list is available, and adds the new ones to the presenter's
        ''' alignment features. It then opens the alignment pane and resets its ordering to
        ''' IndexInList.
        ''' </summary>
        Private _Command_UseMarkedForAlignment As RelayCommand.RelayCommand
        Public ReadOnly Property Command_UseMarkedForAlignment() As RelayCommand.RelayCommand
            Get
                ' Computed on each read of the property and captured by the lambda, so the caption
                ' of the error box is the class name.
                Dim PropertyName As String = String.Format(CultureInfo.CurrentCulture, "{0}", ConstClassName)

                If _Command_UseMarkedForAlignment Is Nothing Then
                    _Command_UseMarkedForAlignment = New RelayCommand.RelayCommand(
                        Sub(obj As Object)
                            Try

                                ' With a List(Of ClsCSVFeatureInAlignmentView) parameter, the
                                ' features are taken from that list. Any other parameter,
                                ' including Nothing, makes the cast yield Nothing and selects the
                                ' marked-items branch.
                                Dim ListOfFeaturesAndOperations As List(Of ClsCSVFeatureInAlignmentView) = TryCast(obj, List(Of ClsCSVFeatureInAlignmentView))

                                ' A fresh presenter instance used only as an ordered working
                                ' collection for this run. The shared FeaturesAndOprPresenter is
                                ' not modified by these Add calls.
                                Dim FeaturesAndOperationsAlignmentView As New ViewModel_FeaturesAndOperationsInExecutionOrder(CSVFeaturesPresenter)

                                If Not ListOfFeaturesAndOperations Is Nothing Then
                                    For Each FeatureAndOperationView As ClsCSVFeatureInAlignmentView In ListOfFeaturesAndOperations
                                        For Each DependetcSFeature As ViewModel_CSVFeature In FeatureAndOperationView.DependentFeatures
                                            ' Dependent features are matched to presenter items by
                                            ' ID. SingleOrDefault throws if two items share an ID,
                                            ' and that aborts the whole command through the catch.
                                            Dim Fao As ViewModel_FeatureAndOperation = (From x In FeaturesAndOprPresenter
                                                                                        Where String.Equals(x.ID, DependetcSFeature.ID)).SingleOrDefault

                                            If Not Fao Is Nothing Then
                                                FeaturesAndOperationsAlignmentView.Add(Fao)
                                            End If

                                        Next
                                        ' The feature itself is added after its dependents, so the
                                        ' working collection lists each dependency before the
                                        ' feature that needs it.
                                        FeaturesAndOperationsAlignmentView.Add(FeatureAndOperationView.FeatureAndOprView)

                                    Next
                                Else

                                    ' Without a parameter list, it takes every marked item from
                                    ' the presenter's CollectionView_FeatureAndOperation, in that
                                    ' view's order.
                                    For Each Fao As ViewModel_FeatureAndOperation In FeaturesAndOprPresenter.CollectionView_FeatureAndOperation

                                        If Fao.IsMarkedForWriteIt Then
                                            FeaturesAndOperationsAlignmentView.Add(Fao)

                                        End If
                                    Next

                                End If


                                If Not i_Cmds Is Nothing Then

                                    ' Verify
                                    If Not WritePCDCommands.Verify_ThatAllRMEASFeaturesAreAvailable(CSVFeaturesPresenter, FeaturesAndOperationsAlignmentView, i_Cmds, True, ClsWritePCDCommands.ENUM_RMEAS_WRITECASE.BFC_FILE) Then
                                        ' A failed verification ends the command before anything
                                        ' is added to the alignment features or any pane is
                                        ' touched.
                                        Exit Sub
                                    End If

                                End If
                                'check if a alignment file already exists
                                Dim VM_Alignment As ViewModel_AlignmentFeatures = Nothing
                                ' If several alignment panes are open, the last one in _files
                                ' wins, because each match overwrites VM_Alignment.
                                For Each CAD As Object In WorkspacePresenter._files
                                    If TypeOf CAD Is ViewModel_AlignmentFeatures Then
                                        VM_Alignment = CType(CAD, ViewModel_AlignmentFeatures)
                                    End If
                                Next

                                For Each FeatureAndOpr As ViewModel_FeatureAndOperation In FeaturesAndOperationsAlignmentView
                                    ' Items already present in the part program, as a vector point
                                    ' or otherwise, are skipped, so running the command twice does
                                    ' not add them again.
                                    If Not FeatureAndOpr.IsVectorPointAlreadyPresentInPP AndAlso Not FeatureAndOpr.IsAlreadyPresentInPP Then

                                        ' An ID already in the alignment features is not added a
                                        ' second time. SingleOrDefault throws if the alignment
                                        ' features already hold that ID twice.
                                        If FeaturesAndOprPresenter.VM_AlignmentFeatures.Where(Function(x) String.Equals(x.ID, FeatureAndOpr.ID)).SingleOrDefault() Is Nothing Then
                                            Dim newFeaturesAndOprInAlignmentView As ClsFeatureAndOprInAlignmentView = New ClsFeatureAndOprInAlignmentView(FeatureAndOpr, FeaturesAndOprPresenter.VM_AlignmentFeatures, Nothing)
                                            'For Antasten
                                            FeaturesAndOprPresenter.VM_AlignmentFeatures.ListOfFeatureAndOprInAlignmentView.Add(newFeaturesAndOprInAlignmentView)

                                        End If
                                    End If

                                Next

                                ' When no alignment pane is open, the presenter's own alignment
                                ' features become the pane. It is added to the workspace only if
                                ' it has items, with its first item selected.
                                If VM_Alignment Is Nothing Then
                                    VM_Alignment = FeaturesAndOprPresenter.VM_AlignmentFeatures
                                    If VM_Alignment.HasItems Then
                                        VM_Alignment.SelectedItem = VM_Alignment.Item(0)
                                        WorkspacePresenter._files.Add(VM_Alignment)
                                    End If
                                    ' Axis pre-assignment from the comment runs on every item
                                    ' whenever the pane was not found open, even if it was empty
                                    ' and therefore not added.
                                    For Each FaOIn As ViewModel_FeatureAndOperation In VM_Alignment
                                        FaOIn.PreAssign_AlignmentAxisFromTComment()

                                    Next

                                End If
                                ' IndexOf is -1 when the pane is not in the workspace, for example
                                ' an empty, newly chosen alignment list. It is then left hidden
                                ' and unselected.
                                If WorkspacePresenter._files.IndexOf(VM_Alignment) <> -1 Then
                                    VM_Alignment.IsVisible = True

                                    VM_Alignment.IsSelected = True

                                End If

                                Dim SortedFeatures As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)
                                ' Nachsortieren

                                Dim Holes As List(Of ViewModel_FeatureAndOperation) = (From FaO In VM_Alignment
                                                                                       Where FaO.ICSVFeatureItem.IsHole).ToList

                                ' Items whose RPS number lies in 21..50 inclusive and that are
                                ' flagged as a secondary RPS feature in a symmetry point. For
                                ' example, 21 and 50 qualify, but 20 does not.
                                Dim NebenRpsPkte As List(Of ViewModel_FeatureAndOperation) = (From FaO In VM_Alignment
                                                                                              Where FaO.ICSVFeatureItem.AlnAxis.iRPSFeatureNummer <= 50 AndAlso
                                                                                        FaO.ICSVFeatureItem.AlnAxis.iRPSFeatureNummer > 20 AndAlso
                                                                                        FaO.ICSVFeatureItem.AlnAxis.IsNebenRPSFeatureInSymmetriepunkt).ToList


                                Dim Nebenpunkte As List(Of ViewModel_FeatureAndOperation) = (From FaO In VM_Alignment
                                                                                             Where FaO.ICSVFeatureItem.AlnAxis.iRPSFeatureNummer <= 50 AndAlso
                                                                                             FaO.ICSVFeatureItem.AlnAxis.iRPSFeatureNummer > 20).ToList

                                ' The X, Y and Z lists hold the items whose alignment axis has
                                ' that flag set. One item can be in more than one list.
                                Dim nebX As List(Of ViewModel_FeatureAndOperation) = (From FaO In VM_Alignment
                                                                                      Where FaO.ICSVFeatureItem.AlnAxis.X).ToList

                                Dim nebY As List(Of ViewModel_FeatureAndOperation) = (From FaO In VM_Alignment
                                                                                      Where FaO.ICSVFeatureItem.AlnAxis.Y).ToList


                                Dim nebZ As List(Of ViewModel_FeatureAndOperation) = (From FaO In VM_Alignment
                                                                                      Where FaO.ICSVFeatureItem.AlnAxis.Z).ToList

                                Dim LwVec3 As List(Of List(Of ViewModel_FeatureAndOperation)) = New List(Of List(Of ViewModel_FeatureAndOperation))
                                LwVec3.Add(nebX)
                                LwVec3.Add(nebY)
                                LwVec3.Add(nebZ)

                                ' LINQ Order By is stable, so lists with equal counts keep their
                                ' X, Y, Z order. For example, counts X=3, Y=5, Z=1 give the order
                                ' Y, X, Z.
                                Dim SortedLwVec3 As List(Of List(Of ViewModel_FeatureAndOperation)) = (From list In LwVec3
                                                                                                       Order By list.Count Descending).ToList

                                Dim nebZ1 As List(Of ViewModel_FeatureAndOperation) = SortedLwVec3.Item(0)
                                Dim nebZ2 As List(Of ViewModel_FeatureAndOperation) = SortedLwVec3.Item(1)
                                ' With exactly three lists, the indices 0..2 always exist, even
                                ' when all the lists are empty.
                                Dim nebZ3 As List(Of ViewModel_FeatureAndOperation) = SortedLwVec3.Item(2)

                                ' SortedFeatures sind Unions, kein Concat
                                SortedFeatures = Holes.Union(NebenRpsPkte).Union(nebZ1).Union(nebZ2).Union(nebZ3).ToList

                                ' sortieren
                                Dim cv As ListCollectionView = VM_Alignment.AlignmentFeaturesListCollectionView
                                ' Clearing first means IndexInList alone decides the pane's order,
                                ' and sort descriptions from an earlier run do not linger.
                                cv.SortDescriptions.Clear()
                                cv.SortDescriptions.Add(New SortDescription("IndexInList", ListSortDirection.Ascending))

                                If VM_Alignment.HasItems Then
                                    VM_Alignment.IsVisible = True

                                End If


                                ' Reached only when every step above succeeded. An early Exit Sub
                                ' from a failed verification skips this trace.
                                Trace.WriteLine($"{ConstClassName} - {"Command_UseMarkedForAlignment"}")
                            Catch ex As Exception
                                ' The message is the command name, a blank line, and then the
                                ' exception text.
                                Dim text As String = String.Format(CultureInfo.CurrentCulture, "{0}{1}{1}{2}", "Command_UseMarkedForAlignment", Environment.NewLine, ex.Message)
                                CustomMessageBox.Show(text, PropertyName, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try


                        End Sub, Function() True)
                End If
                Return _Command_UseMarkedForAlignment
            End Get
        End Property

        ''' <summary>
        ''' Lazily created command for the setting-point (Einstellpunkte) list. CanExecute is always
        ''' True.
        ''' </summary>
        Private _Command_UseMarkedForEinstellpunkte As RelayCommand.RelayCommand
        Public ReadOnly Property Command_UseMarkedForEinstellpunkte() As RelayCommand.RelayCommand
            Get
                If _Command_UseMarkedForEinstellpunkte Is Nothing Then
                    _Command_UseMarkedForEinstellpunkte = New RelayCommand.RelayCommand(AddressOf OnClickExecute_Command_UseMarkedForEinstellpunkte, Function() True)
                End If
                Return _Command_UseMarkedForEinstellpunkte
            End Get
        End Property
        ''' <summary>
        ''' Makes the presenter's setting points match the current marks. Unmarked entries are
        ''' removed, marked entries not yet in the part program are added, and the setting-point
        ''' pane is then shown.
        ''' </summary>
        Private Sub OnClickExecute_Command_UseMarkedForEinstellpunkte()
            Try
                'List Einstellpunkte
                Dim I_Einst As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)

                ' Entries to remove are only collected here and removed in the next loop, so
                ' VM_Einstellpunkte is not changed while it is being enumerated.
                For Each fao As ViewModel_FeatureAndOperation In FeaturesAndOprPresenter.VM_Einstellpunkte
                    Dim PointToRemove As ViewModel_FeatureAndOperation = FeaturesAndOprPresenter.FindByID(fao.ID)
                    ' An entry whose ID has no presenter item is kept, because PointToRemove is
                    ' Nothing. Only entries whose presenter item is unmarked are dropped.
                    If Not PointToRemove Is Nothing AndAlso Not PointToRemove.IsMarkedForWriteIt Then
                        I_Einst.Add(fao)
                    End If

                Next

                'remove fao
                For Each fao As ViewModel_FeatureAndOperation In I_Einst

                    FeaturesAndOprPresenter.VM_Einstellpunkte.Remove(fao)
                Next

                'set marked
                For Each FaO As ViewModel_FeatureAndOperation In FeaturesAndOprPresenter.MarkedItems
                    ' Items already in the part program are skipped. Whether an item already in
                    ' the setting points is added again depends on
                    ' Add_FeatureOrOperation_ToEinstellpunkten.
                    If Not FaO.IsVectorPointAlreadyPresentInPP AndAlso Not FaO.IsAlreadyPresentInPP Then

                        FeaturesAndOprPresenter.Add_FeatureOrOperation_ToEinstellpunkten(FaO)
                        ' The status view may be Nothing, so the flag is set only when one exists.
                        If Not FaO.StatusEinstellpunktView Is Nothing Then
                            FaO.StatusEinstellpunktView.IsSelectedInEinstellpunkte = True
                        End If
                    End If
                Next

                Dim vm_Einstellpunkte As ViewModel_Einstellpunkte = Nothing

                ' As in the alignment command, the last setting-point pane found in _files is
                ' used.
                For Each Einstell As Object In WorkspacePresenter._files

                    If TypeOf Einstell Is ViewModel_Einstellpunkte Then
                        vm_Einstellpunkte = CType(Einstell, ViewModel_Einstellpunkte)
                    End If
                Next

                If vm_Einstellpunkte Is Nothing Then
                    vm_Einstellpunkte = FeaturesAndOprPresenter.VM_Einstellpunkte

                    ' The presenter's list is added as a pane only when it has items, so an empty
                    ' list is not opened.
                    If vm_Einstellpunkte.HasItems Then
                        WorkspacePresenter._files.Add(vm_Einstellpunkte)

                    End If
                End If

                ' Membership is checked through Files rather than _files. An empty list that was
                ' not added is left hidden and inactive.
                If WorkspacePresenter.Files.IndexOf(vm_Einstellpunkte) <> -1 Then
                    vm_Einstellpunkte.IsVisible = True

                    vm_Einstellpunkte.IsSelected = True
                    vm_Einstellpunkte.IsActive = True
                End If

                Trace.WriteLine("Command_UseMarkedForEinstellpunkte")
            Catch ex As Exception
                Dim text As String = ex.Message
                CustomMessageBox.Show(text, "Command_UseMarkedForEinstellpunkte", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' An AsyncRelayCommand, because deletion ends by awaiting a re-read of the part programs.
        ''' </summary>
        Private _Command_MarkierteLöschen As RelayCommand.AsyncRelayCommand
        Public ReadOnly Property Command_MarkierteLöschen() As RelayCommand.AsyncRelayCommand
            Get
                If Me._Command_MarkierteLöschen Is Nothing Then
                    Me._Command_MarkierteLöschen = New RelayCommand.AsyncRelayCommand(AddressOf OnClickExecute_Command_MarkierteLöschen, Function() True)
                End If
                Return Me._Command_MarkierteLöschen
            End Get
        End Property
        ''' <summary>
        ''' Deletes marked items that already exist in the part program, in whole or in part, or
        ''' that are deletion candidates. It deletes their PCDLRN groups and features after the user
        ''' confirms, then re-reads the part programs so the presenter matches PCDLRN again.
        ''' </summary>
        Private Async Function OnClickExecute_Command_MarkierteLöschen() As Task
            Dim PropertyName As String = String.Format("{0} - {1}", ConstClassName, "Command_MarkierteLöschen")

            Try
                Dim VPoint As String
                ' ToList never returns Nothing, so the Nothing test is only a guard. With no
                ' qualifying items, the method ends before any prompt.
                Dim RpsList As List(Of ViewModel_FeatureAndOperation) = (From FaO In FeaturesAndOprPresenter
                                                                         Where FaO.IsMarkedForWriteIt AndAlso (FaO.IsAlreadyPresentInPP OrElse FaO.IsAlreadyPresentPartially OrElse FaO.IsVectorPointAlreadyPresentInPP OrElse FaO.IsDeletionCandidate)).ToList

                If RpsList Is Nothing OrElse RpsList.Count = 0 Then
                    Exit Try
                End If

                Dim locMsgBox1 As Localize_MessageBox.LocalizedMessageBox = Me.Localize.MessageBoxLocalize.DeleteMarkedFeatures
                ' Any answer other than OK, including closing the box, leaves the part program
                ' untouched.
                If CustomMessageBox.Show(locMsgBox1.Message, locMsgBox1.Caption, MessageBoxButton.OKCancel, MessageBoxImage.Question) <> MessageBoxResult.OK Then
                    Exit Try
                End If


                Dim WrapperPar As ClsCommandsWrapper = FeaturesAndOprPresenter.VM_CSVFeatures.WrappedCommands
                ' Only wrapped commands whose type code converts to 752 are searched as group
                ' labels below.
                Dim LabelList As List(Of ClsCommandWrapper) = (From x In WrapperPar
                                                               Where CInt(x.Type) = 752).ToList


                Dim GroupFound As ClsCommandWrapper
                ' First pass: delete the group of each point. A label whose ID starts with the
                ' point ID is tried first, and a DEFINITION_ label is used as the fallback.
                For Each RpsPoint In RpsList

                    ' Mögliche Geometiegruppen durchlaufen und RPS-Definitions-Befehle identifizieren
                    GroupFound = LabelList.Find(Function(x)
                                                    Return x.ID.StartsWith(RpsPoint.ID)
                                                End Function)
                    If Not GroupFound Is Nothing Then
                        GroupFound.UID.DeleteGroup()
                    Else

                        'VP_0123456789012345678_0_LAGEMESSUNG_RMESS__...
                        Select Case SettingsPresenter.Firma
                            ' For the Firma values in this case, only the first 14 characters of
                            ' the ID are used. For an ID shorter than 14, Substring throws, the
                            ' catch reports it, and the later deletions and the re-read do not
                            ' run.
                            Case ENUM_COMPANIES.Keine_Auswahl, ENUM_COMPANIES.VW_Wob, ENUM_COMPANIES.Valvivia_Ingo
                                VPoint = RpsPoint.ID.Substring(0, 14)
                            Case Else
                                VPoint = RpsPoint.ID
                        End Select

                        GroupFound = LabelList.Find(Function(x)
                                                        ' Find returns the first label in LabelList order,
                                                        ' so if several label IDs share this prefix, only
                                                        ' that first group is deleted.
                                                        Return x.ID.StartsWith("DEFINITION_" & VPoint)
                                                    End Function)
                        If Not GroupFound Is Nothing Then
                            GroupFound.UID.DeleteGroup()
                        End If

                    End If


                Next


                ' Second pass: remove each point's feature only if its label is found in
                ' LabelListWrapped.
                For Each RpsPoint In RpsList
                    Select Case SettingsPresenter.Firma
                        Case ENUM_COMPANIES.Keine_Auswahl, ENUM_COMPANIES.VW_Wob, ENUM_COMPANIES.Valvivia_Ingo

                            'VP_0123456789012345678_0_LAGEMESSUNG_RMESS__...
                            VPoint = RpsPoint.ID.Substring(0, 14)
                            ' For the Firma values in this case, the point's FeatureLabel is
                            ' replaced by one built from the 14-character prefix. The lookup below
                            ' then matches on that prefix label, not on the full ID.
                            RpsPoint.FeatureLabel = New Common.PCDWrapper.SharedClasses.ClsFeatureLabel("", VPoint, "TELRILIN")
                        Case Else
                            VPoint = RpsPoint.ID
                    End Select


                    ' The LabelListWrapped Nothing check short-circuits with AndAlso, so no Find
                    ' is made on a missing list.
                    If Not WrapperPar.LabelListWrapped Is Nothing AndAlso WrapperPar.LabelListWrapped.Find(Function(x)
                                                                                                               Return String.Equals(x.ID, RpsPoint.FeatureLabel.Label_S)
                                                                                                           End Function) IsNot Nothing Then
                        RpsPoint.RemoveFeatureFromPCD()
                    End If

                Next


                ' Third pass: RemoveFeatureFromPCD is called on every point in RpsList, including
                ' points already handled in the second pass.
                For Each RpsPoint As ViewModel_FeatureAndOperation In RpsList
                    RpsPoint.RemoveFeatureFromPCD()
                Next

                ' The re-read is awaited inside the Try, so any exception it raises is reported by
                ' the same catch.
                Await CSVFeaturesPresenter.EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(CSVFeaturesPresenter, False, Nothing)


                Trace.WriteLine("Command_MarkierteLöschen")
            Catch ex As Exception
                ' The caption names the class and the command, built before the Try, so it is
                ' available in the catch.
                CustomMessageBox.Show(ex.Message, PropertyName, MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try


        End Function

#End Region

#Region "IAvalonPane"

        ''' <summary>
        ''' ContentId and IconSource are auto-properties and raise no PropertyChanged, so later
        ''' changes to them are not pushed to bindings.
        ''' </summary>
        Public Property ContentId As String Implements IAvalonPane.ContentId
        Public Property IconSource As ImageSource Implements IAvalonPane.IconSource
        ''' <summary>
        ''' The setter raises PropertyChanged on every assignment, even when the value is unchanged.
        ''' The same holds for IsActive, Title, CanClose and IsVisible.
        ''' </summary>
        Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged("IsSelected")
            End Set
        End Property
        Protected _IsSelected As Boolean

        Public Property IsActive As Boolean Implements IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged("IsActive")
            End Set
        End Property
        Protected _IsActive As Boolean

        Public Property Title As String Implements IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                OnPropertyChanged("Title")
            End Set
        End Property
        Protected _Title As String

        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged("CanClose")
            End Set
        End Property
        ''' <summary>
        ''' Defaults to True, so the pane can be closed unless set otherwise.
        ''' </summary>
        Protected _CanClose As Boolean = True


        Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged("IsVisible")
            End Set
        End Property
        ''' <summary>
        ''' Defaults to False, so the pane starts hidden until something sets IsVisible.
        ''' </summary>
        Protected _IsVisible As Boolean = False

#End Region

#Region "INotifyPropertyChanged"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Overridable so subclasses can hook notifications. Callers pass the property name as a
        ''' string, and it must match the property exactly for bindings to refresh.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

        End Sub

#End Region

    End Class

End Namespace
