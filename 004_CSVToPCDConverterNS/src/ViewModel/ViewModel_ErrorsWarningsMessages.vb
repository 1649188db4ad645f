Imports Common.BasisKlassen
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.ProcessThePPCommands
Imports Common.WpfCustomControlLib
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Data

Namespace ViewModel
  ''' <summary>
  ''' Collects status entries into separate error, warning and message lists, merges them into
  ''' AllErrorsWarningsMessages and shows that merged list through its default collection view,
  ''' which hides entries by status and car side and can group them by file. It also serves as a
  ''' dockable pane that can close itself.
  ''' </summary>
  Public Class ViewModel_ErrorsWarningsMessages
    Inherits ViewModel_Base
    Implements AvalonDock.Presentation.ViewModel.IAvalonPane

    Private _CSVFeatures As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures
    Private _VM_CSVFeatures As ViewModel_CSVFeatures
    Public Property VM_CSVFeatures As ViewModel_CSVFeatures
      Get
        Return _VM_CSVFeatures
      End Get
      Set(value As ViewModel_CSVFeatures)
        _VM_CSVFeatures = value
      End Set
    End Property
    Public Property VM_Workspace As ViewModel_Workspace
    ''' <summary>
    ''' Read from VM_CSVFeatures on every access, so it throws while VM_CSVFeatures is Nothing.
    ''' FilteredByCarSide uses it to read which car side is currently selected.
    ''' </summary>
    Public ReadOnly Property FeatureAndOprView() As ViewModel_FeaturesAndOperationsInExecutionOrder
      Get
        Return VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder
      End Get
    End Property
    ''' <summary>
    ''' Only the constructor that takes a plain list of status features sets this to True.
    ''' </summary>
    Public Property IsAnalyzeMeasRoutineMode() As Boolean = False

    ''' <summary>
    ''' Does not call Initialize, so Errors, Warnings, Messages and AllErrorsWarningsMessages stay
    ''' Nothing until they are assigned through their properties. Until then, Count and the header
    ''' properties cannot be evaluated.
    ''' </summary>
    Public Sub New()
      Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "Sub New()")
    End Sub
    ''' <summary>
    ''' Inside this constructor the parameter _VM_CSVFeatures hides the field of the same name. The
    ''' field is filled through the VM_CSVFeatures property before Initialize runs, because
    ''' Initialize passes VM_CSVFeatures into the three new lists. The pane also registers itself
    ''' back on VM_CSVFeatures.VM_ErrorWarningMessages.
    ''' </summary>
    Public Sub New(ByRef allCSVFeatures As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures, ByRef _VM_CSVFeatures As ViewModel_CSVFeatures)
      Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "Sub New(1)")
      Try
        _CSVFeatures = allCSVFeatures
        VM_CSVFeatures = _VM_CSVFeatures
        VM_CSVFeatures.VM_ErrorWarningMessages = Me
        VM_Workspace = _VM_CSVFeatures.VM_AvalonWorkspace
        Initialize()

        ' Writes the backing field directly, so the Title setter is bypassed and no
        ' PropertyChanged is raised.
        Me._Title = Me.VM_CSVFeatures.Localize.Title.ErrorAndWarnings

        ' Adds a Message entry to the shared allCSVFeatures.StatusFeatures for every feature
        ' already in the part program. This has to happen before the next loop so those entries
        ' are classified too. Building a second pane from the same feature set appends them again.
        For Each item In allCSVFeatures.FeaturesThatExistsAlreadyInPP
          allCSVFeatures.StatusFeatures.Add(New Common.ProcessINSFile.ProcessINSFile.ClsStatusFeature(item, Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Message, Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.FeatureNodeHeaderExistsAlready, "Feature exists already in part program and will not be re-written", ""))
        Next
        ' The feature set is passed along so that mirrored-feature warnings can look up the CSV
        ' file of the counterpart feature.
        For Each item In allCSVFeatures.StatusFeatures
          Me.ProcessStatusFeature(item, allCSVFeatures)
        Next

        ' Enumerable.Union keeps the order errors, warnings, messages and drops entries that
        ' compare equal under the item type's default equality.
        Dim newables = Me.Errors.Union(Me.Warnings).Union(Me.Messages).ToList
        AllErrorsWarningsMessages = New ViewModel_ErrorWarningMessageList(newables, VM_CSVFeatures)

        ' LCV is the default view of the list assigned just above, so the filter can only be
        ' attached after that assignment.
        LCV.Filter = AddressOf FilteredFeatures          ' this sets up the DataGrid filtering

      Catch ex As Exception
        ' Any failure in the steps above is reported in a dialog and construction still completes.
        ' The lists then hold whatever was added before the exception.
        CustomMessageBox.Show(ex.Message, msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

    ''' <summary>
    ''' Reports every command in the collection as a DifferentFeaturesWithSameName error without
    ''' going through ProcessStatusFeature, so the English text in Msg_diff is used instead of a
    ''' localized one. Title is not set here. An empty collection fails on the index 0 access and
    ''' ends in the catch dialog.
    ''' </summary>
    Public Sub New(DuplicateVWFeatureCommands As ProcessThePPCommands.PCDCommandClass, ByRef _VM_CSVFeatures As ViewModel_CSVFeatures)
      Const msg As String = "ViewModel_ErrorsWarningsMessages - Sub New()"
      Try
        VM_CSVFeatures = _VM_CSVFeatures
        VM_Workspace = _VM_CSVFeatures.VM_AvalonWorkspace
        Initialize()
        ' Takes the name two parent levels above the first command and uses it as the file name
        ' for every entry.
        Dim ppFileName = DuplicateVWFeatureCommands(0).Parent.Parent.Name
        For Each EditCmd In DuplicateVWFeatureCommands
          Dim Msg_diff As String = "The feature exists more than once."
          ' The second argument is the command's position found by IndexOf. For two commands both
          ' named "A", the entries get 0 and 1. A command object that appears twice reuses its
          ' first position.
          Dim ErrorMessage As New Common.ProcessINSFile.ProcessINSFile.clsErrorWarningMessage(EditCmd.ID, DuplicateVWFeatureCommands.IndexOf(EditCmd), Msg_diff, Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.DifferentFeaturesWithSameName, ppFileName, "")
          ' A placeholder CSV feature that carries only the name, so the entry has a feature to
          ' display and to filter on.
          Dim clsCSVFeature As New Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature
          clsCSVFeature.CSVFeatureName = EditCmd.ID
          ErrorMessage.StatusFeature = New Common.ProcessINSFile.ProcessINSFile.ClsStatusFeature(clsCSVFeature, Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Error_, Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.DifferentFeaturesWithSameName, Msg_diff)
          Dim new_errorwarningmessage As New ViewModel_ErrorWarningMessage(ErrorMessage, clsCSVFeature, _VM_CSVFeatures)
          If Me.Errors IsNot Nothing Then
            Me.Errors.Add(new_errorwarningmessage)
          End If
        Next

        ' Warnings and Messages are still empty here, so the merged list holds only the duplicate
        ' errors.
        Dim newables = Me.Errors.Union(Me.Warnings).Union(Me.Messages).ToList
        AllErrorsWarningsMessages = New ViewModel_ErrorWarningMessageList(newables, VM_CSVFeatures)

        LCV.Filter = AddressOf FilteredFeatures          ' this sets up the DataGrid filtering
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

    End Sub

    ''' <summary>
    ''' Analysis mode: there is no CSV feature set, so ProcessStatusFeature receives Nothing.
    ''' Mirrored-feature warnings then resolve no file name and show an empty one.
    ''' </summary>
    Public Sub New(_StatusFeatures As List(Of Common.ProcessINSFile.ProcessINSFile.ClsStatusFeature), ByRef _VM_CSVFeatures As ViewModel_CSVFeatures)
      Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "Sub New(2)")
      Try
        VM_CSVFeatures = _VM_CSVFeatures
        VM_Workspace = _VM_CSVFeatures.VM_AvalonWorkspace
        Initialize()

        ' Uses the Localize property rather than VM_CSVFeatures.Localize, so the application
        ' resource fallback also applies.
        Me._Title = Me.Localize.Title.ErrorAndWarnings & " Analyze"
        Me.IsAnalyzeMeasRoutineMode = True

        For Each item In _StatusFeatures
          Me.ProcessStatusFeature(item, Nothing)
        Next

        Dim newables = Me.Errors.Union(Me.Warnings).Union(Me.Messages).ToList
        AllErrorsWarningsMessages = New ViewModel_ErrorWarningMessageList(newables, VM_CSVFeatures)

        LCV.Filter = AddressOf FilteredFeatures          ' this sets up the DataGrid filtering


      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

    ''' <summary>
    ''' Must run after VM_CSVFeatures is set, because each new list is bound to it. The fields are
    ''' written directly, so no PropertyChanged is raised for Errors, Warnings or Messages.
    ''' </summary>
    Private Sub Initialize()
      Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "Initialize")
      Try
        ' The pack URI loads the icon as a resource compiled into the CSVToPCDConverter assembly.
        Me.IconSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/ErrorNew.png"))
        Me._Errors = New ViewModel_ErrorWarningMessageList(VM_CSVFeatures)
        Me._Warnings = New ViewModel_ErrorWarningMessageList(VM_CSVFeatures)
        Me._Messages = New ViewModel_ErrorWarningMessageList(VM_CSVFeatures)
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

    ''' <summary>
    ''' Sorts one status entry by Status and then by Type. It rewrites StatusItem.Description in
    ''' place on the shared status object, wraps the entry and adds it to Messages, Warnings or
    ''' Errors. Entries without a CSV feature are skipped silently. A Type that is not handled for
    ''' its Status raises a "Not Supported" dialog and the entry is dropped. A Status outside the
    ''' three handled values adds nothing and shows nothing.
    ''' </summary>
    Private Sub ProcessStatusFeature(StatusItem As Common.ProcessINSFile.ProcessINSFile.ClsStatusFeature, allCSVFeatures As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures)
      Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "ProcessStatusFeature")
      Try
        Dim csvFeature = StatusItem.CSVFeature
        If csvFeature Is Nothing Then
          Exit Sub
        End If
        ' Stays empty when the feature has no MST. It only appears in the
        ' MessPrinzipMustBeWrittenAsESF text.
        Dim MyStrategy As String = String.Empty
        If csvFeature.MST IsNot Nothing Then
          MyStrategy = csvFeature.MST.StrategyName
        End If
        Dim RoutineName = [Enum].GetName(GetType(Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE), StatusItem.Type)
        ' Shown as the dialog text for unsupported combinations, for example
        ' "ViewModel_ErrorsWarningsMessages - ENUM_STATUS_TYPE.Standardpart".
        Dim statusTypeMsg As String = $"{NameOf(ViewModel_ErrorsWarningsMessages)} - ENUM_STATUS_TYPE.{[Enum].GetName(GetType(Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE), StatusItem.Type)}"
        Dim newErrorWarningMessage As ViewModel_ErrorWarningMessage = Nothing
        Select Case StatusItem.Status
          Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Message
            Select Case StatusItem.Type

              ' Both types become Messages. Only StandardpartDefinedByParameter gets a localized
              ' description. FeatureNodeHeaderExistsAlready keeps the text it was created with.
              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.StandardpartDefinedByParameter, Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.FeatureNodeHeaderExistsAlready
                If StatusItem.Type = Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.StandardpartDefinedByParameter Then
                  StatusItem.Description = Localize.Message.Message_StandardpartDefinedByParameter
                End If
                Dim ErrorMessage As New Common.ProcessINSFile.ProcessINSFile.clsErrorWarningMessage(StatusItem)
                newErrorWarningMessage = New ViewModel_ErrorWarningMessage(ErrorMessage, VM_CSVFeatures)
                Me.Messages.Add(newErrorWarningMessage)

              Case Else
                CustomMessageBox.Show(statusTypeMsg, "Not Supported", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End Select

          Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Warning_
            Select Case StatusItem.Type
              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.MirroredFeatureExistsAlready
                ' Get_MirroredFeatureID derives the counterpart's name. The null-conditional call
                ' yields Nothing when there is no feature set or the name is not found, which
                ' leaves the file name empty in the text.
                Dim mirroredFeatureName = Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures.Get_MirroredFeatureID(csvFeature.CSVFeatureName)
                Dim mirroredFeature = allCSVFeatures?.FindCSVFeatureByName(mirroredFeatureName)
                Dim mirroredFileName As String = String.Empty
                If mirroredFeature IsNot Nothing Then
                  mirroredFileName = mirroredFeature.CSVFileName
                End If
                StatusItem.Description = $"Feature is marked for mirror but {mirroredFeatureName} already exists in CSV File: {Environment.NewLine}{mirroredFileName}{Environment.NewLine}{csvFeature.CSVFeatureName} has not been mirrored."
              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.FeatureTypeNotYetSupported
                StatusItem.Description = $"Feature type not yet supported: {StatusItem.Description} - the feature will not import"
              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.MessPrinzipMustBeWrittenAsESF
                StatusItem.Description = $"Messprinzip can only be written as ESF: {MyStrategy} - the feature will not import"
              ' These CAD net types keep their original description unchanged. Listing them here
              ' keeps them out of Case Else, so they still reach the Warnings list.
              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.CADNetZeroDistance, Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.CADNetNoIntersection, Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.CADNetDistanceOutOfTolerance
                StatusItem.Description = StatusItem.Description
              Case Else
                CustomMessageBox.Show(statusTypeMsg, "Not Supported", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End Select
            ' Shared by every accepted warning type. It is reached only when no branch above has
            ' left the method.
            Dim ErrorMessage As New Common.ProcessINSFile.ProcessINSFile.clsErrorWarningMessage(StatusItem)
            newErrorWarningMessage = New ViewModel_ErrorWarningMessage(ErrorMessage, VM_CSVFeatures)
            Me.Warnings.Add(newErrorWarningMessage)

          Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Error_
            Select Case StatusItem.Type
              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Standardpart
                StatusItem.Description = Localize.Message.Error_StandardpartIsMissing

              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.DifferentFeaturesWithSameName
                StatusItem.Description = Localize.Message.Error_FeatureExistMoreThanOnce

              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.MissingParameter
                ' Requires Normteil. If it is Nothing, the outer catch shows a dialog and the
                ' entry is not added. Example: ID N1, Typ T, missing D and L gives "Missing
                ' parameter for standard part: N1. Type T requires parameter D, L".
                StatusItem.Description = "Missing parameter for standard part: " & csvFeature.Normteil.ID
                StatusItem.Description &= ". Type " & csvFeature.Normteil.Typ.ToString() & " requires parameter " & String.Join(", ", csvFeature.Normteil.MissingParameter.ToArray())

              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.MissingReferenceFeature
                ' Keeps the incoming description, which names the missing reference, and puts a
                ' fixed prefix in front.
                StatusItem.Description = "Missing reference feature: " & StatusItem.Description

              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.MissingMandantoryRoleName
                ' The rolename lists come from the feature's own OPR. Without an OPR the entry is
                ' dropped after the "Not Supported" dialog.
                Dim opr = csvFeature.OPR
                If opr IsNot Nothing Then
                  StatusItem.Description = $"Mandatory rolename is missing: {String.Join(", ", opr.Missing_TELRILIN_Rolenames.ToArray)}, {csvFeature.GetMessStrategyName} requires {String.Join(", ", opr.Mandatory_TELRILIN_Rolenames.ToArray)}"

                Else
                  CustomMessageBox.Show(statusTypeMsg, "Not Supported", MessageBoxButton.OK, MessageBoxImage.Warning)
                  Exit Sub
                End If

              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.FeaturesFoundInTheRightCarButOperationIsLeftSide
                ' This branch checks the OPR carried by the status entry, not the feature's. Both
                ' objects are rendered into the text through their ToString results.
                If StatusItem.OPR IsNot Nothing Then
                  StatusItem.Description = $"Right side feature {csvFeature} in in left operation {StatusItem.OPR} "
                Else
                  CustomMessageBox.Show(statusTypeMsg, "Not Supported", MessageBoxButton.OK, MessageBoxImage.Warning)
                  Exit Sub
                End If

              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.FeaturesFoundInTheLeftCarButOperationIsRightSide
                If StatusItem.OPR IsNot Nothing Then
                  StatusItem.Description = $"Left side feature {csvFeature} in right side operation {StatusItem.OPR} "
                Else
                  CustomMessageBox.Show(statusTypeMsg, "Not Supported", MessageBoxButton.OK, MessageBoxImage.Warning)
                  Exit Sub
                End If

              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.NotSupportedERule
                ' Takes the character at index 11 of the feature name. For "FEATURE0001W" that is
                ' 'W'. Names shorter than twelve characters throw ArgumentOutOfRangeException,
                ' which ends in the outer catch, and the entry is not added.
                StatusItem.Description = $"E-Rule '{csvFeature.CSVFeatureName.Substring(11, 1)}' is not supported. Please change to 'X', 'Y', 'Z' or 'L'."

              Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.NotSupportedAsFeature
                ' Reports the runtime class name of the IPE object. A missing IppDmsFeature or IPE
                ' fails into the outer catch.
                Dim T1 As Type = csvFeature.IppDmsFeature.IPE.[GetType]
                Dim FeatureType As String = T1.Name
                StatusItem.Description = $"The feature type of '{FeatureType}' is not supported."

              Case Else
                CustomMessageBox.Show(statusTypeMsg, "Not Supported", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End Select
            Dim ErrorMessage As New Common.ProcessINSFile.ProcessINSFile.clsErrorWarningMessage(StatusItem)
            newErrorWarningMessage = New ViewModel_ErrorWarningMessage(ErrorMessage, VM_CSVFeatures)
            Me.Errors.Add(newErrorWarningMessage)
        End Select

      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

#Region "Suchfilter"
    Private _AllErrorsWarningsMessages As ViewModel_ErrorWarningMessageList

    ''' <summary>
    ''' The setter raises no PropertyChanged, so a bound grid keeps the previous list. Each
    ''' constructor also sets the filter again after assigning this property.
    ''' </summary>
    Public Property AllErrorsWarningsMessages() As ViewModel_ErrorWarningMessageList
      Get
        Return _AllErrorsWarningsMessages
      End Get
      Set(value As ViewModel_ErrorWarningMessageList)
        _AllErrorsWarningsMessages = value
      End Set
    End Property
    ''' <summary>
    ''' Evaluated on every access. WPF hands out the same default view for the same collection
    ''' instance, so filter, sort and grouping set through one access persist.
    ''' </summary>
    Public ReadOnly Property LCV() As ListCollectionView
      Get
        Return CollectionViewSource.GetDefaultView(AllErrorsWarningsMessages)
      End Get
    End Property
    ''' <summary>
    ''' Counts Error_ entries in the merged list, but decides the format from the Errors list. With
    ''' 3 errors it returns "&lt;TabItem_NullVon&gt; 3 &lt;TabItem_Fehlern&gt;". When Errors is
    ''' empty it returns "0 &lt;TabItem_ErrorHeader&gt;". No change notification is raised for it in
    ''' this class.
    ''' </summary>
    Public ReadOnly Property ErrorsIsCheckedHeader() As String
      Get
        Dim ErrorsTmp = (From x In AllErrorsWarningsMessages Where x.ErrorWarningMessage.StatusFeature.Status = Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Error_).ToList()
        Dim MyErrors As String = $"{Localize.Header.TabItem_NullVon} {ErrorsTmp.Count} {Localize.Header.TabItem_Fehlern}"

        If Errors.Count = 0 Then
          MyErrors = $"{ErrorsTmp.Count} {Localize.Header.TabItem_ErrorHeader}"
        End If
        Return MyErrors
      End Get
    End Property
    ''' <summary>
    ''' The count with the plain error label, used whatever the list contents are.
    ''' </summary>
    Public ReadOnly Property ErrorsIsUncheckedHeader() As String
      Get
        Dim ErrorsTmp = (From x In AllErrorsWarningsMessages Where x.ErrorWarningMessage.StatusFeature.Status = Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Error_).ToList()
        Return $"{ErrorsTmp.Count} {Localize.Header.TabItem_ErrorHeader}"
      End Get
    End Property
    ''' <summary>
    ''' Same rule as the error header, applied to Warning_ entries and the Warnings list.
    ''' </summary>
    Public ReadOnly Property WarningsIsCheckedHeader() As String
      Get
        Dim WarningsTmp = (From x In AllErrorsWarningsMessages Where x.ErrorWarningMessage.StatusFeature.Status = Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Warning_).ToList()
        Dim MyWarnings As String = $"{Localize.Header.TabItem_NullVon} {WarningsTmp.Count} {Localize.Header.TabItem_WarningHeader}"
        If Warnings.Count = 0 Then
          MyWarnings = $"{WarningsTmp.Count} {Localize.Header.TabItem_WarningHeader}"
        End If
        Return MyWarnings
      End Get
    End Property
    Public ReadOnly Property WarningsIsUncheckedHeader() As String
      Get
        Dim WarningsTmp = (From x In AllErrorsWarningsMessages Where x.ErrorWarningMessage.StatusFeature.Status = Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Warning_).ToList()
        Return $"{WarningsTmp.Count} {Localize.Header.TabItem_WarningHeader}"
      End Get
    End Property
    ''' <summary>
    ''' Same rule as the error header, applied to Message entries and the Messages list.
    ''' </summary>
    Public ReadOnly Property MessagesIsCheckedHeader() As String
      Get
        Dim MessagesTmp = (From x In AllErrorsWarningsMessages Where x.ErrorWarningMessage.StatusFeature.Status = Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Message).ToList()
        Dim MyMessages As String = $"{Localize.Header.TabItem_NullVon} {MessagesTmp.Count} {Localize.Header.TabItem_MessageHeader}"
        If Messages.Count = 0 Then
          MyMessages = $"{MessagesTmp.Count} {Localize.Header.TabItem_MessageHeader}"
        End If
        Return MyMessages
      End Get
    End Property
    Public ReadOnly Property MessagesIsUncheckedHeader() As String
      Get
        Dim MessagesTmp = (From x In AllErrorsWarningsMessages Where x.ErrorWarningMessage.StatusFeature.Status = Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Message).ToList()
        Return $"{MessagesTmp.Count} {Localize.Header.TabItem_MessageHeader}"
      End Get
    End Property
#End Region

    Private _Localize As LocalizeCSV
    ''' <summary>
    ''' Resolved lazily, first from VM_CSVFeatures and then from the application resource
    ''' "AppLocalize". It is cached only once found, so a Nothing result is looked up again on the
    ''' next access.
    ''' </summary>
    Public ReadOnly Property Localize As LocalizeCSV
      Get
        If _Localize Is Nothing Then
          If VM_CSVFeatures IsNot Nothing Then
            _Localize = VM_CSVFeatures.Localize
          End If
          If _Localize Is Nothing Then
            _Localize = TryCast(System.Windows.Application.Current.TryFindResource("AppLocalize"), LocalizeCSV)
          End If
        End If
        Return _Localize
      End Get
    End Property

    Private _IsFilterSelected As Boolean
    ''' <summary>
    ''' Kept in step by UpdateIsFilterSelected. It is True while any of the three hide flags is set.
    ''' </summary>
    Public Property IsFilterSelected() As Boolean
      Get
        Return _IsFilterSelected
      End Get
      Set(value As Boolean)
        _IsFilterSelected = value
        Me.OnPropertyChanged("IsFilterSelected")
      End Set
    End Property
    Private _IsHideErrors As Boolean = False
    ''' <summary>
    ''' Setting this reassigns the view's Filter, which makes WPF refresh the view and re-run
    ''' FilteredFeatures for every entry. The same happens for the warning and message flags below.
    ''' </summary>
    Public Property IsHideErrors() As Boolean
      Get
        Return _IsHideErrors
      End Get
      Set(value As Boolean)
        _IsHideErrors = value
        Me.CreateFilteredLCV()
        Me.UpdateIsFilterSelected()
        Me.OnPropertyChanged("IsHideErrors")
      End Set
    End Property
    Private _IsHideWarnings As Boolean = False
    Public Property IsHideWarnings() As Boolean
      Get
        Return _IsHideWarnings
      End Get
      Set(value As Boolean)
        _IsHideWarnings = value
        Me.CreateFilteredLCV()
        Me.UpdateIsFilterSelected()
        Me.OnPropertyChanged("IsHideWarnings")
      End Set
    End Property
    Private _IsHideMessages As Boolean = False
    Public Property IsHideMessages() As Boolean
      Get
        Return _IsHideMessages
      End Get
      Set(value As Boolean)
        _IsHideMessages = value
        Me.CreateFilteredLCV()
        Me.UpdateIsFilterSelected()
        Me.OnPropertyChanged("IsHideMessages")
      End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _SelectedItem As ViewModel_ErrorWarningMessage
    Public Property SelectedItem() As ViewModel_ErrorWarningMessage
      Get
        Return Me._SelectedItem
      End Get
      Set(value As ViewModel_ErrorWarningMessage)
        Me._SelectedItem = value
        OnPropertyChanged("SelectedItem")
      End Set
    End Property
    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _SelectedGroup As ENUM_GROUP_ERROR_WARNING_MESSAGES = ENUM_GROUP_ERROR_WARNING_MESSAGES.AUS

    ''' <summary>
    ''' Starts as AUS, which means ungrouped. Every assignment rebuilds the sort and group
    ''' descriptions.
    ''' </summary>
    Public Property SelectedGroup() As ENUM_GROUP_ERROR_WARNING_MESSAGES
      Get
        Return _SelectedGroup
      End Get
      Set(value As ENUM_GROUP_ERROR_WARNING_MESSAGES)
        _SelectedGroup = value
        Me.CreateGroupedLCV()
        Me.OnPropertyChanged("SelectedGroup")
      End Set
    End Property
    ''' <summary>
    ''' Adds up the three separate lists rather than the merged one. It throws while any of them is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
      Get
        Return Errors.Count + Messages.Count + Warnings.Count
      End Get
    End Property
    Private _Errors As ViewModel_ErrorWarningMessageList
    Public Property Errors() As ViewModel_ErrorWarningMessageList
      Get
        Return _Errors
      End Get
      Set(value As ViewModel_ErrorWarningMessageList)
        _Errors = value
        Me.OnPropertyChanged("Errors")
      End Set
    End Property
    Private _Warnings As ViewModel_ErrorWarningMessageList
    Public Property Warnings() As ViewModel_ErrorWarningMessageList
      Get
        Return _Warnings
      End Get
      Set(value As ViewModel_ErrorWarningMessageList)
        _Warnings = value
        Me.OnPropertyChanged("Warnings")
      End Set
    End Property
    Private _Messages As ViewModel_ErrorWarningMessageList
    Public Property Messages() As ViewModel_ErrorWarningMessageList
      Get
        Return _Messages
      End Get
      Set(value As ViewModel_ErrorWarningMessageList)
        _Messages = value
        Me.OnPropertyChanged("Messages")
      End Set
    End Property


    ''' <summary>
    ''' Clears the existing descriptions first, so switching back to AUS leaves the view unsorted
    ''' and ungrouped. DATEI sorts by File and then ID and groups by File. Those property names must
    ''' exist on the entry type.
    ''' </summary>
    Public Function CreateGroupedLCV() As Boolean
      Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "CreateGroupedLCV")
      CreateGroupedLCV = False
      Try
        If LCV Is Nothing Then
          Return False
        End If
        LCV.GroupDescriptions.Clear()
        LCV.SortDescriptions.Clear()

        Select Case SelectedGroup
          Case ENUM_GROUP_ERROR_WARNING_MESSAGES.AUS
          Case ENUM_GROUP_ERROR_WARNING_MESSAGES.DATEI            ' nach Datei sortieren, dann nach ID
            LCV.SortDescriptions.Add(New SortDescription("File", ListSortDirection.Ascending))
            LCV.SortDescriptions.Add(New SortDescription("ID", ListSortDirection.Ascending))
            Dim groupDescription As New PropertyGroupDescription("File")
            LCV.GroupDescriptions.Add(groupDescription)
        End Select

      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Function

    ''' <summary>
    ''' Assigning the delegate, even the same one, triggers a refresh of the view. That is how the
    ''' hide flags take effect.
    ''' </summary>
    Public Function CreateFilteredLCV() As Boolean
      Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "CreateFilteredLCV")
      CreateFilteredLCV = False
      Try
        If LCV Is Nothing Then
          Return False
        End If
        LCV.Filter = AddressOf FilteredFeatures
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Function

    ''' <summary>
    ''' Resets the flag to False before testing the hide flags, so PropertyChanged is raised twice
    ''' when a filter is active.
    ''' </summary>
    Public Function UpdateIsFilterSelected() As Boolean
      Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "UpdateIsFilterSelected")
      UpdateIsFilterSelected = False
      Try
        IsFilterSelected = False
        If IsHideErrors OrElse IsHideWarnings OrElse IsHideMessages Then
          IsFilterSelected = True
        End If
        Return IsFilterSelected
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Function

    ''' <summary>
    ''' Checks the three side selections in order. If none of them is set, the result stays False
    ''' and the entry is hidden. For example, DY = -5 passes "left only", and DY = 0 also counts as
    ''' left.
    ''' </summary>
    Function FilteredByCarSide(ByVal de As Object) As Boolean
      FilteredByCarSide = False
      Try

        If FeatureAndOprView.IsBothSidesSelected Then
          If LeftFeatures(de) OrElse RightFeatures(de) Then
            FilteredByCarSide = True
          Else
            FilteredByCarSide = False
          End If
        ElseIf FeatureAndOprView.IsLeftSideOnlySelected Then
          FilteredByCarSide = LeftFeatures(de)
        ElseIf FeatureAndOprView.IsRightSideOnlySelected Then
          FilteredByCarSide = RightFeatures(de)
        End If
      Catch ex As Exception
        Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "FilteredByCarSide")
        CustomMessageBox.Show(ex.Message, msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

    End Function

    ''' <summary>
    ''' An object that is not a ViewModel_ErrorWarningMessage throws on the member access and is
    ''' hidden after the dialog. A status whose hide flag is set, or any other status, returns
    ''' False.
    ''' </summary>
    Function FilteredByErrorWarningMessageType(ByVal de As Object) As Boolean
      FilteredByErrorWarningMessageType = False
      Try
        Select Case TryCast(de, ViewModel_ErrorWarningMessage).ErrorWarningMessageStatus
          Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Error_
            If Not IsHideErrors Then Return True
          Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Warning_
            If Not IsHideWarnings Then Return True
          Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Message
            If Not IsHideMessages Then Return True

          Case Else
        End Select
      Catch ex As Exception
        Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "FilteredByErrorWarningMessageType")
        CustomMessageBox.Show(ex.Message, msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Function

    ''' <summary>
    ''' Entries without a linked feature or operation skip the side test. Every entry must pass the
    ''' status test. A warning with DY 10 under "left only" is hidden even though warnings are
    ''' shown.
    ''' </summary>
    Function FilteredFeatures(ByVal de As ViewModel_ErrorWarningMessage) As Boolean
      FilteredFeatures = False
      Dim Additionaldetails As String = String.Empty
      Try
        Dim b1 As Boolean = True
        If de.VM_FeatureAndOperation IsNot Nothing Then
          b1 = FilteredByCarSide(de)
        End If
        Dim b2 = FilteredByErrorWarningMessageType(de)
        If b1 Then
          If b2 Then
            FilteredFeatures = True
          End If
        End If
      Catch ex As Exception
        Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "FilteredFeatures")
        CustomMessageBox.Show($"{ex.Message} {Additionaldetails}", msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Function

    ''' <summary>
    ''' The feature behind the linked feature or operation takes precedence over the entry's own CSV
    ''' feature. Without any feature the entry is not on the left.
    ''' </summary>
    Function LeftFeatures(ByVal de As Object) As Boolean
      LeftFeatures = False
      Dim Additionaldetails As String = String.Empty
      Try
        Dim my_EW_Message As ViewModel_ErrorWarningMessage = TryCast(de, ViewModel_ErrorWarningMessage)
        If my_EW_Message Is Nothing Then
          Return False
        End If
        Dim myFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature = my_EW_Message.CSVFeature
        If my_EW_Message.VM_FeatureAndOperation IsNot Nothing Then
          myFeature = my_EW_Message.VM_FeatureAndOperation.FeatureOrOperation.GetCSVFeature
        End If

        If myFeature IsNot Nothing Then
          If myFeature.DY <= 0 Then    '  Den <= wg. Operationen mit geso kein DY im CSV. wir setzen das DY auf 0 = linke seite
            LeftFeatures = True
          End If
        End If
      Catch ex As Exception
        Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "LeftFeatures")
        CustomMessageBox.Show($"{ex.Message} {Additionaldetails}", msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Function

    ''' <summary>
    ''' DY exactly 0 is never right, so every entry with a feature is on one side only.
    ''' </summary>
    Function RightFeatures(ByVal de As Object) As Boolean
      RightFeatures = False
      Dim Additionaldetails As String = String.Empty
      Try
        Dim my_EW_Message As ViewModel_ErrorWarningMessage = TryCast(de, ViewModel_ErrorWarningMessage)
        If my_EW_Message Is Nothing Then
          Return False
        End If
        Dim myFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature = my_EW_Message.CSVFeature
        If my_EW_Message.VM_FeatureAndOperation IsNot Nothing Then
          myFeature = my_EW_Message.VM_FeatureAndOperation.FeatureOrOperation.GetCSVFeature
        End If

        If myFeature IsNot Nothing Then
          If myFeature.DY > 0 Then
            RightFeatures = True
          End If
        End If
      Catch ex As Exception
        Dim msg As String = String.Format("{0} - {1}", NameOf(ViewModel_ErrorsWarningsMessages), "RightFeatures")
        CustomMessageBox.Show($"{ex.Message} {Additionaldetails}", msg, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

    End Function
    Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId
    Public Property IconSource As System.Windows.Media.ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource
    Private _IsSelected As Boolean
    Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
      Get
        Return Me._IsSelected
      End Get
      Set(ByVal value As Boolean)
        Me._IsSelected = value
        Me.OnPropertyChanged("IsSelected")
      End Set
    End Property
    Private _IsActive As Boolean
    Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
      Get
        Return Me._IsActive
      End Get
      Set(ByVal value As Boolean)
        Me._IsActive = value
        Me.OnPropertyChanged("IsActive")
      End Set
    End Property
    Private _Title As String
    Public Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
      Get
        Return Me._Title
      End Get
      Set(ByVal value As String)
        Me._Title = value
        Me.OnPropertyChanged("Title")
      End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CanClose As Boolean = True
    Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
      Get
        Return Me._CanClose
      End Get
      Set(ByVal value As Boolean)
        Me._CanClose = value
        Me.OnPropertyChanged("CanClose")
      End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsVisible As Boolean = False
    Public Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
      Get
        Return Me._IsVisible
      End Get
      Set(ByVal value As Boolean)
        Me._IsVisible = value
        Me.OnPropertyChanged("IsVisible")
      End Set
    End Property
    Protected _Command_CloseDocument As RelayCommand.RelayCommand
    ''' <summary>
    ''' Created on first access and always executable.
    ''' </summary>
    Public ReadOnly Property Command_CloseDocument As RelayCommand.RelayCommand
      Get
        If _Command_CloseDocument Is Nothing Then
          _Command_CloseDocument = New RelayCommand.RelayCommand(Sub(para As Object) CloseDocument(), Function() True)
        End If
        Return _Command_CloseDocument
      End Get
    End Property


#Region "Clear Filter"
    <Browsable(False)>
    Protected _Command_ClearAllFilter As RelayCommand.RelayCommand
    Public ReadOnly Property Command_ClearAllFilter As RelayCommand.RelayCommand
      Get
        If _Command_ClearAllFilter Is Nothing Then
          _Command_ClearAllFilter = New RelayCommand.RelayCommand(Sub(para As Object) ClearAllFilter(), Function() True)
        End If
        Return _Command_ClearAllFilter
      End Get
    End Property
#End Region

#Region "CommandBeforeClosing - close Tabitem"
    ''' <summary>
    ''' close Tabitem
    ''' </summary>
    Private Sub CloseDocument()
      ' Empties the three lists and removes this pane from the workspace's open files.
      Errors.Clear()
      Me.Messages.Clear()
      Warnings.Clear()
      VM_Workspace._files.Remove(Me)
    End Sub

    ''' <summary>
    ''' clear all filters
    ''' </summary>
    Private Sub ClearAllFilter()
      ' Each setter already refreshes the filter and updates IsFilterSelected, so the view is
      ' refreshed four times. Afterwards every status is visible again, while the side filter
      ' still applies.
      IsHideErrors = False
      IsHideWarnings = False
      IsHideMessages = False
      CreateFilteredLCV()
    End Sub
#End Region


  End Class

End Namespace
