' A StyleSelector that picks the container style for AvalonDock items from their runtime type. The
' first matching TypeOf branch wins, and TypeOf also matches derived types. So an item is styled
' by the earliest branch naming its type or a base of it, and a more specific type must be tested
' before a broader one. Tool and settings views get ToolStyle, file view models get FileStyle, and
' most document-like view models share DocumentStyle. Types not listed fall through to the base
' selector.
Imports System.Windows
Imports System.Windows.Controls
Imports AvalonDock.Layout
Imports AvalonDock.Presentation.ViewModel

Namespace ViewModel
Public Class ViewModel_AvalonPaneSelectorStyle
    Inherits StyleSelector

    ''' <summary>
    ''' The style properties are filled in from outside. A branch whose style was never assigned
    ''' returns Nothing, and the item then gets no style.
    ''' </summary>
    Property ToolStyle As Style
    Property LayoutAnchorableStyle As Style
    Property AnchorableStyle As Style
    Property DocumentStyle As Style
    Property FileStyle As Style

    Public Overrides Function SelectStyle(item As Object,
                                          container As DependencyObject) As Style

        ' A null item gets no style, which also keeps the GetType call below from failing.
        If item Is Nothing Then Return Nothing
        Dim _Type As Type = item.GetType()
        ' ToolViewModel is tested before PaneViewModel; this is the only branch that returns
        ' AnchorableStyle.
        If TypeOf item Is ToolViewModel Then
            Return AnchorableStyle

        ElseIf TypeOf item Is PaneViewModel Then
            Return DocumentStyle

        ElseIf TypeOf item Is ViewModel_AvalonFile Then
            ' Only ViewModel_AvalonFile items get FileStyle.
            Return FileStyle
        ElseIf TypeOf item Is ViewModel_FeaturesAndOperationsInExecutionOrder Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_StandardParts_LayoutDocument Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_FilterBitOnLayerPane Then
            Return DocumentStyle
        ElseIf TypeOf item Is ClsSortedFeaturesAndOperationsView Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_AlignmentFeatures Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_Einstellpunkte Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_Funktionsmasse Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_FunktionsmasseMTA Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_ErrorsWarningsMessages OrElse TypeOf item Is ViewModel_ErrorWarningMessagesCSVImport Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_ESF Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_ESFMatchCAD Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_MappenClass Then
            Return DocumentStyle
        ElseIf TypeOf item Is ClsMeasuredFeaturesPresenter Then
            Return DocumentStyle
        ElseIf TypeOf item Is SettingsESFMatchCADView Then
            Return ToolStyle

        ElseIf TypeOf item Is ViewModel_Settings_Generic Then
            Return ToolStyle
        ElseIf TypeOf item Is ViewModel_CompareTwoIppFormattedInspectionFiles Then
            Return DocumentStyle
        ElseIf TypeOf item Is ClsALGCommandsPresenter Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_Messprogramm Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_StandardPart Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_AssignExistingStandardPart Then
            Return DocumentStyle
        ElseIf TypeOf item Is SectionCutPlanesView Then
            Return DocumentStyle
        ElseIf TypeOf item Is SectionCutPlanesESFView Then
            Return DocumentStyle
        ElseIf TypeOf item Is ClsWriteSectionPlanesToPCDView Then
            Return DocumentStyle

        ElseIf TypeOf item Is Common.QuavoRioPresenter.ViewModel.ClsLicenceInformationView Then
            Return DocumentStyle
        ElseIf TypeOf item Is ViewModel_FumDatei Then
            Return DocumentStyle
        ElseIf TypeOf item Is ClsAktivesMessprogrammPresenter Then
            Return DocumentStyle
        ElseIf TypeOf item Is ClsCADAccessViewPresenter Then
            Return DocumentStyle
        ElseIf TypeOf item Is ClsAutoMovePresenter Then
            Return DocumentStyle
        ElseIf TypeOf item Is ClsAccessTheInspectionFilesCommentCommand Then
            Return DocumentStyle
        ElseIf TypeOf item Is ClsInspectionPlanMappen Then
            Return DocumentStyle
        ElseIf TypeOf item Is ClsAttachPartProgramPresenter Then
            Return DocumentStyle
        ElseIf TypeOf item Is PCDApplicationPresenter Then
            Return DocumentStyle
        ElseIf TypeOf item Is Common.PCDWrapperPresenter.Presenter.ClsPCDApplicationWrapperPresenter Then
            Return DocumentStyle
        ElseIf TypeOf item Is ClsFeatureAndOprPresenter_Test Then
            Return DocumentStyle
        End If
        ' Unmatched types reach the base StyleSelector, which returns Nothing, so WPF uses the
        ' default style.
        Return MyBase.SelectStyle(item, container)
    End Function

End Class
End Namespace
