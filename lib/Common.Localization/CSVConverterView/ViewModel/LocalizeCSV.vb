Imports Common.Localization.CSVKonverter.Resources

Namespace CSVConverterView.ViewModel

    ''' <summary>
    ''' The localised texts of the views, grouped by where they are shown (Localize.Activity.Ready,
    ''' Localize.Title.Einstellungen, ...). Each text is read from ResourceCSVConverter in its Culture
    ''' whenever it is asked for; after a change of culture RefreshAllStrings tells the bindings.
    ''' </summary>
    Public Class LocalizeCSV
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Raised only from RefreshAllStrings, always with an empty property name. WPF reads an
        ''' empty name as "every property of this object changed", so each binding whose path starts
        ''' at this object reads its whole path again, down to the text property at the end.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Each group is created once, together with this object, and the ReadOnly auto-property
        ''' never replaces it. A binding path such as Activity.Activity_Ready therefore keeps
        ''' pointing at the same group instance, and new texts reach the view only through
        ''' PropertyChanged notifications, never through new group objects.
        ''' </summary>
        Public ReadOnly Property Activity As New Localize_Activity
        ''' <summary>
        ''' This group and the other string groups below behave the same way: each getter calls
        ''' ResourceCSVConverter again on every read. No text is cached anywhere in these classes,
        ''' so nothing has to be cleared after a change of culture.
        ''' </summary>
        Public ReadOnly Property Button As New Localize_Button
        Public ReadOnly Property Dialog As New Localize_Dialog
        ''' <summary>
        ''' Holds the ENUM_ keys as plain strings. Nothing here ties them to enum members;
        ''' Helper_EnumConverter gets its member texts from LocDescription attributes instead.
        ''' </summary>
        Public ReadOnly Property Enumeration As New Localize_Enumeration
        Public ReadOnly Property Filter As New Localize_Filter
        ''' <summary>
        ''' Column and tab headers. Like every group, they show a new language only after
        ''' RefreshAllStrings has raised this group's notification.
        ''' </summary>
        Public ReadOnly Property Header As New Localize_Header
        Public ReadOnly Property MenuItems As New Localize_MenuItems
        Public ReadOnly Property Message As New Localize_Message
        ''' <summary>
        ''' Bindings reach these texts through the property name MessageBoxLocalize, not the type
        ''' name Localize_MessageBox. The values of this group are LocalizedMessageBox objects, each
        ''' with a Message and a Caption, not strings.
        ''' </summary>
        Public ReadOnly Property MessageBoxLocalize As New Localize_MessageBox
        ''' <summary>
        ''' Holds LocalizedTaskDialog objects, so callers and bindings read a path such as
        ''' TaskDialogs.ExportXYZ.Content rather than a string property of the group.
        ''' </summary>
        Public ReadOnly Property TaskDialogs As New Localize_TaskDialogs
        ''' <summary>
        ''' This property named Text is the group of miscellaneous texts. The lookup helper, also
        ''' called Text, is a Shared function of LocalizeGroup. The two names do not clash because
        ''' LocalizeCSV does not inherit LocalizeGroup.
        ''' </summary>
        Public ReadOnly Property Text As New Localize_Text
        Public ReadOnly Property Title As New Localize_Title
        Public ReadOnly Property ToolTip As New Localize_ToolTip
        Public ReadOnly Property Validation As New Localize_Validation

        ''' <summary>
        ''' Raises PropertyChanged for every text of every group, so all bound texts are read again
        ''' in the culture now set.
        ''' </summary>
        Public Sub RefreshAllStrings()
            ' The method only notifies; it never sets a culture. ResourceCSVConverter.Culture must
            ' already hold the new culture when this is called, otherwise the old texts are simply
            ' read again. Each Refresh raises that group's own PropertyChanged with an empty name.
            Activity.Refresh()
            Button.Refresh()
            Dialog.Refresh()
            Enumeration.Refresh()
            Filter.Refresh()
            Header.Refresh()
            MenuItems.Refresh()
            ' This notification covers the group's LocalizedMessageBox properties as a whole. The
            ' box objects themselves raise no event, so this call and the root notification are
            ' the only ways a change reaches them.
            Message.Refresh()
            MessageBoxLocalize.Refresh()
            ' Same situation as the message boxes: LocalizedTaskDialog raises no events of its own
            ' and is reached only through this group and the root.
            TaskDialogs.Refresh()
            Text.Refresh()
            Title.Refresh()
            ToolTip.Refresh()
            ' A group added to the properties above also needs its own Refresh call in this list.
            ' Without it, that group is reached only through the root notification that follows.
            Validation.Refresh()
            ' The root is notified last, after all fourteen groups have raised their own events.
            ' The empty name makes bindings re-read every group property of this object, and from
            ' there the rest of their paths.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Empty))
        End Sub

    End Class

    ''' <summary>
    ''' Base of the text groups: a text is the resource of the same name, or the name itself when
    ''' the resources lack it.
    ''' </summary>
    Public MustInherit Class LocalizeGroup
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Raised only by Refresh. Subclasses declare no setters, so a text changes only when the
        ''' culture changes and this event is raised afterwards.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Shared, so it needs no group instance; LocalizedMessageBox, nested in
        ''' Localize_MessageBox, calls it as well. The key is shown only when GetText returns
        ''' Nothing: if "Ok" has no resource, the button reads "Ok". An empty string is not Nothing,
        ''' so an empty resource is shown empty, without falling back to the key.
        ''' </summary>
        Protected Shared Function Text(key As String) As String
            Return If(ResourceCSVConverter.GetText(key), key)
        End Function

        ''' <summary>
        ''' Friend, so only code in this assembly can make a group announce a change; here that code
        ''' is RefreshAllStrings.
        ''' </summary>
        Friend Sub Refresh()
            ' An empty property name stands for all properties of the group, so this one event
            ' covers every text property without naming any of them.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Empty))
        End Sub

    End Class

    ''' <summary>
    ''' Property names equal their resource keys. The group also holds keys without the Activity_
    ''' prefix, such as Ready and the Messagbox_ texts, so the group a text belongs to cannot be
    ''' inferred from its key.
    ''' </summary>
    Public Class Localize_Activity
        Inherits LocalizeGroup

        Public ReadOnly Property Activity_AnsichtAnzeigen As String
            Get
                ' The key string, not the property name, decides which resource is read. A typo in
                ' the string does not fail; the view shows the raw key instead.
                Return Text("Activity_AnsichtAnzeigen")
            End Get
        End Property

        ''' <summary>
        ''' Short single-word texts such as this one and Activity_Of are resources of their own, so
        ''' each culture translates them separately from the longer activity texts.
        ''' </summary>
        Public ReadOnly Property Activity_Auf As String
            Get
                Return Text("Activity_Auf")
            End Get
        End Property

        Public ReadOnly Property Activity_ComparingCSVListWithPPFor As String
            Get
                Return Text("Activity_ComparingCSVListWithPPFor")
            End Get
        End Property

        Public ReadOnly Property Activity_CreateNewMeasurementRoutine As String
            Get
                Return Text("Activity_CreateNewMeasurementRoutine")
            End Get
        End Property

        Public ReadOnly Property Activity_DerVorgangWurdeBeendet As String
            Get
                Return Text("Activity_DerVorgangWurdeBeendet")
            End Get
        End Property

        Public ReadOnly Property Activity_EinlesenDerDefaultParameter As String
            Get
                Return Text("Activity_EinlesenDerDefaultParameter")
            End Get
        End Property

        Public ReadOnly Property Activity_ErstelleListeMitElementenZumVergleich As String
            Get
                Return Text("Activity_ErstelleListeMitElementenZumVergleich")
            End Get
        End Property

        Public ReadOnly Property Activity_ESFMatchCAD As String
            Get
                Return Text("Activity_ESFMatchCAD")
            End Get
        End Property

        Public ReadOnly Property Activity_ExamineVectorPointFor As String
            Get
                Return Text("Activity_ExamineVectorPointFor")
            End Get
        End Property

        Public ReadOnly Property Activity_ExportMeasurementRoutineToBWMIppFile As String
            Get
                Return Text("Activity_ExportMeasurementRoutineToBWMIppFile")
            End Get
        End Property

        Public ReadOnly Property Activity_ImportBWMIppFileFromComment As String
            Get
                Return Text("Activity_ImportBWMIppFileFromComment")
            End Get
        End Property

        Public ReadOnly Property Activity_ImportBWMIppFileWithMeasurementResults As String
            Get
                Return Text("Activity_ImportBWMIppFileWithMeasurementResults")
            End Get
        End Property

        ''' <summary>
        ''' Activity_LeseLizens and ReadingLicense further down are different keys. Editing one
        ''' resource leaves the text of the other unchanged.
        ''' </summary>
        Public ReadOnly Property Activity_LeseLizens As String
            Get
                Return Text("Activity_LeseLizens")
            End Get
        End Property

        Public ReadOnly Property Activity_LeseMessprogramme As String
            Get
                Return Text("Activity_LeseMessprogramme")
            End Get
        End Property

        Public ReadOnly Property Activity_MapFeatureFor As String
            Get
                Return Text("Activity_MapFeatureFor")
            End Get
        End Property

        Public ReadOnly Property Activity_Of As String
            Get
                Return Text("Activity_Of")
            End Get
        End Property

        Public ReadOnly Property Activity_Process As String
            Get
                Return Text("Activity_Process")
            End Get
        End Property

        Public ReadOnly Property Activity_Read As String
            Get
                Return Text("Activity_Read")
            End Get
        End Property

        ''' <summary>
        ''' Activity_Ready and the plain Ready below are separate keys. They may hold different
        ''' texts, and changing one resource does not change the other.
        ''' </summary>
        Public ReadOnly Property Activity_Ready As String
            Get
                Return Text("Activity_Ready")
            End Get
        End Property

        Public ReadOnly Property Activity_ReplacingVectorPointFor As String
            Get
                Return Text("Activity_ReplacingVectorPointFor")
            End Get
        End Property

        Public ReadOnly Property Activity_SearchingForGroups As String
            Get
                Return Text("Activity_SearchingForGroups")
            End Get
        End Property

        Public ReadOnly Property Activity_SearchingPPForVectorPoint As String
            Get
                Return Text("Activity_SearchingPPForVectorPoint")
            End Get
        End Property

        ''' <summary>
        ''' Keys may contain letters such as ö and Ü. The literal must match the resource name
        ''' exactly as written; a key retyped without the umlaut finds no text, and the key itself
        ''' is shown.
        ''' </summary>
        Public ReadOnly Property Activity_SucheKandidatenZumLöschen As String
            Get
                Return Text("Activity_SucheKandidatenZumLöschen")
            End Get
        End Property

        ''' <summary>
        ''' Activity_Thread and Activity_Threads are two keys, one for each word form. Nothing in
        ''' this class chooses between them based on a count.
        ''' </summary>
        Public ReadOnly Property Activity_Thread As String
            Get
                Return Text("Activity_Thread")
            End Get
        End Property

        Public ReadOnly Property Activity_Threads As String
            Get
                Return Text("Activity_Threads")
            End Get
        End Property

        Public ReadOnly Property Activity_UpdateESFFromCAD As String
            Get
                Return Text("Activity_UpdateESFFromCAD")
            End Get
        End Property

        Public ReadOnly Property Activity_UpdatingPPWithMappedFeaturesFor As String
            Get
                Return Text("Activity_UpdatingPPWithMappedFeaturesFor")
            End Get
        End Property

        Public ReadOnly Property Activity_WritingGroupCommandsFor As String
            Get
                Return Text("Activity_WritingGroupCommandsFor")
            End Get
        End Property

        Public ReadOnly Property Activity_WritingSectionCutPlaneFor As String
            Get
                Return Text("Activity_WritingSectionCutPlaneFor")
            End Get
        End Property

        Public ReadOnly Property Activity_WritingVectorPointFor As String
            Get
                Return Text("Activity_WritingVectorPointFor")
            End Get
        End Property

        Public ReadOnly Property Activity_ÜberprüfeFunktionsmasse As String
            Get
                Return Text("Activity_ÜberprüfeFunktionsmasse")
            End Get
        End Property

        ''' <summary>
        ''' This key and the ones after it have no group prefix at all; the key is exactly the
        ''' property name.
        ''' </summary>
        Public ReadOnly Property AddingWorkplanes As String
            Get
                Return Text("AddingWorkplanes")
            End Get
        End Property

        Public ReadOnly Property Analyzing_Commands As String
            Get
                Return Text("Analyzing_Commands")
            End Get
        End Property

        Public ReadOnly Property DeletingGroups As String
            Get
                Return Text("DeletingGroups")
            End Get
        End Property

        Public ReadOnly Property DeletingStructurLabels As String
            Get
                Return Text("DeletingStructurLabels")
            End Get
        End Property

        Public ReadOnly Property Einlesen_Bereich As String
            Get
                Return Text("Einlesen_Bereich")
            End Get
        End Property

        Public ReadOnly Property ExportInCSVDatei As String
            Get
                Return Text("ExportInCSVDatei")
            End Get
        End Property

        ''' <summary>
        ''' The spelling Messagbox is part of the key. Correcting it only in the property name keeps
        ''' the lookup working. Correcting it only in the string breaks the lookup unless the
        ''' resource is renamed too.
        ''' </summary>
        Public ReadOnly Property Messagbox_AddLeftFeatures_Caption As String
            Get
                Return Text("Messagbox_AddLeftFeatures_Caption")
            End Get
        End Property

        Public ReadOnly Property Messagbox_AddLeftFeatures_Message_LeftFeaturesFound As String
            Get
                Return Text("Messagbox_AddLeftFeatures_Message_LeftFeaturesFound")
            End Get
        End Property

        ''' <summary>
        ''' A key of its own, separate from OperationWasCancelled below, even though the two names
        ''' are close; each is translated on its own.
        ''' </summary>
        Public ReadOnly Property Messagbox_AddLeftFeatures_Message_OperationGetCancelled As String
            Get
                Return Text("Messagbox_AddLeftFeatures_Message_OperationGetCancelled")
            End Get
        End Property

        Public ReadOnly Property Messagbox_AddLeftFeatures_Message_TheFile As String
            Get
                Return Text("Messagbox_AddLeftFeatures_Message_TheFile")
            End Get
        End Property

        Public ReadOnly Property Messagbox_AddLeftFeatures_Message_WithTheLeftFeaturesHasBeenCreated As String
            Get
                Return Text("Messagbox_AddLeftFeatures_Message_WithTheLeftFeaturesHasBeenCreated")
            End Get
        End Property

        Public ReadOnly Property Messagbox_COPCommandIsMissing_Caption As String
            Get
                Return Text("Messagbox_COPCommandIsMissing_Caption")
            End Get
        End Property

        Public ReadOnly Property Messagbox_COPCommandIsMissing_Message As String
            Get
                Return Text("Messagbox_COPCommandIsMissing_Message")
            End Get
        End Property

        Public ReadOnly Property Messagbox_MissingReferencedFeatureOnOPR_Message As String
            Get
                Return Text("Messagbox_MissingReferencedFeatureOnOPR_Message")
            End Get
        End Property

        Public ReadOnly Property Messagbox_SuccessfullyExportedToCoreView_Caption As String
            Get
                Return Text("Messagbox_SuccessfullyExportedToCoreView_Caption")
            End Get
        End Property

        Public ReadOnly Property Messagbox_SuccessfullyExportedToCoreView_Message As String
            Get
                Return Text("Messagbox_SuccessfullyExportedToCoreView_Message")
            End Get
        End Property

        Public ReadOnly Property Messagbox_SuccessfullyExportedToIP_Caption As String
            Get
                Return Text("Messagbox_SuccessfullyExportedToIP_Caption")
            End Get
        End Property

        Public ReadOnly Property Messagbox_SuccessfullyExportedToIP_Message As String
            Get
                Return Text("Messagbox_SuccessfullyExportedToIP_Message")
            End Get
        End Property

        ''' <summary>
        ''' Message_Of sits in this group beside Activity_Of, and the two are looked up
        ''' independently under different keys.
        ''' </summary>
        Public ReadOnly Property Message_Of As String
            Get
                Return Text("Message_Of")
            End Get
        End Property

        Public ReadOnly Property OperationWasCancelled As String
            Get
                Return Text("OperationWasCancelled")
            End Get
        End Property

        Public ReadOnly Property ReadingLicense As String
            Get
                Return Text("ReadingLicense")
            End Get
        End Property

        Public ReadOnly Property Ready As String
            Get
                Return Text("Ready")
            End Get
        End Property

        Public ReadOnly Property Updating_ThePartProgram As String
            Get
                Return Text("Updating_ThePartProgram")
            End Get
        End Property

        Public ReadOnly Property Writing_FunktionsmassFor As String
            Get
                Return Text("Writing_FunktionsmassFor")
            End Get
        End Property

    End Class

    Public Class Localize_Button
        Inherits LocalizeGroup

        ''' <summary>
        ''' With no resource for Ok, the fallback shows the key "Ok", which still reads as a usable
        ''' button label.
        ''' </summary>
        Public ReadOnly Property Ok As String
            Get
                Return Text("Ok")
            End Get
        End Property

        Public ReadOnly Property PrintList As String
            Get
                Return Text("PrintList")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Texts for file dialogs. Text returns a resource unchanged, so whatever format a dialog
    ''' expects, for example in a filter string, must already be in the resource text itself.
    ''' </summary>
    Public Class Localize_Dialog
        Inherits LocalizeGroup

        Public ReadOnly Property SectionCutPrgFileOpenFilter As String
            Get
                Return Text("SectionCutPrgFileOpenFilter")
            End Get
        End Property

        ''' <summary>
        ''' XmlFileFilter here and XmlFilterFiles in Localize_Filter are two different keys in two
        ''' groups; changing one resource does not change the other.
        ''' </summary>
        Public ReadOnly Property XmlFileFilter As String
            Get
                Return Text("XmlFileFilter")
            End Get
        End Property

        Public ReadOnly Property XmlFileTitle As String
            Get
                Return Text("XmlFileTitle")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One string per enum-related key. ENUM_ESFTYPE_UNKOWN is spelled that way in the key, so the
    ''' resource has to carry the same spelling to be found.
    ''' </summary>
    Public Class Localize_Enumeration
        Inherits LocalizeGroup

        Public ReadOnly Property ENUM_ESFTYPE_CONTOURPOINT As String
            Get
                Return Text("ENUM_ESFTYPE_CONTOURPOINT")
            End Get
        End Property

        Public ReadOnly Property ENUM_ESFTYPE_HOLE As String
            Get
                Return Text("ENUM_ESFTYPE_HOLE")
            End Get
        End Property

        Public ReadOnly Property ENUM_ESFTYPE_POINT As String
            Get
                Return Text("ENUM_ESFTYPE_POINT")
            End Get
        End Property

        Public ReadOnly Property ENUM_ESFTYPE_STANDARDPART As String
            Get
                Return Text("ENUM_ESFTYPE_STANDARDPART")
            End Get
        End Property

        Public ReadOnly Property ENUM_ESFTYPE_UNKOWN As String
            Get
                Return Text("ENUM_ESFTYPE_UNKOWN")
            End Get
        End Property

        Public ReadOnly Property ENUM_FILTER_AUS As String
            Get
                Return Text("ENUM_FILTER_AUS")
            End Get
        End Property

        Public ReadOnly Property ENUM_GROUPINGOPTION_FILE As String
            Get
                Return Text("ENUM_GROUPINGOPTION_FILE")
            End Get
        End Property

        Public ReadOnly Property ENUM_GROUPINGOPTION_OFF As String
            Get
                Return Text("ENUM_GROUPINGOPTION_OFF")
            End Get
        End Property

        Public ReadOnly Property ENUM_GROUPINGOPTION_SET As String
            Get
                Return Text("ENUM_GROUPINGOPTION_SET")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Filter texts, which are not the same keys as the dialog filter in Localize_Dialog.
    ''' </summary>
    Public Class Localize_Filter
        Inherits LocalizeGroup

        Public ReadOnly Property TxtAllFiles As String
            Get
                Return Text("TxtAllFiles")
            End Get
        End Property

        Public ReadOnly Property XmlFilterFiles As String
            Get
                Return Text("XmlFilterFiles")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' TabItem_ErrorHeader and TabItem_Fehlern below are separate keys, each with its own resource.
    ''' </summary>
    Public Class Localize_Header
        Inherits LocalizeGroup

        Public ReadOnly Property Column_FileName As String
            Get
                Return Text("Column_FileName")
            End Get
        End Property

        Public ReadOnly Property Column_LineNumber As String
            Get
                Return Text("Column_LineNumber")
            End Get
        End Property

        Public ReadOnly Property Column_OPR As String
            Get
                Return Text("Column_OPR")
            End Get
        End Property

        Public ReadOnly Property Column_Type As String
            Get
                Return Text("Column_Type")
            End Get
        End Property

        Public ReadOnly Property DataGridTemplateColumn_DescriptionHeader As String
            Get
                Return Text("DataGridTemplateColumn_DescriptionHeader")
            End Get
        End Property

        Public ReadOnly Property Grouping_SectionCutPlaneNone As String
            Get
                Return Text("Grouping_SectionCutPlaneNone")
            End Get
        End Property

        Public ReadOnly Property MissingFeature As String
            Get
                Return Text("MissingFeature")
            End Get
        End Property

        Public ReadOnly Property TabItem_ErrorHeader As String
            Get
                Return Text("TabItem_ErrorHeader")
            End Get
        End Property

        Public ReadOnly Property TabItem_Fehlern As String
            Get
                Return Text("TabItem_Fehlern")
            End Get
        End Property

        Public ReadOnly Property TabItem_MessageHeader As String
            Get
                Return Text("TabItem_MessageHeader")
            End Get
        End Property

        Public ReadOnly Property TabItem_NullVon As String
            Get
                Return Text("TabItem_NullVon")
            End Get
        End Property

        Public ReadOnly Property TabItem_WarningHeader As String
            Get
                Return Text("TabItem_WarningHeader")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' FzStrukturKz_On and FzStrukturKz_Off are separate keys, so each state of the item has its
    ''' own text in every culture.
    ''' </summary>
    Public Class Localize_MenuItems
        Inherits LocalizeGroup

        Public ReadOnly Property AssignNewStandardPart_Header As String
            Get
                Return Text("AssignNewStandardPart_Header")
            End Get
        End Property

        Public ReadOnly Property File_Header As String
            Get
                Return Text("File_Header")
            End Get
        End Property

        Public ReadOnly Property Filter_Typ As String
            Get
                Return Text("Filter_Typ")
            End Get
        End Property

        Public ReadOnly Property FzStrukturKz_Off As String
            Get
                Return Text("FzStrukturKz_Off")
            End Get
        End Property

        Public ReadOnly Property FzStrukturKz_On As String
            Get
                Return Text("FzStrukturKz_On")
            End Get
        End Property

        Public ReadOnly Property Internal_Header As String
            Get
                Return Text("Internal_Header")
            End Get
        End Property

        Public ReadOnly Property MenuItem_SectionCutPlanes As String
            Get
                Return Text("MenuItem_SectionCutPlanes")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' This group holds keys with Activity_, Error_, Fehler_, Messagbox_ and Message_ prefixes, so
    ''' membership follows the property, not the prefix. A key may appear in two groups and returns
    ''' the same text in both.
    ''' </summary>
    Public Class Localize_Message
        Inherits LocalizeGroup

        Public ReadOnly Property Activity_AutoInsertMovesFromCSVConverter As String
            Get
                Return Text("Activity_AutoInsertMovesFromCSVConverter")
            End Get
        End Property

        Public ReadOnly Property Activity_DeleteAnweisungenFür As String
            Get
                Return Text("Activity_DeleteAnweisungenFür")
            End Get
        End Property

        ''' <summary>
        ''' Same key as the property of the same name in Localize_Activity. Both read one resource,
        ''' so editing that resource changes both places.
        ''' </summary>
        Public ReadOnly Property Activity_ErstelleListeMitElementenZumVergleich As String
            Get
                Return Text("Activity_ErstelleListeMitElementenZumVergleich")
            End Get
        End Property

        Public ReadOnly Property Activity_ErstelleListMitAnweisungenZumLöschen As String
            Get
                Return Text("Activity_ErstelleListMitAnweisungenZumLöschen")
            End Get
        End Property

        Public ReadOnly Property Activity_ErstellenDerAnsicht As String
            Get
                Return Text("Activity_ErstellenDerAnsicht")
            End Get
        End Property

        Public ReadOnly Property Error_FeatureCannotBeWritten As String
            Get
                Return Text("Error_FeatureCannotBeWritten")
            End Get
        End Property

        Public ReadOnly Property Error_FeatureExistMoreThanOnce As String
            Get
                Return Text("Error_FeatureExistMoreThanOnce")
            End Get
        End Property

        Public ReadOnly Property Error_StandardpartIsMissing As String
            Get
                Return Text("Error_StandardpartIsMissing")
            End Get
        End Property

        Public ReadOnly Property Fehler_BeimEinlesenDesMessprogramms As String
            Get
                Return Text("Fehler_BeimEinlesenDesMessprogramms")
            End Get
        End Property

        Public ReadOnly Property Fehler_DerVorgangWirdAbgebrochen As String
            Get
                Return Text("Fehler_DerVorgangWirdAbgebrochen")
            End Get
        End Property

        Public ReadOnly Property Messagbox_FeatureWithPOPointIsAlreadyPresentInMR As String
            Get
                Return Text("Messagbox_FeatureWithPOPointIsAlreadyPresentInMR")
            End Get
        End Property

        ''' <summary>
        ''' Message_DefineFilterFirst, Message_EnterFilterName and Message_EnterValidFilterName are
        ''' three independent keys; none is built from another.
        ''' </summary>
        Public ReadOnly Property Message_DefineFilterFirst As String
            Get
                Return Text("Message_DefineFilterFirst")
            End Get
        End Property

        Public ReadOnly Property Message_EnterFilterName As String
            Get
                Return Text("Message_EnterFilterName")
            End Get
        End Property

        Public ReadOnly Property Message_EnterValidFilterName As String
            Get
                Return Text("Message_EnterValidFilterName")
            End Get
        End Property

        Public ReadOnly Property Message_StandardpartDefinedByParameter As String
            Get
                Return Text("Message_StandardpartDefinedByParameter")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Each property is one object per box, with Message and Caption built from a single name,
    ''' instead of two string properties per box in the group.
    ''' </summary>
    Public Class Localize_MessageBox
        Inherits LocalizeGroup

        ''' <summary>
        ''' Message and caption of one message box: the resources Name_Message and Name_Caption.
        ''' </summary>
        Public Class LocalizedMessageBox
            ''' <summary>
            ''' The prefix shared by both keys of the box; it is set once in the constructor and
            ''' never changes.
            ''' </summary>
            Private ReadOnly _name As String

            ''' <summary>
            ''' Friend, so boxes are created only inside this assembly, here by the property
            ''' initialisers of the group.
            ''' </summary>
            Friend Sub New(name As String)
                _name = name
            End Sub

            Public ReadOnly Property Message As String
                Get
                    ' For ApplicationWillRestart this reads the key
                    ' ApplicationWillRestart_Message. If that resource is missing, the box shows
                    ' the composed key, not the bare name.
                    Return Text(_name & "_Message")
                End Get
            End Property

            Public ReadOnly Property Caption As String
                Get
                    ' The same prefix with _Caption. Text is the Shared function of LocalizeGroup,
                    ' reachable from this nested class because the enclosing Localize_MessageBox
                    ' derives from LocalizeGroup.
                    Return Text(_name & "_Caption")
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Each box is built once with the group. The name passed in must equal the resource
        ''' prefix, here giving ApplicationWillRestart_Message and ApplicationWillRestart_Caption.
        ''' </summary>
        Public ReadOnly Property ApplicationWillRestart As New LocalizedMessageBox("ApplicationWillRestart")
        Public ReadOnly Property BMWLicenseIsMissing As New LocalizedMessageBox("BMWLicenseIsMissing")
        Public ReadOnly Property CloseApplication As New LocalizedMessageBox("CloseApplication")
        Public ReadOnly Property CSVFileHeaderWasWritten As New LocalizedMessageBox("CSVFileHeaderWasWritten")
        Public ReadOnly Property DefaultStandardPartFileAsWritten As New LocalizedMessageBox("DefaultStandardPartFileAsWritten")
        Public ReadOnly Property DefaultStandardPartFileUpdate As New LocalizedMessageBox("DefaultStandardPartFileUpdate")
        Public ReadOnly Property DeleteExistingFilter As New LocalizedMessageBox("DeleteExistingFilter")
        Public ReadOnly Property DeleteMarkedFeatures As New LocalizedMessageBox("DeleteMarkedFeatures")
        Public ReadOnly Property DuplicateFeaturesWereFoundDuringImport As New LocalizedMessageBox("DuplicateFeaturesWereFoundDuringImport")
        Public ReadOnly Property ExportToCSV As New LocalizedMessageBox("ExportToCSV")
        ''' <summary>
        ''' A name containing an umlaut carries it into both composed keys, so the resources must be
        ''' named with the same letters.
        ''' </summary>
        Public ReadOnly Property MessprogrammWurdeGeöffnet As New LocalizedMessageBox("MessprogrammWurdeGeöffnet")
        Public ReadOnly Property MTALicenseIsMissing As New LocalizedMessageBox("MTALicenseIsMissing")
        Public ReadOnly Property ProductStructureFileIsMissing As New LocalizedMessageBox("ProductStructureFileIsMissing")
        Public ReadOnly Property SelectedFileDoesNotMatchGenericSpecifications As New LocalizedMessageBox("SelectedFileDoesNotMatchGenericSpecifications")
    End Class

    ''' <summary>
    ''' The group's own notification covers these three properties, whose values are dialog objects.
    ''' The dialog objects themselves raise no events.
    ''' </summary>
    Public Class Localize_TaskDialogs
        Inherits LocalizeGroup

        ''' <summary>
        ''' Reads CreateInspectionFilesComment_MainInstruction, _Content, _CommandButtonFirst,
        ''' _ExpandedInfo and _FooterText.
        ''' </summary>
        Public ReadOnly Property CreateInspectionFilesComment As New LocalizedTaskDialog("CreateInspectionFilesComment")
        ''' <summary>
        ''' Declared as the subclass, whose constructor fixes the name ExportXYZ. It reads the same
        ''' five suffixes as the dialogs built from a name.
        ''' </summary>
        Public ReadOnly Property ExportXYZ As New Localize_TaskDialog_ExportXYZ()
        Public ReadOnly Property UpdateInspectionFilesComment As New LocalizedTaskDialog("UpdateInspectionFilesComment")
    End Class

    ''' <summary>
    ''' Wahr and UnDefiniert are keys like any other; the text shown is whatever the resource holds
    ''' for the current culture, not a fixed word.
    ''' </summary>
    Public Class Localize_Text
        Inherits LocalizeGroup

        Public ReadOnly Property UnDefiniert As String
            Get
                Return Text("UnDefiniert")
            End Get
        End Property

        Public ReadOnly Property VorhandeneNormteile As String
            Get
                Return Text("VorhandeneNormteile")
            End Get
        End Property

        Public ReadOnly Property Wahr As String
            Get
                Return Text("Wahr")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Window and dialog titles. SaveAsDialog_BMWIppDatei_Filter also lives here, next to its title
    ''' key.
    ''' </summary>
    Public Class Localize_Title
        Inherits LocalizeGroup

        Public ReadOnly Property Ausrichtungen As String
            Get
                Return Text("Ausrichtungen")
            End Get
        End Property

        Public ReadOnly Property CSVDateiKopfdaten As String
            Get
                Return Text("CSVDateiKopfdaten")
            End Get
        End Property

        Public ReadOnly Property CSVDateiUndefiniertesSet As String
            Get
                Return Text("CSVDateiUndefiniertesSet")
            End Get
        End Property

        Public ReadOnly Property Einstellungen As String
            Get
                Return Text("Einstellungen")
            End Get
        End Property

        Public ReadOnly Property ErrorAndWarnings As String
            Get
                Return Text("ErrorAndWarnings")
            End Get
        End Property

        Public ReadOnly Property Kopfdaten As String
            Get
                Return Text("Kopfdaten")
            End Get
        End Property

        ''' <summary>
        ''' LayoutDocument_MissingReferenceFeaturesOnOPR and
        ''' Window_MissingReferenceFeaturesInOPRCommands are two keys, so the two titles can differ.
        ''' </summary>
        Public ReadOnly Property LayoutDocument_MissingReferenceFeaturesOnOPR As String
            Get
                Return Text("LayoutDocument_MissingReferenceFeaturesOnOPR")
            End Get
        End Property

        Public ReadOnly Property LizenzInformationen As String
            Get
                Return Text("LizenzInformationen")
            End Get
        End Property

        Public ReadOnly Property MeasuredFeatures As String
            Get
                Return Text("MeasuredFeatures")
            End Get
        End Property

        Public ReadOnly Property Messprogramm As String
            Get
                Return Text("Messprogramm")
            End Get
        End Property

        Public ReadOnly Property Normteil As String
            Get
                Return Text("Normteil")
            End Get
        End Property

        Public ReadOnly Property Normteile As String
            Get
                Return Text("Normteile")
            End Get
        End Property

        ''' <summary>
        ''' OpenCSVFile_BMWIPP and OpenCSVFile_DCA3 give one title per file kind; each is its own
        ''' resource.
        ''' </summary>
        Public ReadOnly Property OpenCSVFile_BMWIPP As String
            Get
                Return Text("OpenCSVFile_BMWIPP")
            End Get
        End Property

        Public ReadOnly Property OpenCSVFile_DCA3 As String
            Get
                Return Text("OpenCSVFile_DCA3")
            End Get
        End Property

        Public ReadOnly Property OpenFilterDatei As String
            Get
                Return Text("OpenFilterDatei")
            End Get
        End Property

        Public ReadOnly Property SaveAsDialog_BMWIppDatei_Filter As String
            Get
                Return Text("SaveAsDialog_BMWIppDatei_Filter")
            End Get
        End Property

        Public ReadOnly Property SaveAsDialog_BMWIppDatei_Title As String
            Get
                Return Text("SaveAsDialog_BMWIppDatei_Title")
            End Get
        End Property

        Public ReadOnly Property SelectFileToPrint As String
            Get
                Return Text("SelectFileToPrint")
            End Get
        End Property

        Public ReadOnly Property Window_MissingReferenceFeaturesInOPRCommands As String
            Get
                Return Text("Window_MissingReferenceFeaturesInOPRCommands")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The ChangeManager_ keys come in related groups, such as TheoSuffix and TheoVector, but each
    ''' is looked up as a resource of its own.
    ''' </summary>
    Public Class Localize_ToolTip
        Inherits LocalizeGroup

        Public ReadOnly Property ChangeManager_Alignment As String
            Get
                Return Text("ChangeManager_Alignment")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_Axis As String
            Get
                Return Text("ChangeManager_Axis")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_AxisIsMissing As String
            Get
                Return Text("ChangeManager_AxisIsMissing")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_BMWIppFeatureLabelIsMissing As String
            Get
                Return Text("ChangeManager_BMWIppFeatureLabelIsMissing")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_CommentIsMissing As String
            Get
                Return Text("ChangeManager_CommentIsMissing")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_Dimension As String
            Get
                Return Text("ChangeManager_Dimension")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_DimensionIDDoesNotMatch As String
            Get
                Return Text("ChangeManager_DimensionIDDoesNotMatch")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_DimensionIsMissing As String
            Get
                Return Text("ChangeManager_DimensionIsMissing")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_EdgeVector As String
            Get
                Return Text("ChangeManager_EdgeVector")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_Feature As String
            Get
                Return Text("ChangeManager_Feature")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_FidesCommentIsMissing As String
            Get
                Return Text("ChangeManager_FidesCommentIsMissing")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_KFieldIsMissing As String
            Get
                Return Text("ChangeManager_KFieldIsMissing")
            End Get
        End Property

        ''' <summary>
        ''' ChangeManager_Nennwert and ChangeManager_Nominal are distinct keys; both exist, and
        ''' editing one leaves the other as it was.
        ''' </summary>
        Public ReadOnly Property ChangeManager_Nennwert As String
            Get
                Return Text("ChangeManager_Nennwert")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_Nominal As String
            Get
                Return Text("ChangeManager_Nominal")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_NotSupportedFeature As String
            Get
                Return Text("ChangeManager_NotSupportedFeature")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_PlaneVector As String
            Get
                Return Text("ChangeManager_PlaneVector")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_ReportVector As String
            Get
                Return Text("ChangeManager_ReportVector")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_RTAxisIsMandatory As String
            Get
                Return Text("ChangeManager_RTAxisIsMandatory")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_SlotVector As String
            Get
                Return Text("ChangeManager_SlotVector")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_SurfaceVector As String
            Get
                Return Text("ChangeManager_SurfaceVector")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_TargCoord As String
            Get
                Return Text("ChangeManager_TargCoord")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_TargSuffix As String
            Get
                Return Text("ChangeManager_TargSuffix")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_TargVector As String
            Get
                Return Text("ChangeManager_TargVector")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_TheoSuffix As String
            Get
                Return Text("ChangeManager_TheoSuffix")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_TheoVector As String
            Get
                Return Text("ChangeManager_TheoVector")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_Thickness As String
            Get
                Return Text("ChangeManager_Thickness")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_ThicknessType As String
            Get
                Return Text("ChangeManager_ThicknessType")
            End Get
        End Property

        Public ReadOnly Property ChangeManager_WrongFeatureIDInTracefieldCommand As String
            Get
                Return Text("ChangeManager_WrongFeatureIDInTracefieldCommand")
            End Get
        End Property

        Public ReadOnly Property IPD_Datei As String
            Get
                Return Text("IPD_Datei")
            End Get
        End Property

        ''' <summary>
        ''' Five Mappen_ keys, one for each mapping outcome named; each outcome's text is translated
        ''' on its own.
        ''' </summary>
        Public ReadOnly Property Mappen_ByMultipleKoordinate As String
            Get
                Return Text("Mappen_ByMultipleKoordinate")
            End Get
        End Property

        Public ReadOnly Property Mappen_ByMultiplePointID As String
            Get
                Return Text("Mappen_ByMultiplePointID")
            End Get
        End Property

        Public ReadOnly Property Mappen_ByUniqueKoordinate As String
            Get
                Return Text("Mappen_ByUniqueKoordinate")
            End Get
        End Property

        Public ReadOnly Property Mappen_ByUniquePointID As String
            Get
                Return Text("Mappen_ByUniquePointID")
            End Get
        End Property

        Public ReadOnly Property Mappen_NotMapped As String
            Get
                Return Text("Mappen_NotMapped")
            End Get
        End Property

        Public ReadOnly Property Normteil_Datei As String
            Get
                Return Text("Normteil_Datei")
            End Get
        End Property

        Public ReadOnly Property NormteilBearbeiten As String
            Get
                Return Text("NormteilBearbeiten")
            End Get
        End Property

        Public ReadOnly Property QDASKField As String
            Get
                Return Text("QDASKField")
            End Get
        End Property

        Public ReadOnly Property Tasterdatei As String
            Get
                Return Text("Tasterdatei")
            End Get
        End Property

        Public ReadOnly Property VerifySectionCutPlanes As String
            Get
                Return Text("VerifySectionCutPlanes")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Messages are read at the moment they are asked for. A message fetched before a change of
    ''' culture and stored elsewhere keeps its old language.
    ''' </summary>
    Public Class Localize_Validation
        Inherits LocalizeGroup

        Public ReadOnly Property DiesesNormteilIstBereitsVorhanden As String
            Get
                Return Text("DiesesNormteilIstBereitsVorhanden")
            End Get
        End Property

        ''' <summary>
        ''' The key contains ü; it must match the resource name letter for letter.
        ''' </summary>
        Public ReadOnly Property SternIstKeinGültigesZeichen As String
            Get
                Return Text("SternIstKeinGültigesZeichen")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The texts of one task dialog: the resources Name_MainInstruction, Name_Content,
    ''' Name_CommandButtonFirst, Name_ExpandedInfo and Name_FooterText.
    ''' </summary>
    Public Class LocalizedTaskDialog
        ''' <summary>
        ''' The name prefix; every key of this dialog is this prefix, an underscore and a suffix.
        ''' </summary>
        Private ReadOnly _name As String

        ''' <summary>
        ''' Friend, so only this assembly creates dialogs, here Localize_TaskDialogs and the
        ''' ExportXYZ subclass.
        ''' </summary>
        Friend Sub New(name As String)
            _name = name
        End Sub

        ''' <summary>
        ''' The same fallback as LocalizeGroup.Text, written out again because this class does not
        ''' derive from LocalizeGroup and cannot reach its Protected function.
        ''' </summary>
        Private Function Part(suffix As String) As String
            ' For the name UpdateInspectionFilesComment and the suffix Content, this gives
            ' UpdateInspectionFilesComment_Content. If GetText returns Nothing for it, that whole
            ' string is returned.
            Dim key = _name & "_" & suffix
            Return If(ResourceCSVConverter.GetText(key), key)
        End Function

        Public ReadOnly Property MainInstruction As String
            Get
                Return Part("MainInstruction")
            End Get
        End Property

        Public ReadOnly Property Content As String
            Get
                Return Part("Content")
            End Get
        End Property

        ''' <summary>
        ''' Only one command-button key exists per dialog, and its suffix, CommandButtonFirst, is
        ''' fixed here.
        ''' </summary>
        Public ReadOnly Property CommandButtonFirst As String
            Get
                Return Part("CommandButtonFirst")
            End Get
        End Property

        ''' <summary>
        ''' A dialog without this resource shows the composed key, such as ExportXYZ_ExpandedInfo,
        ''' not an empty text. An empty resource, by contrast, is shown empty.
        ''' </summary>
        Public ReadOnly Property ExpandedInfo As String
            Get
                Return Part("ExpandedInfo")
            End Get
        End Property

        Public ReadOnly Property FooterText As String
            Get
                Return Part("FooterText")
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Adds nothing but the fixed name, so callers get the ExportXYZ texts without passing that
    ''' name themselves.
    ''' </summary>
    Public Class Localize_TaskDialog_ExportXYZ
        Inherits LocalizedTaskDialog

        Friend Sub New()
            ' This string must equal the resource prefix, giving keys such as
            ' ExportXYZ_MainInstruction and ExportXYZ_FooterText.
            MyBase.New("ExportXYZ")
        End Sub
    End Class


End Namespace
