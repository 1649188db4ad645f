Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports System.Windows.Media.Imaging
Imports Common.Localization.CSVConverterView.Localize
Imports WindowDialogServices

Namespace ViewModel

    ''' <summary>
    ''' Property grid pane of the settings of the BMW company (ContentId "ViewModel_Settings_BMW").
    ''' Every property reads and writes straight through the shared ViewModel_Settings, like the
    ''' panes of the other companies.
    ''' </summary>
    <LocDisplayname("Displayname_ImportSettings")>
    <RefreshProperties(RefreshProperties.All)>
    Public Class ViewModel_Settings_BMW
        Inherits SettingsToolViewModel

        ''' <summary>The stored settings all properties go through.</summary>
        Public SettingsPresenter As ViewModel_Settings

        Private Const ConstClassName As String = "ViewModel_Settings_BMW"

        ''' <summary>
        ''' Errors are shown and not rethrown, so the pane can exist without its icon or title.
        ''' </summary>
        Public Sub New(ByRef _SettingsPresenter As ViewModel_Settings, ByRef parent As ViewModel_CSVFeatures)
            Dim METHODE_NAME As String = $"{ConstClassName} - Sub New()"
            Try
                SettingsPresenter = _SettingsPresenter
                Me.IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Settings.png"))
                ' AvalonDock finds the pane of a stored layout by this ID.
                Me.ContentId = ConstClassName
                Me.Title = parent.Localize.Title.Einstellungen
            Catch ex As Exception
                DialogService.ShowError(ex.Message, METHODE_NAME)
            End Try
        End Sub

        ''' <summary>Whether the BMW IPP export lists the features of its file that the program lacks.</summary>
        <LocCategory("Category_Others")>
        <LocDisplayname("Displayname_IsShowMissingFeatures")>
        <LocDescription("Description_IsShowMissingFeatures")>
        Public Property IsShowMissingFeatures As Boolean
            Get
                Return SettingsPresenter.IsShowMissingFeatures
            End Get
            Set
                SettingsPresenter.IsShowMissingFeatures = Value
                OnPropertyChanged("IsShowMissingFeatures")
            End Set
        End Property

        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_IPDFile")>
        <LocDescription("Description_IPDFile")>
        <[ReadOnly](True)>
        Public Property IPDFileName As String
            Get
                Return SettingsPresenter.IPDFileName
            End Get
            Set(ByVal Value As String)
                SettingsPresenter.IPDFileName = Value
                OnPropertyChanged("IPDFileName")
            End Set
        End Property

#Region "Thresholds of the change manager (text as the settings store it)"
        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_XYZ")>
        <LocDescription("Description_Threshold_XYZ")>
        Public Property Threshold_XYZ As String
            Get
                Return SettingsPresenter.Threshold_XYZ
            End Get
            Set
                SettingsPresenter.Threshold_XYZ = Value
                OnPropertyChanged("Threshold_XYZ")
            End Set
        End Property

        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_IJK")>
        <LocDescription("Description_Threshold_IJK")>
        Public Property Threshold_IJK As String
            Get
                Return SettingsPresenter.Threshold_IJK
            End Get
            Set
                SettingsPresenter.Threshold_IJK = Value
                OnPropertyChanged("Threshold_IJK")
            End Set
        End Property

        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_TOL")>
        <LocDescription("Description_Threshold_TOL")>
        Public Property Threshold_TOL As String
            Get
                Return SettingsPresenter.Threshold_TOL
            End Get
            Set
                SettingsPresenter.Threshold_TOL = Value
                OnPropertyChanged("Threshold_TOL")
            End Set
        End Property

        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_VAR")>
        <LocDescription("Description_Threshold_VAR")>
        Public Property Threshold_VAR As String
            Get
                Return SettingsPresenter.Threshold_VAR
            End Get
            Set
                SettingsPresenter.Threshold_VAR = Value
                OnPropertyChanged("Threshold_VAR")
            End Set
        End Property
#End Region

    End Class
End Namespace
