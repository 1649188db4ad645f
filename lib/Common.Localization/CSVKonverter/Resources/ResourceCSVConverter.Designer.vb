' One property per entry of ResourceCSVConverter.resx (kept in step with it): the text of the key
' in ResourceCSVConverter.Culture. 004 reads them by name, through NameOf and by reflection.

Namespace CSVKonverter.Resources

    Partial Public Class ResourceCSVConverter

        Public Shared ReadOnly Property Activity_AnalyzingSupportedFeaturesAndOperations As String
            Get
                Return ResourceManager.GetString("Activity_AnalyzingSupportedFeaturesAndOperations", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_AnalyzingTheArmAssignment As String
            Get
                Return ResourceManager.GetString("Activity_AnalyzingTheArmAssignment", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_AnsichtAnzeigen As String
            Get
                Return ResourceManager.GetString("Activity_AnsichtAnzeigen", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_AssigningFeaturesToTheOperations As String
            Get
                Return ResourceManager.GetString("Activity_AssigningFeaturesToTheOperations", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_AssigningMSTStatements As String
            Get
                Return ResourceManager.GetString("Activity_AssigningMSTStatements", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_AssigningTGAndTOLStatements As String
            Get
                Return ResourceManager.GetString("Activity_AssigningTGAndTOLStatements", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_AssigningTXTStatements As String
            Get
                Return ResourceManager.GetString("Activity_AssigningTXTStatements", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_Auf As String
            Get
                Return ResourceManager.GetString("Activity_Auf", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_AutoInsertMovesFromCSVConverter As String
            Get
                Return ResourceManager.GetString("Activity_AutoInsertMovesFromCSVConverter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ComparingCSVListWithPPFor As String
            Get
                Return ResourceManager.GetString("Activity_ComparingCSVListWithPPFor", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_CreateNewMeasurementRoutine As String
            Get
                Return ResourceManager.GetString("Activity_CreateNewMeasurementRoutine", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_CreatingTheExecutionOrderedList As String
            Get
                Return ResourceManager.GetString("Activity_CreatingTheExecutionOrderedList", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_DeleteAnweisungenFür As String
            Get
                Return ResourceManager.GetString("Activity_DeleteAnweisungenFür", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_DerVorgangWurdeBeendet As String
            Get
                Return ResourceManager.GetString("Activity_DerVorgangWurdeBeendet", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_EinlesenDerDefaultParameter As String
            Get
                Return ResourceManager.GetString("Activity_EinlesenDerDefaultParameter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ErstelleListeMitElementenZumVergleich As String
            Get
                Return ResourceManager.GetString("Activity_ErstelleListeMitElementenZumVergleich", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ErstelleListMitAnweisungenZumLöschen As String
            Get
                Return ResourceManager.GetString("Activity_ErstelleListMitAnweisungenZumLöschen", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ErstellenDerAnsicht As String
            Get
                Return ResourceManager.GetString("Activity_ErstellenDerAnsicht", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ESFMatchCAD As String
            Get
                Return ResourceManager.GetString("Activity_ESFMatchCAD", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ExamineVectorPointFor As String
            Get
                Return ResourceManager.GetString("Activity_ExamineVectorPointFor", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ExportMeasurementRoutineToBWMIppFile As String
            Get
                Return ResourceManager.GetString("Activity_ExportMeasurementRoutineToBWMIppFile", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ImportBWMIppFileFromComment As String
            Get
                Return ResourceManager.GetString("Activity_ImportBWMIppFileFromComment", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ImportBWMIppFileWithMeasurementResults As String
            Get
                Return ResourceManager.GetString("Activity_ImportBWMIppFileWithMeasurementResults", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_LeseLizens As String
            Get
                Return ResourceManager.GetString("Activity_LeseLizens", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_LeseMessprogramme As String
            Get
                Return ResourceManager.GetString("Activity_LeseMessprogramme", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_MapFeatureFor As String
            Get
                Return ResourceManager.GetString("Activity_MapFeatureFor", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_MirroringFeaturesAndOPR As String
            Get
                Return ResourceManager.GetString("Activity_MirroringFeaturesAndOPR", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_Of As String
            Get
                Return ResourceManager.GetString("Activity_Of", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_OperationWasCancelled As String
            Get
                Return ResourceManager.GetString("Activity_OperationWasCancelled", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_Process As String
            Get
                Return ResourceManager.GetString("Activity_Process", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ProcessingTOLStatements As String
            Get
                Return ResourceManager.GetString("Activity_ProcessingTOLStatements", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_Read As String
            Get
                Return ResourceManager.GetString("Activity_Read", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_Ready As String
            Get
                Return ResourceManager.GetString("Activity_Ready", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ReplacingVectorPointFor As String
            Get
                Return ResourceManager.GetString("Activity_ReplacingVectorPointFor", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_SchreibeMerkmalFür As String
            Get
                Return ResourceManager.GetString("Activity_SchreibeMerkmalFür", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_SearchingForGroups As String
            Get
                Return ResourceManager.GetString("Activity_SearchingForGroups", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_SearchingPPForVectorPoint As String
            Get
                Return ResourceManager.GetString("Activity_SearchingPPForVectorPoint", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_SortingFeaturesAndOPRBySets As String
            Get
                Return ResourceManager.GetString("Activity_SortingFeaturesAndOPRBySets", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_SortingFeaturesAndOPRInExecutionOrder As String
            Get
                Return ResourceManager.GetString("Activity_SortingFeaturesAndOPRInExecutionOrder", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_SortingFeaturesInsideOfOperations As String
            Get
                Return ResourceManager.GetString("Activity_SortingFeaturesInsideOfOperations", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_SucheKandidatenZumLöschen As String
            Get
                Return ResourceManager.GetString("Activity_SucheKandidatenZumLöschen", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_Thread As String
            Get
                Return ResourceManager.GetString("Activity_Thread", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_Threads As String
            Get
                Return ResourceManager.GetString("Activity_Threads", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_UpdateESFFromCAD As String
            Get
                Return ResourceManager.GetString("Activity_UpdateESFFromCAD", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_UpdatingPPWithMappedFeaturesFor As String
            Get
                Return ResourceManager.GetString("Activity_UpdatingPPWithMappedFeaturesFor", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_VerifiyingIfFeatureExistsInPP As String
            Get
                Return ResourceManager.GetString("Activity_VerifiyingIfFeatureExistsInPP", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_VerifiyingIfFeatureOrOPRWereModified As String
            Get
                Return ResourceManager.GetString("Activity_VerifiyingIfFeatureOrOPRWereModified", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_VerifiyingThatDISTStatementsAreComplete As String
            Get
                Return ResourceManager.GetString("Activity_VerifiyingThatDISTStatementsAreComplete", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_VerifiyingThatFeaturesAndOperationsExistsOnlyOnce As String
            Get
                Return ResourceManager.GetString("Activity_VerifiyingThatFeaturesAndOperationsExistsOnlyOnce", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_VerifiyingThatMSTStatementsAreComplete As String
            Get
                Return ResourceManager.GetString("Activity_VerifiyingThatMSTStatementsAreComplete", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_VerifiyingThatOPRStatementsAreComplete As String
            Get
                Return ResourceManager.GetString("Activity_VerifiyingThatOPRStatementsAreComplete", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_VerifiyingThatStandardPartArePresent As String
            Get
                Return ResourceManager.GetString("Activity_VerifiyingThatStandardPartArePresent", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_VerifiyingTheExistenceOfFeaturesThatAreMarkedToMirror As String
            Get
                Return ResourceManager.GetString("Activity_VerifiyingTheExistenceOfFeaturesThatAreMarkedToMirror", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_VerifyIfFeatureVectorIsFlipped As String
            Get
                Return ResourceManager.GetString("Activity_VerifyIfFeatureVectorIsFlipped", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_WritingAutomationCommandsFor As String
            Get
                Return ResourceManager.GetString("Activity_WritingAutomationCommandsFor", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_WritingGroupCommandsFor As String
            Get
                Return ResourceManager.GetString("Activity_WritingGroupCommandsFor", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_WritingSectionCutPlaneFor As String
            Get
                Return ResourceManager.GetString("Activity_WritingSectionCutPlaneFor", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_WritingVectorPointFor As String
            Get
                Return ResourceManager.GetString("Activity_WritingVectorPointFor", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_ÜberprüfeFunktionsmasse As String
            Get
                Return ResourceManager.GetString("Activity_ÜberprüfeFunktionsmasse", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AddingWorkplanes As String
            Get
                Return ResourceManager.GetString("AddingWorkplanes", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Analyzing_Commands As String
            Get
                Return ResourceManager.GetString("Analyzing_Commands", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Anzahl_Punkte As String
            Get
                Return ResourceManager.GetString("Anzahl_Punkte", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ApplicationWillRestart_Caption As String
            Get
                Return ResourceManager.GetString("ApplicationWillRestart_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ApplicationWillRestart_Message As String
            Get
                Return ResourceManager.GetString("ApplicationWillRestart_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AssignNewStandardPart_Header As String
            Get
                Return ResourceManager.GetString("AssignNewStandardPart_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ausrichtungen As String
            Get
                Return ResourceManager.GetString("Ausrichtungen", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BMWLicenseIsMissing_Caption As String
            Get
                Return ResourceManager.GetString("BMWLicenseIsMissing_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BMWLicenseIsMissing_Message As String
            Get
                Return ResourceManager.GetString("BMWLicenseIsMissing_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_Bereich As String
            Get
                Return ResourceManager.GetString("Category_Bereich", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_CSVExport As String
            Get
                Return ResourceManager.GetString("Category_CSVExport", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_Dimensions As String
            Get
                Return ResourceManager.GetString("Category_Dimensions", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_Einstellen As String
            Get
                Return ResourceManager.GetString("Category_Einstellen", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_Elemente As String
            Get
                Return ResourceManager.GetString("Category_Elemente", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_ESFMatchCAD As String
            Get
                Return ResourceManager.GetString("Category_ESFMatchCAD", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_ExportIXVIVANIpp As String
            Get
                Return ResourceManager.GetString("Category_ExportIXVIVANIpp", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_MultiThreading As String
            Get
                Return ResourceManager.GetString("Category_MultiThreading", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_Others As String
            Get
                Return ResourceManager.GetString("Category_Others", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_ProbeFile As String
            Get
                Return ResourceManager.GetString("Category_ProbeFile", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_SearchFeatures As String
            Get
                Return ResourceManager.GetString("Category_SearchFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_Standardpart As String
            Get
                Return ResourceManager.GetString("Category_Standardpart", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_WriteOptions As String
            Get
                Return ResourceManager.GetString("Category_WriteOptions", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Category_Änderungsmanager As String
            Get
                Return ResourceManager.GetString("Category_Änderungsmanager", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_Alignment As String
            Get
                Return ResourceManager.GetString("ChangeManager_Alignment", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_Axis As String
            Get
                Return ResourceManager.GetString("ChangeManager_Axis", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_AxisIsMissing As String
            Get
                Return ResourceManager.GetString("ChangeManager_AxisIsMissing", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_BMWIppFeatureLabelIsMissing As String
            Get
                Return ResourceManager.GetString("ChangeManager_BMWIppFeatureLabelIsMissing", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_CommentIsMissing As String
            Get
                Return ResourceManager.GetString("ChangeManager_CommentIsMissing", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_Dimension As String
            Get
                Return ResourceManager.GetString("ChangeManager_Dimension", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_DimensionIDDoesNotMatch As String
            Get
                Return ResourceManager.GetString("ChangeManager_DimensionIDDoesNotMatch", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_DimensionIsMissing As String
            Get
                Return ResourceManager.GetString("ChangeManager_DimensionIsMissing", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_EdgeVector As String
            Get
                Return ResourceManager.GetString("ChangeManager_EdgeVector", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_Feature As String
            Get
                Return ResourceManager.GetString("ChangeManager_Feature", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_FidesCommentIsMissing As String
            Get
                Return ResourceManager.GetString("ChangeManager_FidesCommentIsMissing", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_KFieldIsMissing As String
            Get
                Return ResourceManager.GetString("ChangeManager_KFieldIsMissing", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_Nennwert As String
            Get
                Return ResourceManager.GetString("ChangeManager_Nennwert", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_Nominal As String
            Get
                Return ResourceManager.GetString("ChangeManager_Nominal", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_NotSupportedFeature As String
            Get
                Return ResourceManager.GetString("ChangeManager_NotSupportedFeature", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_PlaneVector As String
            Get
                Return ResourceManager.GetString("ChangeManager_PlaneVector", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_ReportVector As String
            Get
                Return ResourceManager.GetString("ChangeManager_ReportVector", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_RTAxisIsMandatory As String
            Get
                Return ResourceManager.GetString("ChangeManager_RTAxisIsMandatory", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_SlotVector As String
            Get
                Return ResourceManager.GetString("ChangeManager_SlotVector", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_SurfaceVector As String
            Get
                Return ResourceManager.GetString("ChangeManager_SurfaceVector", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_TargCoord As String
            Get
                Return ResourceManager.GetString("ChangeManager_TargCoord", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_TargSuffix As String
            Get
                Return ResourceManager.GetString("ChangeManager_TargSuffix", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_TargVector As String
            Get
                Return ResourceManager.GetString("ChangeManager_TargVector", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_TheoSuffix As String
            Get
                Return ResourceManager.GetString("ChangeManager_TheoSuffix", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_TheoVector As String
            Get
                Return ResourceManager.GetString("ChangeManager_TheoVector", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_Thickness As String
            Get
                Return ResourceManager.GetString("ChangeManager_Thickness", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_ThicknessType As String
            Get
                Return ResourceManager.GetString("ChangeManager_ThicknessType", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChangeManager_WrongFeatureIDInTracefieldCommand As String
            Get
                Return ResourceManager.GetString("ChangeManager_WrongFeatureIDInTracefieldCommand", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Checkbox_IsBasePlane_Content As String
            Get
                Return ResourceManager.GetString("Checkbox_IsBasePlane_Content", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CloseApplication_Caption As String
            Get
                Return ResourceManager.GetString("CloseApplication_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CloseApplication_Message As String
            Get
                Return ResourceManager.GetString("CloseApplication_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Column_FileName As String
            Get
                Return ResourceManager.GetString("Column_FileName", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Column_LineNumber As String
            Get
                Return ResourceManager.GetString("Column_LineNumber", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Column_OPR As String
            Get
                Return ResourceManager.GetString("Column_OPR", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Column_Type As String
            Get
                Return ResourceManager.GetString("Column_Type", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ComboBoxItem_ShowBothCarSides_ToolTip As String
            Get
                Return ResourceManager.GetString("ComboBoxItem_ShowBothCarSides_ToolTip", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ComboBoxItem_ShowLeftCarSide_ToolTip As String
            Get
                Return ResourceManager.GetString("ComboBoxItem_ShowLeftCarSide_ToolTip", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ComboBoxItem_ShowRightCarSide_ToolTip As String
            Get
                Return ResourceManager.GetString("ComboBoxItem_ShowRightCarSide_ToolTip", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Comment_FehlerInRPSAusrichtung As String
            Get
                Return ResourceManager.GetString("Comment_FehlerInRPSAusrichtung", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CommonDialog_CSV_Filter As String
            Get
                Return ResourceManager.GetString("CommonDialog_CSV_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CommonDialog_Normteil_Filter As String
            Get
                Return ResourceManager.GetString("CommonDialog_Normteil_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CommonDialog_OpenINSFile As String
            Get
                Return ResourceManager.GetString("CommonDialog_OpenINSFile", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CommonDialog_OpenNormteil As String
            Get
                Return ResourceManager.GetString("CommonDialog_OpenNormteil", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CommonDialog_SaveNormteil As String
            Get
                Return ResourceManager.GetString("CommonDialog_SaveNormteil", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CompareFiles_Text As String
            Get
                Return ResourceManager.GetString("CompareFiles_Text", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CoreView_Datei_Filter As String
            Get
                Return ResourceManager.GetString("CoreView_Datei_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CoreView_Datei_Title As String
            Get
                Return ResourceManager.GetString("CoreView_Datei_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateInspectionFilesComment_CommandButtonFirst As String
            Get
                Return ResourceManager.GetString("CreateInspectionFilesComment_CommandButtonFirst", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateInspectionFilesComment_Content As String
            Get
                Return ResourceManager.GetString("CreateInspectionFilesComment_Content", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateInspectionFilesComment_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("CreateInspectionFilesComment_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateInspectionFilesComment_FooterText As String
            Get
                Return ResourceManager.GetString("CreateInspectionFilesComment_FooterText", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateInspectionFilesComment_MainInstruction As String
            Get
                Return ResourceManager.GetString("CreateInspectionFilesComment_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CSVConverter_AvalonDock As String
            Get
                Return ResourceManager.GetString("CSVConverter_AvalonDock", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CSVConverter_RightClick_Menu_MessPP_Commands As String
            Get
                Return ResourceManager.GetString("CSVConverter_RightClick_Menu_MessPP_Commands", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CSVDateiKopfdaten As String
            Get
                Return ResourceManager.GetString("CSVDateiKopfdaten", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CSVDateiUndefiniertesSet As String
            Get
                Return ResourceManager.GetString("CSVDateiUndefiniertesSet", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CSVFileHeaderWasWritten_Caption As String
            Get
                Return ResourceManager.GetString("CSVFileHeaderWasWritten_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CSVFileHeaderWasWritten_Message As String
            Get
                Return ResourceManager.GetString("CSVFileHeaderWasWritten_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataGridTemplateColumn_DescriptionHeader As String
            Get
                Return ResourceManager.GetString("DataGridTemplateColumn_DescriptionHeader", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultStandardPartFileAsWritten_Caption As String
            Get
                Return ResourceManager.GetString("DefaultStandardPartFileAsWritten_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultStandardPartFileAsWritten_Message As String
            Get
                Return ResourceManager.GetString("DefaultStandardPartFileAsWritten_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultStandardPartFileUpdate_Caption As String
            Get
                Return ResourceManager.GetString("DefaultStandardPartFileUpdate_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultStandardPartFileUpdate_Message As String
            Get
                Return ResourceManager.GetString("DefaultStandardPartFileUpdate_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteExistingFilter_Caption As String
            Get
                Return ResourceManager.GetString("DeleteExistingFilter_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteExistingFilter_Message As String
            Get
                Return ResourceManager.GetString("DeleteExistingFilter_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteMarkedFeatures_Caption As String
            Get
                Return ResourceManager.GetString("DeleteMarkedFeatures_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteMarkedFeatures_Message As String
            Get
                Return ResourceManager.GetString("DeleteMarkedFeatures_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeletingGroups As String
            Get
                Return ResourceManager.GetString("DeletingGroups", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeletingStructurLabels As String
            Get
                Return ResourceManager.GetString("DeletingStructurLabels", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_AddTips As String
            Get
                Return ResourceManager.GetString("Description_AddTips", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_AutoAssignArms As String
            Get
                Return ResourceManager.GetString("Description_AutoAssignArms", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_Company As String
            Get
                Return ResourceManager.GetString("Description_Company", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_CreateDimensions As String
            Get
                Return ResourceManager.GetString("Description_CreateDimensions", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_DimensionAxisForSurfaceVector As String
            Get
                Return ResourceManager.GetString("Description_DimensionAxisForSurfaceVector", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_DimensionTolerance As String
            Get
                Return ResourceManager.GetString("Description_DimensionTolerance", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_Einstellpunkte As String
            Get
                Return ResourceManager.GetString("Description_Einstellpunkte", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_EnableMultiThreading As String
            Get
                Return ResourceManager.GetString("Description_EnableMultiThreading", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_InsertAtLabel As String
            Get
                Return ResourceManager.GetString("Description_InsertAtLabel", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_InsertAtMode As String
            Get
                Return ResourceManager.GetString("Description_InsertAtMode", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IPDFile As String
            Get
                Return ResourceManager.GetString("Description_IPDFile", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsAttachedPPVisible As String
            Get
                Return ResourceManager.GetString("Description_IsAttachedPPVisible", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsAutoCreateRMEASFeatures As String
            Get
                Return ResourceManager.GetString("Description_IsAutoCreateRMEASFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsAutoLoadCSV As String
            Get
                Return ResourceManager.GetString("Description_IsAutoLoadCSV", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsAutoLoadMR As String
            Get
                Return ResourceManager.GetString("Description_IsAutoLoadMR", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsBitOnLayerFilterEnabled As String
            Get
                Return ResourceManager.GetString("Description_IsBitOnLayerFilterEnabled", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsChangemanagerSupportEnabledFor_Alignments As String
            Get
                Return ResourceManager.GetString("Description_IsChangemanagerSupportEnabledFor_Alignments", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsChangemanagerSupportEnabledFor_Comments As String
            Get
                Return ResourceManager.GetString("Description_IsChangemanagerSupportEnabledFor_Comments", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsFullScreenComment As String
            Get
                Return ResourceManager.GetString("Description_IsFullScreenComment", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsLoadStandardpartFromDALSARIXFolder As String
            Get
                Return ResourceManager.GetString("Description_IsLoadStandardpartFromDALSARIXFolder", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsLoadStandardpartFromVWMPFolder As String
            Get
                Return ResourceManager.GetString("Description_IsLoadStandardpartFromVWMPFolder", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsRemoveMPCommentDuringCSVExport As String
            Get
                Return ResourceManager.GetString("Description_IsRemoveMPCommentDuringCSVExport", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsRTInApproachDirection As String
            Get
                Return ResourceManager.GetString("Description_IsRTInApproachDirection", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsSchreibenFromEventSelected As String
            Get
                Return ResourceManager.GetString("Description_IsSchreibenFromEventSelected", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsShowMissingFeatures As String
            Get
                Return ResourceManager.GetString("Description_IsShowMissingFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsShowXYZCoordColumn As String
            Get
                Return ResourceManager.GetString("Description_IsShowXYZCoordColumn", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsVWNormSchritteSchreiben As String
            Get
                Return ResourceManager.GetString("Description_IsVWNormSchritteSchreiben", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_IsXYZOutputUnconditioned As String
            Get
                Return ResourceManager.GetString("Description_IsXYZOutputUnconditioned", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_LangesLochAusrichten As String
            Get
                Return ResourceManager.GetString("Description_LangesLochAusrichten", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_MaxDistanceESFToCAD As String
            Get
                Return ResourceManager.GetString("Description_MaxDistanceESFToCAD", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_MaxSearchLength As String
            Get
                Return ResourceManager.GetString("Description_MaxSearchLength", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_NumberOfHits As String
            Get
                Return ResourceManager.GetString("Description_NumberOfHits", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_NumberOfThreads As String
            Get
                Return ResourceManager.GetString("Description_NumberOfThreads", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_OpenESFDialog As String
            Get
                Return ResourceManager.GetString("Description_OpenESFDialog", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_OutputCase As String
            Get
                Return ResourceManager.GetString("Description_OutputCase", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_PointTyp As String
            Get
                Return ResourceManager.GetString("Description_PointTyp", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_ProbeFile As String
            Get
                Return ResourceManager.GetString("Description_ProbeFile", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_RPSAdjustment As String
            Get
                Return ResourceManager.GetString("Description_RPSAdjustment", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_SearchLikeString As String
            Get
                Return ResourceManager.GetString("Description_SearchLikeString", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_StampingCarBody As String
            Get
                Return ResourceManager.GetString("Description_StampingCarBody", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_Suchlauf As String
            Get
                Return ResourceManager.GetString("Description_Suchlauf", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_Suchlauftiefe As String
            Get
                Return ResourceManager.GetString("Description_Suchlauftiefe", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_SuchlauftiefeModus As String
            Get
                Return ResourceManager.GetString("Description_SuchlauftiefeModus", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_Threshold_IJK As String
            Get
                Return ResourceManager.GetString("Description_Threshold_IJK", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_Threshold_Mappen As String
            Get
                Return ResourceManager.GetString("Description_Threshold_Mappen", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_Threshold_TOL As String
            Get
                Return ResourceManager.GetString("Description_Threshold_TOL", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_Threshold_VAR As String
            Get
                Return ResourceManager.GetString("Description_Threshold_VAR", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_Threshold_XYZ As String
            Get
                Return ResourceManager.GetString("Description_Threshold_XYZ", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_WriteGroups As String
            Get
                Return ResourceManager.GetString("Description_WriteGroups", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_WritePCDAutoFeature As String
            Get
                Return ResourceManager.GetString("Description_WritePCDAutoFeature", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Description_WriteStructurLabels As String
            Get
                Return ResourceManager.GetString("Description_WriteStructurLabels", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DiesesNormteilIstBereitsVorhanden As String
            Get
                Return ResourceManager.GetString("DiesesNormteilIstBereitsVorhanden", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_AddTips As String
            Get
                Return ResourceManager.GetString("Displayname_AddTips", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DisplayName_AutoAssignArms As String
            Get
                Return ResourceManager.GetString("DisplayName_AutoAssignArms", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_Company As String
            Get
                Return ResourceManager.GetString("Displayname_Company", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_CreateDimensions As String
            Get
                Return ResourceManager.GetString("Displayname_CreateDimensions", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_DimensionAxisForSurfaceVector As String
            Get
                Return ResourceManager.GetString("Displayname_DimensionAxisForSurfaceVector", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_DimensionTolerance As String
            Get
                Return ResourceManager.GetString("Displayname_DimensionTolerance", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_Einstellpunkte As String
            Get
                Return ResourceManager.GetString("Displayname_Einstellpunkte", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_EnableMultiThreading As String
            Get
                Return ResourceManager.GetString("Displayname_EnableMultiThreading", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_ImportSettings As String
            Get
                Return ResourceManager.GetString("Displayname_ImportSettings", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DisplayName_InsertAtLabel As String
            Get
                Return ResourceManager.GetString("DisplayName_InsertAtLabel", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_InsertAtMode As String
            Get
                Return ResourceManager.GetString("Displayname_InsertAtMode", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IPDFile As String
            Get
                Return ResourceManager.GetString("Displayname_IPDFile", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IPExport_Defaults As String
            Get
                Return ResourceManager.GetString("Displayname_IPExport_Defaults", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsAttachedPPVisible As String
            Get
                Return ResourceManager.GetString("Displayname_IsAttachedPPVisible", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsAutoCreateRMEASFeatures As String
            Get
                Return ResourceManager.GetString("Displayname_IsAutoCreateRMEASFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsAutoLoadCSV As String
            Get
                Return ResourceManager.GetString("Displayname_IsAutoLoadCSV", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsAutoLoadMR As String
            Get
                Return ResourceManager.GetString("Displayname_IsAutoLoadMR", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsBitOnLayerFilterEnabled As String
            Get
                Return ResourceManager.GetString("Displayname_IsBitOnLayerFilterEnabled", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsChangemanagerSupportEnabledFor_Alignments As String
            Get
                Return ResourceManager.GetString("Displayname_IsChangemanagerSupportEnabledFor_Alignments", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsChangemanagerSupportEnabledFor_Comments As String
            Get
                Return ResourceManager.GetString("Displayname_IsChangemanagerSupportEnabledFor_Comments", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsFullScreenComment As String
            Get
                Return ResourceManager.GetString("Displayname_IsFullScreenComment", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsLoadStandardpartFromDALSARIXFolder As String
            Get
                Return ResourceManager.GetString("Displayname_IsLoadStandardpartFromDALSARIXFolder", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsLoadStandardpartFromVWMPFolder As String
            Get
                Return ResourceManager.GetString("Displayname_IsLoadStandardpartFromVWMPFolder", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DisplayName_IsRemoveMPCommentDuringCSVExport As String
            Get
                Return ResourceManager.GetString("DisplayName_IsRemoveMPCommentDuringCSVExport", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsRTInApproachDirection As String
            Get
                Return ResourceManager.GetString("Displayname_IsRTInApproachDirection", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsSchreibenFromEventSelected As String
            Get
                Return ResourceManager.GetString("Displayname_IsSchreibenFromEventSelected", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsShowMissingFeatures As String
            Get
                Return ResourceManager.GetString("Displayname_IsShowMissingFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsShowXYZCoordColumn As String
            Get
                Return ResourceManager.GetString("Displayname_IsShowXYZCoordColumn", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DisplayName_IsVWNormSchritteSchreiben As String
            Get
                Return ResourceManager.GetString("DisplayName_IsVWNormSchritteSchreiben", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_IsXYZOutputUnconditioned As String
            Get
                Return ResourceManager.GetString("Displayname_IsXYZOutputUnconditioned", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_LangesLochAusrichten As String
            Get
                Return ResourceManager.GetString("Displayname_LangesLochAusrichten", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_MaxDistanceESFToCAD As String
            Get
                Return ResourceManager.GetString("Displayname_MaxDistanceESFToCAD", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_MaxSearchLength As String
            Get
                Return ResourceManager.GetString("Displayname_MaxSearchLength", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_NumberOfHits As String
            Get
                Return ResourceManager.GetString("Displayname_NumberOfHits", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_NumberOfThreads As String
            Get
                Return ResourceManager.GetString("Displayname_NumberOfThreads", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_OpenESFDialog As String
            Get
                Return ResourceManager.GetString("Displayname_OpenESFDialog", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_OutputCase As String
            Get
                Return ResourceManager.GetString("Displayname_OutputCase", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_PointTyp As String
            Get
                Return ResourceManager.GetString("Displayname_PointTyp", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_ProbeFile As String
            Get
                Return ResourceManager.GetString("Displayname_ProbeFile", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_RPSAdjustment As String
            Get
                Return ResourceManager.GetString("Displayname_RPSAdjustment", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DisplayName_SearchLikeString As String
            Get
                Return ResourceManager.GetString("DisplayName_SearchLikeString", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_StampingCarBody As String
            Get
                Return ResourceManager.GetString("Displayname_StampingCarBody", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_Suchlauf As String
            Get
                Return ResourceManager.GetString("Displayname_Suchlauf", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_Suchlauftiefe As String
            Get
                Return ResourceManager.GetString("Displayname_Suchlauftiefe", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_SuchlauftiefeModus As String
            Get
                Return ResourceManager.GetString("Displayname_SuchlauftiefeModus", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_Threshold_IJK As String
            Get
                Return ResourceManager.GetString("Displayname_Threshold_IJK", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_Threshold_Mappen As String
            Get
                Return ResourceManager.GetString("Displayname_Threshold_Mappen", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_Threshold_TOL As String
            Get
                Return ResourceManager.GetString("Displayname_Threshold_TOL", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_Threshold_VAR As String
            Get
                Return ResourceManager.GetString("Displayname_Threshold_VAR", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_Threshold_XYZ As String
            Get
                Return ResourceManager.GetString("Displayname_Threshold_XYZ", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_WriteGroups As String
            Get
                Return ResourceManager.GetString("Displayname_WriteGroups", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_WritePCDAutoFeature As String
            Get
                Return ResourceManager.GetString("Displayname_WritePCDAutoFeature", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_WriteStructurLabels As String
            Get
                Return ResourceManager.GetString("Displayname_WriteStructurLabels", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DisplayName_WriteVWToolkitFeatures As String
            Get
                Return ResourceManager.GetString("DisplayName_WriteVWToolkitFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DocumentContent_Alignment_Title As String
            Get
                Return ResourceManager.GetString("DocumentContent_Alignment_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DocumentContent_Einstellpunkte_Title As String
            Get
                Return ResourceManager.GetString("DocumentContent_Einstellpunkte_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DocumentContent_ESFMatchCAD_Title As String
            Get
                Return ResourceManager.GetString("DocumentContent_ESFMatchCAD_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DocumentContent_FeaturesAndOperation_Title As String
            Get
                Return ResourceManager.GetString("DocumentContent_FeaturesAndOperation_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DocumentContent_FilterBitOnLayerPane_Title As String
            Get
                Return ResourceManager.GetString("DocumentContent_FilterBitOnLayerPane_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DocumentContent_Normteile_Title As String
            Get
                Return ResourceManager.GetString("DocumentContent_Normteile_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DocumentContent_Prüfplan_Title As String
            Get
                Return ResourceManager.GetString("DocumentContent_Prüfplan_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DuplicateFeaturesWereFoundDuringImport_Caption As String
            Get
                Return ResourceManager.GetString("DuplicateFeaturesWereFoundDuringImport_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DuplicateFeaturesWereFoundDuringImport_Message As String
            Get
                Return ResourceManager.GetString("DuplicateFeaturesWereFoundDuringImport_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Einlesen_Bereich As String
            Get
                Return ResourceManager.GetString("Einlesen_Bereich", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Einstellungen As String
            Get
                Return ResourceManager.GetString("Einstellungen", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_BEREICH_PRESSWERK As String
            Get
                Return ResourceManager.GetString("ENUM_BEREICH_PRESSWERK", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_BEREICH_PRODUKTION As String
            Get
                Return ResourceManager.GetString("ENUM_BEREICH_PRODUKTION", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_ESFTYPE_CONTOURPOINT As String
            Get
                Return ResourceManager.GetString("ENUM_ESFTYPE_CONTOURPOINT", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_ESFTYPE_HOLE As String
            Get
                Return ResourceManager.GetString("ENUM_ESFTYPE_HOLE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_ESFTYPE_POINT As String
            Get
                Return ResourceManager.GetString("ENUM_ESFTYPE_POINT", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_ESFTYPE_STANDARDPART As String
            Get
                Return ResourceManager.GetString("ENUM_ESFTYPE_STANDARDPART", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_ESFTYPE_UNKOWN As String
            Get
                Return ResourceManager.GetString("ENUM_ESFTYPE_UNKOWN", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_ANTASTRICHTUNG As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_ANTASTRICHTUNG", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_AUS As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_AUS", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_AUSRICHTUNG As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_AUSRICHTUNG", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_BEREICH As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_BEREICH", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_BYCOLOR As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_BYCOLOR", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_DATEI As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_DATEI", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_DIRECTION_OF_CHECK As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_DIRECTION_OF_CHECK", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_ESFFEATURETYPE As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_ESFFEATURETYPE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_FEATURE_TYPE As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_FEATURE_TYPE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_MEASURING_TASK As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_MEASURING_TASK", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_MESSPROGRAMM As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_MESSPROGRAMM", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_PCDFEATURETYPE As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_PCDFEATURETYPE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_SEKTION As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_SEKTION", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_SET As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_SET", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_TEILENUMMER As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_TEILENUMMER", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FILTER_VIER As String
            Get
                Return ResourceManager.GetString("ENUM_FILTER_VIER", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FIXTURING_CASE_ALWAYS As String
            Get
                Return ResourceManager.GetString("ENUM_FIXTURING_CASE_ALWAYS", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FIXTURING_CASE_YES_NO As String
            Get
                Return ResourceManager.GetString("ENUM_FIXTURING_CASE_YES_NO", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FX As String
            Get
                Return ResourceManager.GetString("ENUM_FX", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FY As String
            Get
                Return ResourceManager.GetString("ENUM_FY", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_FZ As String
            Get
                Return ResourceManager.GetString("ENUM_FZ", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_GROUPINGOPTION_FILE As String
            Get
                Return ResourceManager.GetString("ENUM_GROUPINGOPTION_FILE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_GROUPINGOPTION_OFF As String
            Get
                Return ResourceManager.GetString("ENUM_GROUPINGOPTION_OFF", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_GROUPINGOPTION_SECTIONCUTPLANE As String
            Get
                Return ResourceManager.GetString("ENUM_GROUPINGOPTION_SECTIONCUTPLANE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_GROUPINGOPTION_SET As String
            Get
                Return ResourceManager.GetString("ENUM_GROUPINGOPTION_SET", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_INSPECTIONFEATURES_FILTER_CHANGES As String
            Get
                Return ResourceManager.GetString("ENUM_INSPECTIONFEATURES_FILTER_CHANGES", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_INSPECTIONFEATURES_SORTBY_FEATURE_ID As String
            Get
                Return ResourceManager.GetString("ENUM_INSPECTIONFEATURES_SORTBY_FEATURE_ID", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_INSPECTIONFEATURES_SORTBY_INDEX_IN_FILE As String
            Get
                Return ResourceManager.GetString("ENUM_INSPECTIONFEATURES_SORTBY_INDEX_IN_FILE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_JANEIN_JA As String
            Get
                Return ResourceManager.GetString("ENUM_JANEIN_JA", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_JANEIN_NEIN As String
            Get
                Return ResourceManager.GetString("ENUM_JANEIN_NEIN", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_KLEIN_FX As String
            Get
                Return ResourceManager.GetString("ENUM_KLEIN_FX", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_KLEIN_FY As String
            Get
                Return ResourceManager.GetString("ENUM_KLEIN_FY", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_KLEIN_FZ As String
            Get
                Return ResourceManager.GetString("ENUM_KLEIN_FZ", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_MERKMALACHSE_D3 As String
            Get
                Return ResourceManager.GetString("ENUM_MERKMALACHSE_D3", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_MERKMALART_DISTANZ As String
            Get
                Return ResourceManager.GetString("ENUM_MERKMALART_DISTANZ", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_MERKMALART_DISTANZMAX As String
            Get
                Return ResourceManager.GetString("ENUM_MERKMALART_DISTANZMAX", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_MERKMALART_DISTANZMIN As String
            Get
                Return ResourceManager.GetString("ENUM_MERKMALART_DISTANZMIN", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_MERKMALART_LAGE As String
            Get
                Return ResourceManager.GetString("ENUM_MERKMALART_LAGE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_MERKMALART_POSITION As String
            Get
                Return ResourceManager.GetString("ENUM_MERKMALART_POSITION", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_MERKMALART_PUNKT_EBENE As String
            Get
                Return ResourceManager.GetString("ENUM_MERKMALART_PUNKT_EBENE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_MERKMALART_PUNKT_GERADE As String
            Get
                Return ResourceManager.GetString("ENUM_MERKMALART_PUNKT_GERADE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_MERKMALART_SYMMETRIE As String
            Get
                Return ResourceManager.GetString("ENUM_MERKMALART_SYMMETRIE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_MERKMALART_TMAX As String
            Get
                Return ResourceManager.GetString("ENUM_MERKMALART_TMAX", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_MERKMALART_UNKNOWN As String
            Get
                Return ResourceManager.GetString("ENUM_MERKMALART_UNKNOWN", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_NONE As String
            Get
                Return ResourceManager.GetString("ENUM_NONE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_STANDARDPART_CONE As String
            Get
                Return ResourceManager.GetString("ENUM_STANDARDPART_CONE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_STANDARDPART_CYLINDER As String
            Get
                Return ResourceManager.GetString("ENUM_STANDARDPART_CYLINDER", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_STANDARDPART_HUTMUTTER As String
            Get
                Return ResourceManager.GetString("ENUM_STANDARDPART_HUTMUTTER", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_STANDARDPART_MST_PARAMETER As String
            Get
                Return ResourceManager.GetString("ENUM_STANDARDPART_MST_PARAMETER", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_STANDARDPART_SHPERE As String
            Get
                Return ResourceManager.GetString("ENUM_STANDARDPART_SHPERE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_STANDARDPART_TBOLT As String
            Get
                Return ResourceManager.GetString("ENUM_STANDARDPART_TBOLT", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_STANDARDPART_THREADEDHOLE As String
            Get
                Return ResourceManager.GetString("ENUM_STANDARDPART_THREADEDHOLE", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_STANDARDPART_THREADEDPIN As String
            Get
                Return ResourceManager.GetString("ENUM_STANDARDPART_THREADEDPIN", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ENUM_STANDARDPART_UNKOWN As String
            Get
                Return ResourceManager.GetString("ENUM_STANDARDPART_UNKOWN", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Error_FeatureCannotBeWritten As String
            Get
                Return ResourceManager.GetString("Error_FeatureCannotBeWritten", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Error_FeatureExistMoreThanOnce As String
            Get
                Return ResourceManager.GetString("Error_FeatureExistMoreThanOnce", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Error_StandardpartIsMissing As String
            Get
                Return ResourceManager.GetString("Error_StandardpartIsMissing", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorAndWarnings As String
            Get
                Return ResourceManager.GetString("ErrorAndWarnings", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Exception_TELRILIN_CSVFILEHEADER_E_LabelIsMissing As String
            Get
                Return ResourceManager.GetString("Exception_TELRILIN_CSVFILEHEADER_E_LabelIsMissing", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Exception_TELRILIN_CSVFILEHEADER_S_LabelIsMissing As String
            Get
                Return ResourceManager.GetString("Exception_TELRILIN_CSVFILEHEADER_S_LabelIsMissing", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Exception_TELRILIN_CSVFILEHEADER_TooManyCommands As String
            Get
                Return ResourceManager.GetString("Exception_TELRILIN_CSVFILEHEADER_TooManyCommands", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ExportInCSVDatei As String
            Get
                Return ResourceManager.GetString("ExportInCSVDatei", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ExportToCSV_Caption As String
            Get
                Return ResourceManager.GetString("ExportToCSV_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ExportToCSV_Message As String
            Get
                Return ResourceManager.GetString("ExportToCSV_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ExportXYZ_CommandButtonFirst As String
            Get
                Return ResourceManager.GetString("ExportXYZ_CommandButtonFirst", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ExportXYZ_Content As String
            Get
                Return ResourceManager.GetString("ExportXYZ_Content", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ExportXYZ_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("ExportXYZ_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ExportXYZ_MainInstruction As String
            Get
                Return ResourceManager.GetString("ExportXYZ_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Fehler_BeimEinlesenDesMessprogramms As String
            Get
                Return ResourceManager.GetString("Fehler_BeimEinlesenDesMessprogramms", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Fehler_DerVorgangWirdAbgebrochen As String
            Get
                Return ResourceManager.GetString("Fehler_DerVorgangWirdAbgebrochen", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property File_Header As String
            Get
                Return ResourceManager.GetString("File_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Filter_Typ As String
            Get
                Return ResourceManager.GetString("Filter_Typ", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property frmMainText As String
            Get
                Return ResourceManager.GetString("frmMainText", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FzStrukturKz_Off As String
            Get
                Return ResourceManager.GetString("FzStrukturKz_Off", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FzStrukturKz_On As String
            Get
                Return ResourceManager.GetString("FzStrukturKz_On", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GeometrieRotaionVorbereitung As String
            Get
                Return ResourceManager.GetString("GeometrieRotaionVorbereitung", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Grouping_SectionCutPlaneNone As String
            Get
                Return ResourceManager.GetString("Grouping_SectionCutPlaneNone", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Internal_Header As String
            Get
                Return ResourceManager.GetString("Internal_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IP_Datei_Filter As String
            Get
                Return ResourceManager.GetString("IP_Datei_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IP_Datei_Title As String
            Get
                Return ResourceManager.GetString("IP_Datei_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IPD_Datei As String
            Get
                Return ResourceManager.GetString("IPD_Datei", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IPD_Datei_Filter As String
            Get
                Return ResourceManager.GetString("IPD_Datei_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Kopfdaten As String
            Get
                Return ResourceManager.GetString("Kopfdaten", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Label_Pitch_Content As String
            Get
                Return ResourceManager.GetString("Label_Pitch_Content", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LayoutDocument_MissingReferenceFeaturesOnOPR As String
            Get
                Return ResourceManager.GetString("LayoutDocument_MissingReferenceFeaturesOnOPR", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LizenzInformationen As String
            Get
                Return ResourceManager.GetString("LizenzInformationen", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mappen_ByMultipleKoordinate As String
            Get
                Return ResourceManager.GetString("Mappen_ByMultipleKoordinate", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mappen_ByMultiplePointID As String
            Get
                Return ResourceManager.GetString("Mappen_ByMultiplePointID", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mappen_ByUniqueKoordinate As String
            Get
                Return ResourceManager.GetString("Mappen_ByUniqueKoordinate", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mappen_ByUniquePointID As String
            Get
                Return ResourceManager.GetString("Mappen_ByUniquePointID", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mappen_NotMapped As String
            Get
                Return ResourceManager.GetString("Mappen_NotMapped", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mappen_Title As String
            Get
                Return ResourceManager.GetString("Mappen_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MeasuredFeatures As String
            Get
                Return ResourceManager.GetString("MeasuredFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuItem_CompareExternalWithInternalFiles_Header As String
            Get
                Return ResourceManager.GetString("MenuItem_CompareExternalWithInternalFiles_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuItem_CompareTwoExternalFiles_Header As String
            Get
                Return ResourceManager.GetString("MenuItem_CompareTwoExternalFiles_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuItem_ExportMarkedToIP_Header As String
            Get
                Return ResourceManager.GetString("MenuItem_ExportMarkedToIP_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuItem_ExportToIP_Header As String
            Get
                Return ResourceManager.GetString("MenuItem_ExportToIP_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuItem_MarkAll_Header As String
            Get
                Return ResourceManager.GetString("MenuItem_MarkAll_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuItem_OpenFile_Header As String
            Get
                Return ResourceManager.GetString("MenuItem_OpenFile_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuItem_OpenFileFolder_Header As String
            Get
                Return ResourceManager.GetString("MenuItem_OpenFileFolder_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuItem_SectionCutPlanes As String
            Get
                Return ResourceManager.GetString("MenuItem_SectionCutPlanes", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuItem_UnmarkAll_Header As String
            Get
                Return ResourceManager.GetString("MenuItem_UnmarkAll_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuItem_View_Header As String
            Get
                Return ResourceManager.GetString("MenuItem_View_Header", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_AddLeftFeatures_Caption As String
            Get
                Return ResourceManager.GetString("Messagbox_AddLeftFeatures_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_AddLeftFeatures_Message_LeftFeaturesFound As String
            Get
                Return ResourceManager.GetString("Messagbox_AddLeftFeatures_Message_LeftFeaturesFound", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_AddLeftFeatures_Message_OperationGetCancelled As String
            Get
                Return ResourceManager.GetString("Messagbox_AddLeftFeatures_Message_OperationGetCancelled", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_AddLeftFeatures_Message_TheFile As String
            Get
                Return ResourceManager.GetString("Messagbox_AddLeftFeatures_Message_TheFile", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_AddLeftFeatures_Message_WithTheLeftFeaturesHasBeenCreated As String
            Get
                Return ResourceManager.GetString("Messagbox_AddLeftFeatures_Message_WithTheLeftFeaturesHasBeenCreated", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_COPCommandIsMissing_Caption As String
            Get
                Return ResourceManager.GetString("Messagbox_COPCommandIsMissing_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_COPCommandIsMissing_Message As String
            Get
                Return ResourceManager.GetString("Messagbox_COPCommandIsMissing_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_FeatureWithPOPointIsAlreadyPresentInMR As String
            Get
                Return ResourceManager.GetString("Messagbox_FeatureWithPOPointIsAlreadyPresentInMR", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_ImbeddedInspectionFilesDoesNotMatchCompany_Message As String
            Get
                Return ResourceManager.GetString("Messagbox_ImbeddedInspectionFilesDoesNotMatchCompany_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_MissingReferencedFeatureOnOPR_Message As String
            Get
                Return ResourceManager.GetString("Messagbox_MissingReferencedFeatureOnOPR_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_SuccessfullyExportedToCoreView_Caption As String
            Get
                Return ResourceManager.GetString("Messagbox_SuccessfullyExportedToCoreView_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_SuccessfullyExportedToCoreView_Message As String
            Get
                Return ResourceManager.GetString("Messagbox_SuccessfullyExportedToCoreView_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_SuccessfullyExportedToIP_Caption As String
            Get
                Return ResourceManager.GetString("Messagbox_SuccessfullyExportedToIP_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagbox_SuccessfullyExportedToIP_Message As String
            Get
                Return ResourceManager.GetString("Messagbox_SuccessfullyExportedToIP_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Message_CSVImportForBMWOnlyOneFileAllowed As String
            Get
                Return ResourceManager.GetString("Message_CSVImportForBMWOnlyOneFileAllowed", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Message_DefineFilterFirst As String
            Get
                Return ResourceManager.GetString("Message_DefineFilterFirst", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Message_EnterFilterName As String
            Get
                Return ResourceManager.GetString("Message_EnterFilterName", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Message_EnterValidFilterName As String
            Get
                Return ResourceManager.GetString("Message_EnterValidFilterName", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Message_Of As String
            Get
                Return ResourceManager.GetString("Message_Of", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Message_StandardpartDefinedByParameter As String
            Get
                Return ResourceManager.GetString("Message_StandardpartDefinedByParameter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MessageBox_Caption_ErrorSelectionRPSAlignment As String
            Get
                Return ResourceManager.GetString("MessageBox_Caption_ErrorSelectionRPSAlignment", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MessageBox_Caption_RPSAlignmentExists As String
            Get
                Return ResourceManager.GetString("MessageBox_Caption_RPSAlignmentExists", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagebox_Strukturfehler_Caption As String
            Get
                Return ResourceManager.GetString("Messagebox_Strukturfehler_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messagebox_Strukturfehler_Message As String
            Get
                Return ResourceManager.GetString("Messagebox_Strukturfehler_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MessageBox_Text_ErrorSelectionRPSAlignment_1 As String
            Get
                Return ResourceManager.GetString("MessageBox_Text_ErrorSelectionRPSAlignment_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MessageBox_Text_ErrorSelectionRPSAlignment_2 As String
            Get
                Return ResourceManager.GetString("MessageBox_Text_ErrorSelectionRPSAlignment_2", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MessageBox_Text_RPSAlignmentExists As String
            Get
                Return ResourceManager.GetString("MessageBox_Text_RPSAlignmentExists", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messprogramm As String
            Get
                Return ResourceManager.GetString("Messprogramm", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MessprogrammWurdeGeöffnet_Caption As String
            Get
                Return ResourceManager.GetString("MessprogrammWurdeGeöffnet_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MessprogrammWurdeGeöffnet_Message As String
            Get
                Return ResourceManager.GetString("MessprogrammWurdeGeöffnet_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MissingFeature As String
            Get
                Return ResourceManager.GetString("MissingFeature", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property msgPowerpointCannotConnect_PowerpointIs32Bit_CSVIs64Bit As String
            Get
                Return ResourceManager.GetString("msgPowerpointCannotConnect_PowerpointIs32Bit_CSVIs64Bit", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property msgPowerpointCannotConnect_PowerpointIs64Bit_CSVIs32Bit As String
            Get
                Return ResourceManager.GetString("msgPowerpointCannotConnect_PowerpointIs64Bit_CSVIs32Bit", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property msgPowerpointCaption As String
            Get
                Return ResourceManager.GetString("msgPowerpointCaption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MTALicenseIsMissing_Caption As String
            Get
                Return ResourceManager.GetString("MTALicenseIsMissing_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MTALicenseIsMissing_Message As String
            Get
                Return ResourceManager.GetString("MTALicenseIsMissing_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Normteil As String
            Get
                Return ResourceManager.GetString("Normteil", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Normteil_Datei As String
            Get
                Return ResourceManager.GetString("Normteil_Datei", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Normteil_Datei_Filter As String
            Get
                Return ResourceManager.GetString("Normteil_Datei_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NormteilBearbeiten As String
            Get
                Return ResourceManager.GetString("NormteilBearbeiten", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Normteile As String
            Get
                Return ResourceManager.GetString("Normteile", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property odlgImportBFC_Filter As String
            Get
                Return ResourceManager.GetString("odlgImportBFC_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property odlgImportBFC_Title As String
            Get
                Return ResourceManager.GetString("odlgImportBFC_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property odlgImportFUM_Filter As String
            Get
                Return ResourceManager.GetString("odlgImportFUM_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property odlgImportFUM_Title As String
            Get
                Return ResourceManager.GetString("odlgImportFUM_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property odlgImportINS_Filter As String
            Get
                Return ResourceManager.GetString("odlgImportINS_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property odlgImportSOL_Filter As String
            Get
                Return ResourceManager.GetString("odlgImportSOL_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property odlgImportXYZ_Filter As String
            Get
                Return ResourceManager.GetString("odlgImportXYZ_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property odlgImportXYZ_Title As String
            Get
                Return ResourceManager.GetString("odlgImportXYZ_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ok As String
            Get
                Return ResourceManager.GetString("Ok", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenCSVFile_BMWIPP As String
            Get
                Return ResourceManager.GetString("OpenCSVFile_BMWIPP", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenCSVFile_DCA3 As String
            Get
                Return ResourceManager.GetString("OpenCSVFile_DCA3", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenFilterDatei As String
            Get
                Return ResourceManager.GetString("OpenFilterDatei", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OperationWasCancelled As String
            Get
                Return ResourceManager.GetString("OperationWasCancelled", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrintList As String
            Get
                Return ResourceManager.GetString("PrintList", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProductStructureFileIsMissing_Caption As String
            Get
                Return ResourceManager.GetString("ProductStructureFileIsMissing_Caption", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProductStructureFileIsMissing_Message As String
            Get
                Return ResourceManager.GetString("ProductStructureFileIsMissing_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QDASKField As String
            Get
                Return ResourceManager.GetString("QDASKField", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ReadingLicense As String
            Get
                Return ResourceManager.GetString("ReadingLicense", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ready As String
            Get
                Return ResourceManager.GetString("Ready", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SaveAsDialog_BMWIppDatei_Filter As String
            Get
                Return ResourceManager.GetString("SaveAsDialog_BMWIppDatei_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SaveAsDialog_BMWIppDatei_Title As String
            Get
                Return ResourceManager.GetString("SaveAsDialog_BMWIppDatei_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SaveAsDialog_DCA3Plus_Filter As String
            Get
                Return ResourceManager.GetString("SaveAsDialog_DCA3Plus_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SaveAsDialog_DCA3Plus_Title As String
            Get
                Return ResourceManager.GetString("SaveAsDialog_DCA3Plus_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SaveAsDialog_SelectFUMFile_Filter As String
            Get
                Return ResourceManager.GetString("SaveAsDialog_SelectFUMFile_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SaveAsDialog_SelectFUMFile_Title As String
            Get
                Return ResourceManager.GetString("SaveAsDialog_SelectFUMFile_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SaveAsDialogWriteCSVFile_CSVFilter As String
            Get
                Return ResourceManager.GetString("SaveAsDialogWriteCSVFile_CSVFilter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SaveAsDialogWriteCSVFile_Title As String
            Get
                Return ResourceManager.GetString("SaveAsDialogWriteCSVFile_Title", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SectionCutPrgFileOpenFilter As String
            Get
                Return ResourceManager.GetString("SectionCutPrgFileOpenFilter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SelectedFileDoesNotMatchGenericSpecifications_Message As String
            Get
                Return ResourceManager.GetString("SelectedFileDoesNotMatchGenericSpecifications_Message", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SelectFileToPrint As String
            Get
                Return ResourceManager.GetString("SelectFileToPrint", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SternIstKeinGültigesZeichen As String
            Get
                Return ResourceManager.GetString("SternIstKeinGültigesZeichen", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TabItem_ErrorHeader As String
            Get
                Return ResourceManager.GetString("TabItem_ErrorHeader", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TabItem_Fehlern As String
            Get
                Return ResourceManager.GetString("TabItem_Fehlern", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TabItem_MessageHeader As String
            Get
                Return ResourceManager.GetString("TabItem_MessageHeader", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TabItem_NullVon As String
            Get
                Return ResourceManager.GetString("TabItem_NullVon", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TabItem_WarningHeader As String
            Get
                Return ResourceManager.GetString("TabItem_WarningHeader", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_CircularRMEAS_Content_1 As String
            Get
                Return ResourceManager.GetString("TaskDialog_CircularRMEAS_Content_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_CircularRMEAS_Content_2 As String
            Get
                Return ResourceManager.GetString("TaskDialog_CircularRMEAS_Content_2", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_CircularRMEAS_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("TaskDialog_CircularRMEAS_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_CircularRMEAS_MainInstruction As String
            Get
                Return ResourceManager.GetString("TaskDialog_CircularRMEAS_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_DimensionsAboveFeatures_CommandButtons_EditDimensionInsertionPoint As String
            Get
                Return ResourceManager.GetString("TaskDialog_DimensionsAboveFeatures_CommandButtons_EditDimensionInsertionPoint", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_DimensionsAboveFeatures_CommandButtons_SkipFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_DimensionsAboveFeatures_CommandButtons_SkipFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_DimensionsAboveFeatures_Content_1 As String
            Get
                Return ResourceManager.GetString("TaskDialog_DimensionsAboveFeatures_Content_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_DimensionsAboveFeatures_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("TaskDialog_DimensionsAboveFeatures_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_DimensionsAboveFeatures_MainInstruction As String
            Get
                Return ResourceManager.GetString("TaskDialog_DimensionsAboveFeatures_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_FeatureAlreadsExists_CommandButtons_Delete As String
            Get
                Return ResourceManager.GetString("TaskDialog_FeatureAlreadsExists_CommandButtons_Delete", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_FeatureAlreadsExists_Content_1 As String
            Get
                Return ResourceManager.GetString("TaskDialog_FeatureAlreadsExists_Content_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_FeatureAlreadsExists_Content_2 As String
            Get
                Return ResourceManager.GetString("TaskDialog_FeatureAlreadsExists_Content_2", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_FeatureAlreadsExists_MainInstruction As String
            Get
                Return ResourceManager.GetString("TaskDialog_FeatureAlreadsExists_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_OpenBMWIppFileOrFolder_CommandButtons_ImportFile As String
            Get
                Return ResourceManager.GetString("TaskDialog_OpenBMWIppFileOrFolder_CommandButtons_ImportFile", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_OpenBMWIppFileOrFolder_CommandButtons_Ok As String
            Get
                Return ResourceManager.GetString("TaskDialog_OpenBMWIppFileOrFolder_CommandButtons_Ok", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_OpenBMWIppFileOrFolder_CommandButtons_OpenFolder As String
            Get
                Return ResourceManager.GetString("TaskDialog_OpenBMWIppFileOrFolder_CommandButtons_OpenFolder", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_OpenBMWIppFileOrFolder_Content_1 As String
            Get
                Return ResourceManager.GetString("TaskDialog_OpenBMWIppFileOrFolder_Content_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_OpenBMWIppFileOrFolder_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("TaskDialog_OpenBMWIppFileOrFolder_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_OpenBMWIppFileOrFolder_HideDetails As String
            Get
                Return ResourceManager.GetString("TaskDialog_OpenBMWIppFileOrFolder_HideDetails", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_OpenBMWIppFileOrFolder_MainInstruction As String
            Get
                Return ResourceManager.GetString("TaskDialog_OpenBMWIppFileOrFolder_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_OpenBMWIppFileOrFolder_ShowDetails As String
            Get
                Return ResourceManager.GetString("TaskDialog_OpenBMWIppFileOrFolder_ShowDetails", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_OpenBMWIppFileOrFolder_VerificationText As String
            Get
                Return ResourceManager.GetString("TaskDialog_OpenBMWIppFileOrFolder_VerificationText", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_CommandButtons_Delete As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_CommandButtons_Delete", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_CommandButtons_MarkFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_CommandButtons_MarkFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_CommandButtons_Ok As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_CommandButtons_Ok", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_CommandButtons_WriteFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_CommandButtons_WriteFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_Content_1 As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_Content_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_Content_2 As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_Content_2", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_Content_UnmarkedRMEASFeature As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_Content_UnmarkedRMEASFeature", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_ExpandedInfo_RMEASFromGrid As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_ExpandedInfo_RMEASFromGrid", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_HideDetails As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_HideDetails", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_MainInstruction As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_ShowDetails As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_ShowDetails", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEAS_VerificationText As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEAS_VerificationText", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEASFeatureMissing_Content_1 As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEASFeatureMissing_Content_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEASFeatureMissing_Content_2 As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEASFeatureMissing_Content_2", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEASFeatureMissing_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEASFeatureMissing_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_RMEASFeatureMissing_MainInstruction As String
            Get
                Return ResourceManager.GetString("TaskDialog_RMEASFeatureMissing_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedBKFeatures_CommandButtons_UnmarkFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedBKFeatures_CommandButtons_UnmarkFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedBKFeatures_CommandButtons_WriteFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedBKFeatures_CommandButtons_WriteFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedBKFeatures_Content_1 As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedBKFeatures_Content_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedBKFeatures_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedBKFeatures_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedBKFeatures_MainInstruction As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedBKFeatures_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedFeaturesForFlipOperation_CommandButtons_UnmarkFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_CommandButtons_UnmarkFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedFeaturesForFlipOperation_CommandButtons_WriteFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_CommandButtons_WriteFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedFeaturesForFlipOperation_Content_1 As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_Content_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedFeaturesForFlipOperation_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedFeaturesForFlipOperation_HideDetails As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_HideDetails", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedFeaturesForFlipOperation_MainInstruction As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedFeaturesForFlipOperation_ShowDetails As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedFeaturesForFlipOperation_ShowDetails", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedLaserFeatures_CommandButtons_Ok As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedLaserFeatures_CommandButtons_Ok", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedLaserFeatures_CommandButtons_UnmarkFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedLaserFeatures_CommandButtons_UnmarkFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedLaserFeatures_CommandButtons_WriteFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedLaserFeatures_CommandButtons_WriteFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedLaserFeatures_Content_1 As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedLaserFeatures_Content_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedLaserFeatures_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedLaserFeatures_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedLaserFeatures_HideDetails As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedLaserFeatures_HideDetails", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedLaserFeatures_MainInstruction As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedLaserFeatures_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedLaserFeatures_ShowDetails As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedLaserFeatures_ShowDetails", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedLaserFeatures_VerificationText As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedLaserFeatures_VerificationText", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedStandardPartsFound_CommandButtons_UnmarkFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedStandardPartsFound_CommandButtons_UnmarkFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedStandardPartsFound_CommandButtons_WriteFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedStandardPartsFound_CommandButtons_WriteFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedStandardPartsFound_Content_1 As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedStandardPartsFound_Content_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedStandardPartsFound_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedStandardPartsFound_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedStandardPartsFound_MainInstruction As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedStandardPartsFound_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_CommandButtons_UnmarkFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_CommandButtons_UnmarkFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_CommandButtons_WriteFeatures As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_CommandButtons_WriteFeatures", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_Content_1 As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_Content_1", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_MainInstruction As String
            Get
                Return ResourceManager.GetString("TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Tasterdatei As String
            Get
                Return ResourceManager.GetString("Tasterdatei", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Tasterdatei_Filter As String
            Get
                Return ResourceManager.GetString("Tasterdatei_Filter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TxtAllFiles As String
            Get
                Return ResourceManager.GetString("TxtAllFiles", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UnDefiniert As String
            Get
                Return ResourceManager.GetString("UnDefiniert", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UpdateInspectionFilesComment_CommandButtonFirst As String
            Get
                Return ResourceManager.GetString("UpdateInspectionFilesComment_CommandButtonFirst", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UpdateInspectionFilesComment_Content As String
            Get
                Return ResourceManager.GetString("UpdateInspectionFilesComment_Content", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UpdateInspectionFilesComment_ExpandedInfo As String
            Get
                Return ResourceManager.GetString("UpdateInspectionFilesComment_ExpandedInfo", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UpdateInspectionFilesComment_FooterText As String
            Get
                Return ResourceManager.GetString("UpdateInspectionFilesComment_FooterText", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UpdateInspectionFilesComment_MainInstruction As String
            Get
                Return ResourceManager.GetString("UpdateInspectionFilesComment_MainInstruction", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Updating_ThePartProgram As String
            Get
                Return ResourceManager.GetString("Updating_ThePartProgram", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VerifySectionCutPlanes As String
            Get
                Return ResourceManager.GetString("VerifySectionCutPlanes", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VorhandeneNormteile As String
            Get
                Return ResourceManager.GetString("VorhandeneNormteile", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Wahr As String
            Get
                Return ResourceManager.GetString("Wahr", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Window_MissingReferenceFeaturesInOPRCommands As String
            Get
                Return ResourceManager.GetString("Window_MissingReferenceFeaturesInOPRCommands", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Window_PropertyEditor__Buttons_Cancel As String
            Get
                Return ResourceManager.GetString("Window_PropertyEditor__Buttons_Cancel", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Window_PropertyEditor__Buttons_OK As String
            Get
                Return ResourceManager.GetString("Window_PropertyEditor__Buttons_OK", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Writing_FunktionsmassFor As String
            Get
                Return ResourceManager.GetString("Writing_FunktionsmassFor", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property X As String
            Get
                Return ResourceManager.GetString("X", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property XmlFileFilter As String
            Get
                Return ResourceManager.GetString("XmlFileFilter", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property XmlFileTitle As String
            Get
                Return ResourceManager.GetString("XmlFileTitle", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property XmlFilterFiles As String
            Get
                Return ResourceManager.GetString("XmlFilterFiles", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Y As String
            Get
                Return ResourceManager.GetString("Y", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Öffnen_NeuerDatenstand_Text As String
            Get
                Return ResourceManager.GetString("Öffnen_NeuerDatenstand_Text", s_resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Öffnen_ToolStripButton_Text As String
            Get
                Return ResourceManager.GetString("Öffnen_ToolStripButton_Text", s_resourceCulture)
            End Get
        End Property

    End Class

End Namespace
