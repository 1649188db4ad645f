' Dialog for creating or editing a standard part. The constructor stores the part view model, the
' list of existing parts and the CSV feature view model. An editable or empty ID is reset to a
' placeholder, and a localized title is chosen from the part's add/edit mode. The window then
' binds to the part view model and registers itself as that model's parent. Setup errors after
' InitializeComponent are shown in a warning box instead of being thrown.
Imports System.Windows

Imports System.Windows.Input
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.WpfCustomControlLib
Imports CustomControls

Public Class Window_AddEditAssignNormteil

    ''' <summary>
    ''' Key definiert mit welchem Normteil verknüpft werden soll
    ''' </summary>
    Property VM_NormTeil As ViewModel_StandardPart

    ''' <summary>
    ''' List of existing standard parts, kept for the window's use; the constructor assigns it but
    ''' does not read it.
    ''' </summary>
    Protected VM_VorhandeneNormteile As ViewModel_StandardParts
    Private i_VM_CSVFeatures As ViewModel_CSVFeatures


    ''' <summary>
    ''' LocVM_Normteil and VM_NormTeil refer to the same object, so changes made through either name
    ''' reach the same view model.
    ''' </summary>
    Sub New(ByRef LocVM_Normteil As ViewModel_StandardPart, ByVal LocVM_VorhandeneNormteile As ViewModel_StandardParts, ByVal locVM_CSVFeatures As ViewModel_CSVFeatures)
        Dim strThisFunctionName As String = String.Format("{0} - Sub New()", NameOf(Window_AddEditAssignNormteil))
        InitializeComponent()

        Try
            ' Must be assigned before the With block below, because VM_CSVFeatures reads this
            ' field; a Nothing argument fails there and is reported in the message box.
            i_VM_CSVFeatures = locVM_CSVFeatures
            VM_NormTeil = LocVM_Normteil

            VM_VorhandeneNormteile = LocVM_VorhandeneNormteile

            ' OrElse means an ID that is not read-only is replaced even when it has a value, for
            ' example "ABC" becomes "New*"; an empty read-only ID is replaced too.
            If LocVM_Normteil.IsReadOnlyNormteilID = False OrElse String.IsNullOrEmpty(LocVM_Normteil.ID) Then
                LocVM_Normteil.ID = "New*"
                VM_NormTeil.IsReadOnly = False

            End If

            With VM_CSVFeatures.Localize


                ' Creating for a missing part and adding a new one share a title; any other mode
                ' leaves the title unchanged.
                Select Case LocVM_Normteil.AddEditMode
                    Case ViewModel_StandardPart.ENUM_NORMTEIL_ADD_EDIT_MODE.CREATE_NEW_FOR_MISSING
                        Me.Title = .MenuItems.AssignNewStandardPart_Header
                    Case ViewModel_StandardPart.ENUM_NORMTEIL_ADD_EDIT_MODE.ADD_NEW

                        Me.Title = .MenuItems.AssignNewStandardPart_Header
                    Case ViewModel_StandardPart.ENUM_NORMTEIL_ADD_EDIT_MODE.EDIT_EXISTING
                        Me.Title = .ToolTip.NormteilBearbeiten
                End Select
            End With


            Me.DataContext = VM_NormTeil
            ' Binding happens before the back-reference is set, so any code in the view model that
            ' reads ParentWindow must run after construction.
            VM_NormTeil.ParentWindow = Me


        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strThisFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
    End Sub

    ''' <summary>
    ''' Reads through the CSV feature view model, so it fails if the constructor stored Nothing
    ''' there.
    ''' </summary>
    ReadOnly Property VM_Workspace As ViewModel_Workspace
        Get
            Return i_VM_CSVFeatures.VM_AvalonWorkspace
        End Get
    End Property

    Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures
        Get
            Return i_VM_CSVFeatures
        End Get
    End Property

End Class
