' Holds the ESF entries that the user can mark for tactile or optical writing. The constructor
' reads the entries from an XML file in the user's application-data folder and shares the loaded
' list with the CSV features presenter. It wraps each entry in a
' ViewModel_AvailableESFTactileAndOptical and exposes them through a ListCollectionView grouped by
' Type. Relay commands set or clear the marks for all entries, for the selected group, or for one
' mark column. UpdateAvailableESFViewDependentFromPCDVersion must run once a PCD is connected,
' because it recomputes each entry's optical availability from that PCD's version. The lookup
' methods find an entry by a 2- or 6-character strategy code, and Option Compare Text makes the
' string Select Case tests below ignore case.
Option Compare Text

Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Globalization

Imports Common.CommonEnumerations
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports CommunityToolkit.Mvvm.ComponentModel

Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.BasisKlassen.RelayCommand
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile

Imports CSVToPCDConverter_NS.ViewModel.Services


Namespace ViewModel
<Common.Localization.CSVConverterView.Localize.LocDisplayname("DisplayName_WriteVWToolkitFeatures")>
Public Class ViewModel_AvailableESFsTactileAndOptical
    Inherits SettingsToolViewModel
    ''' <summary>
    ''' This field is Shared, so one service serves every instance. The header getters read it on
    ''' each access, so a service set later also applies to instances that already exist.
    ''' </summary>
    Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()
    Public Shared Sub SetLocalizationService(localizationService As ILocalizationService)
        ' Rejecting Nothing here means the header getters never call through a null service.
        ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
        s_localizationService = localizationService
    End Sub

    ''' <summary>
    ''' Used as the ContentId and as the prefix of message-box titles.
    ''' </summary>
    Private Const ConstClassName As String = "ViewModel_AvailableESFsTactileAndOptical"

    ''' <summary>
    ''' The folder is built from the roaming application-data path plus the Windows Forms company
    ''' and product names. It is evaluated as a field initializer, so it is ready before the
    ''' constructor reads the XML file from it.
    ''' </summary>
    Private ReadOnly DirInfo As New DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\" & System.Windows.Forms.Application.CompanyName & "\" & System.Windows.Forms.Application.ProductName)

    ''' <summary>
    ''' Assigned only by the constructor that takes a presenter. Every entry wrapper receives the
    ''' same FileInfo.
    ''' </summary>
    Private ReadOnly FIAvailableESFs As FileInfo
    ''' <summary>
    ''' Backing list of the grouped view. The column commands and the lookup methods loop over it
    ''' directly. After the parameterless constructor it stays Nothing, so those loops end in their
    ''' catch blocks.
    ''' </summary>
    Private ReadOnly ObservableCollectionAvailableESFTactileAndOptical As ObservableCollection(Of ViewModel_AvailableESFTactileAndOptical)

    Private Property _PropertyToUpdate As Boolean

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CollectionView_AvailableESFOptical As ListCollectionView
    ''' <summary>
    ''' Raising the change notification lets bindings pick up a view that is replaced after
    ''' construction.
    ''' </summary>
    Public Property CollectionView_AvailableESFOptical As ListCollectionView
        Get
            Return _CollectionView_AvailableESFOptical
        End Get
        Set(value As ListCollectionView)
            _CollectionView_AvailableESFOptical = value
            OnPropertyChanged("CollectionView_AvailableESFOptical")
        End Set
    End Property

    Protected _SelectedCollectionViewGroup As CollectionViewGroup
    ''' <summary>
    ''' The group commands act only on the items of this group. While it is Nothing they return
    ''' without changing anything.
    ''' </summary>
    Public Property SelectedCollectionViewGroup As CollectionViewGroup
        Get
            Return _SelectedCollectionViewGroup
        End Get
        Set(value As CollectionViewGroup)
            _SelectedCollectionViewGroup = value
            OnPropertyChanged("SelectedCollectionViewGroup")
        End Set
    End Property

    ''' <summary>
    ''' Leaves every member at its default: nothing is loaded, and no collection, view or presenter
    ''' exists.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The steps run in order inside one Try: load the XML, share it with the presenter, wrap the
    ''' entries, build the grouped view, then set the title, icon and visibility. An exception at
    ''' any step skips all the later ones.
    ''' </summary>
    Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)

        Const ConstMethodName As String = "Sub New()"
        Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, ConstMethodName)
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            ContentId = ConstClassName
            ESFOpticalAvailable = New AvailableESFsOptical
            ObservableCollectionAvailableESFTactileAndOptical = New ObservableCollection(Of ViewModel_AvailableESFTactileAndOptical)

            ' ESFOpticalAvailable ends up as the instance deserialized two lines below, not the
            ' one initialized here.
            ESFOpticalAvailable.InitNew()
            FIAvailableESFs = New IO.FileInfo(DirInfo.FullName & "\" & "DefaultAvailableESFsOptical.xml")
            ' The file name is fixed, so a missing or unreadable DefaultAvailableESFsOptical.xml
            ' throws here. The catch block then shows the message, and the view, title and icon
            ' are never set.
            ESFOpticalAvailable = AvailableESFsOptical.XmlDeserialize(FIAvailableESFs.FullName)

            CSVFeaturesPresenter = _CSVFeaturesPresenter
            ' The presenter is dereferenced here, so a Nothing argument throws and ends in the
            ' catch block before the null check below.
            WorkspacePresenter = CSVFeaturesPresenter.VM_AvalonWorkspace
            If CSVFeaturesPresenter IsNot Nothing AndAlso CSVFeaturesPresenter.CSVFeatures IsNot Nothing Then
                ' After this assignment the presenter's CSVFeatures holds the same
                ' AvailableESFsOptical object that this view model wraps.
                CSVFeaturesPresenter.CSVFeatures.AvailableESFsOptical = ESFOpticalAvailable
            End If

            ' Creates one wrapper per loaded entry, in file order. Each wrapper gets this view
            ' model as its owner, its entry and the source file.
            For Each AvailableESFOptical As AvailableESF In ESFOpticalAvailable
                ObservableCollectionAvailableESFTactileAndOptical.Add(New ViewModel_AvailableESFTactileAndOptical(Me, AvailableESFOptical, FIAvailableESFs))
            Next

            ' No sort is set, so the groups appear in the order in which each Type value first
            ' occurs in the file.
            CollectionView_AvailableESFOptical = New ListCollectionView(ObservableCollectionAvailableESFTactileAndOptical)
            Dim GroupDescription As New PropertyGroupDescription() With {.PropertyName = "Type"}
            CollectionView_AvailableESFOptical.GroupDescriptions.Add(GroupDescription)
            Title = "ESF"
            ' Pack URI for an image resource compiled into the CSVToPCDConverter assembly.
            Dim Bitmap As New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/ESF.png"))
            IconSource = Bitmap

            ' IsVisible is set to True only for the three listed ENUM_COMPANIES values, including
            ' notset. Any other value keeps whatever the base class holds.
            Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                Case ENUM_COMPANIES.notset, ENUM_COMPANIES.BMWDECZ, ENUM_COMPANIES.BMWDEDM
                    IsVisible = True
            End Select
        Catch ex As Exception
            ' The error is shown, not rethrown, so the caller always gets an object, which may be
            ' only partly initialized.
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub


    ''' <summary>
    ''' Source of the CSV features, the settings, the workspace, the localization and the current
    ''' PCD version used throughout this class.
    ''' </summary>
    Protected _CSVFeaturesPresenter As ViewModel_CSVFeatures
    Public Property CSVFeaturesPresenter As ViewModel_CSVFeatures
        Get
            Return _CSVFeaturesPresenter
        End Get
        Set(value As ViewModel_CSVFeatures)
            _CSVFeaturesPresenter = value
            OnPropertyChanged("CSVFeaturesPresenter")
        End Set
    End Property

    Protected _WorkspacePresenter As ViewModel_Workspace
    Public Property WorkspacePresenter As ViewModel_Workspace
        Get
            Return _WorkspacePresenter
        End Get
        Set(value As ViewModel_Workspace)
            _WorkspacePresenter = value
            OnPropertyChanged("WorkspacePresenter")
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when no workspace is set. Callers that go straight on to VM_PCD.PCD then
    ''' throw into their own catch blocks.
    ''' </summary>
    Public ReadOnly Property VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
        Get
            If WorkspacePresenter IsNot Nothing Then
                Return WorkspacePresenter.VM_PCD
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Delegates to the presenter, so it throws while the presenter is Nothing.
    ''' </summary>
    Public ReadOnly Property Localize() As LocalizeCSV
        Get
            Return CSVFeaturesPresenter.Localize
        End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _ESFOpticalAvailable As AvailableESFsOptical
    <Browsable(False)>
    Public Property ESFOpticalAvailable() As AvailableESFsOptical
        Get
            Return _ESFOpticalAvailable
        End Get
        Set(value As AvailableESFsOptical)
            _ESFOpticalAvailable = value
            OnPropertyChanged("ESFOpticalAvailable")
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsESFOpticalSupportedByPCD As Boolean
    <Browsable(False)>
    Public Property IsESFOpticalSupportedByPCD As Boolean
        Get
            Return _IsESFOpticalSupportedByPCD
        End Get
        Set(value As Boolean)
            _IsESFOpticalSupportedByPCD = value
            OnPropertyChanged("IsESFOpticalSupportedByPCD")
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property MenuItem_MarkAll_Header As String
        Get
            ' The text is looked up on every get rather than cached.
            Return s_localizationService.GetString("MenuItem_MarkAll_Header")
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property MenuItem_UnmarkAll_Header As String
        Get
            Return s_localizationService.GetString("MenuItem_UnmarkAll_Header")
        End Get
    End Property

    ''' <summary>
    ''' Walks the presenter's execution-order list and reads each entry's strategy name. ReturnValue
    ''' is never changed, so the result is False in every path.
    ''' </summary>
    Private Function UpdateViewModel(ByVal sMST As String, ByVal Value As Boolean) As Boolean
        Dim ReturnValue As Boolean = False
        Dim VMFeatureAndOperation As ViewModel_FeatureAndOperation = Nothing
        Try
            ' Returns False when the presenter or its execution-order list is missing.
            If _CSVFeaturesPresenter Is Nothing OrElse _CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder Is Nothing Then
                Return False
            End If
            Dim mListCollectionView As ListCollectionView = _CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
            For Each VMFeatureAndOperation In mListCollectionView
                Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(VMFeatureAndOperation.VM, ViewModel_CSVFeature)
                Dim VM_CSVOPR As ViewModel_CSV_OPR = TryCast(VMFeatureAndOperation.VM, ViewModel_CSV_OPR)
                If VM_CSVFeature IsNot Nothing Then
                    Dim sTmpMST As String = VM_CSVFeature.VM_CSV_MST.StrategyName
                End If
                If VM_CSVOPR IsNot Nothing AndAlso VM_CSVOPR.OPR.CSVFeature.MST IsNot Nothing Then
                    Dim sTmpMST As String = VM_CSVOPR.OPR.CSVFeature.MST.StrategyName
                End If
            Next VMFeatureAndOperation
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_SupportedTKFeatures - " & "UpdateViewModel()   " & VMFeatureAndOperation.ID, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Wraps the FindByMP result in a new ClsWriteMode, so the result is never Nothing, although
    ''' its item can be.
    ''' </summary>
    Public Function GetWriteMode(ByVal MP As String) As ClsWriteMode
        GetWriteMode = New ClsWriteMode

        GetWriteMode.AvailableESFOpticalItem = FindByMP(MP)
    End Function

    Public Function FindByMP(ByVal MP As String) As AvailableESF
        ' This new empty entry is the result only if the lookup below throws. If the lookup
        ' returns Nothing, the result is Nothing.
        FindByMP = New AvailableESF
        Try
            FindByMP = ESFOpticalAvailable.FindByMP(MP)
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_AvailableESFsTactileAndOptical - " & "FindByMP()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Returns the IsMarked value of the first wrapper whose MP equals the normalized code. It
    ''' returns False for an unsupported length, when nothing matches, or on an exception, such as a
    ''' Nothing sMST reaching .Length.
    ''' </summary>
    Public Function IsCheckedToWriteAsESFOptical(ByVal sMST As String) As Boolean
        Dim ReturnValue As Boolean = False
        Try
            Dim sTmpMST As String = String.Empty

            'Mst (Strategiebezeichnung) kann 2 oder 6 Zeichen umfassen.
            Select Case sMST.Length
                Case 2
                    sTmpMST = sMST
                Case 6
                    ' Only the last two characters of a 6-character code are compared. For
                    ' example, "XXXXAB" becomes "AB".
                    sTmpMST = sMST.Substring(4, 2)
                Case Else
                    Return False
            End Select


            For Each VMAvailableESFTactile As ViewModel_AvailableESFTactileAndOptical In ObservableCollectionAvailableESFTactileAndOptical
                ' String.Equals compares ordinally, so this match is case-sensitive even though
                ' Option Compare Text is set. If several entries share an MP, the first one wins.
                If String.Equals(sTmpMST, VMAvailableESFTactile.MP) Then
                    Return VMAvailableESFTactile.IsMarked
                End If
            Next VMAvailableESFTactile

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_AvailableESFsTactile - " & "IsCheckedToWriteAsTKFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Clears IsMarked on every wrapper. No return value is assigned, so the result is always
    ''' False.
    ''' </summary>
    Public Function ResetToFalse() As Boolean
        Dim ReturnValue As Boolean = False

        Try
            For Each VMAvailableESFTactile As ViewModel_AvailableESFTactileAndOptical In ObservableCollectionAvailableESFTactileAndOptical
                VMAvailableESFTactile.IsMarked = False
            Next VMAvailableESFTactile
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_AvailableESFsTactile - " & "ResetToFalse()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Function
    ''' <summary>
    ''' Sets IsMarked on every wrapper. The result is always False, because nothing assigns it.
    ''' </summary>
    Public Function SetToTrue() As Boolean
        Dim ReturnValue As Boolean = False
        Try
            For Each VMAvailableESFTactile As ViewModel_AvailableESFTactileAndOptical In ObservableCollectionAvailableESFTactileAndOptical
                VMAvailableESFTactile.IsMarked = True
            Next VMAvailableESFTactile
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_SupportedTKFeatures - " & "SetToTrue()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Function
    ''' <summary>
    ''' Returns the first wrapper whose MP equals the code. It returns Nothing when no wrapper
    ''' matches or when an exception is caught.
    ''' </summary>
    Public Function Get_VMAvailableESF(ByVal sMST As String) As ViewModel_AvailableESFTactileAndOptical
        Const ConstMethodName As String = "Get_VMAvailableESF"
        Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, ConstMethodName)
        Get_VMAvailableESF = Nothing
        Try
            Dim sTmpMST As String = sMST
            ' Unlike IsCheckedToWriteAsESFOptical, a code of any length other than 6 is compared
            ' unchanged, so a 3-character code simply finds no match.
            If sMST.Length = 6 Then
                sTmpMST = sMST.Substring(4)
            End If

            For Each VMAvailableESF As ViewModel_AvailableESFTactileAndOptical In ObservableCollectionAvailableESFTactileAndOptical
                If String.Equals(VMAvailableESF.MP, sTmpMST) Then
                    Return VMAvailableESF
                End If
            Next VMAvailableESF
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes, from the connected PCD's version, whether the PCD supports optical ESF and which
    ''' entries are optically available. No return type is declared, so it returns an Object, which
    ''' is False in every path.
    ''' </summary>
    Public Function UpdateAvailableESFViewDependentFromPCDVersion()

        Const ConstMethodName As String = "UpdateAvailableESFViewDependentFromPCDVersion"
        Dim MethodName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, ConstMethodName)

        UpdateAvailableESFViewDependentFromPCDVersion = False
        Try
            ' The first support check uses the presenter's CurrentPCDVersion: a file major part of
            ' 2019 or higher sets the flag.
            If CSVFeaturesPresenter.CurrentPCDVersion IsNot Nothing AndAlso CSVFeaturesPresenter.CurrentPCDVersion.PcdFileVersionInfo IsNot Nothing AndAlso CSVFeaturesPresenter.CurrentPCDVersion.PcdFileVersionInfo.FileMajorPart >= 2019 Then
                IsESFOpticalSupportedByPCD = True
            End If
            ' If no PCD is connected, the method stops here and the availability flags are left
            ' untouched. A Nothing VM_PCD throws here instead and reaches the catch block.
            If VM_PCD.PCD Is Nothing Then
                Return False
            End If
            'Hier wird für PCD Labormaschine 2017 so informiert
            'Für PCD 2018.2, 29.10.2019

            'Gibt es eine neue RIA in PCDTK? Das Thema kam die Tage mit einem Lizenzpartner auf, der neue OP10 MB nutzen möchte. Hintergrund scheint in der geht es mit dem Lizenzserver, richtig-?
            'Grundsätzlich sollte es nach unseren Release-Lieferungen funktionieren (2017 sollte, 2018.2 funktioniert). Sollte sein Kunde Lizenzen von vor 2016 nutzen, könnte es u.U. sein, dass der Server nicht aktualisiert wurde und das führt 
            'dann zu vorgenanntem Fehlverhalten. Könnte ich mir vorstellen, wenn sein Kunde auf 2018.2 upgradet, dass die Lizenzen automatisch aktualisiert werden. Sollte aber bei einem Wechsel von 2017 auf 2018.2 vorher 
            'überprüft und angesprochen werden.


            If VM_PCD.PCD.MajorVersion = 13 Then
                'In der Version 2013.3 ist noch nicht unterstützt
                If VM_PCD.PCD.MinorVersion = 2 Then
                    ' For major version 13, only minor version 2 counts as supported. Any other
                    ' 13.x leaves the flag as it was.
                    IsESFOpticalSupportedByPCD = True
                End If
            ElseIf VM_PCD.PCD.MajorVersion >= 14 Then
                ' Any major version of 14 or higher counts as supported.
                IsESFOpticalSupportedByPCD = True
            End If

            ESFOpticalAvailable.InitNew()
            For Each VMAvailableESF As ViewModel_AvailableESFTactileAndOptical In ObservableCollectionAvailableESFTactileAndOptical
                ' Every entry is cleared first, so the result depends only on the current version
                ' and not on earlier calls. Major versions below 13 leave every entry unavailable.
                VMAvailableESF.IsAvailableOptical = False
                If VM_PCD.PCD.MajorVersion = 13 Then
                    'Etwas blöd von PCDMIS gelöst
                    Select Case VMAvailableESF.MP
                        ' Major 13 enables these 11 codes. Because of Option Compare Text, this
                        ' Select Case matches MP values case-insensitively.
                        Case "AA", "AC", "BA", "BF", "BK", "CA", "DG", "EG", "GA", "LC", "LD"
                            VMAvailableESF.IsAvailableOptical = True
                    End Select
                ElseIf VM_PCD.PCD.MajorVersion = 14 Then
                    'Etwas blöd von PCDMIS gelöst
                    Select Case VMAvailableESF.MP
                        ' Major 14 enables these 18 codes, which include all 11 codes of major 13.
                        Case "AA", "AC", "BA", "BD", "BF", "BH", "BK", "BM", "BN", "BP", "CA", "CB", "DG", "EG", "GA", "LB", "LC", "LD"
                            VMAvailableESF.IsAvailableOptical = True
                    End Select
                    ' Version 14.2 adds 8 more codes. For example, "HA" is available on 14.2 but
                    ' not on 14.1, where only the list above is checked.
                    If VM_PCD.PCD.MajorVersion = 14 AndAlso VM_PCD.PCD.MinorVersion = 2 Then
                        Select Case VMAvailableESF.MP
                            Case "DH", "EH", "GB", "HA", "HB", "IG", "IH", "LA"
                                VMAvailableESF.IsAvailableOptical = True
                        End Select
                    End If
                ElseIf VM_PCD.PCD.MajorVersion >= 15 Then
                    With VMAvailableESF
                        Select Case .MP
                            ' Major 15 and higher enable 27 codes: the 18 from major 14, the 8
                            ' added by 14.2, and "LE".
                            Case "AA", "AC", "BA", "BD", "BF", "BH", "BK", "BM", "BN", "BP", "CA", "CB", "DG", "DH", "EG", "EH", "GA", "GB", "HA", "HB", "IG", "IH", "LA", "LB", "LC", "LD", "LE"
                                .IsAvailableOptical = True
                        End Select
                    End With
                End If

                'Erg. 19.09.2023 OP13K03N10
                If VM_PCD.PCD.MajorVersion >= 18 Then
                    ' This check is separate from the chain above, so major 18 and higher get the
                    ' 27 codes of the 15+ branch plus these 6.
                    With VMAvailableESF
                        Select Case .MP
                            Case "CD", "DI", "EI", "GD", "HD", "II"
                                .IsAvailableOptical = True
                        End Select
                    End With
                End If
            Next VMAvailableESF


            Dim VM_PCDInfo As Common.PCDInfo.ClsPCDInfo
            VM_PCDInfo = Nothing
            ' Uses the PCDInfo cached on VM_PCD if there is one. Otherwise it builds a local one
            ' from the PCD's full path without storing it back.
            If VM_PCD.PCDInfo IsNot Nothing Then
                VM_PCDInfo = VM_PCD.PCDInfo
            Else
                VM_PCDInfo = New Common.PCDInfo.ClsPCDInfo(VM_PCD.PCD.FullName)
            End If
            Dim IsPCDVersionLargerThan2022 As Boolean = False
            ' This threshold is compared against the file version's major part, not against the
            ' PCD MajorVersion tested above.
            If VM_PCDInfo.PcdFileVersionInfo.FileMajorPart >= 2022 Then
                IsPCDVersionLargerThan2022 = True
            End If
            Dim VMAvailableESFTactile As ViewModel_AvailableESFTactileAndOptical
            ' Single requires exactly one wrapper whose ESF.ID is "BD". This matches on ESF.ID,
            ' not MP, and compares case-sensitively. Zero or several matches throw, which shows
            ' the message box and leaves the tactile flags unchanged.
            VMAvailableESFTactile = ObservableCollectionAvailableESFTactileAndOptical _
                      .Where(Function(x) String.Equals(x.ESF.ID, "BD")) _
                      .Single()
            ' Below 2022, the "BD" entry loses its tactile mark and tactile availability. At 2022
            ' or higher they keep their current values rather than being set to True.
            If Not IsPCDVersionLargerThan2022 Then
                VMAvailableESFTactile.IsMarkedTactile = False
                VMAvailableESFTactile.IsAvailableTactile = False
            End If
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Each command is created on the first get and cached, and its CanExecute always returns True.
    ''' </summary>
    Private _Command_MarkAll As RelayCommand
    Public ReadOnly Property Command_MarkAll() As RelayCommand
        Get
            If _Command_MarkAll Is Nothing Then
                _Command_MarkAll = New RelayCommand(Sub(Parameter)
                                                        Try
                                                            If CollectionView_AvailableESFOptical Is Nothing Then Return

                                                            ' Enumerating the collection view yields every
                                                            ' wrapper in view order, because no filter is set on
                                                            ' it. Both marks are set for each one.
                                                            For Each VM_AvailableESF As ViewModel_AvailableESFTactileAndOptical In CollectionView_AvailableESFOptical
                                                                VM_AvailableESF.IsMarkedTactile = True
                                                                VM_AvailableESF.IsMarkedOptical = True

                                                            Next VM_AvailableESF
                                                        Catch ex As Exception
                                                            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Command_MarkAll()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                        End Try
                                                    End Sub, Function() True)
            End If
            Return _Command_MarkAll
        End Get
    End Property

    Private _Command_UnmarkAll As RelayCommand
    Public ReadOnly Property Command_UnmarkAll() As RelayCommand
        Get
            If _Command_UnmarkAll Is Nothing Then
                _Command_UnmarkAll = New RelayCommand(Sub(Parameter)
                                                          Try
                                                              If CollectionView_AvailableESFOptical Is Nothing Then Return

                                                              ' Mirrors Command_MarkAll, clearing both marks of
                                                              ' every wrapper in the view.
                                                              For Each VM_AvailableESF As ViewModel_AvailableESFTactileAndOptical In CollectionView_AvailableESFOptical
                                                                  VM_AvailableESF.IsMarkedTactile = False
                                                                  VM_AvailableESF.IsMarkedOptical = False
                                                              Next VM_AvailableESF
                                                          Catch ex As Exception
                                                              Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Command_UnmarkAll()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                          End Try
                                                      End Sub, Function() True)
            End If
            Return _Command_UnmarkAll
        End Get
    End Property

    Private _Command_MarkGroup As RelayCommand
    Public ReadOnly Property Command_MarkGroup() As RelayCommand
        Get
            If _Command_MarkGroup Is Nothing Then
                _Command_MarkGroup = New RelayCommand(Sub(Parameter)
                                                          Try
                                                              If SelectedCollectionViewGroup Is Nothing Then Return

                                                              ' The view has a single group description, so the
                                                              ' group's Items are wrappers and not subgroups. Both
                                                              ' marks are set for each.
                                                              For Each VM_AvailableESF As ViewModel_AvailableESFTactileAndOptical In SelectedCollectionViewGroup.Items
                                                                  VM_AvailableESF.IsMarkedTactile = True
                                                                  VM_AvailableESF.IsMarkedOptical = True
                                                              Next VM_AvailableESF
                                                          Catch ex As Exception
                                                              Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Command_MarkGroup()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                          End Try
                                                      End Sub, Function() True)
            End If
            Return _Command_MarkGroup
        End Get
    End Property
    Private _Command_MarkGroupTactile As RelayCommand
    Public ReadOnly Property Command_MarkGroupTactile() As RelayCommand
        Get
            If _Command_MarkGroupTactile Is Nothing Then
                _Command_MarkGroupTactile = New RelayCommand(Sub(Parameter)
                                                                 Try
                                                                     If SelectedCollectionViewGroup Is Nothing Then Return

                                                                     For Each VM_AvailableESF As ViewModel_AvailableESFTactileAndOptical In SelectedCollectionViewGroup.Items
                                                                         ' Sets only the tactile mark of the selected group's
                                                                         ' items and leaves the optical marks as they are.
                                                                         VM_AvailableESF.IsMarkedTactile = True
                                                                     Next VM_AvailableESF
                                                                 Catch ex As Exception
                                                                     Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Command_MarkGroupTactile", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                 End Try
                                                             End Sub, Function() True)
            End If
            Return _Command_MarkGroupTactile
        End Get
    End Property
    Private _Command_MarkGroupOptical As RelayCommand
    Public ReadOnly Property Command_MarkGroupOptical() As RelayCommand
        Get
            If _Command_MarkGroupOptical Is Nothing Then
                _Command_MarkGroupOptical = New RelayCommand(Sub(Parameter)
                                                                 Try
                                                                     If SelectedCollectionViewGroup Is Nothing Then Return

                                                                     For Each VM_AvailableESF As ViewModel_AvailableESFTactileAndOptical In SelectedCollectionViewGroup.Items
                                                                         ' Sets only the optical mark of the selected group's
                                                                         ' items and leaves the tactile marks as they are.
                                                                         VM_AvailableESF.IsMarkedOptical = True
                                                                     Next VM_AvailableESF
                                                                 Catch ex As Exception
                                                                     Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Command_MarkGroupOptical", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                 End Try
                                                             End Sub, Function() True)
            End If
            Return _Command_MarkGroupOptical
        End Get
    End Property

    Private _Command_UnmarkGroup As RelayCommand
    Public ReadOnly Property Command_UnmarkGroup() As RelayCommand
        Get
            If _Command_UnmarkGroup Is Nothing Then
                _Command_UnmarkGroup = New RelayCommand(Sub(Parameter)
                                                            Try
                                                                If SelectedCollectionViewGroup Is Nothing Then Return

                                                                ' Clears both marks, but only for the items of the
                                                                ' selected group.
                                                                For Each VM_AvailableESF As ViewModel_AvailableESFTactileAndOptical In SelectedCollectionViewGroup.Items
                                                                    VM_AvailableESF.IsMarkedTactile = False
                                                                    VM_AvailableESF.IsMarkedOptical = False
                                                                Next VM_AvailableESF
                                                            Catch ex As Exception
                                                                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Command_UnmarkGroup()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                            End Try
                                                        End Sub, Function() True)
            End If
            Return _Command_UnmarkGroup
        End Get
    End Property

    Private _Command_MarkColumnTactile As RelayCommand
    Public ReadOnly Property Command_MarkColumnTactile() As RelayCommand
        Get
            If _Command_MarkColumnTactile Is Nothing Then
                _Command_MarkColumnTactile = New RelayCommand(Sub(Parameter)
                                                                  Try
                                                                      ' Iterates the backing collection rather than the
                                                                      ' view and sets only the tactile column, so it needs
                                                                      ' no null check on the view.
                                                                      For Each VM_AvailableESF As ViewModel_AvailableESFTactileAndOptical In ObservableCollectionAvailableESFTactileAndOptical
                                                                          VM_AvailableESF.IsMarkedTactile = True
                                                                      Next VM_AvailableESF
                                                                  Catch ex As Exception
                                                                      Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Command_MarkColumnTactile", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                  End Try
                                                                  Return
                                                              End Sub, Function() True)
            End If
            Return _Command_MarkColumnTactile
        End Get
    End Property

    Private _Command_MarkColumnOptical As RelayCommand
    Public ReadOnly Property Command_MarkColumnOptical() As RelayCommand
        Get
            If _Command_MarkColumnOptical Is Nothing Then
                _Command_MarkColumnOptical = New RelayCommand(Sub(Parameter)
                                                                  Try
                                                                      ' Same as Command_MarkColumnTactile, but sets only
                                                                      ' the optical column.
                                                                      For Each VM_AvailableESF As ViewModel_AvailableESFTactileAndOptical In ObservableCollectionAvailableESFTactileAndOptical
                                                                          VM_AvailableESF.IsMarkedOptical = True
                                                                      Next VM_AvailableESF
                                                                  Catch ex As Exception
                                                                      Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Command_MarkColumnOptical", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                  End Try
                                                                  Return
                                                              End Sub, Function() True)
            End If
            Return _Command_MarkColumnOptical
        End Get
    End Property

    ''' <summary>
    ''' Handle of the one-second polling timer. It stays enabled until UpdateViewOnFirstPCDConnect
    ''' sees a qualifying PCD version.
    ''' </summary>
    Private DispatcherTimer_UpdateViewOnFirstPCDConnect As ViewModel.Services.IUITimerHandle

    Private Sub StartDispatcherTimer_UpdateESFViewOnFirstPCDConnect()
        ' Creates a timer that calls UpdateViewOnFirstPCDConnect every second, then enables it so
        ' the polling starts.
        DispatcherTimer_UpdateViewOnFirstPCDConnect = _
             CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.CreateTimer(
                 New TimeSpan(0, 0, 0, 1), AddressOf UpdateViewOnFirstPCDConnect)

        DispatcherTimer_UpdateViewOnFirstPCDConnect.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Runs on each timer tick. Every early return leaves the timer enabled, so the check repeats a
    ''' second later until a PCD is connected and its version can be read.
    ''' </summary>
    Private Sub UpdateViewOnFirstPCDConnect()

        Const ConstMethodName As String = "UpdateViewOnFirstPCDConnect"
        Dim MethodName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ViewModel_Workspace", ConstMethodName)

        Try
            'Wenn PCD connectet ist
            If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing Then Return

            If VM_PCD.PCDInfo Is Nothing Then
                ' Unlike the version method, this stores the newly built PCDInfo on VM_PCD, so
                ' later readers reuse it.
                VM_PCD.PCDInfo = New Common.PCDInfo.ClsPCDInfo(VM_PCD.PCD.FullName)
            End If

            If VM_PCD.PCDInfo.PcdFileVersionInfo Is Nothing Then Return


            Dim MajorPart As Integer = VM_PCD.PCDInfo.PcdFileVersionInfo.FileMajorPart
            Dim MinorPart As Integer = VM_PCD.PCDInfo.PcdFileVersionInfo.FileMinorPart

            If String.IsNullOrEmpty(MajorPart) OrElse String.IsNullOrEmpty(MinorPart) Then Return

            Dim dMajorPart As Double = MajorPart
            Dim dMinorPart As Double = MinorPart

            ' A file major part below 2021 keeps the timer running. For example, 2020 returns
            ' here, while 2021 or higher goes on to disable the timer.
            If dMajorPart < 2021 Then Return

            If dMajorPart = 2021 And dMinorPart = 2 Then
                Stop
            End If

            ' The timer is disabled only on this path, so the one-time update happens once a PCD
            ' of file version 2021 or higher is seen.
            DispatcherTimer_UpdateViewOnFirstPCDConnect.IsEnabled = False
            ' Asks WPF to re-evaluate CanExecute for the bound commands, so their enabled state
            ' reflects the newly connected PCD.
            CommandManager.InvalidateRequerySuggested()
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Shadows the base property to raise a change notification on set, while the value itself
    ''' stays in the base class. A set made through a base-class reference goes to the base property
    ''' and skips this notification.
    ''' </summary>
    Public Shadows Property IsVisible As Boolean
        Get
            Return MyBase.IsVisible
        End Get
        Set(value As Boolean)
            MyBase.IsVisible = value
            OnPropertyChanged("IsVisible")
        End Set
    End Property

End Class
End Namespace
