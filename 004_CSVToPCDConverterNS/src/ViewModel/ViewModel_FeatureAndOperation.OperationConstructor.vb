' Builds the presenter for one operation read from the CSV list. The constructor wraps the CSV_OPR
' model in a ViewModel_CSV_OPR and creates view models for the operation's own feature and its
' referenced features. It registers those feature presenters in the parent's shared
' CSVFeaturePresenterDictionary, in the global VM_CSVFeatures collection and in this presenter's
' VM_CSVFeatureList. The order of steps matters: VM is created first, VM_CSVFeatureList is filled
' next, and the link, RMEAS and alignment lists are then derived from it. Most properties forward
' to VM and raise PropertyChanged through the base class. Option Compare Text makes the Select
' Case string tests case-insensitive, while String.Equals stays ordinal.
Option Compare Text

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports Common.BasisKlassen.Interfaces
Imports Common.CADAccessLibrary
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.Helper.UIBehaviours.ExpanderBehaviors
Imports Common.Localization
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.SerializableCommentClasses.Interfaces
Imports Common.WpfCustomControlLib
Imports CSVConverter.Viewmodel
Imports GongSolutions.Wpf.DragDrop

Imports Common.ProcessINSFile.ProcessINSFile
Imports CSVConverter.Viewmodel.Base
Imports ICSharpCode.AvalonEdit.Utils

Namespace ViewModel

    Partial Public Class ViewModel_FeatureAndOperation
        Inherits ViewModelBase_Feature
        Implements IViewModel_CSVFeature
        Implements Interface_AlignmentStatus
        Implements IMappenItem
        Implements IDropTarget
        Implements IHasIsExpanded

        ' Während der Sortierung mit dem DragDrop abschalten, um illegale Operationen zu verhindern

#Region "Model - Parent4Mapping"

        ''' <summary>
        ''' Plain notifying property over _VM_FeaturesToMap; the setter always raises
        ''' PropertyChanged, even when the same value is assigned again.
        ''' </summary>
        Public Property VM_FeaturesToMap() As ViewModel_FeaturesToMap
            Get
                Return _VM_FeaturesToMap
            End Get
            Set(value As ViewModel_FeaturesToMap)
                _VM_FeaturesToMap = value
                MyBase.OnPropertyChanged("VM_FeaturesToMap")
            End Set
        End Property

#End Region ' Model - Parent4Mapping

        ''' <summary>
        ''' Returns the wrapped item's VWMP, or Nothing when no ICSVFeatureItem has been assigned
        ''' yet.
        ''' </summary>
        Public ReadOnly Property VWMP As String
            Get
                If ICSVFeatureItem IsNot Nothing AndAlso ICSVFeatureItem.VWMP IsNot Nothing Then
                    Return ICSVFeatureItem.VWMP
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Pure pass-through to VM, so it can only be read after the constructor has assigned _VM.
        ''' </summary>
        Public ReadOnly Property ID_TELRILIN_MEASURE_REF As String Implements IViewModel_CSVFeature.ID_TELRILIN_MEASURE_REF
            Get
                Return VM.ID_TELRILIN_MEASURE_REF
            End Get
        End Property

        ''' <summary>
        ''' The flag is stored on VM, not here; the setter writes it through and then raises
        ''' PropertyChanged under this presenter's property name.
        ''' </summary>
        Public Property IsFoundInPPButNotPresentInCSVList As Boolean Implements IViewModel_CSVFeature.IsFoundInPPButNotPresentInCSVList
            Get
                Return VM.IsFoundInPPButNotPresentInCSVList
            End Get
            Set(value As Boolean)
                VM.IsFoundInPPButNotPresentInCSVList = value
                MyBase.OnPropertyChanged("IsFoundInPPButNotPresentInCSVList")
            End Set
        End Property

        ''' <summary>
        ''' Only the two concrete view-model types carry this flag, so the getter dispatches on VM's
        ''' runtime type name. A Nothing VM or any other type yields False. Under Option Compare
        ''' Text the type-name match ignores case.
        ''' </summary>
        Public Property IsMarkedToReplaceWithATKFeature As Boolean Implements IViewModel_CSVFeature.IsMarkedToReplaceWithATKFeature
            Get
                Dim result As Boolean = False
                If VM IsNot Nothing Then
                    Select Case VM.GetType().Name
                        Case "ViewModel_CSVFeature"
                            result = DirectCast(VM, ViewModel_CSVFeature).IsMarkedToReplaceWithATKFeature
                        Case "ViewModel_CSV_OPR"
                            result = DirectCast(VM, ViewModel_CSV_OPR).IsMarkedToReplaceWithATKFeature
                    End Select
                End If
                Return result
            End Get
            Set(value As Boolean)
                ' The setter needs VM to be set. For any type name other than the two listed, the
                ' value is dropped, but PropertyChanged is still raised.
                Select Case VM.GetType().Name
                    Case "ViewModel_CSVFeature"
                        DirectCast(VM, ViewModel_CSVFeature).IsMarkedToReplaceWithATKFeature = value
                    Case "ViewModel_CSV_OPR"
                        DirectCast(VM, ViewModel_CSV_OPR).IsMarkedToReplaceWithATKFeature = value
                End Select
                MyBase.OnPropertyChanged("IsMarkedToReplaceWithATKFeature")
            End Set
        End Property

        ''' <summary>
        ''' Reading this property can change model state. It lazily resolves and caches the optical
        ''' ESF on CSVFeature, and it clears the tactile mark for unsupported standard parts.
        ''' Example: with Normteil.Typ = NOT_SUPPORTED and a resolved ESF whose IsMarkedTactile is
        ''' True, the read sets it to False and returns False.
        ''' </summary>
        Public ReadOnly Property IsMarkedToCreateESFTactile As Boolean
            Get
                Dim result As Boolean = False
                ' The lookup by the original measuring-strategy name runs only while no ESF is
                ' cached. If FindByMP finds nothing, the cache stays empty and the lookup runs
                ' again on the next read.
                If CSVFeature.AvailableESFOptical Is Nothing AndAlso CSVFeatures.AvailableESFsOptical IsNot Nothing Then
                    Dim esfOptical As AvailableESF = CSVFeatures.AvailableESFsOptical.FindByMP(CSVFeature.GetOriginalMessStrategyName())
                    CSVFeature.AvailableESFOptical = esfOptical
                End If
                ' The tactile mark is reset only when Typ is NOT_SUPPORTED; every other type keeps
                ' whatever mark the ESF already carries.
                If CSVFeature.Normteil IsNot Nothing Then
                    Select Case CSVFeature.Normteil.Typ
                        Case NORMTEILTYP.NOT_SUPPORTED
                            If CSVFeature.AvailableESFOptical IsNot Nothing Then
                                CSVFeature.AvailableESFOptical.IsMarkedTactile = False
                            End If
                    End Select
                End If
                ' With no resolvable ESF the result stays False.
                If CSVFeature.AvailableESFOptical IsNot Nothing Then
                    result = CSVFeature.AvailableESFOptical.IsMarkedTactile
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Pass-through to VM; no notification is raised here when the underlying value changes.
        ''' </summary>
        Public ReadOnly Property IsCADUpdateSupported As Boolean Implements IViewModel_CSVFeature.IsCADUpdateSupported
            Get
                Return VM.IsCADUpdateSupported
            End Get
        End Property

        'Markiert, dass Information aus dem CSV in die Messprogrammgeschrieben werden soll

#Region "Public Properties"

        'https://www.wintellect.com/multiple-uis-wpf-via-mvvm/ 




#End Region ' Public Properties

#Region "Model - MAPPEN"

        'Markiert, dass dieses Feature/Operation grundsätzlich in die PP-Datei geschrieben werden kann


#End Region ' Model - MAPPEN

        'Wird berechnet und dient der Info für den Übernahmebutton''

        'Steuert Update der PP-Datei

#Region " Model - IsExpaned, Expand, IsFeatureViewExpanded, IsCADInfoHoleVisible"

#End Region ' Model - IsExpaned, Expand, IsFeatureViewExpanded, IsCADInfoHoleVisible


#Region "Model - DebugSettingsPresenter"

        ''' <summary>
        ''' The constructor copies this from VM_CSVFeatures, so every operation presenter shares the
        ''' same debug settings object.
        ''' </summary>
        Public Property DebugSettingsPresenter As DebugSettingsPresenter
            Get
                Return _DebugSettingsPresenter
            End Get
            Set(value As DebugSettingsPresenter)
                _DebugSettingsPresenter = value
                MyBase.OnPropertyChanged("DebugSettingsPresenter")
            End Set
        End Property

#End Region ' Model - DebugSettingsPresenter


#Region "Konstruktor"


        ''' <summary>
        ''' Creates the presenter for one operation. The ByRef parameters are only read, never
        ''' reassigned. Every failure inside is caught and shown in a message box instead of being
        ''' rethrown, so the caller can receive a partly initialised object. Later steps, for
        ''' example the event subscription at the end, then never run.
        ''' </summary>
        Public Sub New(ByRef OPR As CSV_OPR, ByRef Parent As ViewModel_FeaturesAndOperationsInExecutionOrder, ByVal IndexInList As Integer, Optional ByVal _IsDeletionCandidate As Boolean = False)
            MyBase.New(Nothing, True) ' Aufruf von 'MyBase' muss die erste Anweisung im Konstruktor sein.

            ' Used only as the title of the error message box.
            Dim MethodeName As String = $"{ConstClassName} - {"Sub New(4)"}"
            Try
                ' The OPR flags are copied once here. Later changes on the model are not seen
                ' through these fields unless something copies them again.
                _Localize = Parent.Localize
                ICSVFeatureItem = OPR
                _IOPR = OPR
                _CSVFeature = OPR.CSVFeature
                _IndexInList = IndexInList
                _IsMarkedForWriteIt = OPR.IsMarkedForWriteIt
                _IsMarkedForFlipVector = OPR.IsMarkedForFlipVector

                ' Must be assigned before the later steps, because the dictionary registration and
                ' CSVFeaturesPresenter both read it.
                VM_FeaturesAndOperationsInExecutionOrder = Parent

                ' Anlage des ViewModels CSV_Feature und Verküpfung mit Model
                _VM = New ViewModel_CSV_OPR(OPR, Parent, Me)

                ' VM_CSVFeatures is read here, before CSVFeaturesPresenter is assigned below.
                DebugSettingsPresenter = VM_CSVFeatures.DebugSettingsPresenter

                ' Only deletion candidates take IndexInPP. It comes from the operation's own
                ' command first, otherwise from its feature's command. If neither exists,
                ' IndexInPP keeps its previous value.
                If _IsDeletionCandidate Then
                    IsDeletionCandidate = _IsDeletionCandidate
                    If OPR.WrappedCmd IsNot Nothing Then
                        Me.IndexInPP = OPR.WrappedCmd.IndexInPP
                    Else
                        ' Kein OPR-Kommando, aber es könnte ein AdjustPlane-Kanal dazugehören
                        If OPR.CSVFeature.WrappedCmd IsNot Nothing Then
                            Me.IndexInPP = OPR.CSVFeature.WrappedCmd.IndexInPP
                        End If
                    End If
                End If

                ' Several later steps read this presenter: the name lookups, the Firma switches
                ' and the global VM_CSVFeatures collection.
                CSVFeaturesPresenter = VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures

                ' Taken from OPR.CSVFeature directly, so this line needs the model's feature to be
                ' set already.
                Filter_TELRILIN_Messprinzip = OPR.CSVFeature.TELRILIN_Messprinzip

                FeatureLabel = CSVFeature.FeatureLabel

                ' VM is expected to be the ViewModel_CSV_OPR created above. If the cast fails,
                ' _VM_OPR is Nothing and the linking block further down is skipped.
                Dim _VM_OPR As ViewModel_CSV_OPR = TryCast(VM, ViewModel_CSV_OPR)

                ' Anlage der ViewModels CSVFeature und verknüpfung mit Mode
                Select Case OPR.OperationType

                    Case "CUT"
                    ' weiter unten in case PROJ enthalten
                    Case "PROJ"
                        ' weiter unten in case PROJ enthalten

                End Select

                ' Only the listed operation types get a ViewModel_CSVFeature for the operation's
                ' own feature; any other type continues straight to the linking block. Matching
                ' ignores case, so "dist" also lands here.
                Select Case OPR.OperationType

                    Case "SYM", "SPT", "DIST", "PLN", "PITCH3", "PITCH4", "TELRILIN_DIST_PT_PLN", "ABS", "TELRILIN_REF", "TELRILIN_PROFILE", "TELRILIN_DIST_PT_2PT", "TELRILIN_DIST_PT_3PT", "TELRILIN_POS_SQUARE", "FRM", "CUT", "PROJ", "TELRILIN_HOLE"
                        ' Falls back to a lookup by the operation's name in the global feature
                        ' list when the model has no feature attached.
                        If _VM_OPR.OPR.CSVFeature Is Nothing Then
                            _VM_OPR.OPR.CSVFeature = CSVFeaturesPresenter.CSVFeatures.FindCSVFeatureByName(OPR.Name)
                        End If
                        ' The feature's RoleName takes the operation type, for example "DIST",
                        ' overwriting any earlier role.
                        _VM_OPR.OPR.CSVFeature.RoleName = _VM_OPR.OPR.OperationType
                        _VM_OPR.VM_CSVFeature = New ViewModel_CSVFeature(_VM_OPR.OPR.CSVFeature, Me) With {
                            .VM_CSVFeatures = CSVFeaturesPresenter,
                            .CSVFeature = OPR.CSVFeature,
                            .OPR = OPR
                        }

                        ' Deletion candidates are kept out of the shared dictionary. For the rest,
                        ' the first presenter registered under an ID wins, so a later operation
                        ' with the same ID does not replace it.
                        If IsDeletionCandidate = False Then
                            Dim foundVM As ViewModel_CSVFeature = Nothing

                            If VM_FeaturesAndOperationsInExecutionOrder.CSVFeaturePresenterDictionary.TryGetValue(_VM_OPR.VM_CSVFeature.ID, foundVM) = False Then
                                VM_FeaturesAndOperationsInExecutionOrder.CSVFeaturePresenterDictionary.Add(_VM_OPR.VM_CSVFeature.ID, _VM_OPR.VM_CSVFeature)
                            End If
                        End If

                        ' For one specific Firma value, the feature is back-linked to this
                        ' presenter only when no presenter claimed it before.
                        If CSVFeaturesPresenter.VM_CSVSettings.Firma = ENUM_COMPANIES.Hexagon Then
                            ' Feature/Operation-Presenter setzen
                            If _VM_OPR.VM_CSVFeature.VM_FeatOrOPR Is Nothing Then
                                _VM_OPR.VM_CSVFeature.VM_FeatOrOPR = Me
                            End If
                        End If

                        Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                            Case ENUM_COMPANIES.UNDEFINED, ENUM_COMPANIES.ZF, ENUM_COMPANIES.ATLAS
                                ' String.Equals is ordinal and ignores Option Compare Text. An
                                ' operation type "dist" passes the Select Case above but skips
                                ' this block.
                                If String.Equals(OPR.OperationType, "DIST") Then
                                    ' Bei Abstands-OPR erkennen, ob das Feature1 gesetzt werden muss
                                    ' FeaturesListe ist nicht im Konstruktor von OPR fertig angelegt worden 
                                    If _VM_OPR.VM_Feature1 Is Nothing AndAlso OPR.Features.Count > 0 Then
                                        ' Resolves the first named feature and puts it at slot 0
                                        ' of FeatureInExecutionOrder. Example: [Nothing] becomes
                                        ' [F1] and [] becomes [F1], but [X] becomes [X, F1],
                                        ' because a non-Nothing slot 0 is not replaced.
                                        Dim _CSVFeature1 As ClsCSVFeature = CSVFeaturesPresenter.CSVFeatures.FindCSVFeatureByName(OPR.Features(0))
                                        If _CSVFeature1 IsNot Nothing Then
                                            _VM_OPR.VM_Feature1 = New ViewModel_CSVFeature(_CSVFeature1)
                                            If OPR.FeatureInExecutionOrder.Count > 0 AndAlso OPR.FeatureInExecutionOrder(0) Is Nothing Then
                                                OPR.FeatureInExecutionOrder.Remove(OPR.FeatureInExecutionOrder(0))
                                                OPR.FeatureInExecutionOrder.Insert(0, _CSVFeature1)
                                            Else
                                                OPR.FeatureInExecutionOrder.Add(_CSVFeature1)
                                            End If
                                        End If
                                    End If
                                    ' The second name is used only when it resolves to a feature
                                    ' that is not already in FeatureInExecutionOrder. This keeps
                                    ' one feature from appearing twice when both names point to
                                    ' it.
                                    If _VM_OPR.VM_Feature2 Is Nothing AndAlso OPR.Features.Count > 1 Then
                                        Dim _CSVFeature1 As ClsCSVFeature = CSVFeaturesPresenter.CSVFeatures.FindCSVFeatureByName(OPR.Features(1))
                                        If _CSVFeature1 IsNot Nothing AndAlso OPR.FeatureInExecutionOrder.IndexOf(_CSVFeature1) = -1 Then
                                            _VM_OPR.VM_Feature2 = New ViewModel_CSVFeature(_CSVFeature1)
                                            ' Same slot rule as above but for index 1. Example:
                                            ' [F1, Nothing] becomes [F1, F2], while [F1] becomes
                                            ' [F1, F2] by appending.
                                            If OPR.FeatureInExecutionOrder.Count > 1 AndAlso OPR.FeatureInExecutionOrder(1) Is Nothing Then
                                                OPR.FeatureInExecutionOrder.Remove(OPR.FeatureInExecutionOrder(1))
                                                OPR.FeatureInExecutionOrder.Insert(1, _CSVFeature1)
                                            Else
                                                OPR.FeatureInExecutionOrder.Add(_CSVFeature1)
                                            End If
                                        End If
                                    End If
                                End If

                        End Select

                End Select

                ' Links the operation view model back to this presenter, then registers every
                ' non-Nothing feature slot. Only Feature1 and Feature2 also get a back-reference
                ' and a change handler.
                If _VM_OPR IsNot Nothing Then
                    ' OPR-ViewModel
                    _VM_OPR.VM_Parent = Me

                    ' Feature1
                    If _VM_OPR.VM_Feature1 IsNot Nothing Then
                        ' For one specific Firma value, a feature without VM_BMWIppProperties is
                        ' swapped for the view model of the sibling presenter whose own feature
                        ' has the same RawFeatureName. Entries without VM_CSVFeature compare as
                        ' Nothing. SingleOrDefault throws when two siblings share the name, and
                        ' that exception ends up in the Catch below.
                        If VM_Settings.Firma = ENUM_COMPANIES.BMW Then
                            '  Da in die Messstrategie auch Features eines anderen CSV-Features sind und der Konstruktor nur die BMWIpproperties gesetzt hat nachträglich VM_InterfacedFeatureCategoryIPP setzten
                            If _VM_OPR.VM_Feature1.VM_BMWIppProperties Is Nothing Then
                                ' feature is not in csv feature list DWU0506_0000
                                Dim _VM_FeatureAndOperation As ViewModel_FeatureAndOperation = (From featureAndOperation In Parent
                                                                                                Where String.Equals(featureAndOperation.VM_CSVFeature?.RawFeatureName, _VM_OPR.VM_Feature1.RawFeatureName)).SingleOrDefault

                                If _VM_FeatureAndOperation IsNot Nothing Then
                                    _VM_OPR.VM_Feature1 = _VM_FeatureAndOperation.VM_CSV
                                End If
                            End If
                        End If

                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature1)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature1)

                        ' Verknüpfung mit Feature-Operation
                        _VM_OPR.VM_Feature1.ReferencedInFeatAndOPRList.Add(Me)

                        ' The handler is attached only when the operation has its own feature view
                        ' model, which is true only for the operation types listed in the Select
                        ' Case above.
                        If _VM_OPR.VM_CSVFeature IsNot Nothing Then
                            ' Änderungen übernehmen und Model anpassen
                            AddHandler _VM_OPR.VM_Feature1.PropertyChanged, AddressOf RmeasFeatureOnPropertyChanged
                        End If

                    End If

                    ' Feature2
                    If _VM_OPR.VM_Feature2 IsNot Nothing Then
                        ' Same replacement rule as for Feature1, applied to the second slot.
                        If VM_Settings.Firma = ENUM_COMPANIES.BMW Then
                            '  Da in die Messstrategie auch Features eines anderen CSV-Features sind und der Konstruktor nur die BMWIpproperties gesetzt hat nachträglich VM_InterfacedFeatureCategoryIPP setzten
                            If _VM_OPR.VM_Feature2.VM_BMWIppProperties Is Nothing Then
                                Dim _VM_FeatureAndOperation As ViewModel_FeatureAndOperation = (From featureAndOperation In Parent
                                                                                                Where String.Equals(featureAndOperation.VM_CSVFeature?.RawFeatureName, _VM_OPR.VM_Feature2.RawFeatureName)).SingleOrDefault

                                If _VM_FeatureAndOperation IsNot Nothing Then
                                    _VM_OPR.VM_Feature2 = _VM_FeatureAndOperation.VM_CSV
                                End If
                            End If
                        End If

                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature2)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature2)

                        ' Verknüpfung mit Feature-Operation
                        _VM_OPR.VM_Feature2.ReferencedInFeatAndOPRList.Add(Me)

                        ' Same condition as for Feature1: no own feature view model means no
                        ' change handler for Feature2.
                        If _VM_OPR.VM_CSVFeature IsNot Nothing Then
                            ' Änderungen übernehmen und Model anpassen
                            AddHandler _VM_OPR.VM_Feature2.PropertyChanged, AddressOf RmeasFeatureOnPropertyChanged
                        End If

                    End If

                    ' Feature3
                    If _VM_OPR.VM_Feature3 IsNot Nothing Then

                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature3)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature3)
                    End If

                    ' Feature4
                    If _VM_OPR.VM_Feature4 IsNot Nothing Then
                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature4)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature4)
                    End If

                    ' Feautre5
                    If _VM_OPR.VM_Feature5 IsNot Nothing Then
                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature5)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature5)
                    End If

                    ' Feature6
                    If _VM_OPR.VM_Feature6 IsNot Nothing Then
                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature6)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature6)
                    End If

                    ' Feature7
                    If _VM_OPR.VM_Feature7 IsNot Nothing Then
                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature7)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature7)
                    End If

                    ' Feature8
                    If _VM_OPR.VM_Feature8 IsNot Nothing Then
                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature8)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature8)
                    End If

                    ' Feature9
                    If _VM_OPR.VM_Feature9 IsNot Nothing Then
                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature9)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature9)
                    End If

                    ' Feature10
                    If _VM_OPR.VM_Feature10 IsNot Nothing Then
                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature10)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature10)
                    End If

                    ' Feature11
                    If _VM_OPR.VM_Feature11 IsNot Nothing Then
                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature11)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature11)
                    End If

                    ' Feature12
                    If _VM_OPR.VM_Feature12 IsNot Nothing Then
                        ' In CSVFeaturePresenterList aufnehmen
                        AddToCSVFeaturePresenterList(_VM_OPR.VM_Feature12)

                        ' Zum Observable Collection im viewModel_CSVFeatures global aufnehmen
                        CSVFeaturesPresenter.VM_CSVFeatures.Add(_VM_OPR.VM_Feature12)
                    End If

                    ' SectionCutPlane
                    If _VM_OPR.OPR.CSVFeature.SectionCutPlane IsNot Nothing Then
                        ' The section cut plane gets its own view model and back-link, but it is
                        ' never added to VM_CSVFeatureList. It is therefore left out of the RMEAS
                        ' chaining and of the alignment list.
                        _VM_OPR.VM_SectionCutPlane = New ViewModel_CSVFeature(OPR.CSVFeature.SectionCutPlane, Me)

                        ' Verknüpfung mit Feature-Operation
                        _VM_OPR.VM_SectionCutPlane.ReferencedInFeatAndOPRList.Add(Me)
                    End If

                End If

                ' RMeas becomes "RMeas" only when the measuring strategy carries a non-empty
                ' TELRILIN_MEASURE_REF parameter. Otherwise it is left as it was.
                If OPR.CSVFeature IsNot Nothing AndAlso OPR.CSVFeature.MST IsNot Nothing Then
                    If Not String.IsNullOrEmpty(OPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_MEASURE_REF")) Then
                        RMeas = "RMeas"
                    End If
                End If

                ' Anzeige des Inhaltes VM_FeaturesAndOperation
                _children.Add(VM)

                ' Verknüpfungen
                If IsVAorVBorVC Then
                    ' In the IsVAorVBorVC case every listed feature gets a back-reference to this
                    ' presenter, and no RMEAS chain is built.
                    For Each vmFeature As ViewModel_CSVFeature In VM_CSVFeatureList
                        vmFeature.VM_ReferencedFeatOrOPR.Add(Me)
                    Next
                Else
                    ' Nur "RMEAS" prüfen
                    For Each _VM_CSVFeature As ViewModel_CSVFeature In VM_CSVFeatureList
                        ' AddToCSVFeaturePresenterList adds each presenter at most once, so
                        ' IndexOf gives the item's own position. Each feature after the first gets
                        ' its predecessor as RMEAS partner. Example: [A, B, C] gives B→A and C→B,
                        ' while A is left unchanged.
                        Dim IndexInList1 As Integer = VM_CSVFeatureList.IndexOf(_VM_CSVFeature)
                        If IndexInList1 > 0 Then
                            ' Es existiert noch ein Feature davor, dass als zusätzliches Check Feature_ID als TELRILIN_MEASURE_REF haben muss
                            _VM_CSVFeature.VM_CSVFeature_RMEAS = VM_CSVFeatureList(IndexInList1 - 1)
                        End If
                    Next
                End If

                ' Info zum FileInfo
                If Not String.IsNullOrEmpty(CSVFullFilename) Then
                    ' File info is built only when a CSV file name is known; otherwise
                    ' _VM_FileInfo_ImportCSV keeps its previous value.
                    Dim _FileInfo As New FileInfo(CSVFullFilename)
                    _VM_FileInfo_ImportCSV = New ViewModel_FileInfo(_FileInfo, Parent, Nothing)
                End If

                ' Liste, die zum alignieren zur Verfügung gestellt wird
                ListCSVFeatureInAlignmentView = VM_CSVFeatureList.Where(Function(x) IsCSVFeatureUseableInAlignment(x)).ToList

                ' Built from OPR.CSVFeature as given, not from a feature resolved by name earlier
                ' in the constructor.
                _VM_BitOnLayer = New ViewModel_BitOnLayer(OPR.CSVFeature)

                ' Subscribed last, so an exception in any earlier step leaves this presenter
                ' without the handler.
                AddHandler EventPOPointWasAdded, AddressOf POPointWasAddedHandler

            Catch ex As Exception
                ' Errors are reported to the user and swallowed; construction still completes,
                ' with whatever state was reached.
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub


#Region "Hilfsmethoden"

        ''' <summary>
        ''' Keeps VM_CSVFeatureList free of duplicates by reference and registers the presenter in
        ''' the shared dictionary by ID. For an ID that is already registered, the earlier presenter
        ''' stays in the dictionary, while this presenter's own list still receives the new object.
        ''' </summary>
        Private Sub AddToCSVFeaturePresenterList(ByVal _CSVFeaturePresenter As ViewModel_CSVFeature)

            Dim methodName As String = $"{ConstClassName} - {New System.Diagnostics.StackTrace().GetFrame(0).GetMethod().Name}"
            Dim MethodeName As String = $"{ConstClassName} - {"AddToCSVFeaturePresenterList"}"

            Try

                ' IndexOf compares presenter objects, not IDs, so two different view models with
                ' the same ID can both end up in the list.
                If VM_CSVFeatureList.IndexOf(_CSVFeaturePresenter) = -1 Then
                    VM_CSVFeatureList.Add(_CSVFeaturePresenter)
                End If

                ' TryAdd never overwrites an existing key, so the first presenter registered for
                ' an ID stays in the dictionary.
                VM_FeaturesAndOperationsInExecutionOrder.CSVFeaturePresenterDictionary.TryAdd(_CSVFeaturePresenter.ID, _CSVFeaturePresenter)

            Catch ex As Exception
                ' Failures are only shown, so the constructor's calling loop goes on with the next
                ' feature slot.
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

#End Region ' Hilfsmethoden

#End Region ' Konstruktor

    End Class

End Namespace
