' Dockable tool pane that shows the ESF-to-CAD matching settings in a property grid. It keeps no
' setting values of its own: each property reads and writes the ViewModel_Settings object given to
' the constructor, then raises a change notification. The localization attributes supply each
' entry's category, display name and description, and Browsable(False) keeps two entries out of
' the grid. The constructor sets the pane's icon, title and content id and shows any exception in
' an error dialog.
Imports AvalonDock.Layout
Imports Common.Localization
Imports System.Windows.Media
Imports Common.Localization.CSVConverterView
Imports CSVToPCDConverter_NS.ViewModel
Imports WindowDialogServices

Namespace ViewModel
Public Class SettingsESFMatchCADView
    Inherits AvalonDock.Presentation.ViewModel.ToolViewModel

    ''' <summary>
    ''' The properties below hold no value of their own and read and write this object.
    ''' </summary>
    Public SettingsViewModel As ViewModel_Settings

    Private Const ConstClassName As String = "SettingsESFMatchCADView" 'Konstant für Klassennamen

    ''' <summary>
    ''' Created once and shared by all instances; it turns the pack URI string into the ImageSource
    ''' used as the icon.
    ''' </summary>
    Private Shared ISC As New ImageSourceConverter

    Sub New(ByRef _SettingsViewModel As ViewModel_Settings)

        Dim StrFkt As String = $"{ConstClassName} - Sub New()"

        Try

            ' TryCast gives Nothing instead of throwing if the result is not an ImageSource. If
            ' the conversion itself throws, the Catch runs before SettingsViewModel, Title and
            ' ContentId are assigned.
            Me.IconSource = TryCast(ISC.ConvertFromInvariantString("pack://application:,,,/Images/MappenCAD.png"), ImageSource)
            SettingsViewModel = _SettingsViewModel

            Me.Title = "Update CAD"
            ' AvalonDock identifies the pane by its ContentId, here the class name constant.
            Me.ContentId = ConstClassName
        Catch ex As Exception
            DialogService.ShowError(ex.Message, StrFkt)
        End Try

    End Sub

    <CSVConverterView.Localize.LocCategory("Category_ESFMatchCAD")>
    <CSVConverterView.Localize.LocDisplayname("Displayname_NumberOfHits")>
    <CSVConverterView.Localize.LocDescription("Description_NumberOfHits")>
    <System.ComponentModel.Browsable(False)>
    Public Property NumberOfHits As Integer
        Get
            Return SettingsViewModel.NumberOfHits
        End Get
        Set(value As Integer)
            SettingsViewModel.NumberOfHits = value
            ' The value is written to the settings object before the notification is raised, so
            ' listeners that read the property see the new value. The other setters follow the
            ' same order.
            OnPropertyChanged(NameOf(NumberOfHits))
        End Set
    End Property
    <CSVConverterView.Localize.LocCategory("Category_ESFMatchCAD")>
    <CSVConverterView.Localize.LocDisplayname("Displayname_MaxSearchLength")>
    <CSVConverterView.Localize.LocDescription("Description_MaxSearchLength")>
    Public Property MaxSearchLength As Double
        Get
            Return SettingsViewModel.MaxSearchLength
        End Get
        Set(value As Double)
            SettingsViewModel.MaxSearchLength = value
            OnPropertyChanged(NameOf(MaxSearchLength))
        End Set
    End Property

    <CSVConverterView.Localize.LocCategory("Category_ESFMatchCAD")>
    <CSVConverterView.Localize.LocDisplayname("Displayname_MaxDistanceESFToCAD")>
    <CSVConverterView.Localize.LocDescription("Description_MaxDistanceESFToCAD")>
    Public Property MaxDistanceESFToCAD As Double
        Get
            Return SettingsViewModel.MaxDistanceESFToCAD
        End Get
        Set(value As Double)
            SettingsViewModel.MaxDistanceESFToCAD = value
            OnPropertyChanged(NameOf(MaxDistanceESFToCAD))
        End Set
    End Property

    <CSVConverterView.Localize.LocCategory("Category_ESFMatchCAD")>
    <CSVConverterView.Localize.LocDisplayname("Displayname_OpenESFDialog")>
    <CSVConverterView.Localize.LocDescription("Description_OpenESFDialog")>
    <System.ComponentModel.Browsable(False)>
    Public Property OpenESFDialog As Boolean
        Get
            Return SettingsViewModel.OpenESFDialog
        End Get
        Set(value As Boolean)
            SettingsViewModel.OpenESFDialog = value
            OnPropertyChanged(NameOf(OpenESFDialog))
        End Set
    End Property

End Class
End Namespace
