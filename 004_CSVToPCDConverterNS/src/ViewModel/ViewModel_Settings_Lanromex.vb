' Exposes the converter's import and export settings as localized, categorized properties for a
' property grid. Getters read from the shared ViewModel_Settings held in SettingsPresenter.
' Setters write there and raise PropertyChanged, and many also copy the value into
' CSVFeatures.CSVSettings of the ViewModel_CSVFeatures parent passed to the constructor. Setting
' DimensionTolerance also walks every feature of that parent and rewrites tolerance limits that
' still follow the default. Properties dereference SettingsPresenter and _VM_CSVFeatures without
' checks, so the constructor must have assigned both before the grid reads or writes anything.
Imports CSVToPCDConverter_NS.ViewModel
Imports System.ComponentModel
Imports System.Windows.Media.Imaging
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.Localization.CSVConverterView.Localize
Imports Common.WpfCustomControlLib.SimplePropertyGrid
Imports WindowDialogServices

Namespace ViewModel

    ''' <summary>
    ''' RefreshProperties.All asks property browsers to re-query every property after any one
    ''' changes, so values derived from others, such as IPDFileNameShort, are shown again.
    ''' </summary>
    <LocDisplayname("Displayname_ImportSettings")>
    <RefreshProperties(RefreshProperties.All)>
    Public Class ViewModel_Settings_Lanromex
        Inherits SettingsToolViewModel

#Region "Constructor"

        ''' <summary>
        ''' Prefixes the captions of error dialogs and doubles as the ContentId of this pane.
        ''' </summary>
        Private Const ConstClassName As String = "ViewModel_Settings_Lanromex"

        ''' <summary>
        ''' Public and assigned only in the constructor; nearly every property reads or writes
        ''' through it, so it must not be Nothing when the grid binds.
        ''' </summary>
        Public SettingsPresenter As ViewModel_Settings

        ''' <summary>
        ''' Fields are assigned before anything that can throw. If parent is Nothing, the Title line
        ''' fails after the icon is set, the error is shown in a dialog and not rethrown, and
        ''' ContentId and AutoHideMinWidth stay unset.
        ''' </summary>
        Public Sub New(ByRef VM_Settings As ViewModel_Settings, ByRef parent As ViewModel_CSVFeatures)
            Dim sMethodeName As String = $"{ConstClassName} - Sub New()"

            Try
                _VM_CSVFeatures = parent

                SettingsPresenter = VM_Settings
                ' Pack URI pointing to the Settings.png resource compiled into the
                ' CSVToPCDConverter assembly.
                Dim bitmapImage As New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Settings.png"))
                Me.IconSource = bitmapImage
                Me.Title = parent.Localize.Title.Einstellungen
                Me.ContentId = ConstClassName
                Me.AutoHideMinWidth = 300
            Catch ex As Exception
                ' The caption names the class and constructor, so the user can tell which step of
                ' setup failed.
                DialogService.ShowError(ex.Message, sMethodeName)
            End Try
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Plain auto-property, not stored in SettingsPresenter and not shown in the grid.
        ''' </summary>
        <Browsable(False)>
        Public Property Name As String
        <Browsable(False)>
        Public ReadOnly Property CSVSettings As oCSVSettings
            Get
                ' Reads SettingsPresenter's copy, while many setters below also write the parent's
                ' CSVFeatures.CSVSettings; keep both paths in mind when adding a setting.
                Return SettingsPresenter.CSVSettings
            End Get
        End Property


        ''' <summary>
        ''' Hidden from debugger windows; callers reach it through the read-only VM_CSVFeatures.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_CSVFeatures As ViewModel_CSVFeatures
        <Browsable(False)>
        Public ReadOnly Property VM_CSVFeatures() As ViewModel_CSVFeatures
            Get
                Return _VM_CSVFeatures
            End Get
        End Property


        <LocCategory("Displayname_Company")>
        <LocDisplayname("Displayname_Company")>
        <LocDescription("Description_Company")>
        Public Property Firma As ENUM_COMPANIES
            Get
                Return SettingsPresenter.Firma
            End Get
            Set(value As ENUM_COMPANIES)

                ' The parent's settings are written before SettingsPresenter, and the notification
                ' is raised only after both hold the new value.
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Firma = value

                SettingsPresenter.Firma = value
                OnPropertyChanged(NameOf(Firma))
            End Set
        End Property

#Region "Category_Others"

        <LocCategory("Category_Others")>
        <LocDisplayname("Displayname_IsAutoLoadCSV")>
        <LocDescription("Description_IsAutoLoadCSV")>
        Public Property IsAutoLoadCSV As Boolean
            Get
                Return SettingsPresenter.IsAutoLoadCSV
            End Get
            Set(value As Boolean)
                ' Stored only in SettingsPresenter, not copied to the parent's CSVSettings. Like
                ' most setters here, it raises PropertyChanged on every assignment, even when the
                ' value is unchanged.
                SettingsPresenter.IsAutoLoadCSV = value
                OnPropertyChanged(NameOf(IsAutoLoadCSV))
            End Set
        End Property

        <LocCategory("Category_Others")>
        <LocDisplayname("Displayname_IsAttachedPPVisible")>
        <LocDescription("Description_IsAttachedPPVisible")>
        <Browsable(False)>
        Public Property IsAttachedPPVisible As Boolean
            Get
                Return SettingsPresenter.IsAttachedPPVisible
            End Get
            Set(value As Boolean)
                SettingsPresenter.IsAttachedPPVisible = value
                OnPropertyChanged(NameOf(IsAttachedPPVisible))
            End Set
        End Property

        <LocCategory("Category_Others")>
        <LocDisplayname("Displayname_IsShowXYZCoordColumn")>
        <LocDescription("Description_IsShowXYZCoordColumn")>
        Public Property IsShowXYZCoordColumn As Boolean
            Get
                Return SettingsPresenter.IsShowXYZCoordColumn
            End Get
            Set(value As Boolean)
                SettingsPresenter.IsShowXYZCoordColumn = value
                OnPropertyChanged(NameOf(IsShowXYZCoordColumn))
            End Set
        End Property
#End Region

#Region "Category_Elemente"

        ''' <summary>
        ''' Hidden full path; the grid shows the derived IPDFileNameShort instead.
        ''' </summary>
        <Browsable(False)>
        <[ReadOnly](True)>
        Public Overridable Property IPDFileName As String
            Get
                Return SettingsPresenter.IPDFileName
            End Get
            Set(value As String)
                SettingsPresenter.IPDFileName = value
                ' IPDFileNameShort is computed from this value, so it is notified too, or the grid
                ' would keep the old file name.
                OnPropertyChanged(NameOf(IPDFileNameShort))
                OnPropertyChanged(NameOf(IPDFileName))
            End Set
        End Property
        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_IPDFile")>
        <LocDescription("Description_IPDFile")>
        <[ReadOnly](True)>
        Public Overridable ReadOnly Property IPDFileNameShort As String
            Get
                ' Null or empty paths fall through and are returned as stored. Otherwise only the
                ' name part is returned, e.g. "C:\data\part.ipd" gives "part.ipd"; FileInfo only
                ' parses the path, so the file does not have to exist.
                If Not String.IsNullOrEmpty(SettingsPresenter.IPDFileName) Then
                    Dim oFileInfo = New IO.FileInfo(SettingsPresenter.IPDFileName)
                    If Not oFileInfo Is Nothing Then
                        Return oFileInfo.Name
                    End If
                End If

                Return SettingsPresenter.IPDFileName
            End Get
        End Property

        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_AddTips")>
        <LocDescription("Description_AddTips")>
        Public Property IsWriteTip As Boolean
            Get
                Return SettingsPresenter.IsWriteTip
            End Get
            Set(value As Boolean)
                ' Here SettingsPresenter is written before the parent's settings, the reverse of
                ' Firma's order.
                SettingsPresenter.IsWriteTip = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteTip = value
                OnPropertyChanged(NameOf(IsWriteTip))
            End Set
        End Property
        <LocCategory("Category_Elemente")>
        <LocDisplayname("DisplayName_InsertAtLabel")>
        <LocDescription("Description_InsertAtLabel")>
        Public Property InsertAtLabel As String
            Get
                Return SettingsPresenter.InsertAtLabel
            End Get
            Set(value As String)
                SettingsPresenter.InsertAtLabel = value
                OnPropertyChanged(NameOf(InsertAtLabel))
            End Set
        End Property
        ''' <summary>
        ''' The grid fills the choice list from EnumInsertAtModeSource.
        ''' </summary>
        <Browsable(True)>
        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_InsertAtMode")>
        <LocDescription("Description_InsertAtMode")>
        <ItemsSource(GetType(EnumInsertAtModeSource))>
        Public Property InsertAtMode As oCSVSettings.ENUM_INSERTATMODE
            Get
                Return SettingsPresenter.InsertAtMode
            End Get
            Set(value As oCSVSettings.ENUM_INSERTATMODE)
                SettingsPresenter.InsertAtMode = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.InsertAtMode = value
                OnPropertyChanged(NameOf(InsertAtMode))
            End Set
        End Property

        ''' <summary>
        ''' Starts at NEIN to match the False default of _IsRTInApproachDirection, so both agree
        ''' before the first assignment.
        ''' </summary>
        Protected _RTInApproachDirectionCase As oCSVSettings.ENUM_JANEIN = oCSVSettings.ENUM_JANEIN.NEIN

        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_IsRTInApproachDirection")>
        <LocDescription("Description_IsRTInApproachDirection")>
        <[ReadOnly](True)>
        Public ReadOnly Property RTInApproachDirectionCase As String
            Get
                ' Returns EnumJaNeinSource's display value for the current enum. It is read-only
                ' in the grid and changes only through IsRTInApproachDirection.
                Return EnumJaNeinSource.GetValue(_RTInApproachDirectionCase)
            End Get
        End Property

        Protected _IsRTInApproachDirection As Boolean
        <Browsable(False)>
        Public Property IsRTInApproachDirection As Boolean
            Get
                Return _IsRTInApproachDirection
            End Get
            Set(value As Boolean)
                ' Unlike the other setters, this one returns early when the value is unchanged.
                ' The value lives only in this view model, not in SettingsPresenter.
                If Not _IsRTInApproachDirection = value Then
                    _IsRTInApproachDirection = value

                    ' Keeps the display enum in step with the Boolean, so both notifications below
                    ' report a consistent pair.
                    If _IsRTInApproachDirection Then
                        _RTInApproachDirectionCase = oCSVSettings.ENUM_JANEIN.JA
                    Else
                        _RTInApproachDirectionCase = oCSVSettings.ENUM_JANEIN.NEIN
                    End If

                    OnPropertyChanged(NameOf(IsRTInApproachDirection))
                    OnPropertyChanged(NameOf(RTInApproachDirectionCase))
                End If
            End Set
        End Property
#End Region

#Region "Category_Dimensions"

        <Browsable(False)>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_IsXYZOutputUnconditioned")>
        <LocDescription("Description_IsXYZOutputUnconditioned")>
        Public Property IsXYZOutputUnconditioned As Boolean
            Get
                Return SettingsPresenter.IsXYZOutputUnconditioned
            End Get
            Set(value As Boolean)
                SettingsPresenter.IsXYZOutputUnconditioned = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsXYZOutputUnconditioned = value
                OnPropertyChanged(NameOf(IsXYZOutputUnconditioned))
            End Set
        End Property

        ''' <summary>
        ''' Setting this pushes the new default into every feature's tolerances, not just into the
        ''' stored setting.
        ''' </summary>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_DimensionTolerance")>
        <LocDescription("Description_DimensionTolerance")>
        <Bindable(True)>
        Public Property DimensionTolerance As Double
            Get
                Return SettingsPresenter.DimensionTolerance
            End Get
            Set(value As Double)
                ' Not copied to the parent's CSVSettings; the effect on the parent comes only
                ' through the loop below.
                SettingsPresenter.DimensionTolerance = value

                ' Visits each group in the parent's execution order, and each feature of each
                ' group, passing all five tolerance slots to UpdateTolItem. The Boolean result is
                ' ignored, and a failing slot does not stop the loop.
                For Each oVM_FeatureAndOperation In VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder
                    For Each oVM_CSVFeature In oVM_FeatureAndOperation.VM_CSVFeatureList
                        UpdateTolItem(oVM_CSVFeature.TolItem_1, value)
                        UpdateTolItem(oVM_CSVFeature.TolItem_2, value)
                        UpdateTolItem(oVM_CSVFeature.TolItem_3, value)
                        UpdateTolItem(oVM_CSVFeature.TolItem_4, value)
                        UpdateTolItem(oVM_CSVFeature.TolItem_5, value)
                    Next
                Next
                OnPropertyChanged(NameOf(DimensionTolerance))
            End Set
        End Property

        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_CreateDimensions")>
        <LocDescription("Description_CreateDimensions")>
        <Bindable(True)>
        Public Property CreateDimensions As Boolean
            Get
                Return SettingsPresenter.CreateDimensions
            End Get
            Set(value As Boolean)
                SettingsPresenter.CreateDimensions = value
                OnPropertyChanged(NameOf(CreateDimensions))
            End Set
        End Property

        ''' <summary>
        ''' The name is used as spelled, matching the SettingsPresenter and CSVSettings members; the
        ''' choices come from OuputCaseSource.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_OutputCase")>
        <LocDescription("Description_OutputCase")>
        <ItemsSource(GetType(OuputCaseSource))>
        Public Property OuputCase As oCSVSettings.ENUM_OUTPUT
            Get
                Return SettingsPresenter.OuputCase
            End Get
            Set(value As oCSVSettings.ENUM_OUTPUT)
                SettingsPresenter.OuputCase = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.OuputCase = value
                OnPropertyChanged(NameOf(OuputCase))
            End Set
        End Property
        ''' <summary>
        ''' Shares the display and description keys of InsertAtMode and differs only by category.
        ''' The parent's member it writes is named DimensionWriteAtMode.
        ''' </summary>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_InsertAtMode")>
        <LocDescription("Description_InsertAtMode")>
        <ItemsSource(GetType(EnumInsertAtModeSource))>
        Public Property DimensionWriteAt As oCSVSettings.ENUM_INSERTATMODE
            Get
                Return SettingsPresenter.DimensionWriteAt
            End Get
            Set(value As oCSVSettings.ENUM_INSERTATMODE)
                SettingsPresenter.DimensionWriteAt = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.DimensionWriteAtMode = value
                OnPropertyChanged(NameOf(DimensionWriteAt))
            End Set
        End Property

        ''' <summary>
        ''' Uses the same label keys as InsertAtLabel but, unlike that property, it is also copied
        ''' to the parent's settings.
        ''' </summary>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("DisplayName_InsertAtLabel")>
        <LocDescription("Description_InsertAtLabel")>
        Public Property DimensionsInsertAtLabel As String
            Get
                Return SettingsPresenter.DimensionsInsertAtLabel
            End Get
            Set(value As String)
                SettingsPresenter.DimensionsInsertAtLabel = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.DimensionsInsertAtLabel = value
                OnPropertyChanged(NameOf(DimensionsInsertAtLabel))
            End Set
        End Property
#End Region

#Region "Category_CSVExport"

        <Browsable(False)>
        <LocCategory("Category_CSVExport")>
        <LocDisplayname("DisplayName_IsRemoveMPCommentDuringCSVExport")>
        <LocDescription("Description_IsRemoveMPCommentDuringCSVExport")>
        Public Property IsRemoveMPCommentDuringCSVExport As Boolean
            Get
                Return SettingsPresenter.IsRemoveMPCommentDuringCSVExport
            End Get
            Set(value As Boolean)
                SettingsPresenter.IsRemoveMPCommentDuringCSVExport = value
                OnPropertyChanged(NameOf(IsRemoveMPCommentDuringCSVExport))
            End Set
        End Property

#End Region

#Region "Category_Änderungsmanager"

        ''' <summary>
        ''' Stored and copied as text without parsing or range checks here; only Threshold_Mappen
        ''' below is a Double.
        ''' </summary>
        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_XYZ")>
        <LocDescription("Description_Threshold_XYZ")>
        Public Property Threshold_XYZ As String
            Get
                Return SettingsPresenter.Threshold_XYZ
            End Get
            Set(value As String)
                SettingsPresenter.Threshold_XYZ = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_XYZ = value
                OnPropertyChanged(NameOf(Threshold_XYZ))
            End Set
        End Property
        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_IJK")>
        <LocDescription("Description_Threshold_IJK")>
        Public Property Threshold_IJK As String
            Get
                Return SettingsPresenter.Threshold_IJK
            End Get
            Set(value As String)
                SettingsPresenter.Threshold_IJK = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_IJK = value
                OnPropertyChanged(NameOf(Threshold_IJK))
            End Set
        End Property
        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_TOL")>
        <LocDescription("Description_Threshold_TOL")>
        Public Property Threshold_TOL As String
            Get
                Return SettingsPresenter.Threshold_TOL
            End Get
            Set(value As String)
                SettingsPresenter.Threshold_TOL = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_TOL = value
                OnPropertyChanged(NameOf(Threshold_TOL))
            End Set
        End Property
        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_VAR")>
        <LocDescription("Description_Threshold_VAR")>
        Public Property Threshold_VAR As String
            Get
                Return SettingsPresenter.Threshold_VAR
            End Get
            Set(value As String)
                SettingsPresenter.Threshold_VAR = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_VAR = value
                OnPropertyChanged(NameOf(Threshold_VAR))
            End Set
        End Property
        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_Mappen")>
        <LocDescription("Description_Threshold_Mappen")>
        Public Property Threshold_Mappen As Double
            Get
                Return SettingsPresenter.Threshold_Mappen
            End Get
            Set(value As Double)
                SettingsPresenter.Threshold_Mappen = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_Mappen = value
                OnPropertyChanged(NameOf(Threshold_Mappen))
            End Set
        End Property

#End Region

#Region "Category_Evaluation"
#End Region

#Region "Category_MultiThreading"

        ''' <summary>
        ''' PropertyOrder 0 puts this switch above NumberOfThreads, whose visibility depends on it.
        ''' </summary>
        <LocCategory("Category_MultiThreading")>
        <LocDisplayname("Displayname_EnableMultiThreading")>
        <LocDescription("Description_EnableMultiThreading")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrder(0)>
        Public Property IsMultiThreadingEnabled As Boolean
            Get
                Return SettingsPresenter.IsMultiThreadingEnabled
            End Get
            Set(value As Boolean)
                ' Enabling goes through the NumberOfThreads setter first, so that count is stored
                ' and notified before the flag itself changes. Each re-enable replaces a count the
                ' user typed, while disabling leaves the last count in place.
                If value = True Then NumberOfThreads = SettingsPresenter.CalculateOptimalThreadCount()

                SettingsPresenter.IsMultiThreadingEnabled = value
                OnPropertyChanged(NameOf(IsMultiThreadingEnabled))
            End Set
        End Property

        ''' <summary>
        ''' Shown only while IsMultiThreadingEnabled is True. Values pass to SettingsPresenter
        ''' unchecked, so zero or negative counts are not rejected here.
        ''' </summary>
        <LocCategory("Category_MultiThreading")>
        <LocDisplayname("Displayname_NumberOfThreads")>
        <LocDescription("Description_NumberOfThreads")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrder(1)>
        <Common.WpfCustomControlLib.SimplePropertyGrid.VisibleWhen(NameOf(IsMultiThreadingEnabled))>
        Public Property NumberOfThreads As Integer
            Get
                Return SettingsPresenter.NumberOfThreads
            End Get
            Set(value As Integer)
                SettingsPresenter.NumberOfThreads = value
                OnPropertyChanged(NameOf(NumberOfThreads))
            End Set
        End Property

#End Region
    
        ''' <summary>
        ''' ByRef is not used to replace Tol; only its Lower and Upper strings change. It returns
        ''' True when Tol is Nothing as well, and False only when an exception was caught and shown.
        ''' Only sides flagged as following the default tolerance are changed, so limits edited by
        ''' hand stay as they are.
        ''' </summary>
        Private Function UpdateTolItem(ByRef Tol As CSV_TOL, dValue As Double) As Boolean
            UpdateTolItem = False
            Dim sMethodeName As String = $"{ConstClassName} - UpdateTolItem"

            Try
                If Not Tol Is Nothing Then
                    If Tol.IsLowerFromDefaultTolerance Then
                        ' The lower limit is the negated value with three decimals, e.g. dValue
                        ' 0.05 gives "-0.050" and the upper gives "0.050". ToString uses the
                        ' current culture, so the separator may be a comma, as in "0,050".
                        Tol.Lower = (-dValue).ToString("F3")
                    End If
                    If Tol.IsUpperFromDefaultTolerance Then
                        Tol.Upper = (dValue).ToString("F3")
                    End If
                End If

                UpdateTolItem = True
            Catch ex As Exception
                ' The caption names the method, and the error is shown instead of rethrown, so the
                ' DimensionTolerance loop continues with the next slot.
                DialogService.ShowError(ex.Message, sMethodeName)
            End Try
        End Function

#End Region

    End Class

End Namespace
