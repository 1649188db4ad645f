Option Compare Text
Option Explicit On
Option Strict On
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports Common.BasisKlassen
Imports Common.Localization
Imports Common.Math
Imports Common.PCDInfo.ClsPCDInfo
Imports Common.ProcessINSFile
Imports CSVConverter.Common.Const_ViewModel
Imports CSVConverter.Viewmodel.Base
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.BasisKlassen.BasisklassenExtensions
Imports Common.Presentation.ViewModel_OPR
Imports Common.Presentation.ViewModel_FeaturesAndOperationsInExecutionOrder
Imports Common.Presentation.ViewModel_TypeotherModel
Imports Common.Presentation.ViewModel_CSVFeatures
Imports Common.Presentation.ViewModel_BitOnLayer
Imports Common.Presentation.ViewModel_FeatureList


Namespace ViewModel

    ''' <summary>
    ''' Das Viewmodel für die View: ViewFeatureOrOperation
    ''' </summary>
    Partial Public Class ViewModel_FeatureAndOperation
        Inherits ViewModelBase_Feature

#Region "Fields"










        'Die Visibility von Hole CAD Info ist standardmäßig auf Falls festgelegt. 
        'Sobald einmal umgeschalten wurde, wird der eingestellte Wert in der settings Datei abgespeichert und gilt für alle zukünftigen Dokumente.



#End Region ' Fields




#Region "Konstruktor"


        ''' <summary>
        ''' Wird aufgerufen von <see cref="ViewModel_ESF.New()"/>
        ''' </summary>
        ''' <param name="OPR"></param>
        Public Sub New(ByRef OPR As ProcessINSFile.CSV_OPR, ByRef _ESFsView As ViewModel_ESF, IndexInList As Integer)
            MyBase.New(Nothing, True)

            Dim Methodname As String = String.Format("{0} - {1}", ConstClassName, "Sub New(2)")
            Try
                ICSVFeatureItem = OPR
                _IOPR = OPR
                CSVFeature = OPR.CSVFeature
                _IndexInList = IndexInList
                _IsMarkedForWriteIt = OPR.IsMarkedForWriteIt
                _IsMarkedForFlipVector = OPR.IsMarkedForFlipVector
                VM_ESF = _ESFsView
                CSVFeaturesPresenter = VM_ESF.CSVFeaturesPresenter

                'Das Bild setzen
                ImageSource = New BitmapImage(OPR.PCDFeatureBitmapSourceUri)
                ' The model's event holds a reference to this view model for as long as the
                ' handler stays attached.
                AddHandler OPR.EventTrackIsAlreadyPresent, AddressOf TrackStatusOfIsAlreadyPresent

                _VM = New ViewModel_CSV_OPR(OPR, _ESFsView)
                Dim VM_OPR As ViewModel_CSV_OPR = TryCast(VM, ViewModel_CSV_OPR)
                With VM_OPR

                    ' Only the distance and pitch operation types get a VM_DIST. SYM and every
                    ' other type leave it unset.
                    Select Case OPR.OperationType
                        Case "DIST", "PITCH3",
                         "PITCH4", "TELRILIN_DIST_PT_PLN"
                            .VM_DIST = New ViewModel_OPRDist(VM_OPR, _ESFsView)

                        Case "SYM"
                    End Select

                    Localize = _ESFsView.Localize
                    _SectionCutPlaneID = Localize.Header.Grouping_SectionCutPlaneNone

                    If VM_OPR IsNot Nothing Then
                        .VM_Parent = Me

                        .VM_FeatureAndOperation = Me

                        ' Features 1 to 7 are added in number order and the section cut plane is
                        ' added last, which fixes their order in VM_CSVFeatureList. Each one also
                        ' gets a back reference to this view model.
                        If .VM_Feature1 IsNot Nothing Then
                            .VM_Feature1.VM_FeatOrOPR = Me
                            VM_CSVFeatureList.Add(.VM_Feature1)
                        End If

                        If .VM_Feature2 IsNot Nothing Then
                            .VM_Feature2.VM_FeatOrOPR = Me
                            VM_CSVFeatureList.Add(.VM_Feature2)
                        End If

                        If .VM_Feature3 IsNot Nothing Then
                            .VM_Feature3.VM_FeatOrOPR = Me
                            VM_CSVFeatureList.Add(.VM_Feature3)
                        End If

                        If .VM_Feature4 IsNot Nothing Then
                            .VM_Feature4.VM_FeatOrOPR = Me
                            VM_CSVFeatureList.Add(.VM_Feature4)
                        End If

                        If .VM_Feature5 IsNot Nothing Then
                            .VM_Feature5.VM_FeatOrOPR = Me
                            VM_CSVFeatureList.Add(.VM_Feature5)
                        End If

                        If .VM_Feature6 IsNot Nothing Then
                            .VM_Feature6.VM_FeatOrOPR = Me
                            VM_CSVFeatureList.Add(.VM_Feature6)
                        End If

                        If .VM_Feature7 IsNot Nothing Then
                            .VM_Feature7.VM_FeatOrOPR = Me
                            VM_CSVFeatureList.Add(.VM_Feature7)
                        End If

                        If .OPR.CSVFeature.SectionCutPlane IsNot Nothing Then
                            ' The section cut plane gets the owning feature's settings before its
                            ' view model is built, so the view model reads the same settings as
                            ' its parent.
                            OPR.CSVFeature.SectionCutPlane.CSVSettings = OPR.CSVFeature.CSVSettings
                            .VM_SectionCutPlane = New ViewModel_CSVFeature(OPR.CSVFeature.SectionCutPlane)
                            VM_CSVFeatureList.Add(.VM_SectionCutPlane)
                        End If
                    End If

                    _children.Add(CType(VM, ViewModelBase_TreeView)) 'OPR selbst zu den Children hinzufügen

                End With

            Catch ex As Exception
                ' The exception is shown as a warning and then rethrown, so no partly built
                ' object reaches the caller.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, Methodname, MessageBoxButton.OK, MessageBoxImage.Warning)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <param name="Parent">Presenter für ESF pro Messprogramm</param>
        ''' <param name="IndexInList">Index des aktuellen features</param>
        ''' <param name="_IsDeletionCandidate">Gibt an, dass das Element in der Ableichsansicht gelöscht wird. </param>
        Public Sub New(ByRef CSVFeature As ProcessINSFile.ClsCSVFeature,
                       ByRef Parent As ViewModel_FeaturesAndOperationsInExecutionOrder,
                       IndexInList As Integer,
                       Optional _IsDeletionCandidate As Boolean = False)
            MyBase.New(Nothing, True)

            Dim CSVFeatureName = String.Empty
            Dim Meth As MethodBase = New StackTrace().GetFrame(0).GetMethod()
            Dim Methodname As String = String.Format("{0} - {1}", ConstClassName, "Sub New(3)")

            Try
                ' The name is captured first so the error message in the catch block can name the
                ' feature. If this line fails, the message shows an empty name.
                CSVFeatureName = CSVFeature.CSVFeatureName

                _Localize = Parent.Localize

                ICSVFeatureItem = CSVFeature
                _CSVFeature = CSVFeature
                _IndexInList = IndexInList
                _IsMarkedForWriteIt = CSVFeature.IsMarkedForWriteIt
                _IsMarkedForFlipVector = CSVFeature.IsMarkedForFlipVector
                VM_FeaturesAndOperationsInExecutionOrder = Parent
                CSVFeaturesPresenter = VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures

                _VM = New ViewModel_CSVFeature(CSVFeature, Me)
                If _IsDeletionCandidate Then
                    'für _IsNormteilMissing, _IsNormteilTypNotSupported
                    'muss VM.PropertyChanged behandelt werden
                    IsDeletionCandidate = _IsDeletionCandidate
                    ' IndexInPP is taken from the wrapped command only for deletion candidates
                    ' that have one. All other features keep the initial IndexInPP value.
                    If CSVFeature.WrappedCmd IsNot Nothing Then
                        IndexInPP = CSVFeature.WrappedCmd.IndexInPP
                    End If
                End If
                ' The model's event holds a reference to this view model for as long as the
                ' handler stays attached.
                AddHandler CSVFeature.EventTrackIsAlreadyPresent, AddressOf TrackStatusOfIsAlreadyPresent

                DebugSettingsPresenter = VM_CSVFeatures.DebugSettingsPresenter

                If CSVFeature.IppDmsFeature IsNot Nothing Then
                    ' The check uses the type name, and only one of the two presenters is ever
                    ' created for a feature.
                    If CSVFeature.IppDmsFeature.Type.Name = "IPE_Group" Then
                        _IppDmsGroupFeatureView = New ClsIppDMSGroupFeaturePresenter(CSVFeature, Me)
                    Else
                        _IppDmsFeatureView = New ClsIppDMSFeaturePresenter(CSVFeature, Me)
                    End If
                End If

                'Ist noch nicht definiert, da erst BeforeUpdate aufgerufen werden muss.
                If Not CSVFeature.IsHilfspunkt Then
                    ' Auxiliary points keep no label here.
                    FeatureLabel = CSVFeature.FeatureLabel
                End If

                ' Without a standard-parts document, the initialisation below is skipped.
                Dim VM_StandardParts_LayoutDocument = VM_CSVFeatures?.VM_StandardParts_LayoutDocument
                If VM_StandardParts_LayoutDocument IsNot Nothing Then

                    With VM_StandardParts_LayoutDocument

                        ' The property is read only for its side effect of initialising the
                        ' standard-parts data, and X is never used. Removing this line skips that
                        ' initialisation.
                        Dim X = .VM_VorhandeneNormteile 'vars durch INIT aufrufen
                    End With

                End If

                Dim VM_CSVFeat As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                If VM_CSVFeat IsNot Nothing Then
                    VM_CSVFeat.VM_FeatOrOPR = Me
                    VM_CSVFeatureList.Add(VM_CSVFeat)
                    'Wird für den Zugriff irgendwo im Code benötigt, deshalb die Liste nicht entfernen
                    If VM_CSVFeatures IsNot Nothing Then
                        If VM_CSVFeatures.VM_CSVFeatures IsNot Nothing Then
                            VM_CSVFeatures.VM_CSVFeatures.Add(VM_CSVFeat)
                        End If
                    End If
                    ' IPE groups and deletion candidates are never entered in the dictionary. A
                    ' lookup by ID therefore only returns ordinary features that stay in the
                    ' program.
                    If VM_CSVFeat.CSVFeature.IppDmsFeature Is Nothing OrElse Not VM_CSVFeat.CSVFeature.IppDmsFeature.IsIPEGroup Then
                        If Not VM_CSVFeat.IsDeletionCandidate Then
                            Dim CSVFeaturePresenterDictionary = VM_FeaturesAndOperationsInExecutionOrder.CSVFeaturePresenterDictionary
                            If CSVFeaturePresenterDictionary IsNot Nothing Then
                                If Not String.IsNullOrEmpty(VM_CSVFeat.ID) Then
                                    ' Only the first presenter registered for an ID is kept, and
                                    ' later ones with the same ID are ignored. Features with an
                                    ' empty ID are never entered.
                                    If Not CSVFeaturePresenterDictionary.ContainsKey(VM_CSVFeat.ID) Then
                                        CSVFeaturePresenterDictionary.Add(VM_CSVFeat.ID, VM_CSVFeat)
                                    Else
                                        'Wird bei XModel mehrfach aufgerufen
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If

                ' Attribute views are only built for features that carry NORRALOR attributes. Only
                ' the drill-hole type and the partially linear joint type fill the
                ' sub-collections.
                If CSVFeature.NorralorAttributes IsNot Nothing Then
                    Dim NorralorAttributesView As New ViewModel_NorralorAttributes(VM_CSVFeat)
                    VM_CSVFeat.NorralorAttributesView = NorralorAttributesView
                    If NorralorAttributesView.Formelementtyp = ProcessINSFile.oNORRALORAttributes.ENUM_FORMELEMENTTYP.BOHRUNG_METAPHER Then

                        If CSVFeature.NorralorAttributes.SchnittpunktMitTieflochbohrungCollection IsNot Nothing Then
                            For Each CSVFeatureTL As ProcessINSFile.ICSVFeature In CSVFeature.NorralorAttributes.SchnittpunktMitTieflochbohrungCollection

                                Dim lfd_CSVFeatureTL = CType(CSVFeatureTL, ProcessINSFile.ClsCSVFeature)
                                Dim TL = New ViewModel_CSVFeature(lfd_CSVFeatureTL, Me)
                                CSVFeatureTL = lfd_CSVFeatureTL

                                NorralorAttributesView.TieflochbohrungCollection.Add(TL)
                            Next
                        End If

                        If CSVFeature.NorralorAttributes.MessbareTieflochbohrungCollection IsNot Nothing Then
                            For Each CSVFeatureTL As ProcessINSFile.ICSVFeature In CSVFeature.NorralorAttributes.MessbareTieflochbohrungCollection
                                Dim lfd_CSVFeatureTL = CType(CSVFeatureTL, ProcessINSFile.ClsCSVFeature)

                                Dim TL = New ViewModel_CSVFeature(lfd_CSVFeatureTL, Me)

                                CSVFeatureTL = lfd_CSVFeatureTL


                                ' Unlike the other deep-hole and pin collections, each measurable
                                ' deep hole gets its own attributes view. That view points back to
                                ' this element seat.
                                TL.NorralorAttributesView = New ViewModel_NorralorAttributes(TL) With {
                                .CorrespondingElementsitzView = VM_CSVFeat
                            }
                                NorralorAttributesView.MessbareTieflochbohrungCollection.Add(TL)

                                '1 Die EWICON_MBT pro Elementsitz ist im view nur sichtbar auf Elementsitz-Ebene, nicht auf OPR-Ebene-, deshalb nehmen wir auch die OPR-Ebene, in der für jedes und Jeden in allen OPRs eine Kopie existiert. 
                                '2 Von diesen Kopien wiederum wollen wir nur die 'erste' und nicht jede, denn beim Kopieren über alle OPRs Ebene, werden die gleichen OPR x-mal kopiert, und zwar so oft, wie es Features im gleichen OPR gibt.
                                'Deshalb die Abfrage mit IF NOT...
                                If Parent.NorralorMessbareTieflochBohrungenCollection.FindByID(TL.ID) Is Nothing Then
                                    Parent.NorralorMessbareTieflochBohrungenCollection.Add(TL)
                                End If

                            Next

                        End If

                        If CSVFeature.NorralorAttributes.ElementstiftCollection IsNot Nothing Then
                            For Each CSVFeatureTL As ProcessINSFile.ICSVFeature In CSVFeature.NorralorAttributes.ElementstiftCollection

                                Dim lfd_CSVFeatureTL = CType(CSVFeatureTL, ProcessINSFile.ClsCSVFeature)
                                Dim TL = New ViewModel_CSVFeature(lfd_CSVFeatureTL, Me)
                                CSVFeatureTL = lfd_CSVFeatureTL

                                NorralorAttributesView.ElementstiftCollection.Add(TL)
                            Next
                        End If

                    ElseIf NorralorAttributesView.Formelementtyp = ProcessINSFile.oNORRALORAttributes.ENUM_FORMELEMENTTYP.TEILELINEARE_FUEGE Then

                        'Tieflochbohrung oder Schnittpunkt teillinearer Fuge mit messbarer Tieflochbohrung
                        If CSVFeature.NorralorAttributes.MessungenPerTieflochbohrungCollection IsNot Nothing Then
                            For Each CSVFeatureTL As ProcessINSFile.ICSVFeature In CSVFeature.NorralorAttributes.MessungenPerTieflochbohrungCollection
                                Dim lfd_CSVFeatureTL = CType(CSVFeatureTL, ProcessINSFile.ClsCSVFeature)
                                Dim vm_CSVFeatureTL = New ViewModel_CSVFeature(lfd_CSVFeatureTL, Me)
                                CSVFeatureTL = lfd_CSVFeatureTL

                                'Das Feature auch den anderen messbaren Tieflochbohrungen der FEW hinzufügen, denn eine messbare
                                'Tieflochbohrung kann teil mehrerer linearer Fügen sein
                                Dim DbgTL = Parent.NorralorMessbareTieflochBohrungenCollection.FindByID(vm_CSVFeatureTL.ID)
                                ' A measurable deep hole can belong to several joints. An instance
                                ' already registered on the parent is reused, so every joint
                                ' shares one view model, and the view model just built is
                                ' discarded.
                                If DbgTL Is Nothing Then
                                    Parent.NorralorMessbareTieflochBohrungenCollection.Add(vm_CSVFeatureTL)
                                    NorralorAttributesView.MessungenPerTieflochbohrungCollection.Add(vm_CSVFeatureTL)
                                Else
                                    ' The shared instance is added here, not the new one. A change
                                    ' made under one joint therefore shows under every other joint
                                    ' that uses the same hole.
                                    NorralorAttributesView.MessungenPerTieflochbohrungCollection.Add(DbgTL)
                                End If

                            Next
                        End If
                        'Die TL's sind bisher in beliebiger Reihenfolge eingelesen worden, deshalb sortieren wir diese in abhängigkeit vom Winkel 
                        Dim Tmp = NorralorAttributesView.MessungenPerTieflochbohrungCollection.SortByWinkelAndDistance(VM_CSVFeat)
                        ' Sorting returns a new collection that replaces the old one. Anything
                        ' that kept a reference to the unsorted collection does not see the sorted
                        ' order.
                        NorralorAttributesView.MessungenPerTieflochbohrungCollection = Tmp
                    End If


                    'Für den FlankeMeasure benötigen wir auch eine Kollektion mit allen Feature + die von mit Verknüpfte Messbare Bohrung
                    With NorralorAttributesView
                        Dim TieflochBohrungen = .TieflochbohrungCollection
                        Dim MessbareTiefloch = .MessbareTieflochbohrungCollection
                        Dim TiefLochPerTeillineareFuge = .MessungenPerTieflochbohrungCollection
                        Dim ElementstiftCollection = .ElementstiftCollection

                        ' Union drops items that compare equal, so a feature held in more than one
                        ' of the four collections appears only once in the combined list. This
                        ' step runs for every element type, and all four collections must be
                        ' non-null here.
                        Dim Union = TieflochBohrungen.Union(MessbareTiefloch).Union(TiefLochPerTeillineareFuge).Union(ElementstiftCollection)
                        .AlleMessungenProNorralorElementCollection = New CSVFeaturesViewCollectionClass(Union.ToList)

                    End With
                End If

                ' The section cut plane gets a view model but is not added to VM_CSVFeatureList in
                ' this constructor, so it is left out of the alignment list.
                If CSVFeature.SectionCutPlane IsNot Nothing Then

                    VM_CSVFeat.VM_SectionCutPlane = New ViewModel_CSVFeature(CSVFeature.SectionCutPlane, Me)

                End If

                'Den Filter über Messprinzip setzen
                If CSVFeature.MST IsNot Nothing Then
                    Dim RMeasID = CSVFeature.MST.FindParamValueByRolename("TELRILIN_MEASURE_REF")
                    If Not String.IsNullOrEmpty(RMeasID) Then
                        ' This replaces the default "RMeas NONE" with the text "RMeas". The filter
                        ' then separates features that have a measure reference from those that do
                        ' not.
                        RMeas = NameOf(RMeas)
                        ' The lookup can return Nothing. In that case no handler is attached, and
                        ' the reference feature is not tracked for later changes.
                        VM_CSVFeat.VM_RmeasFeature = VM_CSVFeatures.FindByID_VMCSVFeature(RMeasID)

                        'PropertyChanged registrien, damit der RMEAS immer richtig ist. Der Spezialfall aber, wenn ein Feature gar
                        'keine Eigene ID hat und einen Rmeas aufweist auf welches ein anderes Feature mit ognlID (weil ohne Id) verweist,
                        'da müssen wir überlegen wie wir damit umgehen
                        If VM_CSVFeat.VM_RmeasFeature IsNot Nothing Then
                            ' While subscribed, the reference feature's event holds a reference to
                            ' this view model and keeps it reachable.
                            AddHandler VM_CSVFeat.VM_RmeasFeature.PropertyChanged, AddressOf RmeasFeatureOnPropertyChanged
                        End If
                    End If

                    If CSVFeature.TELRILIN_Messprinzip IsNot Nothing Then
                        ' The filter is only set when the feature carries a measuring principle.
                        ' Otherwise it keeps its earlier value.
                        Filter_TELRILIN_Messprinzip = CSVFeature.TELRILIN_Messprinzip

                    End If

                End If


                ' A file-info view is only created when the feature has a source file name.
                If Not String.IsNullOrEmpty(CSVFeature.CSVFullFileName) Then
                    Dim CSVFile = New FileInfo(CSVFeature.CSVFullFileName)
                    _VM_FileInfo_ImportCSV = New ViewModel_FileInfo(CSVFile, Parent, Nothing)
                End If

                _VM_BitOnLayer = New ViewModel_BitOnLayer(CSVFeature)

                ' This must come after the feature list is filled. In this constructor the list
                ' holds at most the single feature added above, so the alignment list has zero or
                ' one entry.
                ListCSVFeatureInAlignmentView = VM_CSVFeatureList.Where(Function(x) IsCSVFeatureUseableInAlignment(x)).ToList

                AddHandler EventPOPointWasAdded, AddressOf POPointWasAddedHandler

                'OPR selbst als Kind Hinzufügen, aber erst am Ende, da sonst alle Feature des aktuellen OPR doppelt angezeigt werden
                If VM IsNot Nothing Then _children.Add(CType(VM, ViewModelBase_TreeView))

            Catch ex As Exception
                ' The exception is not rethrown, so the caller still receives a partially
                ' initialised instance.
                Common.WpfCustomControlLib.CustomMessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine}{CSVFeatureName}", Methodname, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

#End Region

    End Class

End Namespace
