' Presents an AvalonDock pane (IAvalonPane) that maps inspection-plan features, imported from
' I++DMS or CSV files, onto commands of the active PCDLRN part program. The constructor takes its
' presenters and part-program access from a ViewModel_CSVFeatures and looks up a labelled comment
' that holds the mapping table as XML. Relay commands drive the work. One imports the files named
' in the inspection-files comment and builds the grid views. Others match features to part-program
' commands by name or by UID hi/lo, write the mapping back, clear it, or load the XML table into
' its own view. Shared helpers find, create or rewrite these labelled comments in any Commands
' collection, and the handlers share the stored comment commands with the CanExecute checks.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Data
Imports System.Windows.Media
Imports AvalonDock.Presentation.ViewModel
Imports AvalonDock.Themes
Imports Common
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.PCDConnect.ViewModel
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.PCDWrapper
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVConverter.Viewmodel
Imports PCDLRN

Namespace ViewModel
    ''' <summary>
    ''' Für die Tabelle mit den Mappings; IPE auf PCD-Commando zuordnen. UID nicht berücksichtigt.
    ''' </summary>
    <BrowsableAttribute(True)>
    Public Class ClsInspectionPlanMappen
        Implements IAvalonPane, INotifyPropertyChanged
        ''' <summary>
        ''' Prefix for the captions of the message boxes that every Catch block shows, so a message
        ''' can be traced to this class and method.
        ''' </summary>
        Private Const ConstClassName As String = "ClsInspectionPlanMappen"

        ''' <summary>
        ''' Source of all shared state: part-program access (VM_PCD), the features in execution
        ''' order, the mapping items and the import helpers. The three presenters below are taken
        ''' from it in the constructor and are only referenced here.
        ''' </summary>
        Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
        Public ReadOnly Property WorkSpacePresenter As ViewModel_Workspace
        Public ReadOnly Property SettingPresenter As ViewModel_Settings
        Public ReadOnly Property Localize As LocalizeCSV

        Private ReadOnly cmdInspectionFilesGroup As Command = Nothing
        ''' <summary>
        ''' Comment command that follows the inspection-files label. Its Parent is the Commands
        ''' collection the map handler searches, so it must be set before that handler runs.
        ''' </summary>
        Public Property CmdInspectionFilesComment As Command = Nothing
        ''' <summary>
        ''' Comment command that follows the IPE-UID-table label and carries the mapping as XML. It
        ''' can be set by the constructor, by the import-map-table CanExecute on every poll, or by
        ''' that handler's parameter.
        ''' </summary>
        Public Property CmdIPEUIDMappenComment As Command = Nothing ' The pattern "IPE reference table uid" group also contains the needed comment

        ''' <summary>
        ''' Label IDs are copied from ClsInspectionFiles, so every Commands.Item lookup here uses
        ''' the same keys that CreateMappenComment assigns to new labels.
        ''' </summary>
        Private ReadOnly Const_InspectionFiles_Comment As Object = ClsInspectionFiles.Const_InspectionFiles_Comment
        Private ReadOnly Const_IPEUIDTable_Comment As Object = ClsInspectionFiles.Const_IPEUIDTable_Comment
        Private ReadOnly Const_InspectionFiles_Group As Object = ClsInspectionFiles.Const_InspectionFiles_Group

        ''' <summary>
        ''' Cursor messages are built once and reused. Each handler sends Wait through the
        ''' WeakReferenceMessenger at its start and Arrow at its end, and the listener switches the
        ''' cursor.
        ''' </summary>
        Private ReadOnly WaitCursorMessage As Messages.SwitchCursor
        Private ReadOnly ArrowCursorMessage As Messages.SwitchCursor

        ''' <summary>
        ''' Leaves every presenter Nothing. The commands and CanExecute checks read
        ''' CSVFeaturesPresenter, so a working pane needs the other constructor.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Any exception here, for example from the part-program lookup, is shown in a message box
        ''' rather than thrown. The instance then stays only partly set up, with the presenters
        ''' assigned up to the failing step.
        ''' </summary>
        Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)
            Dim NameOfCurrentProc = $"{ConstClassName} - Sub New()"
            Try
                CSVFeaturesPresenter = _CSVFeaturesPresenter
                ' Writes the backing fields of the ReadOnly auto-properties, which is allowed only
                ' inside a constructor.
                _WorkSpacePresenter = CSVFeaturesPresenter.VM_AvalonWorkspace
                _SettingPresenter = CSVFeaturesPresenter.VM_CSVSettings
                _Localize = CSVFeaturesPresenter.Localize

                ' Commands.Item finds the label command by ID. The label itself is not the
                ' comment, so Next() moves the same Command object to the following command. After
                ' that call the variable refers to the comment holding the mapping. Unlike
                ' GetMappenComment, this path does not check IsComment.
                Dim cmdIPEUIDTableComment = CSVFeaturesPresenter.VM_PCD.PCD.ActivePartProgram.Commands.Item(Const_IPEUIDTable_Comment)
                If cmdIPEUIDTableComment IsNot Nothing Then
                    cmdIPEUIDTableComment.Next()
                    CmdIPEUIDMappenComment = cmdIPEUIDTableComment
                End If
                WaitCursorMessage = New Messages.SwitchCursor(System.Windows.Input.Cursors.Wait)
                ArrowCursorMessage = New Messages.SwitchCursor(System.Windows.Input.Cursors.Arrow)

                ' InitializePresenter catches and reports its own errors, so a missing icon
                ' resource does not reach this Catch block.
                InitializePresenter()
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Has no storage of its own. It reads and writes the features presenter, so both objects
        ''' always see one value. PropertyChanged is raised only on this object.
        ''' </summary>
        Public Property MessprogrammPresenter As ClsAktivesMessprogrammPresenter
            Set(ByVal _NewValue As ClsAktivesMessprogrammPresenter)
                CSVFeaturesPresenter.MessprogrammPresenter = _NewValue
                OnPropertyChanged("MessprogrammPresenter")
            End Set
            Get
                Return CSVFeaturesPresenter.MessprogrammPresenter
            End Get
        End Property

        Public Property InspectionFilesCommentContent As List(Of String)
            Set(Value As List(Of String))
                _InspectionFilesCommentContent = Value
                OnPropertyChanged("InspectionFilesCommentContent")
            End Set
            Get
                Return _InspectionFilesCommentContent
            End Get
        End Property
        Private _InspectionFilesCommentContent As List(Of String)

        ''' <summary>
        ''' <para>Die Liste der im Messprogramm gefundenen DMS-Features aus dem Kommentar. Dient als Listensource.</para>
        ''' </summary>
        Public Property IppFeatureViewList As List(Of ClsIppDMSFeaturePresenter)
            Set(ByVal _NewValue As List(Of ClsIppDMSFeaturePresenter))
                ' Only replacing the whole list notifies bindings. Adding or removing items in the
                ' List raises nothing, which is why CreateView assigns a fresh list.
                _IppFeatureViewList = _NewValue
                OnPropertyChanged("IppFeatureViewList")
            End Set
            Get
                Return _IppFeatureViewList
            End Get
        End Property
        ''' <summary>
        ''' Starts as an empty list so that CreateView's first Clear() has an instance to work on.
        ''' </summary>
        Private _IppFeatureViewList As New List(Of ClsIppDMSFeaturePresenter)

        ''' <summary>
        ''' Source of the I++DMS feature grid, built by CreateView. The map and clear-by-ID handlers
        ''' read their items back from it, and CanCommand_MapIPEFeatureAndCommandsByID enables
        ''' mapping only when it has rows.
        ''' </summary>
        Public Property ListCollectionViewIppFeatures As ListCollectionView
            Set(ByVal _NewValue As ListCollectionView)
                _ListCollectionViewIppFeatures = _NewValue
                OnPropertyChanged("ListCollectionViewIppFeatures")
            End Set
            Get
                Return _ListCollectionViewIppFeatures
            End Get
        End Property
        Private _ListCollectionViewIppFeatures As ListCollectionView

        ''' <summary>
        ''' Built directly over the presenter's execution-order collection, not over a copy. It
        ''' therefore shows the same item objects that the map, clear and write handlers change.
        ''' </summary>
        Public Property ListCollectionFeatAndOprFromEmbeddedIPComment As ListCollectionView
            Set(ByVal _NewValue As ListCollectionView)
                _ListCollectionFeatAndOprFromEmbeddedIPComment = _NewValue
                OnPropertyChanged("ListCollectionFeatAndOprFromEmbeddedIPComment")
            End Set
            Get
                Return _ListCollectionFeatAndOprFromEmbeddedIPComment
            End Get
        End Property
        Private _ListCollectionFeatAndOprFromEmbeddedIPComment As ListCollectionView

        ''' <summary>
        ''' Filled by the import-map-table handler with one ClsMappedIPEItem per XML entry. The
        ''' clear-by-UID handler swaps in an empty view, which also disables its own CanExecute.
        ''' </summary>
        Public Property LCVFromCommentIPEUidTable As ListCollectionView
            Set(ByVal _NewValue As ListCollectionView)
                _LCVFromCommentIPEUidTable = _NewValue
                OnPropertyChanged("LCVFromCommentIPEUidTable")
            End Set
            Get
                Return _LCVFromCommentIPEUidTable
            End Get
        End Property
        Private _LCVFromCommentIPEUidTable As ListCollectionView

        Public Property SelectedItem As ClsIppDMSFeaturePresenter
            Set(ByVal _NewValue As ClsIppDMSFeaturePresenter)
                _SelectedItem = _NewValue
                OnPropertyChanged("SelectedItem")
            End Set
            Get
                Return _SelectedItem
            End Get
        End Property
        Private _SelectedItem As ClsIppDMSFeaturePresenter

        ''' <summary>
        ''' Returns True only if both the title and the icon were set without an exception.
        ''' Otherwise it shows the error and returns False.
        ''' </summary>
        Private Function InitializePresenter() As Boolean
            Dim Success As Boolean = False
            Dim NameOfCurrentProc = $"{ConstClassName} - {NameOf(InitializePresenter)}"
            Try
                Title = "I++DMS to Commands mapping"

                Dim IconSourceConverter As New ImageSourceConverter
                ' The pack URI points to a resource compiled into the application. A missing
                ' resource throws into the Catch block, and TryCast leaves IconSource Nothing if
                ' the result is not an ImageSource.
                Dim TempIconSource = IconSourceConverter.ConvertFromInvariantString("pack://application:,,,/Images/field-mapping.png")
                IconSource = TryCast(TempIconSource, ImageSource)

                Success = True
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return Success
        End Function

        ''' <summary>
        ''' Rebuilds both grid views from the features presenter. It first re-reads the part program
        ''' if the first program view reports a change. The import handler calls it after each
        ''' import.
        ''' </summary>
        Private Function CreateView() As Boolean
            Dim Success As Boolean = False
            Dim NameOfCurrentProc = $"{ConstClassName} - {NameOf(CreateView)}"
            Try
                ' Only the first program view is checked. An empty MessprogrammeView makes
                ' FirstOrDefault return Nothing, and HasChange then throws into the Catch block.
                If CSVFeaturesPresenter.VM_PCD.MessprogrammeView.FirstOrDefault.HasChange Then
                    CSVFeaturesPresenter.Command_EinlesenMessprogrammNeu.Execute(Nothing)
                    ' Goes through the forwarding setter, so it writes the re-read presenter back
                    ' to the same object and raises PropertyChanged on this pane.
                    MessprogrammPresenter = CSVFeaturesPresenter.MessprogrammPresenter
                End If

                ' Empties the old list instance before a new one replaces it, so anything still
                ' holding the old reference sees no stale rows.
                IppFeatureViewList.Clear()
                ' Takes each feature's IppDmsFeatureView and drops the features that have none.
                ' For example, 5 features of which 2 have no view give a list of 3, still in
                ' execution order.
                IppFeatureViewList = CSVFeaturesPresenter.FeaturesFromImbeddedPlanInExecutionOrderPresenter.Select(Function(x) x.IppDmsFeatureView).Where(Function(y) y IsNot Nothing).ToList()

                ' The ObservableCollection is a copy, so the ListCollectionView can raise change
                ' notifications. It holds the same item objects, so property changes on an item
                ' still show in the grid, while later changes to IppFeatureViewList itself do not.
                Dim TempIppFeatureViewList As New ObservableCollection(Of ClsIppDMSFeaturePresenter)(Me.IppFeatureViewList)
                ListCollectionViewIppFeatures = New ListCollectionView(TempIppFeatureViewList)

                ListCollectionFeatAndOprFromEmbeddedIPComment = New ListCollectionView(Me.CSVFeaturesPresenter.FeaturesFromImbeddedPlanInExecutionOrderPresenter)

                Success = True
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return Success
        End Function

        ''' <summary>
        ''' Returns a wrapper of the comment that follows the IPE-UID-table label. It returns
        ''' Nothing when _Cmds is Nothing, when the label is missing, when the next command is not a
        ''' comment, or after an error. UpdateMappenComment builds on it.
        ''' </summary>
        Public Shared Function GetMappenComment(ByVal _Cmds As Commands) As ClsCommandWrapper
            Dim RVal As ClsCommandWrapper = Nothing
            Dim NameOfCurrentProc As String = $"{ConstClassName} - {NameOf(GetMappenComment)}"
            Try
                If _Cmds Is Nothing Then
                    Return Nothing
                End If

                Dim cmdIPEUIDTableComment As Command = _Cmds.Item(ClsInspectionFiles.Const_IPEUIDTable_Comment)
                If cmdIPEUIDTableComment IsNot Nothing Then
                    ' Moves from the label to the command after it. The wrapper gets _Cmds as its
                    ' parent collection and then decides whether that command is a comment.
                    cmdIPEUIDTableComment.Next()
                    Dim WrappedCmdFileContent As New ClsCommandWrapper(cmdIPEUIDTableComment, _Cmds)
                    If WrappedCmdFileContent.IsComment Then
                        RVal = WrappedCmdFileContent
                    End If
                End If
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return RVal
        End Function

        ''' <summary>
        ''' Rewrites an existing mapping comment in place with the XML form of _MappenItems. It
        ''' never creates one, so if GetMappenComment finds nothing, the result is Nothing and
        ''' CreateMappenComment is the way to add the comment.
        ''' </summary>
        Public Shared Function UpdateMappenComment(ByVal _Cmds As Commands, ByVal _MappenItems As ClsIPEMappenItems) As ClsCommandWrapper
            Dim RVal As ClsCommandWrapper = Nothing
            Dim NameOfCurrentProc As String = $"{ConstClassName} - {NameOf(UpdateMappenComment)}"
            Try
                If _Cmds Is Nothing Then
                    Return Nothing
                End If

                Dim WrappedCmdFileContent = GetMappenComment(_Cmds)
                If WrappedCmdFileContent Is Nothing Then
                    Return Nothing
                End If
                Dim XMLString = XmlHelper.ToPCDComment(_MappenItems)
                ' Replaces the whole comment text. ReDraw then refreshes how the command is shown
                ' in the part program.
                WrappedCmdFileContent.CommentCommand.Comment = XMLString
                WrappedCmdFileContent.Command.ReDraw()

                RVal = WrappedCmdFileContent

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return RVal
        End Function
        ''' <summary>
        ''' "Groups|IPE File" ; Die Gruppe, wenn diese unter der Kopfzeile steht. Sie enthält den ersten Kommentar mit der allgemeinen Info und den nächsten Kommentar mit dem IPP_DMS Mapping nach UID
        ''' </summary>
        Public Shared Function GetInspectionFilesGroup(ByVal _Cmds As Commands) As ClsCommandWrapper
            ' There is no Nothing check on _Cmds here. A Nothing collection throws, is shown in a
            ' message box and yields Nothing. The found command is accepted only when it is a
            ' group-begin label.
            Dim RVal As ClsCommandWrapper = Nothing
            Dim NameOfCurrentProc As String = $"{ConstClassName} - {NameOf(GetInspectionFilesGroup)}"
            Try
                Dim cmdInspectionFiles = _Cmds.Item(ClsInspectionFiles.Const_InspectionFiles_Group)
                If cmdInspectionFiles IsNot Nothing Then
                    Dim WrappedCmdInspFiles As New ClsCommandWrapper(cmdInspectionFiles, Nothing)
                    If WrappedCmdInspFiles.Type = CMD_TYPES.GROUP_BEGIN_LABEL Then
                        RVal = WrappedCmdInspFiles
                    End If
                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return RVal
        End Function
        ''' <summary>
        ''' Inserts a new label and comment pair just above the end label of the inspection-files
        ''' group, so both commands end up inside the group. The comment must directly follow the
        ''' label, because GetMappenComment and the constructor step exactly once from the label to
        ''' reach it. It returns Nothing if the group is missing.
        ''' </summary>
        Public Shared Function CreateMappenComment(ByVal _Cmds As Commands, ByVal _MappenComment As String) As ClsCommandWrapper
            Dim RVal As ClsCommandWrapper = Nothing
            Dim NameOfCurrentProc As String = $"{ConstClassName} - {NameOf(CreateMappenComment)}"
            Try
                Dim WrappedCmds As New ClsCommandsWrapperPCD(_Cmds)
                Dim WInspectionFilesGroup = GetInspectionFilesGroup(_Cmds)
                If WInspectionFilesGroup Is Nothing Then
                    Return Nothing
                End If
                ' The end of the group is found through the UID of its begin label, then resolved
                ' back to a Command.
                Dim GroupEndUid = WInspectionFilesGroup.Uid.Group.FindEndGroupUid
                Dim cmd = GroupEndUid.FindCommandFromUid

                ' Position CursorAbove Group End-Label
                Dim WrappedTemp As New ClsCommandWrapper(cmd, Nothing)
                ' Moves the edit cursor above the group's end label. The following AddItem calls
                ' rely on that cursor position to insert inside the group.
                WrappedTemp.Uid.FindCommandAndPositionCursorAboveIt()

                Dim NewContentComment = WrappedCmds.AddItem(CType(72, OBTYPE), True)
                ' This ID is the key that every later Commands.Item(Const_IPEUIDTable_Comment)
                ' lookup uses to find the new label.
                NewContentComment.ID = ClsInspectionFiles.Const_IPEUIDTable_Comment

                ' Added right after the label, so it becomes the command that Next() reaches from
                ' the label. Its type and text are set, and ReDraw makes the change visible.
                Dim WrpIPEUIDComment As ClsCommandWrapper = WrappedCmds.AddItem(CType(170, OBTYPE), True)
                Dim WComm = WrpIPEUIDComment.WComment
                WComm.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                WComm.Comment = _MappenComment
                WrpIPEUIDComment.ReDraw()
                RVal = WrpIPEUIDComment
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return RVal
        End Function

        ''' <summary>
        ''' Same label-then-Next pattern as GetMappenComment, but for the inspection-files label. It
        ''' returns the comment wrapper only when the following command is a comment. The import
        ''' CanExecute polls it.
        ''' </summary>
        Public Shared Function GetInspectionFilesComment(ByVal _Cmds As Commands) As ClsCommandWrapper
            Dim RVal As ClsCommandWrapper = Nothing
            Dim NameOfCurrentProc As String = $"{ConstClassName} - {NameOf(GetInspectionFilesComment)}"
            Try
                If _Cmds Is Nothing Then
                    Return Nothing
                End If

                Dim cmdInspectionFilesComment As Command = _Cmds.Item(ClsInspectionFiles.Const_InspectionFiles_Comment)
                If cmdInspectionFilesComment IsNot Nothing Then
                    cmdInspectionFilesComment.Next()
                    Dim WrappedCmdFileContent As New ClsCommandWrapper(cmdInspectionFilesComment, _Cmds)
                    If WrappedCmdFileContent.IsComment Then
                        RVal = WrappedCmdFileContent
                    End If
                End If
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return RVal
        End Function

        Private _Command_MapIPEFeatureAndCommandsByID As Common.BasisKlassen.RelayCommand.RelayCommand
        ''' <summary>
        ''' The command is created once on first access, so every binding and every CanExecute call
        ''' share one instance.
        ''' </summary>
        Public ReadOnly Property Command_MapIPEFeatureAndCommandsByID() As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MapIPEFeatureAndCommandsByID Is Nothing Then
                    _Command_MapIPEFeatureAndCommandsByID = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf Command_MapIPEFeatureAndCommandsByID_, AddressOf CanCommand_MapIPEFeatureAndCommandsByID)
                End If
                Return _Command_MapIPEFeatureAndCommandsByID
            End Get
        End Property
        ''' <summary>
        ''' Die IPE-Features aus der I++DMS-Datei mit den PCD-Commandos abgleichen. Es muss hier ein Comment der 'IPE reference table uid'-Gruppe übergeben werden
        '''  => ListCollectionViewIppFeatures -> Binding-Datenquelle für Tabelle. PCD-Command, PCD-Uid zuordnen, Kommentar berücksichtigen
        '''  => FeaturesFromImbeddedPlanInExecutionOrderPresenter
        ''' Wenn der Eintrag im Mapping schon existiert, wird die Zuordnung  beim Datagrid-Update übernommen
        ''' </summary>
        Private Sub Command_MapIPEFeatureAndCommandsByID_(_cmdIPEUIDMappenComment As Command)
            ' Works in two passes. The first matches the I++DMS feature views to part-program
            ' commands by their PCD feature name. The second matches each execution-order feature
            ' first by its ID and then by its stored UID. The Wait cursor is sent here, and the
            ' Finally block restores Arrow.
            Dim NameOfCurrentProc As String = $"{ConstClassName} - {NameOf(Command_MapIPEFeatureAndCommandsByID)}"
            Try
                Dim CommandExecutionTimeConsumption = DateTime.Now
                WeakReferenceMessenger.Default.Send(WaitCursorMessage)

                ' If no inspection-files comment has been stored yet, Parent throws a
                ' NullReferenceException, which the Catch block reports.
                Dim ParentCommands = CmdInspectionFilesComment.Parent
                ' The table is read from the comment held by the features presenter's
                ' AccessTheInspectionFilesComment, not from this pane's CmdIPEUIDMappenComment.
                ' The result replaces MappenItems entirely.
                Dim IPEReferenceTableUIDCommandComment As String = CSVFeaturesPresenter.AccessTheInspectionFilesComment.CmdIPEUIDMappenComment.CommentCommand.Comment
                CSVFeaturesPresenter.MappenItems = ClsIPEMappenItems.ReadFromComment(IPEReferenceTableUIDCommandComment)

                ' For a ListCollectionView, GetDefaultView returns the view itself. ToList takes a
                ' snapshot in the grid's current sort and filter order.
                Dim IppFeatureViewList As List(Of ClsIppDMSFeaturePresenter) = System.Windows.Data.CollectionViewSource.GetDefaultView(ListCollectionViewIppFeatures).Cast(Of ClsIppDMSFeaturePresenter).ToList

                For Each IppDMSFeatureView In IppFeatureViewList
                    ' A name lookup that hits marks the view as present and hands it the found
                    ' command. A miss leaves the view unchanged.
                    Dim wrappedCmd = ParentCommands.Item(IppDMSFeatureView.NamePCDFeature)
                    If wrappedCmd IsNot Nothing Then
                        IppDMSFeatureView.IsAlreadyPresentInPP = True
                        IppDMSFeatureView.AssignPCDCommandAndUpdateView(wrappedCmd)
                    End If
                Next

                For Each item As ViewModel_FeatureAndOperation In CSVFeaturesPresenter.FeaturesFromImbeddedPlanInExecutionOrderPresenter
                    ' A hit by ID wins. The name, UID hi/lo and wrapper are all taken from the
                    ' found command, and Continue For skips the UID lookup.
                    Dim cmdIPE = ParentCommands.Item(item.ID)
                    If cmdIPE IsNot Nothing Then
                        ' Suche Command anhand Mappen-ID
                        item.WrappedCmd = New ClsCommandWrapper(cmdIPE, Nothing)
                        item.IsAlreadyPresentInPP = True

                        item.IPEUidMappen.IPEName = cmdIPE.ID
                        item.UidPCDCmd = New ClsUID(cmdIPE)
                        item.PCDUidHi = item.UidPCDCmd.Hi
                        item.PCDUidLo = item.UidPCDCmd.Lo
                        item.NamePCDFeature = cmdIPE.ID
                        Continue For
                    End If

                    ' This fallback uses the UID from an earlier mapping. For example, if a
                    ' feature whose ID is CIR1 is no longer found by ID but its hi/lo still match
                    ' a command now named CIR1_NEW, only NamePCDFeature becomes CIR1_NEW.
                    cmdIPE = ParentCommands.FindByUniqueID(item.PCDUidHi, item.PCDUidLo)
                    If cmdIPE IsNot Nothing Then
                        ' Suche Command anhand Uid
                        item.NamePCDFeature = cmdIPE.ID
                    Else
                        ' If neither lookup matches, the item is marked unmapped. -1 is the
                        ' unmapped marker for hi and lo, as in the clear handler.
                        item.IsAlreadyPresentInPP = False
                        item.WrappedCmd = Nothing
                        item.UidPCDCmd = Nothing
                        item.PCDUidHi = -1
                        item.PCDUidLo = -1
                    End If

                    If item.PCDUidHi <= -1 OrElse item.PCDUidLo = -1 Then
                        Continue For
                    End If
                Next

                ' Logs the elapsed time since the start of the handler to the trace output.
                Trace.WriteLine($"Time to execute {NameOf(Command_MapIPEFeatureAndCommandsByID)} {BasisKlassen.DateHelper.GetFormattedTimeSpan(CommandExecutionTimeConsumption)}")
            Catch ex As Exception
                WeakReferenceMessenger.Default.Send(ArrowCursorMessage)
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            Finally
                WeakReferenceMessenger.Default.Send(ArrowCursorMessage)
            End Try
        End Sub

        ''' <summary>
        ''' Filled by CanCommand_WriteMappedIPEFeatureToPCDCommentCommand as a deferred Where query.
        ''' Each Count enumerates the feature collection again.
        ''' </summary>
        Private MappedItems As IEnumerable(Of ViewModel_FeatureAndOperation)

        ''' <summary>
        ''' Mapping is enabled only after CreateView has produced at least one I++DMS feature view.
        ''' </summary>
        Private Function CanCommand_MapIPEFeatureAndCommandsByID() As Boolean
            If ListCollectionViewIppFeatures IsNot Nothing AndAlso ListCollectionViewIppFeatures.Count > 0 Then

                Return True
            End If
            Return False
        End Function


        Private _Command_WriteMappedIPEFeatureToPCDCommentCommand As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_WriteMappedIPEFeatureToPCDCommentCommand() As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_WriteMappedIPEFeatureToPCDCommentCommand Is Nothing Then
                    _Command_WriteMappedIPEFeatureToPCDCommentCommand = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf Command_WriteMappedIPEFeatureToPCDCommentCommand_, AddressOf CanCommand_WriteMappedIPEFeatureToPCDCommentCommand)
                End If
                Return _Command_WriteMappedIPEFeatureToPCDCommentCommand
            End Get
        End Property
        ''' <summary>
        ''' Only wraps the write with the cursor change and timing. The execution-order collection's
        ''' own UpdateMappenComment writes the mapping into the part program.
        ''' </summary>
        Private Sub Command_WriteMappedIPEFeatureToPCDCommentCommand_(ByVal _cmdIPEUIDMappenComment As Command)
            Dim NameOfCurrentProc As String = $"{ConstClassName} - {NameOf(Command_WriteMappedIPEFeatureToPCDCommentCommand)}"
            Try
                Dim CommandExecutionTimeConsumption = DateTime.Now
                WeakReferenceMessenger.Default.Send(WaitCursorMessage)

                Dim ParentCommands = CmdInspectionFilesComment?.Parent
                CSVFeaturesPresenter.FeaturesFromImbeddedPlanInExecutionOrderPresenter.UpdateMappenComment()
                Trace.WriteLine($"Time to execute {NameOf(Command_WriteMappedIPEFeatureToPCDCommentCommand)} {BasisKlassen.DateHelper.GetFormattedTimeSpan(CommandExecutionTimeConsumption)}")
            Catch ex As Exception
                WeakReferenceMessenger.Default.Send(ArrowCursorMessage)
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            Finally
                WeakReferenceMessenger.Default.Send(ArrowCursorMessage)
            End Try
        End Sub

        ''' <summary>
        ''' Writing is enabled only when at least one feature has IsAlreadyPresentInPP set, which
        ''' the map handler sets on a match by ID. After a clear by ID, every feature is False, so
        ''' this returns False.
        ''' </summary>
        Private Function CanCommand_WriteMappedIPEFeatureToPCDCommentCommand() As Boolean
            If CSVFeaturesPresenter.FeaturesFromImbeddedPlanInExecutionOrderPresenter IsNot Nothing AndAlso CSVFeaturesPresenter.FeaturesFromImbeddedPlanInExecutionOrderPresenter.Count > 0 Then
                MappedItems = CSVFeaturesPresenter.FeaturesFromImbeddedPlanInExecutionOrderPresenter.Where(Function(x) x.IsAlreadyPresentInPP)
                If MappedItems IsNot Nothing AndAlso MappedItems.Count > 0 Then
                    Return True
                End If
            End If
            Return False
        End Function


        Private _Command_ClearListMappedFeaturesByID As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_ClearListMappedFeaturesByID() As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_ClearListMappedFeaturesByID Is Nothing Then
                    _Command_ClearListMappedFeaturesByID = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf Command_ClearListMappedFeaturesByID_, AddressOf CanCommand_ClearListMappedFeaturesByID)
                End If
                Return _Command_ClearListMappedFeaturesByID
            End Get
        End Property
        ''' <summary>
        ''' Resets only the in-memory mapping. The part-program comment keeps its text, and because
        ''' the reset disables the write command, this cleared state cannot be written through that
        ''' command.
        ''' </summary>
        Private Sub Command_ClearListMappedFeaturesByID_(ByVal _cmdIPEUIDMappenComment As Command)
            Dim NameOfCurrentProc As String = $"{ConstClassName} - {NameOf(Command_ClearListMappedFeaturesByID)}"
            Try
                Dim CommandExecutionTimeConsumption = DateTime.Now

                Dim ParentCommands = CmdInspectionFilesComment?.Parent

                ' Takes the same snapshot of the grid rows as the map handler, so both handlers
                ' act on the same items.
                Dim IppFeatureViewList As List(Of ClsIppDMSFeaturePresenter) = System.Windows.Data.CollectionViewSource.GetDefaultView(ListCollectionViewIppFeatures).Cast(Of ClsIppDMSFeaturePresenter).ToList

                For Each IppDMSFeatureView In IppFeatureViewList
                    IppDMSFeatureView.IsAlreadyPresentInPP = False
                    IppDMSFeatureView.PCDUidHi = -1
                    IppDMSFeatureView.PCDUidLo = -1
                Next

                ' The same -1 markers as in the map handler. The name fields are emptied, so a
                ' later map run has to find each feature again by ID or by UID.
                For Each item As ViewModel_FeatureAndOperation In CSVFeaturesPresenter.FeaturesFromImbeddedPlanInExecutionOrderPresenter
                    item.IsAlreadyPresentInPP = False
                    item.PCDUidHi = -1
                    item.PCDUidLo = -1
                    item.IPEUidMappen.IPEName = String.Empty
                    item.NamePCDFeature = String.Empty
                Next

                Trace.WriteLine($"Time to execute {NameOf(Command_ClearListMappedFeaturesByID)} {BasisKlassen.DateHelper.GetFormattedTimeSpan(CommandExecutionTimeConsumption)}")
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Enabled exactly when writing is. Calling the write check also refreshes MappedItems as a
        ''' side effect.
        ''' </summary>
        Private Function CanCommand_ClearListMappedFeaturesByID() As Boolean
            If Command_WriteMappedIPEFeatureToPCDCommentCommand.CanExecute(Nothing) Then
                Return True
            End If

            Return False
        End Function


        Private _Command_ImportFeaturesFromCommentCommand As Common.BasisKlassen.RelayCommand.AsyncRelayCommand(Of Command)
        Public ReadOnly Property Command_ImportFeaturesFromCommentCommand() As Common.BasisKlassen.RelayCommand.AsyncRelayCommand(Of Command)
            Get
                If _Command_ImportFeaturesFromCommentCommand Is Nothing Then
                    _Command_ImportFeaturesFromCommentCommand = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(Of Command)(AddressOf Command_ImportFeaturesFromCommentCommand_, AddressOf CanCommand_ImportFeaturesFromCommentCommand_)
                End If
                Return _Command_ImportFeaturesFromCommentCommand
            End Get
        End Property

        ''' <summary>
        ''' When the command parameter is given, it overrides the stored inspection-files comment.
        ''' The handler builds the file list from the comment, imports the files by type, and then
        ''' rebuilds the grid views.
        ''' </summary>
        Private Async Function Command_ImportFeaturesFromCommentCommand_(_cmdFileContentComment As Command) As Task
            Dim NameOfCurrentProc As String = $"{ConstClassName} - {NameOf(Command_ImportFeaturesFromCommentCommand)}"
            Try
                Dim CommandExecutionTimeConsumption = DateTime.Now
                WeakReferenceMessenger.Default.Send(WaitCursorMessage)

                If _cmdFileContentComment IsNot Nothing Then
                    CmdInspectionFilesComment = _cmdFileContentComment
                End If
                ' If nothing was ever stored or passed, the comment is still Nothing here. The
                ' resulting NullReferenceException is shown by the Catch block like the explicit
                ' IsComment exception.
                If Not CmdInspectionFilesComment.IsComment Then
                    Throw New Exception("cmdIPEUIDTableComment.IsComment is not True")
                End If

                ' Parses the inspection-files comment into a ClsInspectionFiles instance and
                ' resolves the file names it lists.
                Dim AccessPNComment = New ClsAccessTheInspectionFilesCommentCommand(CSVFeaturesPresenter)
                Dim InspFiles = AccessPNComment.CreateInspectionFilesInstanceFromComment(CmdInspectionFilesComment)
                Dim InspFilesList = AccessPNComment.CreateInspectionFilesAndReturnFileNameList(InspFiles)

                ' An I++DMS import uses only the first file name. Both CSV types pass every file
                ' and merge them into the active part program. Any other type throws and is
                ' reported.
                Select Case InspFiles.InspectionFilesType
                    Case ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.IppDms
                        ' Both awaits resume on the captured context, here the UI thread.
                        ' CreateView after them replaces bound collections and relies on that.
                        Await CSVFeaturesPresenter.ImportIppDms.ImportTheIppDmsFileAsync(InspFilesList.First, CommonEnumerations.ENUM_OPERATION.OPEN_FILE_IN_AKTIVE_PP, InspFiles)
                    Case ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_From_IPPDMS,
                         ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV
                        Await CSVFeaturesPresenter.ImportCSV.ImportTheCSVFilesAsync(CSVFeaturesPresenter.VM_AvalonWorkspace, InspFilesList.ToArray, CommonEnumerations.ENUM_OPERATION.MERGE_CSV_FILE_TO_AKTIV_PP_WITH_IPPDMSPRGNAME, Nothing, Nothing).ConfigureAwait(True)
                    Case Else
                        Throw New Exception("Not yet supported : " & InspFiles.InspectionFilesType)
                End Select

                ' Runs only after the awaited import has finished, so the views are built from the
                ' newly imported features.
                CreateView()

                Trace.WriteLine($"Time to execute {NameOf(Command_ImportFeaturesFromCommentCommand)} {BasisKlassen.DateHelper.GetFormattedTimeSpan(CommandExecutionTimeConsumption)}")
            Catch ex As Exception
                WeakReferenceMessenger.Default.Send(ArrowCursorMessage)
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            Finally
                WeakReferenceMessenger.Default.Send(ArrowCursorMessage)
            End Try
        End Function

        ''' <summary>
        ''' Runs on every requery and reads the part program each time. The found comment is stored
        ''' for the handlers.
        ''' </summary>
        Private Function CanCommand_ImportFeaturesFromCommentCommand_(_cmdFileContentComment As Command) As Boolean
            If CSVFeaturesPresenter.VM_PCD IsNot Nothing AndAlso CSVFeaturesPresenter.VM_PCD.IsPCDAccessible Then
                Dim WCmd = GetInspectionFilesComment(CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Commands)
                If WCmd IsNot Nothing Then
                    ' CanExecute stores the found comment as a side effect. The map handler reads
                    ' CmdInspectionFilesComment.Parent, so it depends on this poll or on an import
                    ' having set it. Before that it is Nothing.
                    CmdInspectionFilesComment = WCmd
                    Return True
                End If
            End If
            Return False
        End Function


        Private _Command_ImportIPEMapTableFromCommentCommand As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_ImportIPEMapTableFromCommentCommand() As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_ImportIPEMapTableFromCommentCommand Is Nothing Then
                    _Command_ImportIPEMapTableFromCommentCommand = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf Command_ImportIPEMapTableFromCommentCommand_, AddressOf CanCommand_ImportIPEMapTableFromCommentCommand)
                End If
                Return _Command_ImportIPEMapTableFromCommentCommand
            End Get
        End Property
        ''' <summary>
        ''' Deserialises the XML mapping from the IPE-UID-table comment into MappenItems. It then
        ''' builds one ClsMappedIPEItem per entry for the UID table view and appends the timing to
        ''' TimeItTakesList.
        ''' </summary>
        Private Sub Command_ImportIPEMapTableFromCommentCommand_(ByVal _cmdIPEUIDMappenComment As Command)
            Dim NameOfCurrentProc As String = $"{ConstClassName} - {NameOf(Command_ImportIPEMapTableFromCommentCommand)}"
            Try
                Dim CommandExecutionTimeConsumption = Now

                Dim TimeTake As New Common.BasisKlassen.ClsTimeItTakes With {
                        .Operation = NameOf(Command_ImportIPEMapTableFromCommentCommand),
                        .StartAt = BasisKlassen.DateHelper.GetFormattedTime
                        }
                ' Uses its own cursor messages rather than the shared fields. On success the Arrow
                ' cursor is sent after the view is built; on failure the Catch block sends it,
                ' since there is no Finally here.
                Dim SwitchCursorMessage As New Messages.SwitchCursor(System.Windows.Input.Cursors.Wait)
                WeakReferenceMessenger.Default.Send(SwitchCursorMessage)

                If _cmdIPEUIDMappenComment IsNot Nothing Then
                    CmdIPEUIDMappenComment = _cmdIPEUIDMappenComment
                End If

                ' If no UID-table comment was found or passed, Parent throws into the Catch block.
                Dim ParentCommands = CmdIPEUIDMappenComment.Parent
                Dim IPEReferenceTableUIDCommandComment As String = CmdIPEUIDMappenComment.CommentCommand.Comment
                ' Malformed or non-XML comment text throws here, and MappenItems then keeps its
                ' previous value.
                CSVFeaturesPresenter.MappenItems = XmlHelper.FromXml(Of ClsIPEMappenItems)(IPEReferenceTableUIDCommandComment)
                Trace.WriteLine($"Time to read MappenItems from comment {NameOf(Command_ImportFeaturesFromCommentCommand)} {BasisKlassen.DateHelper.GetFormattedTimeSpan(CommandExecutionTimeConsumption)}")

                Dim MappedIPEItemList = New ObservableCollection(Of ClsMappedIPEItem)

                For Each MappingItem In CSVFeaturesPresenter.MappenItems.IPEMappedItemList
                    ' Each row gets the part program's Commands collection, so it can resolve its
                    ' entry against the same program the comment came from.
                    Dim item As New ClsMappedIPEItem(MappingItem, ParentCommands)
                    MappedIPEItemList.Add(item)
                Next

                LCVFromCommentIPEUidTable = New ListCollectionView(MappedIPEItemList)

                SwitchCursorMessage = New Messages.SwitchCursor(System.Windows.Input.Cursors.Arrow)
                WeakReferenceMessenger.Default.Send(SwitchCursorMessage)

                ' Records the start time, end time and duration as one entry in the features
                ' presenter's timing list.
                TimeTake.EndAt = BasisKlassen.DateHelper.GetFormattedTime
                TimeTake.TimeItTake = BasisKlassen.DateHelper.GetFormattedTimeSpan(CommandExecutionTimeConsumption)
                CSVFeaturesPresenter.TimeItTakesList.Add(TimeTake)

                Trace.WriteLine($"Time to execute {NameOf(Command_ImportFeaturesFromCommentCommand)} {BasisKlassen.DateHelper.GetFormattedTimeSpan(CommandExecutionTimeConsumption)}")
            Catch ex As Exception
                WeakReferenceMessenger.Default.Send(New Messages.SwitchCursor(System.Windows.Input.Cursors.Arrow))
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Runs on every requery and reassigns CmdIPEUIDMappenComment each time, overwriting any
        ''' value passed in earlier. A missing label sets the field to Nothing. Otherwise Next()
        ''' moves it to the following command, and the command is enabled only if that command is a
        ''' comment.
        ''' </summary>
        Private Function CanCommand_ImportIPEMapTableFromCommentCommand() As Boolean
            If CSVFeaturesPresenter.VM_PCD IsNot Nothing AndAlso CSVFeaturesPresenter.VM_PCD.IsPCDAccessible Then
                Dim ActiveCommands = CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Commands
                ' UIDIPETable
                CmdIPEUIDMappenComment = ActiveCommands.Item(Const_IPEUIDTable_Comment)
                If CmdIPEUIDMappenComment IsNot Nothing Then
                    CmdIPEUIDMappenComment.Next()
                    If New ClsCommandWrapper(CmdIPEUIDMappenComment, Nothing).IsComment Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function


        Private _Command_ClearListMappedFeaturesByUid As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_ClearListMappedFeaturesByUid() As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_ClearListMappedFeaturesByUid Is Nothing Then
                    _Command_ClearListMappedFeaturesByUid = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf Command_ClearListMappedFeaturesByUid_, AddressOf CanCommand_ClearListMappedFeaturesByUid)
                End If
                Return _Command_ClearListMappedFeaturesByUid
            End Get
        End Property
        ''' <summary>
        ''' Replaces the UID-table view with an empty one. MappenItems and the comment in the part
        ''' program stay unchanged.
        ''' </summary>
        Private Sub Command_ClearListMappedFeaturesByUid_(ByVal _cmdIPEUIDMappenComment As Command)
            Dim NameOfCurrentProc As String = $"{ConstClassName} - {NameOf(Command_ClearListMappedFeaturesByUid)}"
            Try
                Dim CommandExecutionTimeConsumption = DateTime.Now

                Dim ParentCommands = CmdInspectionFilesComment?.Parent

                Dim MappedIPEItemList = New ObservableCollection(Of ClsMappedIPEItem)
                LCVFromCommentIPEUidTable = New ListCollectionView(MappedIPEItemList)

                Trace.WriteLine($"Time to execute {NameOf(Command_ClearListMappedFeaturesByUid)} {BasisKlassen.DateHelper.GetFormattedTimeSpan(CommandExecutionTimeConsumption)}")
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOfCurrentProc, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Enabled only while the UID-table view has rows, so it disables itself after running.
        ''' </summary>
        Private Function CanCommand_ClearListMappedFeaturesByUid() As Boolean
            If LCVFromCommentIPEUidTable IsNot Nothing AndAlso LCVFromCommentIPEUidTable.Count > 0 Then

                Return True
            End If
            Return False
        End Function

#Region "IAvalonPane Implementation"
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Callers pass the property names as literal strings, and these must match the property
        ''' names exactly or the bindings will not refresh.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Public Property ContentId As String Implements IAvalonPane.ContentId

        <BrowsableAttribute(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IconSource As ImageSource
        Public Property IconSource As ImageSource Implements IAvalonPane.IconSource
            Get
                Return _IconSource
            End Get
            Set(value As ImageSource)
                _IconSource = value
                OnPropertyChanged("IconSource")
            End Set
        End Property

        <BrowsableAttribute(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelected As Boolean
        Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged("IsSelected")
            End Set
        End Property

        <BrowsableAttribute(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsActive As Boolean
        Public Property IsActive As Boolean Implements IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged("IsActive")
            End Set
        End Property

        <BrowsableAttribute(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Title As String
        Public Property Title As String Implements IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                OnPropertyChanged("Title")
            End Set
        End Property

        <BrowsableAttribute(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanClose As Boolean = True
        ''' <summary>
        ''' New panes can be closed by default.
        ''' </summary>
        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged("CanClose")
            End Set
        End Property

        <BrowsableAttribute(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVisible As Boolean = False
        ''' <summary>
        ''' New panes start hidden until the docking layout sets IsVisible.
        ''' </summary>
        Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged("IsVisible")
            End Set
        End Property
#End Region

    End Class

End Namespace
