Option Compare Text
Option Strict Off
Imports System.Linq.Enumerable
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Collections.ObjectModel

Imports Common.PCDWrapper
Imports Common.LambdaExpressionBuilder
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports Common.BasisKlassen
Imports Common.BasisKlassen.ClsMatrix4x4
Imports Common.BasisKlassen.RelayCommand
Imports Common.CommonEnumerations
Imports Common.MTObservableCollection
Imports CSVConverter.Common
Imports CSVConverter.Common.ClsCSVConverterGlobals
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.PCDWrapper.SharedClasses
Imports Common.PCDmis
Namespace ViewModel

    ''' <summary>
    ''' Presenter for a single ALG command from the CSV plan. It holds the reference features
    ''' grouped by feature and operation, and derives Origin, Rotate and Level axes from their
    ''' direction flags. It tracks how much of the alignment already exists in the active routine,
    ''' and offers commands to write, replace, remove and select it there. ALGCommand, IsExpanded,
    ''' NumberOfReferenceFeatures, NumberOfIterations, TerminatingConditions and Type raise no
    ''' PropertyChanged, so bound controls do not refresh when they change.
    ''' </summary>
    Public Class ClsALGCommandPresenter
        Implements INotifyPropertyChanged, Common.BasisKlassen.Interfaces.Interface_StatusInPCD


        ''' <summary>
        ''' Set only by the CSV constructor; the other constructors leave it at the enum's default
        ''' value. It decides below whether the first RFT parameter is read as an axis letter.
        ''' </summary>
        ReadOnly Firma As Common.CommonEnumerations.ENUM_COMPANIES


        'If partial alignment is present then all features listed in the alignment dialog box are present in the PP routine
        'The status is modified when pressing the command button for REFRESH  

        'ALGALSIGNMENT => "PPALIGNMENTCMD"
        'SET VAR "ID=" "ELT_3"
        'SET VAR "FUNCTIONNAME=" "ALN_ELEMENT"
        'ENDMEAS / LABEL_S = " LABEL "
        '    LABEL / = "STN,"PSO_1"
        '                LABEL / = "STN,"REF_KON_King"
        '                ALIGNMENT / ITERATIONS = "5"
        '                AUSRICHTFUNKTION / FZ
        '                    ALIGNEDSHAPE / ZEBENE,"REF_KON_King"
        '                    LABEL / = "STN,"PSO_2"
        '                    AUSRICHTFUNKTION / FX
        '                        ALIGNEDSHAPE / YGERADE,"REF_KON_WE_Grenztaster_ZWL"
        '                        AUSRICHTFUNKTION / FY
        '                            ALIGNEDSHAPE / XGERADE,"REF_KON_DO_Pilot"
        '                                ENDALIGNMENT
        '                                ENDMEAS / LABEL_E = " LABEL "
        '                                ALGALSIGNMENT = "PPALIGNMENTCMD"
        '                                SET VAR "ID=" "ELT_3"
        '                                SET VAR "FUNCTIONNAME=" "ALN_ELEMENT"
        '                                ENDMEAS / LABEL_S = " LABEL "
        '                                ENDALIGNMENT
        '                                ENDMEAS / LABEL_E = " LABEL "

        'Ausrichtfunktion (Direction Function): Defines the priority of the direction in which point are moved during the process of alignment
        '                                       It defines to which axis the current feature is correcting



        '<ALG Commands from CSV-file mit und ohne RPS-Alignment>

        'ENDMEAS/ = "Do1"
        'LABEL/ = "STN,"Alignment_S_Group_1""
        '(F/L=RPS, P/L, L4, C4, ... P/L, L4, C4)
        '<Führungspunkte = In den Führungspunkten wird zusätzlich der Alignment-Status als erstes der Parameterliste gespeichert => X Y oder Z>

        'ALGALIGNMENT/ = "PPALIGNMENTCMD"
        '(ID = "Alignment_Group_001", TYPE = "RPS")
        '<Es kann immer nur EINE RPS-Eebene geben (mit mehrere Punkten) => <NO_OF_REFERENCE_FEATURES = "XYZ" ==> XYZ- Anzahl der Punkte oder besser Ebenen, ohne RPS ist die Zahl immer "1"
        '<Anzahl der Iterationen bei der Ausrichtruutine vom Anwender definierbar TERMINATING_CONDITION = "0.020000" (2. Wert der CSV-Datei GetFloatingPointValueFromForeignLanguageString => Gleitkommawert berechnen
        'TERMINATING_CONDITIONS = "0.020000">

        'ENDALIGNMENT/
        'DO/LABEL_E = "Do1"

        'ENDMEAS/ = "Do2"
        '<Führungspunkte>
        'LABEL/ = "STN,"Label_Rotation_Group_1001""
        'DO/LABEL_S = "Do2"
        'VAR = "ALG_ROF..."
        'ENDALIGNMENT/
        'ENDMEAS/ = "Do3"
        '<Führungspunkte>
        'LABEL/ = "STN," "Alignment_3_Group_2" "
        'DO/LABEL_S = "Do3"
        'VAR = "ALG_ITE..."
        'ALIGNMENT/
        'ENDALIGNMENT/
        'DO/LABEL_E = "Do3"
        '</ALG Commands from CSV-file mit und ohne RPS-Alignment>

        '<Example of an Aligmnent command>

        'DO /LABEL_S = "DoEnd4"
        'VAR /( = "ID", = "ALG_Iterate_Vektor_4_Group_1")
        'VAR /( = "ALG_ITERATKOSYS", = "RotateLaserCoordinateSystem4")
        'VAR /( = "ALG_ITERATAXIS", = "X")
        'ALIGNMENT / ( = "0.00000000",  = "2",  = "5")
        '	PPALIGNMENTCMD / (  = "ID", = "ALG_Iterate_Vektor_4_Group_1",  = "TYPE", = "ITERATION")
        '		LABEL / = "STN,"Alignment_S_Group_1""
        'ALG/ ( = "177.60101", = "120", = "0", = "95.FM", = "0", = "13.FL",  = "0", = "97.FP",  = "0", = "96.FR",  = "0", = "112.FK", = "0", = "63.FC",  = "0", = "1.FD",  = "0", = "210470.VP",  = "0", = "210471.VP",  = "0", = "210472.VP",  = "1531464476",  = "0",  = "0",  = "0")
        'ALG / ( = "177.60101", = "120", = "0", = "95.FM", = "0", = "13.FL",  = "0", = "97.FP",  = "0", = "96.FR",  = "0", = "112.FK", = "0", = "63.FC",  = "0", = "1.FD",  = "0", = "210562.VP",  = "0", = "210563.VP",  = "0", = "210564.VP",  = "1531464504", = "0",  = "0",  = "0")
        'ALG / ( = "177.60101", = "120", = "0", = "95.FM", = "0", = "13.FL",  = "0", = "97.FP",  = "0", = "96.FR",  = "0", = "112.FK", = "0", = "63.FC",  = "0", = "1.FD",  = "0", = "210304.VP",  = "0", = "210305.VP",  = "0", = "210306.VP",  = "1531464513", = "0",  = "0",  = "0")
        'ALG / ( = "177.60101", = "120", = "0", = "95.FM", = "0", = "13.FL", = "0", = "97.FP",  = "0", = "96.FR",  = "0", = "112.FK", = "0", = "63.FC",  = "0", = "1.FD",  = "0", = "210485.VP",  = "0", = "210486.VP",  = "0", = "210487.VP",  = "1531464513",  = "0",  = "0",  = "0")
        '	ENDALIGNMENT
        'ENDMEAS / LABEL_E = "Label_Alignment_E_Group_1"



        'ENDMEAS / LABEL_S = " LABEL "
        '    LABEL / = "STN,"PSO_1"
        '                LABEL / = "STN,"REF_KON_King"
        '                ALIGNMENT / ITERATIONS = "5"
        '                AUSRICHTFUNKTION / FZ
        '                    ALIGNEDSHAPE / ZEBENE,"REF_KON_King"
        '                    LABEL / = "STN,"PSO_2"
        '                    AUSRICHTFUNKTION / FX
        '                        ALIGNEDSHAPE / YGERADE,"REF_KON_WE_Grenztaster_ZWL"
        '                        AUSRICHTFUNKTION / FY
        '                            ALIGNEDSHAPE / XGERADE,"REF_KON_DO_Pilot"
        '                                ENDALIGNMENT
        '                                ENDMEAS / LABEL_E = " LABEL "
        '                                ALGALSIGNMENT = "PPALIGNMENTCMD"
        '                                SET VAR "ID=" "ELT_3"
        '                                SET VAR "FUNCTIONNAME=" "ALN_ELEMENT"
        '                                ENDMEAS / LABEL_S = " LABEL "
        '                                ENDALIGNMENT
        '                                ENDMEAS / LABEL_E = " LABEL "

        'Ausrichtfunktion (Direction Function): Defines the priority of the direction in which point are moved during the process of alignment
        '                                       It defines to which axis the current feature is correcting

        Public Property CONST_ALG As String = "ALG"
        ''' <summary>
        ''' CONST_ALG and CONST_GROUP can be set and feed every ClsAlignmentLabel built in this
        ''' class. Changing them changes which labels are searched for and deleted in the routine.
        ''' </summary>
        Public Property CONST_GROUP As String = "TELRILIN"
        ''' <summary>
        ''' Leaves ALGCommand, Label and CSVFeaturesPresenter as Nothing, so ID and the commands
        ''' cannot be used on such an instance.
        ''' </summary>
        Public Sub New()

        End Sub
        Private Const ConstClassName As String = "ClsALGCommandPresenter"

        ReadOnly WritePOAlignmentFromCSVFile As ClsWritePOAlignmentFromCSVFile
        ''' <summary>
        ''' Builds the presenter from one CSV_ALG; IndexInList is one-based, so list position 0
        ''' shows as 1. ALGCommand must be assigned before the Label is created, because ID reads
        ''' ALGCommand.ReferenceSystenName. Any exception is shown in a message box and the
        ''' constructor returns early. Later steps, such as sorting, the collection views and
        ''' ReplacePOVectorPointsForALGCommand, are then left unset.
        ''' </summary>
        Public Sub New(ByRef _ALGCommand As CSV_ALG, ByRef _CSVFeaturesPresenter As ViewModel_CSVFeatures, _IndexInList As Integer, _ALGCommandsViewModel As ClsALGCommandsPresenter)
            Dim Methode As String = $"{ConstClassName} - Sub New(1)"

            Try

                'Hier werden sämtiche ALG-Befehle die aus der CSV-Datei eingelesen wurden dargestellt.
                'Die Features die in den Alignmentcommands vorhanden sind, sind listenunterdrückt vorhanden
                'Diese Features sind dann als Objectst mit einer Dialogbox änderbar.
                ALGCommandsView = _ALGCommandsViewModel
                CSVFeaturesPresenter = _CSVFeaturesPresenter
                ALGCommand = _ALGCommand

                Dim Features = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CSVFeaturePresenterDictionary

                WritePOAlignmentFromCSVFile = New ClsWritePOAlignmentFromCSVFile(CSVFeaturesPresenter)

                Firma = _CSVFeaturesPresenter.VM_CSVSettings.Firma
                'Hol mir die Features aus den Referenzpunkten und baue daraus einen neuen Alignment-CSV-List der nur die
                'Referenzpunkte zur Ausrichtung verwendet
                'Angezeigt werden kann aquivalent auch der CSVFeaturePresenterDictionary aus dem die Reffernzpunkte geholt werden

                'Die eigentlichen WCmd_ALG Commands können ganz anders aussehen
                'Sie sind vollständig mit den notwendigen Parametern versorgt

                IndexInList = _IndexInList + 1

                'Eine neue ListView wird erzeugt
                CSVFeatureInALGAlignmentViewList = New ObservableCollection(Of ClsCSVFeatureInAlignmentView)

                'Die Collection "AlignmentFeaturesListCollectionView" wird hier nicht gebraucht
                'Hier wird die Collection welche in der Ansicht sichtbar gemacht wird... AlignmentFeaturesListView
                AlignmentFeaturesView = New ViewModel_AlignmentFeatures(CSVFeaturesPresenter, Me)
                RFTCommandsList = New List(Of String)
                ' Label names are taken from ID at this point. If ID changes later, the Label
                ' keeps the old names until a new ClsAlignmentLabel is built.
                Label = New ClsAlignmentLabel(CONST_ALG, ID, CONST_GROUP)
                IsExpanded = True

                ' One pass per RFT line. A feature referenced by several lines gets a single group
                ' entry and its axis flags add up, so it can count on more than one axis.
                For Each RFT_CommandItem In _ALGCommand.RFTFeatureCommandList
                    'A + RFT 30 = "Point 1"
                    'F/L = "STN,"Label_Feature_001""

                    ' a) + RFT_COMMAND = "1"
                    'A + RFT 30 = "Point 2"
                    '    ROTATE = "0,"VECTOR"
                    '    ORIGIN = "0," VECTOR_PLUS"
                    '    F/L = "STN,"Label_Feature_001"")
                    '    Ausrichtfunktion Z"

                    'Listview wird angefügt. Es wird immer nur die letzte ALG-Command-Zeile angezeigt


                    'Der folgenden Code wird nur dann ausgeführt, wenn diese Zeile nicht schon früher auftaucht
                    'a) + RFT_COMMAND = "1"
                    '  A + RFT 30 = "Point 4"
                    '    LN=Dies enthält das Label für die folgenden Parameter

                    If _ALGCommand.RFTFeatureCommandList.IndexOf(RFT_CommandItem) <> -1 Then
                        RFTCommandsList.Add(RFT_CommandItem.CSVInputLine)
                    End If

                    Dim CSVFeaturePresenter As ViewModel_CSVFeature = Nothing
                    ' Every referenced feature must exist in the CSV dictionary. Otherwise the
                    ' exception ends the whole constructor through the catch below, and the
                    ' remaining RFT lines are not processed.
                    If Not Features.TryGetValue(RFT_CommandItem.ReferenceFeature, CSVFeaturePresenter) Then
                        Throw New Exception($"The feature {RFT_CommandItem.ReferenceFeature} is referenced in the ALG {_ALGCommand.CSVInputLine} but was not found in the CSVFeaturePresenterDictionary.")
                    End If

                    Dim CSVFeatureInAlignmentViewList As ClsCSVFeatureInAlignmentView = Nothing

                    ' If the feature is not found in execution order, this RFT line is skipped
                    ' without error and adds no entry and no axis.
                    Dim _CSVFeatureInPROP_AlignmentView = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_FeatOrOPR_ByID(RFT_CommandItem.ReferenceFeature)
                    If (_CSVFeatureInPROP_AlignmentView IsNot Nothing) Then

                        ' SingleOrDefault throws when two entries share an ID, so IDs in this list
                        ' must be unique. String.Equals compares ordinally and is case-sensitive;
                        ' Option Compare Text does not apply to it.
                        Dim _FeatureAndOprInAlignmentList = AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView.Where(Function(x) String.Equals(x.ID, RFT_CommandItem.ReferenceFeature)).SingleOrDefault
                        If _FeatureAndOprInAlignmentList Is Nothing Then
                            _FeatureAndOprInAlignmentList = New ClsFeatureAndOprInAlignmentView(_CSVFeatureInPROP_AlignmentView, AlignmentFeaturesView, Me)
                            AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView.Add(_FeatureAndOprInAlignmentList)
                            ' The source feature is marked for alignment creation only when its
                            ' entry is first created; later RFT lines for the same feature reuse
                            ' the entry.
                            _CSVFeatureInPROP_AlignmentView.StatusAlignmentFeatureView.IsSelectedToCreateAnAlignment = True
                        End If


                        CSVFeatureInAlignmentViewList = _FeatureAndOprInAlignmentList.CSVFeatureInAlignmentListView.Where(Function(x) String.Equals(x.ID, RFT_CommandItem.ReferenceFeature)).SingleOrDefault
                        If CSVFeatureInAlignmentViewList Is Nothing Then
                            CSVFeatureInAlignmentViewList = New ClsCSVFeatureInAlignmentView(CSVFeaturePresenter, _FeatureAndOprInAlignmentList, Me)
                        End If

                        'Ich füge nun den Status des Alignments als "Ausrichtfunktion" in das Property der CSVFeatureInAlignmentViewList ein
                        Dim PartOfDirection As String = String.Empty
                        ' The first RFT parameter is taken as the direction only for company enum
                        ' values 0, 2 and 3. For any other value, or when there are no parameters,
                        ' PartOfDirection stays empty and no axis is set.
                        Select Case Firma
                            Case 0, 2 To 3
                                If RFT_CommandItem.Parameters.Count > 0 Then
                                    PartOfDirection = RFT_CommandItem.Parameters(0)
                                End If
                        End Select

                        ' Option Compare Text makes this match case-insensitive, so "x" counts as
                        ' "X". Values other than X, Y or Z set nothing. The flag goes on both the
                        ' single feature and its group entry.
                        Select Case PartOfDirection
                            Case "X"
                                CSVFeatureInAlignmentViewList.StatusAlignmentFeatureView.Ausrichtfunktion = ENUM_AUSRICHTFUNKTION.ENUM_FX
                                _FeatureAndOprInAlignmentList.StatusAlignmentFeatureView.IsAln_X = True
                                CSVFeatureInAlignmentViewList.StatusAlignmentFeatureView.IsAln_X = True
                            Case "Y"
                                CSVFeatureInAlignmentViewList.StatusAlignmentFeatureView.Ausrichtfunktion = ENUM_AUSRICHTFUNKTION.ENUM_FY
                                _FeatureAndOprInAlignmentList.StatusAlignmentFeatureView.IsAln_Y = True
                                CSVFeatureInAlignmentViewList.StatusAlignmentFeatureView.IsAln_Y = True
                            Case "Z"
                                CSVFeatureInAlignmentViewList.StatusAlignmentFeatureView.Ausrichtfunktion = ENUM_AUSRICHTFUNKTION.ENUM_FZ
                                _FeatureAndOprInAlignmentList.StatusAlignmentFeatureView.IsAln_Z = True
                                CSVFeatureInAlignmentViewList.StatusAlignmentFeatureView.IsAln_Z = True
                        End Select

                    End If


                Next

                ' Füge alle Features aus dem Alignment-Feature-Searchlist in die Anzeige der Features im Alignment
                'Die Collection der Features im Alignment ALLE welche im POFeature-Dateil berücksichtigt werden.
                'Die Nummer ist nicht eine fortlaufende Nummer, sondern die Anzahl Feature, mit denen das Alignment gemacht wird. Bei 3-2-1 Alignment = 3

                'Hier werden die Features die in der Alignment-Ebene sind neu sortiert und noch einmal gespeichert

                'Als erstes sortiere ich die Liste nach dem Index
                Dim _CSVFeatureInALGAlignmentViewList = CSVFeatureInALGAlignmentViewList.OrderBy(Function(x) x.IndexInList).ToList()
                ' The sorted list is a separate snapshot. Items added to
                ' CSVFeatureInALGAlignmentViewList afterwards appear neither here nor in the
                ' collection view built on it. OrderBy is stable, so equal IndexInList values keep
                ' their insertion order.
                CSVFeatureInALGAlignmentViewSortedList = _CSVFeatureInALGAlignmentViewList


                ' The sorted copy is taken before Clear. Refilling the same collection instance
                ' changes the order while every existing reference to the collection stays valid.
                Dim _SortedList_FeatureAndOprInAlignmentListView = AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView.OrderBy(Function(x) x.IndexInList).ToList()
                Dim _FeatureAndOprInAlignmentListView As New ObservableCollection(Of ClsFeatureAndOprInAlignmentView)(_SortedList_FeatureAndOprInAlignmentListView)
                AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView.Clear()
                For Each Item As ClsFeatureAndOprInAlignmentView In _FeatureAndOprInAlignmentListView
                    AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView.Add(Item)
                Next
                ' The view is rebuilt after reordering so that it shows the new sequence.
                AlignmentFeaturesView.AlignmentFeaturesFromCSVFileCollectionView = New ListCollectionView(AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView)

                'Ich bringe die _CSVFeatureInALGAlignmentViewSortedList in die richtige Reihenfolge und füge sie über ein CollectionView in die Anzeige ein.
                CSVFeatureInALGAlignmentListCollectionView = New ListCollectionView(CSVFeatureInALGAlignmentViewSortedList)


                ' Preselects the first group entry. The SelectedItem setter carries this choice
                ' over to AlignmentFeaturesView only when that view already has a selection.
                If AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView.Count > 0 Then
                    SelectedItem = AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView.Item(0)
                End If

                ' Created only after all steps above have succeeded. If the constructor stopped
                ' earlier it stays Nothing, and Command_ReplacePOAlignment then fails with an
                ' exception shown in its message box.
                ReplacePOVectorPointsForALGCommand = New ClsReplacePOVectorPointsForALGCommand(CSVFeaturesPresenter)
                ' Runs the presence check straight away so the status flags match the open
                ' routine. With no routine open the flags stay False.
                VerifyIfAlignmentIsPresent()

            Catch ex As Exception
                ' The message box takes the place of the exception, so a caller cannot tell that
                ' construction failed.
                CustomMessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub
        ''' <summary>
        ''' Builds a presenter over the existing alignment features of the execution order. It does
        ''' not set CSVFeaturesPresenter, ALGCommand or Label, so Cmds returns Nothing and ID cannot
        ''' be read on such an instance. If a view model is missing it exits without a message.
        ''' </summary>
        Public Sub New(ByRef _CSVFeaturesView As ViewModel_CSVFeatures)
            Dim Methode As String = $"{ConstClassName} - Sub New(2)"

            Try
                If _CSVFeaturesView.VM_FeaturesAndOperationsInExecutionOrder Is Nothing Then Exit Sub
                With _CSVFeaturesView.VM_FeaturesAndOperationsInExecutionOrder
                    If .VM_AlignmentFeatures Is Nothing Then Exit Sub
                    'Ansicht der Features im Alignment
                    AlignmentFeaturesView = .VM_AlignmentFeatures
                    'Die bestehende Collection wird direkt übernommen.
                    AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView = .VM_AlignmentFeatures.ListOfFeatureAndOprInAlignmentView

                    'Listcollectionview erzeugen
                    AlignmentFeaturesView.AlignmentFeaturesFromCSVFileCollectionView = New ListCollectionView(AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView)
                    'Ermittelt die Liste der aktuellen Alignments-Features. CSVFeatureInALGAlignmentViewList wird als Objekt erzeugt
                    CreateCSVFeatureInALGAlignmentViewListSelectedAlignmentFeatures(AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView)

                End With

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message & System.Environment.NewLine & System.Environment.NewLine, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Wird verwendet um die Unterelemente einer bestehenden ALG-Command-Gruppe ermitteln 
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(_ALGCommandsPresenter As ClsALGCommandsPresenter, _AlignmentFeaturesPresenter As ViewModel_AlignmentFeatures)
            ' Takes ALGCommand and Label from the first RPS presenter in the view, whether or not
            ' it is selected, and the feature lists from the selected presenters. With no RPS
            ' presenter FirstOrDefault gives Nothing, and the next access throws; the catch shows
            ' that exception.
            Dim Methode As String = $"{ConstClassName} - Sub New(3)"

            Try
                'Die Collection in LCVAlignmentFeaturesView enthält alle gewählten Features welche in einem Alignment vorhanden sein können
                'Es wird hier kein Übernahmetest durchgeführt, ob das Alignment auch wirklich vorhanden ist.
                Dim _ALGCommandsPresenterX = _ALGCommandsPresenter.LCVAlgCommandsPresenter.Cast(Of ClsALGCommandPresenter)
                Dim _SelectedALG = _ALGCommandsPresenterX.Where(Function(x) x.IsSelected = True).ToList
                Dim _SelectedFeatureList = _ALGCommandsPresenter.LCVAlgCommandsPresenter.Cast(Of ClsALGCommandPresenter).Where(Function(x) x.AlignmentType = ENUM_ALIGNMENT_FROMCSVFILE_TYPE.RPS).FirstOrDefault

                CSVFeaturesPresenter = _ALGCommandsPresenter.CSVFeaturesPresenter
                ALGCommand = _SelectedFeatureList.ALGCommand
                Label = _SelectedFeatureList.Label

                AlignmentFeaturesView = _AlignmentFeaturesPresenter
                Dim _SelectedFeaturesList = _SelectedALG.SelectMany(Function(presenter) presenter.AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView).ToList

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message & System.Environment.NewLine & System.Environment.NewLine, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Property ReplacePOVectorPointsForALGCommand As ClsReplacePOVectorPointsForALGCommand


        ''' <summary>
        ''' Die Features sind entsprechend dem Index vom Alignmentview in korrekter Reihenfoleg
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CSVFeatureInALGAlignmentViewSortedList As List(Of ClsCSVFeatureInAlignmentView)


        Public Property CSVFeaturesPresenter As ViewModel_CSVFeatures

        Public Property RFTCommandsList As List(Of String)


        Private _ALGCommand As CSV_ALG

        ''' <summary>
        ''' ALG-Commands welche aus dem CSV-File gelesen wurden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ALGCommand() As CSV_ALG
            Get
                Return _ALGCommand
            End Get
            Set(ByVal value As CSV_ALG)
                _ALGCommand = value
            End Set
        End Property

        Public Property Label As ClsAlignmentLabel


        Private _IsExpanded As Boolean
        Public Property IsExpanded() As Boolean
            Get
                Return _IsExpanded
            End Get
            Set(ByVal value As Boolean)
                _IsExpanded = value
            End Set
        End Property


        ''' <summary>
        ''' Returns Nothing instead of throwing when there is no connection or no open routine, so
        ''' every caller must check. The routine is looked up on each access, so it always follows
        ''' the part program that is currently active.
        ''' </summary>
        Public ReadOnly Property Cmds As PCDLRN.Commands
            Get
                If CSVFeaturesPresenter Is Nothing OrElse CSVFeaturesPresenter.VM_PCD Is Nothing Then Return Nothing
                With CSVFeaturesPresenter.VM_PCD
                    If .PCD Is Nothing OrElse .PCD.ActivePartProgram Is Nothing Then Return Nothing
                    Return .PCD.ActivePartProgram.Commands
                End With
            End Get
        End Property


        Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                If CSVFeaturesPresenter Is Nothing Then Return Nothing
                Return CSVFeaturesPresenter.Localize
            End Get
        End Property

        Public ReadOnly Property VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
            Get
                If CSVFeaturesPresenter Is Nothing Then Return Nothing
                Return CSVFeaturesPresenter.VM_PCD
            End Get
        End Property

        Private _AlignmentFeaturesView As ViewModel_AlignmentFeatures

        Public Property AlignmentFeaturesView As ViewModel_AlignmentFeatures
            Get
                Return Me._AlignmentFeaturesView
            End Get
            Set(value As ViewModel_AlignmentFeatures)
                Me._AlignmentFeaturesView = value
                OnPropertyChanged(NameOf(AlignmentFeaturesView))
            End Set
        End Property

        Private _SelectedItem As Object
        Public Property SelectedItem As Object
            Get
                Return _SelectedItem
            End Get
            Set(ByVal value As Object)
                _SelectedItem = value
                'Aus dem Object welches im Item selektiert wird, wird versucht ein ALGCommand zurückzugewinnen um es als selektiert zu kennzeichnen.

                Dim _ALGCommand As ClsFeatureAndOprInAlignmentView = TryCast(value, ClsFeatureAndOprInAlignmentView)
                ' Synchronises only when AlignmentFeaturesView already has a selection. The chosen
                ' ID must occur exactly once in AlignmentFeaturesView: SingleOrDefault throws on
                ' duplicates, and a missing ID gives Nothing at the next line. Exceptions here are
                ' not caught.
                If (_ALGCommand IsNot Nothing) AndAlso (AlignmentFeaturesView IsNot Nothing) AndAlso (AlignmentFeaturesView.SelectedItem IsNot Nothing) Then
                    Dim _FeatureAndOpr = AlignmentFeaturesView.Where(Function(x) String.Equals(x.ID, _ALGCommand.ID)).SingleOrDefault
                    ' Comparing IDs first avoids assigning an equal selection again, along with
                    ' the notifications that would follow.
                    If Not String.Equals(_FeatureAndOpr.ID, AlignmentFeaturesView.SelectedItem.ID) Then
                        AlignmentFeaturesView.SelectedItem = _FeatureAndOpr
                    End If
                End If
                OnPropertyChanged("SelectedItem")
            End Set
        End Property

        Private _SelectedCSVFeatureInAlignmentViewItem As Object
        Public Property SelectedCSVFeatureInAlignmentViewItem As Object
            Get
                Return _SelectedCSVFeatureInAlignmentViewItem
            End Get
            Set(ByVal value As Object)
                _SelectedCSVFeatureInAlignmentViewItem = value
                Dim _CSVFeatureInAlignmentView As ClsCSVFeatureInAlignmentView = TryCast(value, ClsCSVFeatureInAlignmentView)
                If _CSVFeatureInAlignmentView IsNot Nothing Then
                    If _CSVFeatureInAlignmentView.FeatureAndOprInAlignmentView IsNot Nothing Then
                        ' A row in the flat list first selects its group entry. It then selects
                        ' the tree child whose ID equals the group's ID, which is not necessarily
                        ' the clicked row.
                        SelectedItem = _CSVFeatureInAlignmentView.FeatureAndOprInAlignmentView
                        Dim _CSVFeatureInAlignmentViewInTreeVIew = _CSVFeatureInAlignmentView.FeatureAndOprInAlignmentView.CSVFeatureInAlignmentListView.Where(Function(x) String.Equals(x.ID, _CSVFeatureInAlignmentView.FeatureAndOprInAlignmentView.ID)).SingleOrDefault
                        If _CSVFeatureInAlignmentViewInTreeVIew IsNot Nothing Then
                            SelectedCSVFeatureInListBox = _CSVFeatureInAlignmentViewInTreeVIew
                        End If
                    End If

                End If

                OnPropertyChanged(NameOf(SelectedCSVFeatureInAlignmentViewItem))

            End Set
        End Property

        Private _SelectedCSVFeatureInListBox As ClsCSVFeatureInAlignmentView
        Public Property SelectedCSVFeatureInListBox As ClsCSVFeatureInAlignmentView
            Get
                Return _SelectedCSVFeatureInListBox
            End Get
            Set(ByVal value As ClsCSVFeatureInAlignmentView)
                _SelectedCSVFeatureInListBox = value
                OnPropertyChanged(NameOf(SelectedCSVFeatureInListBox))
            End Set
        End Property

        Private _ALGCommandsView As ClsALGCommandsPresenter
        Public Property ALGCommandsView As ClsALGCommandsPresenter
            Get
                Return Me._ALGCommandsView
            End Get
            Set(value As ClsALGCommandsPresenter)
                Me._ALGCommandsView = value
                OnPropertyChanged(NameOf(ALGCommandsView))
            End Set
        End Property

        Public Property CSVFeatureInALGAlignmentListCollectionView As ListCollectionView

        Private _CSVFeatureInALGAlignmentViewList As ObservableCollection(Of ClsCSVFeatureInAlignmentView)

        ''' <summary>
        ''' Liste mit sämtlichen Features als CSVFeatureInALGAlignmentView die im Alignment-Feature-View der ausgewählten Feature/Operationen angezeigt wird.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CSVFeatureInALGAlignmentViewList As ObservableCollection(Of ClsCSVFeatureInAlignmentView)
            Get
                Return _CSVFeatureInALGAlignmentViewList
            End Get
            Set(value As ObservableCollection(Of ClsCSVFeatureInAlignmentView))
                Me._CSVFeatureInALGAlignmentViewList = value
                OnPropertyChanged(NameOf(CSVFeatureInALGAlignmentViewList))
            End Set
        End Property


        ''' <summary>
        ''' Stored in ALGCommand.ReferenceSystenName. Reading or writing it throws while ALGCommand
        ''' is Nothing.
        ''' </summary>
        Public Property ID() As String
            Get
                Return ALGCommand.ReferenceSystenName
            End Get
            Set(ByVal value As String)
                ALGCommand.ReferenceSystenName = value
                OnPropertyChanged(NameOf(ID))
            End Set
        End Property

        Public Property NumberOfReferenceFeatures() As String
            Get
                Return ALGCommand.NumberOfReferenceFeatures
            End Get
            Set(ByVal value As String)
                ALGCommand.NumberOfReferenceFeatures = value
            End Set
        End Property

        Public Property NumberOfIterations() As String
            Get
                Return ALGCommand.NumberOfIterations
            End Get
            Set(ByVal value As String)
                ALGCommand.NumberOfIterations = value
            End Set
        End Property

        ''' <summary>
        ''' Non-empty numeric text is converted to Integer with banker's rounding and returned as
        ''' Double. "7" gives 7; with the current culture's decimal separator, 2.5 gives 2 and 3.5
        ''' gives 4. Empty or non-numeric text gives 0, and Write_RPSAlignmentCommandEx then falls
        ''' back to 5 iterations.
        ''' </summary>
        Public ReadOnly Property DNumberOfIterations As Double
            Get
                If (Not String.IsNullOrEmpty(NumberOfIterations)) AndAlso IsNumeric(NumberOfIterations) Then
                    Return CType(NumberOfIterations, Integer)
                Else
                    Return 0.0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Passes the stored text through Double, so "0.020000" comes back as "0.02" when the
        ''' current culture uses '.'. Parsing and formatting both follow the current culture, and
        ''' non-numeric text reads back as empty. The setter stores the text without checking it and
        ''' raises no notification.
        ''' </summary>
        Public Property TerminatingConditions() As String
            Get
                If (Not String.IsNullOrEmpty(ALGCommand.TerminatingConditions)) AndAlso (IsNumeric(ALGCommand.TerminatingConditions)) Then
                    Return CType(ALGCommand.TerminatingConditions, Double).ToString
                Else
                    Return String.Empty
                End If
            End Get
            Set(ByVal value As String)
                _ALGCommand.TerminatingConditions = value
            End Set
        End Property

        Public Property Type() As String
            Get
                Return ALGCommand.Type
            End Get
            Set(ByVal value As String)
                ALGCommand.Type = value
            End Set
        End Property

        Public ReadOnly Property VisibilityCollapsedInDebugConfiguration As Visibility
            Get
                Return Visibility.Collapsed
            End Get
        End Property
        Public ReadOnly Property AlignmentType As ENUM_ALIGNMENT_FROMCSVFILE_TYPE
            Get
                ' Option Compare Text makes these matches case-insensitive. Any other text maps to
                ' NOT_DEFINED; for that type, write and replace throw and the alignment is never
                ' valid.
                Select Case Type
                    Case "ITERATION"
                        Return ENUM_ALIGNMENT_FROMCSVFILE_TYPE.ITERATION
                    Case "RPS"
                        Return ENUM_ALIGNMENT_FROMCSVFILE_TYPE.RPS
                    Case "321"
                        Return ENUM_ALIGNMENT_FROMCSVFILE_TYPE.DREI_ZWEI_EINS
                    Case Else
                        Return ENUM_ALIGNMENT_FROMCSVFILE_TYPE.NOT_DEFINED
                End Select
            End Get
        End Property

        Private _IndexInList As Integer
        Public Property IndexInList As Integer
            Get
                Return _IndexInList
            End Get
            Set(ByVal value As Integer)
                _IndexInList = value
                OnPropertyChanged(NameOf(IndexInList))
            End Set
        End Property


        'Ein alignment kann aus dem Programm vorhanden sein. 
        Private _IsPresentPartially As Boolean = False
        ''' <summary>
        ''' Set by VerifyIfAlignmentIsPresent: True when the group label, or both the S and E
        ''' labels, are found in the routine.
        ''' </summary>
        Public Property IsPresentPartially As Boolean
            Get
                Return _IsPresentPartially
            End Get
            Set(ByVal value As Boolean)
                _IsPresentPartially = value
                OnPropertyChanged(NameOf(IsPresentPartially))
            End Set
        End Property

        'Ein alignment kommt vollständig im File vor
        Private _IsPresentFully As Boolean = False
        Public Property IsPresentFully As Boolean
            Get
                Return _IsPresentFully
            End Get
            Set(ByVal value As Boolean)
                _IsPresentFully = value
                OnPropertyChanged(NameOf(IsPresentFully))
            End Set
        End Property

        Private _IsPOWrittenAlignmentPresent As Boolean
        Public Property IsPOWrittenAlignmentPresent As Boolean
            Get
                'Das eigentliche Alignment ist geschrieben worden
                Return Me._IsPOWrittenAlignmentPresent
            End Get
            Set(value As Boolean)
                Me._IsPOWrittenAlignmentPresent = value
                OnPropertyChanged(NameOf(IsPOWrittenAlignmentPresent))
            End Set
        End Property

        ''' <summary>
        ''' Liste der Alignments-Features mit ihren Achsen, welche die Level-Achse beschreiben
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property OriginCSVFeatureInAlignmentViewList As ClsCSVFeaturesInAlignmentView
        Public Property RotateCSVFeatureInAlignmentViewList As ClsCSVFeaturesInAlignmentView
        Public Property LevelCSVFeatureInAlignmentViewList As ClsCSVFeaturesInAlignmentView
        Public Property OriginCSVFeaturesInAlignmentView As ClsCSVFeaturesInAlignmentView
        Public Property RotateCSVFeaturesInAlignmentView As ClsCSVFeaturesInAlignmentView
        Public Property LevelCSVFeaturesInAlignmentView As ClsCSVFeaturesInAlignmentView

        Private _IsMarkedForWriteToPCD As Boolean
        Public Property IsMarkedForWriteToPCD As Boolean Implements Interfaces.Interface_StatusInPCD.IsMarkedForWriteToPCD
            Get
                Return _IsMarkedForWriteToPCD
            End Get
            Set(value As Boolean)
                _IsMarkedForWriteToPCD = value
                OnPropertyChanged(NameOf(IsMarkedForWriteToPCD))
            End Set
        End Property


        'Befehle beziehen sich immmer auf dem Pogrammablauf, denn die Alignmentbedingungen werden immmer als Pogrammcode ausgeführt
        'Deshalb gibt es neben den allgemeinen Befehlen einzelne Objektbefehle die rein zur Auswertung der zugehörigen Eigenschaft benötigt werden wie auch zur Steuerung, 
        'welche das Objekt direkt verändert.

        '---------------Command für neues Schreioben einer Befehlszeile in das PP-File----------------
        'Relay command 

        Protected _Command_WritePOAlignment As AsyncRelayCommand
        ''' <summary>
        ''' Created once on first access and always executable. ITERATION passes
        ''' OnlyOnNonAlignmentFeatures, while RPS and 3-2-1 pass OnlyOnAlignmentFeatures. Errors are
        ''' shown in a message box, so the awaited task never faults.
        ''' </summary>
        Public ReadOnly Property Command_WritePOAlignment() As AsyncRelayCommand
            Get
                If _Command_WritePOAlignment Is Nothing Then
                    _Command_WritePOAlignment = New AsyncRelayCommand(
                        Async Function()
                            Dim Methode As String = $"{ConstClassName} - {NameOf(Command_WritePOAlignment)}"

                            Try
                                Select Case AlignmentType
                                    Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.ITERATION
                                        Await WritePOAlignmentFromCSVFile.WriteAlignmentAsync(CSVFeaturesPresenter,
                                                                                                                 ENUM_EINSTELLPUNKTE_SCHREIBEN.OnlyOnNonAlignmentFeatures, False)

                                    Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.RPS, ENUM_ALIGNMENT_FROMCSVFILE_TYPE.DREI_ZWEI_EINS

                                        Await WritePOAlignmentFromCSVFile.WriteAlignmentAsync(CSVFeaturesPresenter,
                                                                             ENUM_EINSTELLPUNKTE_SCHREIBEN.OnlyOnAlignmentFeatures, False)

                                    Case Else
                                        Throw New Exception("Not yet implemented.")
                                End Select

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try

                        End Function, Function() True)
                End If
                Return _Command_WritePOAlignment
            End Get
        End Property

        '---------------Command für Ersetzen einer Befehlszeile in das PP-File----------------
        'Relay command 

        Private _Command_ReplacePOAlignment As AsyncRelayCommand
        ''' <summary>
        ''' Created once on first access. All three defined types use the same replace call, and
        ''' NOT_DEFINED throws. It needs ReplacePOVectorPointsForALGCommand, which only the CSV
        ''' constructor sets.
        ''' </summary>
        Public ReadOnly Property Command_ReplacePOAlignment() As AsyncRelayCommand
            Get
                If _Command_ReplacePOAlignment Is Nothing Then
                    _Command_ReplacePOAlignment = New AsyncRelayCommand(
                                Async Function()
                                    Dim Methode As String = $"{ConstClassName} - {NameOf(_Command_ReplacePOAlignment)}"


                                    Try

                                        Select Case AlignmentType
                                            Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.ITERATION, ENUM_ALIGNMENT_FROMCSVFILE_TYPE.RPS, ENUM_ALIGNMENT_FROMCSVFILE_TYPE.DREI_ZWEI_EINS

                                                'Ich muss hier alle Feature der POFeatures ersetzen, da sie alle aufgrund der Default-Settings vorhanden sind.

                                                'Als erste wird das Vektorpunkt replaced
                                                Await ReplacePOVectorPointsForALGCommand.Replace_ThePOFeaturesAsync(Me, ENUM_OPERATION.IsReplaceAlignmentFromCSVFile, False)
                                            Case Else
                                                Throw New Exception("Not yet implemented.")
                                        End Select

                                    Catch ex As Exception
                                        CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
                                    End Try

                                End Function, Nothing)
                End If
                Return _Command_ReplacePOAlignment
            End Get
        End Property

        '---------------Command für Löschen einer Befehlszeile in das PP-File----------------
        'Relay command 


        Private _Command_RemoveAlignmentFromPCD As AsyncRelayCommand
        ''' <summary>
        ''' Removes this alignment from the routine in two passes. The first pass deletes the whole
        ''' group found through the group label. The second deletes every command from Label_S
        ''' through Label_E. The PCD window is hidden while deleting, and the Finally block shows it
        ''' again and resets the cursor, even after an error.
        ''' </summary>
        Public ReadOnly Property Command_RemoveAlignmentFromPCD() As AsyncRelayCommand
            Get
                If _Command_RemoveAlignmentFromPCD Is Nothing Then
                    _Command_RemoveAlignmentFromPCD = New AsyncRelayCommand(
                        Async Function()
                            Dim Methode As String = $"{ConstClassName} - {NameOf(Command_RemoveAlignmentFromPCD)}"

                            Try

                                ' Checked before any state changes, so without an open routine
                                ' nothing is hidden or deleted.
                                If Cmds Is Nothing Then
                                    Throw New Exception("Cmds Is Nothing")
                                End If

                                CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Wait
                                Dim x = Cmds.Item(Label.Label_Alignment_S)
                                Dim y = Cmds.Item(Label.Label_Alignment_E)
                                Dim z = Cmds.Item(Label.Label_Group)
                                ' The group start is known only if its label exists; without it
                                ' the group pass is skipped.
                                If z IsNot Nothing Then
                                    Label.UidGroupStart = New ClsUID(z)
                                End If



                                'Wenn nun schon ein Alignment vorhanden ist muss vorher alles gelöscht werden.

                                CSVFeaturesPresenter.VM_PCD.IsPCDVisible = False
                                CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = Localize.Message.Activity_ErstelleListMitAnweisungenZumLöschen

                                Dim i As Integer = 0

                                'Als erster Command einer neuen Gruppe 
                                Dim StatusBarInfo As New ClsStatusBarInfo With {
                                    .MessageFix = Localize.Message.Activity_ErstelleListMitAnweisungenZumLöschen,
                                    .AnyKindOfObject = CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text
                                    }

                                'Gruppen-Label suchen und alle Elemente hinzufügen
                                'Wichtig ist zu wissen, dass Gruppenlabels nicht gezählt werden können, da sie nur einmal existiern
                                If Label.UidGroupStart IsNot Nothing Then
                                    ' Group labels exist only once, so the group is located from
                                    ' its start command rather than counted.
                                    Dim _ReplacedGroup = New PCDMISGroup(Label.UidGroupStart.FindCommandFromUid)
                                    Dim Stoppuid = Label.UidGroupStart.FindCommandFromUid
                                    Dim _Index = _ReplacedGroup.FindEndGroupCommand(StatusBarInfo)

                                    CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = $"{Localize.Message.Activity_DeleteAnweisungenFür} ALG - {ID}"
                                    _ReplacedGroup.AllUidsInGroup.RemoveCommandsInCollection(Nothing)
                                    'Label neu Einlesen
                                    Label = New ClsAlignmentLabel(CONST_ALG, ID, CONST_GROUP)
                                    Dim y1 = Label.ReadFromMeasurementRoutine(Cmds)
                                End If

                                'Damit der Zeiger wieder stimmt, wird als letzte Aktion die Suche gestartet
                                'Zum Schluss sollte sie wieder alleine stehen
                                If (Label.UidLabel_S IsNot Nothing) AndAlso (Label.UidLabel_E IsNot Nothing) Then
                                    'Alle Commands suchen und speichern
                                    Dim UidsList As New Common.PCDWrapper.ClsUIDs
                                    UidsList.Add(Label.UidLabel_S)
                                    Dim Uid As ClsUID = Nothing
                                    ' Walks forward from Label_S and collects every command up to
                                    ' and including Label_E. Example: with two commands between
                                    ' them, the list holds S, both commands and E, which is four
                                    ' UIDs.
                                    Dim Command As PCDLRN.Command = Label.UidLabel_S.FindCommandAndPositionCursorBehindIt
                                    i = 0
                                    Do

                                        'Nächste Command in Reihe genommen
                                        Command.Next()

                                        'UID erzeugen
                                        Uid = New ClsUID(Command)  'Speichern und Cursor vor Label_E-Befehl setzen
                                        Uid.FindCommandAndPositionCursorBehindIt()
                                        UidsList.Add(Uid)
                                        If Uid.Equals(Label.UidLabel_E) Then Exit Do
                                        i = i + 1
                                        ' After 1000 commands without reaching Label_E the method
                                        ' throws. The range is then not deleted, but the group
                                        ' pass above has already run.
                                        If i = 1000 Then
                                            Stop
                                            Throw New Exception("Overflow in loop - maximal number of commands = 1000")
                                        End If
                                    Loop

                                    CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = $"Delete commands for ALG - {ID}"
                                    UidsList.RemoveCommandsInCollection(Nothing)
                                    'Label neu Einlesen
                                    Label = New ClsAlignmentLabel(CONST_ALG, ID, CONST_GROUP)
                                    Dim y2 = Label.ReadFromMeasurementRoutine(Cmds)

                                End If

                                CSVFeaturesPresenter.VM_PCD.IsPCDVisible = True

                                ' Feature statuses and write flags are reset so the features show
                                ' as absent from the routine.
                                Dim _VM_FeatureList As List(Of ViewModel_FeatureAndOperation) = (From _FeatureInAlignmentListView In AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView
                                                                                                 Select _FeatureInAlignmentListView.FeatureAndOprView).ToList
                                For Each _ReadFromPCDFeatureView In _VM_FeatureList
                                    _ReadFromPCDFeatureView.ResetFeatureInRoutineStatus()
                                    'Hier werden die Flags nur zurückgesetzt, so dass ersichtlich ist das der ALG-Befehl nicht präsent ist.
                                    _ReadFromPCDFeatureView.IsMarkedForWriteIt = False
                                Next


                                'Hier muss noch ein Refresh der Anzeige erfolgen. Die Buttons werden geschützt, über welche das Schreiben der Features möglich ist
                                'und auch der Button für das Löschen des Alignments
                                CSVFeatureInALGAlignmentListCollectionView.Refresh()
                                ' The flags are cleared and then worked out again from a freshly
                                ' read Label. The validity check uses the current CSV feature
                                ' list, not the routine.
                                IsPresentPartially = False
                                IsPresentFully = False
                                IsPOWrittenAlignmentPresent = False
                                Label = New ClsAlignmentLabel(CONST_ALG, ID, CONST_GROUP)
                                Dim y3 = Label.ReadFromMeasurementRoutine(Cmds)
                                VerifyIfAlignmentIsPresent()
                                VerifyIfAlignmentIsValid()

                                ' The cursor returns to normal before the routine is read in
                                ' again, so the awaits below run with the arrow cursor.
                                CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Arrow

                                ' The routine is read again and all features are verified, so that
                                ' the status of every feature matches the routine after the
                                ' deletion.
                                Await CSVFeaturesPresenter.EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(CSVFeaturesPresenter, False, Nothing)

                                Await CSVFeaturesPresenter.VerifyAll.VerifyAll_FromTaskAsync(CSVFeaturesPresenter,
                                                                                             CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).ToList,
                                                                                             ENUM_OPERATION.IsRemoveAlignmentFromCSVFile, True, Nothing)

                                Trace.WriteLine($"{Common.BasisKlassen.DateHelper.GetFormattedTime}: {Methode} - {ID}")

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Finally
                                CSVFeaturesPresenter.VM_PCD.IsPCDVisible = True
                                CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Arrow

                            End Try

                        End Function, Function() True)
                End If
                Return _Command_RemoveAlignmentFromPCD
            End Get
        End Property


        Private _Command_SetExecutionBlock As RelayCommand
        ''' <summary>
        ''' Sets the routine's execution block to this alignment. When Label_S and Label_E are
        ''' present it uses them, widened to the group when the group label exists. Otherwise it
        ''' falls back to the vector points and the Do/DoEnd labels of the first and last alignment
        ''' feature.
        ''' </summary>
        Public ReadOnly Property Command_SetExecutionBlock() As RelayCommand
            Get
                If Me._Command_SetExecutionBlock Is Nothing Then
                    Me._Command_SetExecutionBlock = New RelayCommand(
                       Sub()
                           Dim Methode As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", NameOf(ViewModel_FeatureAndOperation), NameOf(Command_SetExecutionBlock))

                           Try
                               If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing OrElse VM_PCD.PCD.ActivePartProgram Is Nothing Then Exit Sub
                               Dim _Cmds As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands

                               CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Wait
                               PresenterServices.PumpEvents()

                               Dim _PP = _Cmds.Parent
                               Dim Command_S = _Cmds.Item(Label.Label_Alignment_S)
                               Dim Command_E = _Cmds.Item(Label.Label_Alignment_E)
                               Dim CommandGroup = _Cmds.Item(Label.Label_Group)

                               If Command_S IsNot Nothing AndAlso Command_E IsNot Nothing Then
                                   If CommandGroup IsNot Nothing Then
                                       ' With a group label the block starts at the group command,
                                       ' and its end moves forward from Label_E to the next
                                       ' command of type 753.
                                       Dim _GroupUid = New ClsUID(Command_E)
                                       Do Until Command_E.Type = CType(753, PCDLRN.OBTYPE)
                                           Command_E.Next()
                                       Loop
                                       Command_S = CommandGroup
                                   End If

                                   ' The insertion point is set to the block start before the
                                   ' block is assigned.
                                   _Cmds.InsertionPointAfter(Command_S)
                                   _PP.SetExecutionBlock(Command_S, Command_E)
                               Else
                                   'Wenn ein Alignment geschrieben wird, sind zwingen beide Labels Do und DoEnd vorhanden. Andernfalls sind die einzelnen Features nicht korrekt
                                   Dim FirstDO = (From _AlignmentFeaturesItem In AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView
                                              Select _AlignmentFeaturesItem.FeatureAndOprView).ToList.FirstOrDefault
                                   ' Last throws on an empty list, so an empty feature list ends
                                   ' in the message box below.
                                   Dim LastDO = (From _AlignmentFeaturesItem In AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView
                                              Select _AlignmentFeaturesItem.FeatureAndOprView).ToList.Last

                                   If (FirstDO IsNot Nothing) AndAlso (LastDO IsNot Nothing) Then
                                       'Ich muss zuerst mal schauen, ob Alle Vektorpunkte vorhanden sind im Kontext des ViewModels
                                       If (IsPOWrittenAlignmentPresent) AndAlso (FirstDO.UidPOVektorPunkt IsNot Nothing) AndAlso (LastDO.UidPOVektorPunkt IsNot Nothing) Then
                                           LastDO.UidPOVektorPunkt.FindCommandAndPositionCursorBehindIt()
                                           Dim VectorStartCommand = FirstDO.UidPOVektorPunkt.FindCommandFromUid
                                           Dim VectorEndCommand = LastDO.UidPOVektorPunkt.FindCommandFromUid
                                           If (VectorStartCommand IsNot Nothing) AndAlso (VectorEndCommand IsNot Nothing) Then
                                               _PP.SetExecutionBlock(VectorStartCommand, VectorEndCommand)
                                           End If
                                       End If

                                       ' When both the Do and DoEnd labels exist, the block is set
                                       ' again from them after the vector point block.
                                       Dim _DO = _Cmds.Item(FirstDO.FeatureLabel.Label_Do)
                                       Dim DoEnd = _Cmds.Item(LastDO.FeatureLabel.Label_DoEnd)
                                       If (_DO IsNot Nothing) AndAlso (DoEnd IsNot Nothing) Then
                                           _PP.SetExecutionBlock(_DO, DoEnd)
                                       End If
                                   End If

                               End If
                           Catch ex As Exception
                               CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
                           Finally
                               If CSVFeaturesPresenter IsNot Nothing Then CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Arrow
                               PresenterServices.PumpEvents()
                           End Try

                       End Sub, Function() True)
                End If
                Return Me._Command_SetExecutionBlock
            End Get
        End Property

        Private _IsSelected As Boolean = False
        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged(NameOf(IsSelected))
            End Set
        End Property

        Private _IsAlignmentValid As Boolean = False
        Public Property IsAlignmentValid As Boolean
            Get
                Return _IsAlignmentValid
            End Get
            Set(value As Boolean)
                _IsAlignmentValid = value
                OnPropertyChanged(NameOf(IsAlignmentValid))
            End Set
        End Property

        ''' <summary>
        ''' Checks how the axis flags of CSVFeatureInALGAlignmentViewList are spread against the
        ''' alignment type. It stores the result in IsAlignmentValid and fills the Origin, Rotate
        ''' and Level properties that Write_RPSAlignmentCommandEx needs. On an exception it returns
        ''' False and leaves IsAlignmentValid unchanged.
        ''' </summary>
        Public Function VerifyIfAlignmentIsValid() As Boolean

            Dim retVal As Boolean = False

            Dim Methode As String = $"{NameOf(ClsALGCommandsPresenter)} - {NameOf(VerifyIfAlignmentIsValid)}"

            Try
                ' A feature flagged on several axes is counted in each of them, so the three group
                ' counts can add up to more than the number of features.
                Dim _CSVFeatureInAlignmentListX = (From Item As ClsCSVFeatureInAlignmentView In CSVFeatureInALGAlignmentViewList
                                              Where Item.StatusAlignmentFeatureView.IsAln_X = True).ToList
                Dim _CSVFeatureInAlignmentListY = (From Item As ClsCSVFeatureInAlignmentView In CSVFeatureInALGAlignmentViewList
                                              Where Item.StatusAlignmentFeatureView.IsAln_Y = True).ToList
                Dim _CSVFeatureInAlignmentListZ = (From Item As ClsCSVFeatureInAlignmentView In CSVFeatureInALGAlignmentViewList
                                              Where Item.StatusAlignmentFeatureView.IsAln_Z = True).ToList

                Dim _CSVFeaturesInAlignmentViewX = New ClsCSVFeaturesInAlignmentView(_CSVFeatureInAlignmentListX, PCDLRN.ENUM_AXIS_TYPE.PCD_AXIS_TYPE_X)
                Dim _CSVFeaturesInAlignmentViewY = New ClsCSVFeaturesInAlignmentView(_CSVFeatureInAlignmentListY, PCDLRN.ENUM_AXIS_TYPE.PCD_AXIS_TYPE_Y)
                Dim _CSVFeaturesInAlignmentViewZ = New ClsCSVFeaturesInAlignmentView(_CSVFeatureInAlignmentListZ, PCDLRN.ENUM_AXIS_TYPE.PCD_AXIS_TYPE_Z)

                Dim _LConstClassName As New List(Of ClsCSVFeaturesInAlignmentView)
                _LConstClassName.Add(_CSVFeaturesInAlignmentViewX)
                _LConstClassName.Add(_CSVFeaturesInAlignmentViewY)
                _LConstClassName.Add(_CSVFeaturesInAlignmentViewZ)
                Dim _LCVFeaturesInAlignmentViewSortedList As New ListCollectionView(_LConstClassName)
                ' Sorting goes by the property name "Count", so ClsCSVFeaturesInAlignmentView must
                ' expose a property under that name.
                _LCVFeaturesInAlignmentViewSortedList.SortDescriptions.Add(New SortDescription("Count", ListSortDirection.Ascending))

                ' The three axis groups are ranked by how many features point to them. The
                ' smallest group becomes Origin, the middle one Rotate and the largest Level.
                ' Example: Z flagged on three features, Y on two and X on one gives Level = Z,
                ' Rotate = Y and Origin = X. The axis letter itself plays no part in this ranking.
                OriginCSVFeatureInAlignmentViewList = TryCast(_LCVFeaturesInAlignmentViewSortedList.GetItemAt(0), ClsCSVFeaturesInAlignmentView)
                RotateCSVFeatureInAlignmentViewList = TryCast(_LCVFeaturesInAlignmentViewSortedList.GetItemAt(1), ClsCSVFeaturesInAlignmentView)
                LevelCSVFeatureInAlignmentViewList = TryCast(_LCVFeaturesInAlignmentViewSortedList.GetItemAt(2), ClsCSVFeaturesInAlignmentView)

                Dim _CSVFeaturesInAlignment0 = _LCVFeaturesInAlignmentViewSortedList.GetItemAt(0)
                ' These three properties receive the same objects as the ...List properties above,
                ' so each pair of names refers to one group. Write_RPSAlignmentCommandEx reads
                ' both pairs, so it depends on this method having run first.
                OriginCSVFeaturesInAlignmentView = TryCast(_LCVFeaturesInAlignmentViewSortedList.GetItemAt(0), ClsCSVFeaturesInAlignmentView)
                RotateCSVFeaturesInAlignmentView = TryCast(_LCVFeaturesInAlignmentViewSortedList.GetItemAt(1), ClsCSVFeaturesInAlignmentView)
                LevelCSVFeaturesInAlignmentView = TryCast(_LCVFeaturesInAlignmentViewSortedList.GetItemAt(2), ClsCSVFeaturesInAlignmentView)
                Select Case AlignmentType
                    Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.ITERATION

                        'Es muss mindestesn ein Feature vorhanden sein, aber es dürfen nicht mehr sein als 1 je Achse
                        'Feature-Alignment
                        'x- => Origin
                        'xyz => Origin/Rot/Level
                        If (CSVFeatureInALGAlignmentViewList.Count = 1) Then
                            ' ITERATION accepts a single feature on any axis. With one feature but
                            ' no axis flag the full check below fails, and two features are never
                            ' valid.
                            If OriginCSVFeaturesInAlignmentView.Count >= 1 OrElse
                           RotateCSVFeaturesInAlignmentView.Count >= 1 OrElse
                           LevelCSVFeaturesInAlignmentView.Count >= 1 Then
                                IsAlignmentValid = True
                                retVal = True
                                Exit Select
                            End If

                        End If

                        'Vollständige Iterativ-ALG
                        If (CSVFeatureInALGAlignmentViewList.Count = 3) AndAlso
                            (OriginCSVFeaturesInAlignmentView.Count = 1) AndAlso
                            (RotateCSVFeaturesInAlignmentView.Count = 2) AndAlso
                            (LevelCSVFeaturesInAlignmentView.Count = 3) Then
                            ' Reached with three features whose flags give axis counts 1, 2 and 3.
                            ' Example: one feature flagged X, Y and Z, one flagged Y and Z, and
                            ' one flagged Z.
                            IsAlignmentValid = True
                            retVal = True
                            Exit Select
                        Else
                            IsAlignmentValid = False
                            retVal = False
                            Exit Select
                        End If

                    Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.RPS, ENUM_ALIGNMENT_FROMCSVFILE_TYPE.DREI_ZWEI_EINS

                        ' RPS and 3-2-1 need at least three features, and the ranked axis counts
                        ' must be exactly 1, 2 and 3. The counts therefore add up to 6, while the
                        ' number of features may be more than three.
                        If (CSVFeatureInALGAlignmentViewList.Count < 3) Then
                            IsAlignmentValid = False
                            retVal = False
                            Exit Select
                        End If

                        If (OriginCSVFeaturesInAlignmentView.Count = 1) AndAlso
                            (RotateCSVFeaturesInAlignmentView.Count = 2) AndAlso
                            (LevelCSVFeaturesInAlignmentView.Count = 3) Then
                            IsAlignmentValid = True
                            retVal = True
                            Exit Select
                        Else
                            IsAlignmentValid = False
                            retVal = False
                            Exit Select
                        End If

                    Case Else
                        IsAlignmentValid = False
                        retVal = False
                        Exit Select
                End Select
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return retVal

        End Function

        ''' <summary>
        ''' Prüft ob das Alignment-Kommando in der CSV-Datei oder das Alignment aus dem Messprogramm vollständig im Messprogramm oder eben ausgelassen anwesend ist
        ''' Bei einem 321 können maximal 7 Einstellpunkte auftauchen. Bei der CSV-Datei werden erst neue Vektorpunkte erzeugt, wenn die Einstellpunkte hinzugefügt wurden
        ''' Es könnne somit bei allen Einstellpunkten oder nicht alle Einstellpunkte drin sein.
        ''' Die CSV-Datei-Note ALG kann bis zu 4 Features beinhalten.
        ''' </summary>
        ''' <returns></returns>
        Public Function VerifyIfAlignmentIsPresent() As Boolean
            ' Returns True when the check ran to the end, not when the alignment is present; the
            ' result is held in the three status flags. Without an open routine it returns False
            ' and leaves the flags unchanged.
            Dim retval As Boolean = False

            Dim Methode As String = $"{NameOf(ClsALGCommandsPresenter)} - {NameOf(VerifyIfAlignmentIsValid)}"

            Try
                If Cmds Is Nothing Then
                    Return False
                End If


                ' The flags are cleared first so that values from an earlier call do not carry
                ' over into this one.
                IsPresentPartially = False
                IsPOWrittenAlignmentPresent = False
                IsPresentFully = False
                'Label und ID lesen 
                Dim _Ergebnis = Label.ReadFromMeasurementRoutine(Cmds)

                'Zuerst schaue ich nach, ob überhaupt ein Alingment Label vorhanden ist.
                If (Label.WcmdStartGroup IsNot Nothing) Then IsPresentPartially = True

                'Danach schaue ich nach, ob die Labels S und E vorhanden sind..
                If (Label.WcmdLabel_S IsNot Nothing) AndAlso (Label.WcmdLabel_E IsNot Nothing) Then IsPresentPartially = True
                'Hier kann aber auch schon der Befehl PPALIGNMENTCMD vorhanden sein. Darum suche ich nach nächstens das alignment 

                'Als letztes muss das Alignment vorhanden sein. Dieses wird gesucht

                If (Label.WcmdALGCommand IsNot Nothing) Then
                    ' The wrapper from the Label replaces any earlier one, and its alignment
                    ' wrapper is rebuilt from a fresh UID.
                    WCmdALGCommand = Label.WcmdALGCommand
                    If WCmdALGCommand.Command Is Nothing Then
                        IsPresentFully = False
                    Else

                        Dim _ALGUid As New ClsUID(WCmdALGCommand.Command)
                        'Ich suche den Commandwrapper
                        With WCmdALGCommand
                            .WAlignment = New ClsAlignmentCommandsWrapper(_ALGUid)

                            'Das Aignmentcommand sollte nun gefunden werden.
                            Dim _Align As ClsAlignmentCommandWrapper
                            Dim _Command = .WAlignment.WIteratAlignCommand
                            If _Command Is Nothing = False Then
                                _Align = _Command
                                ' Whenever the iterate command is found, this block sets
                                ' IsPresentFully and IsPOWrittenAlignmentPresent to opposite
                                ' values. The ITERATION checks below can still set either of them
                                ' to True.
                                IsPOWrittenAlignmentPresent = _Align.IsPOAlignmentPresent
                                If IsPOWrittenAlignmentPresent = True Then
                                    IsPresentFully = False
                                Else
                                    IsPresentFully = True
                                End If
                            Else
                                IsPresentFully = False
                            End If
                        End With
                    End If
                End If

                ' Feature-level checks run only for ITERATION; RPS and 3-2-1 depend on the label
                ' and command checks above.
                Select Case AlignmentType

                    Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.ITERATION


                        'Ich lese hier die erste Feature aus. und stelle fest ob die Feature vorhanden ist
                        'Enthält AlignmentFeaturesView alle Einträge für die gilt: Feature IsAlreadyPresentInPP = True 
                        If (From Item In AlignmentFeaturesView
                                  Where Item.IsAlreadyPresentInPP = True).ToList.Count = AlignmentFeaturesView.Count Then
                            ' Every count here is compared with AlignmentFeaturesView.Count, so an
                            ' empty view passes each test. IsPresentFully then becomes True with
                            ' no features at all.
                            IsPresentFully = True
                        End If


                        'Hier suche ich die ersten Vektorpunkte die Gefunden werden

                        If (From Item In AlignmentFeaturesView
                                  Where Item.IsVectorPointAlreadyPresentInPP = True).ToList.Count = AlignmentFeaturesView.Count Then


                            ' Each ID must resolve to a vector point command that has a feature.
                            ' Otherwise the exception is caught below and the method returns
                            ' False.
                            For Each _CSVFeature_AlignmentView In CSVFeatureInALGAlignmentViewList

                                'FeatureID neu festlegen
                                Dim _WFeatureCmd As ClsCommandWrapper = ClsGiveMe.VectorPointCommandFromPP(Cmds, _CSVFeature_AlignmentView.ID, Firma)

                                _CSVFeature_AlignmentView.ReadAlignmentFeatureStatusFromFeatureCommentInMR(_WFeatureCmd.WFeature.FeatureComment)
                            Next

                            'Zuletzt muss ich die ALG Anweisung überprüfen.
                            If VerifyIfAlignmentIsValid() Then
                                IsPOWrittenAlignmentPresent = True
                            End If

                        End If

                        'Gibt es einen Einstellpunkt und wenn ja, wie viele. Anders als bei der Durchstrahlrichtung, wo die IS_A,_N ... bei der Element-Operation
                        'immer gleich bleiben, ist die Anzahl der ENipstellpunkte je nach Richtung variierend. Es können bis zu 6 Einstellpunkte vorhanden sein.
                        'Das Messelement startet mit einem Einstellpunkt, sobald aber eine Richtung als FZ definiert wird, sind schon zwei Einstellpunkte vorhanden => Das Messelement
                        'wird um einen Punkt verschoben. 
                        'Die Anzeige der Einstellpunkte erfolgt erst wenn die Feature im Messelement-Layout dargestellt wird.
                        'Oder ich suche den Wert in den in der Feature-Notiz gewählten Einstellpunkt an.

                        'Die Ausrichtung ist nur dann korrekt, wenn sämtliche oder die richtigen Einstellpukte verwendet wurden. Der gewählte Einstellpunkt (gleichbedeutend mit der 
                        'Ausrichtefunktion DIRECTION_FUNCTION ist spekifisch für jedes Feature und dessen Ausrichtungsbedingungen 


                        If (From Item In AlignmentFeaturesView
                                  Where Item.IsMeasurementFeatureAlreadyPresentInPP = True).ToList.Count = AlignmentFeaturesView.Count Then
                            For Each _CSVFeature_AlignmentView In CSVFeatureInALGAlignmentViewList
                                Dim _CSVFeature = _CSVFeature_AlignmentView.FeatureAndOprView.CSVFeature
                                ' Entries without a CSV feature are skipped. The status is updated
                                ' from assignments only for labels found in the routine.
                                If _CSVFeature Is Nothing Then Continue For
                                Dim _Label = _CSVFeature.FeatureLabel
                                If _Label.ReadFromMeasurementRoutine(Cmds) Then
                                    _CSVFeature_AlignmentView.ReadAlignmentFeatureStatusForEinstellpunktFromAssignments(_Label)
                                End If
                            Next
                        End If

                End Select

                retval = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return retval
        End Function


        '<ExecutionBlock>
        'LABEL / = "STN,"Label_Alignment_S_Group_5"
        'ENDMEAS / LABEL_S = "Label_Alignment_S_Group_5"
        '        LABEL / = "STN,"Label_S_Group_1""
        '              '	Alignment Einstellpunkte für 3-2-1 Alignment und nicht definierte	'/BEGIN-INSERTED-FOR_ORIGIN-CALLED-Pointattract_SPPT_Punkt_S-Pointattract_SPPT_X_Pilot-Pointattract_SPPT_Y_Pilot
        '            	LABEL / = "STN,"Label_S_Group_5""
        'ALIGNMENT / ( = "5.00000000",  = "2",  = "5")
        '	PPALIGNMENTCMD / (  = "ID", = "Alignment_Group_5",  = "TYPE", = "RPS")
        '            ALG / ( = "1.00000000", = "1",  = "2",  = "95.FM",  = "0",  = "13.FL",  = "0",  = "97.FP",  = "0",  = "96.FR",  = "0",  = "112.FK", = "0",  = "63.FC", = "0",  = "1.FD", = "0",  = "4.FE",  = "0", = "19.FF",  = "0", = "20.FF",  = "0", = "21.FF",  = "0", = "137.FQ",  = "0", = "1.VP",  = "0", = "2.VP",  = "0", = "3.VP",  = "2",  = "1",  = "2", = "0.05",  = "3")
        '            ALG / ( = "1.00000000", = "1",  = "2",  = "95.FM",  = "0",  = "13.FL", = "0",  = "97.FP", = "0",  = "96.FR",  = "0",  = "112.FK", = "0",  = "63.FC", = "0", = "1.FD", = "0",  = "4.FE",  = "0", = "19.FF",  = "0", = "20.FF",  = "0", = "21.FF",  = "0", = "138.FQ",  = "0", = "4.VP",  = "0", = "5.VP",  = "0", = "6.VP",  = "2",  = "1",  = "2", = "0.05",  = "3")
        'ALG / ( = "1.00000000", = "1",  = "2",  = "95.FM",  = "0",  = "13.FL", = "0",  = "97.FP", = "0",  = "96.FR",  = "0",  = "112.FK", = "0",  = "63.FC", = "0", = "1.FD", = "0",  = "4.FE",  = "0", = "19.FF",  = "0", = "20.FF",  = "0", = "21.FF",  = "0", = "139.FQ",  = "0", = "7.VP",  = "0", = "8.VP",  = "0", = "9.VP",  = "2",  = "1",  = "2", = "0.05",  = "3")
        '	ENDALIGNMENT
        'ENDMEAS / LABEL_E = "Label_E_Group_1"
        'ENDMEAS / LABEL_S = "Label_Alignment_S_Group_5"
        '/END-INSERTED
        'ENDALIGNMENT
        'ENDMEAS / LABEL_E = "Label_Alignment_E_Group_5"

        '/ BEGIN - INSERTED
        'P /( = "Punkt_S",  = "2")
        'RPP /( = "Feature_Punkt_S", = "5", = "0.00", = "0.00", = "0.00", = "1.00", = "1.00", = "1.00", = "YES", = "YES")
        'P /( = "Pointattract_SPPT_X_Pilot ",  = "2")
        'RPP /( = "Feature_Pointattract_SPPT_X_Pilot", = "4", = "0.00", = "0.00", = "0.00", = "1.00", = "0.00", = "0.00", = "YES", = "YES")
        'P /( = "Pointattract_SPPT_Y_Pilot ",  = "2")
        'RPP /( = "Feature_Pointattract_SPPT_Y_Pilot", = "3", = "0.00", = "0.00", = "0.00", = "0.00", = "1.00", = "0.00", = "YES", = "YES")
        'P /( = "Pointattract_SPPT_Z_Pilot ",  = "2")
        'RPP /( = "Feature_Pointattract_SPPT_Z_Pilot", = "3", = "0.00", = "0.00", = "0.00", = "0.00", = "0.00", = "1.00", = "YES", = "YES")
        '/ END - INSERTED
        '/'ENDMEAS / LABEL_E = "Label_E_Group_1"
        'ENDMEAS / LABEL_S = "Label_Alignment_S_Group_5"

        '/END-INSERTED
        'ENDALIGNMENT
        'ENDMEAS / LABEL_E = "Label_Alignment_E_Group_5"

        '</ExecutionBlock>
        Public Property WCmdALGCommand() As ClsCommandWrapper

        ''' <summary>
        ''' Inserts the alignment commands after cmd and fills them from this presenter.
        ''' VerifyIfAlignmentIsValid must have run before, because the Origin, Rotate and Level
        ''' groups are read here. Label must have been read from the routine, because
        ''' UidLabel_ALG_Done places the last insertion. cmd is passed ByRef and ends on the last
        ''' command inserted. Errors are shown in a message box, and the function then returns
        ''' False.
        ''' </summary>
        Public Function Write_RPSAlignmentCommandEx(ByRef cmd As PCDLRN.Command) As Boolean
            Dim Methode As String = $"{ConstClassName} - {NameOf(Write_RPSAlignmentCommandEx)}"
            Dim Retval As Boolean = False
            'cmd enthält als letzter Befehl den ZWKS-Befehl
            '        LABEL / = "STN,"Label_S_Group_4""
            'ENDMEAS / LABEL_S = "Label_S_Group_4" oder   
            'ZWKS (ONLYMEASURE): LABEL / = "STN,"Label_S_Group_4"
            'ENDALIGNMENT
            'DO / LABEL_S = "Do4_1"
            'DO / LABEL_E = "Do4_1"
            '        LABEL / = "STN,"Label_Alignment_S_Group_4""
            'ALIGNMENT / ( = "4.00000000",  = "2",  = "5")
            'ENDALIGNMENT
            'DO / LABEL_E = "Do4_1"

            'LABEL / = "STN,"Label_Alignment_S_Group_5"
            'ALIGNMENT / ( = "5.00000000",  = "2",  = "5")
            'P /( = "Punkt_S",  = "2")
            '    RPP /( = "Feature_Punkt_S", = "5", = "0.00", = "0.00", = "0.00", = "1.00", = "1.00", = "1.00", = "YES", = "YES")
            '    ENDALIGNMENT

            'Jetzt wird vor dem NACHFOLGENDEN Befehl eingefügt!
            'Neue Command einfügen

            Try
                Dim cmds As PCDLRN.Commands = cmd.Parent
                cmds.InsertionPointAfter(cmd)


                Dim _LabelUid As New ClsUID(cmd)

                ' This local Firma hides the field and is the value passed to
                ' VectorPointCommandFromPP below.
                Dim Firma As Common.CommonEnumerations.ENUM_COMPANIES = CSVFeaturesPresenter.VM_CSVSettings.CSVSettings.Firma

                cmds.InsertionPointAfter(cmd)
                ' Two commands are added and marked one after the other. Their UIDs are kept
                ' because every later Add shifts positions, and the commands are found again
                ' through them.
                cmd = cmds.Add(CType(1, PCDLRN.OBTYPE), True)
                Dim alignCmd As PCDLRN.AlignCmnd = cmd.AlignmentCommand
                cmd.Marked = True

                'UID des ALIGN-Befehls wird gebraucht um nachher die gleichen Commands wiederzufinden.
                Dim _UidALIGNStart As New ClsUID(cmd)

                cmd = cmds.Add(CType(19, PCDLRN.OBTYPE), True)
                cmd.Marked = True

                'UID des ALIGNCLOSE-Befehls wird gebraucht um nachher die gleichen Commands wiederzufinden.
                Dim _UidALIGNClosed As New ClsUID(cmd)

                'Wenn der letzte Befehl ein WKS-Only Measure ist, alls Do, dann muss hier
                'Do4 / LABEL_E = "Do4" eingefügt und nachher danach gesucht werden.

                'Neue Befehlszeile erzeugen

                '        LABEL / = "STN,"Label_S_Group_4""
                'ENDMEAS / LABEL_S = "Label_S_Group_4"
                'Dieser Befehle bleibt da, der Schluss darf aber erst dann verändert werden 

                cmd = _UidALIGNStart.FindCommandAndPositionCursorBehindIt
                ' The text for field 1 is evaluated by the routine through SolveExpression rather
                ' than written as a literal.
                Dim Item = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
                cmd.PutText(Item.StringValue, CType(3, PCDLRN.ENUM_FIELD_TYPES), 1)
                ' If() returns the "WKS" command when it exists, otherwise "WKS_". If neither
                ' exists, field 2 keeps its default.
                Dim WKS_Command = If(cmds.Item("WKS"), cmds.Item("WKS_"))
                Dim WKS_Item = String.Empty
                If WKS_Command IsNot Nothing Then
                    WKS_Item = CType(WKS_Command, PCDLRN.Command).ID
                End If
                If Not String.IsNullOrEmpty(WKS_Item) Then cmd.PutText(WKS_Item, CType(3, PCDLRN.ENUM_FIELD_TYPES), 2)

                'Jetzt kann das Alignmentcommand mit allen wichtigen Daten gefüllt werden
                alignCmd.ID = ID
                ' alignCmd still refers to the first inserted command, so the ID above went there
                ' even though cmd was reassigned. The next command is inserted directly after it,
                ' between the pair added above.
                cmds.InsertionPointAfter(cmd)

                'Nun wird die Iterations-Befehlszeile angefügt
                '(F/L" = "STN,"Label_Feature_004"" )
                cmd = cmds.Add(CType(12, PCDLRN.OBTYPE), True)

                cmd.PutText(Label.Label_Start, CType(466, PCDLRN.ENUM_FIELD_TYPES), 0)
                cmd.PutText(Label.Label_Error, CType(467, PCDLRN.ENUM_FIELD_TYPES), 0)


                '<Der Gültigkeitsbereich für Feature der Ausrichtoperationen soll nur in die Ausrichtungsoperationen aufgenommen werden>
                '<Feature wie Durchstrahrichtung, Dürchstrahrichtung+ oder Effektlot sollen nicht in den Ausrichtbefehl aufgenommen werden>

                Dim _LevelFeatures As New List(Of ViewModel_FeatureAndOperation)
                Dim _RotateFeatures As New List(Of ViewModel_FeatureAndOperation)
                Dim _OriginFeatures As New List(Of ViewModel_FeatureAndOperation)
                Dim _LevelFeatureLabel As String = String.Empty
                Dim _RotateFeatureLabel As String = String.Empty
                Dim _OriginFeatureLabel As String = String.Empty
                'Origin oder Level
                _LevelFeatures = LevelCSVFeatureInAlignmentViewList.Select(Function(x) x.FeatureAndOprInAlignmentView.FeatureAndOprView).ToList
                ' Each entry maps to its group's feature without removing duplicates, so a group
                ' with two entries on one axis is added twice.
                _RotateFeatures = RotateCSVFeatureInAlignmentViewList.Select(Function(x) x.FeatureAndOprInAlignmentView.FeatureAndOprView).ToList
                _OriginFeatures = OriginCSVFeatureInAlignmentViewList.Select(Function(x) x.FeatureAndOprInAlignmentView.FeatureAndOprView).ToList

                'Nun müssen noch die Iteratiosachsen definiert werden.
                Dim OriginFeatureAxisType As PCDLRN.PAXISTYPE = Nothing
                Dim RotateFeatureAxisType As PCDLRN.PAXISTYPE = Nothing
                Dim LevelFeatureAxisType As PCDLRN.PAXISTYPE = Nothing


                ' Axis types come from the ranked groups, so the Level axis is the one with the
                ' most features.
                LevelFeatureAxisType = LevelCSVFeaturesInAlignmentView.PcdAxisType
                RotateFeatureAxisType = RotateCSVFeaturesInAlignmentView.PcdAxisType
                OriginFeatureAxisType = OriginCSVFeaturesInAlignmentView.PcdAxisType

                'Jetzt werden alle Features hinzugefügt
                alignCmd = cmd.AlignmentCommand


                Dim ReferenzedVWGorFeatureCommandWrapper As ClsCommandWrapper = Nothing

                ' Features without a vector point command in the routine are skipped without
                ' notice. The written command can therefore hold fewer features than the validity
                ' check counted.
                For Each cf In _LevelFeatures
                    ReferenzedVWGorFeatureCommandWrapper = ClsGiveMe.VectorPointCommandFromPP(cmds, cf.ID, Firma)
                    If ReferenzedVWGorFeatureCommandWrapper IsNot Nothing Then
                        alignCmd.AddLevelFeat(ReferenzedVWGorFeatureCommandWrapper.ID)
                    End If

                Next

                For Each cr In _RotateFeatures
                    ReferenzedVWGorFeatureCommandWrapper = ClsGiveMe.VectorPointCommandFromPP(cmds, cr.ID, Firma)
                    If ReferenzedVWGorFeatureCommandWrapper IsNot Nothing Then
                        alignCmd.AddRotateFeat(ReferenzedVWGorFeatureCommandWrapper.ID)
                    End If
                Next

                For Each co In _OriginFeatures
                    ReferenzedVWGorFeatureCommandWrapper = ClsGiveMe.VectorPointCommandFromPP(cmds, co.ID, Firma)
                    If ReferenzedVWGorFeatureCommandWrapper IsNot Nothing Then
                        alignCmd.AddOriginFeat(ReferenzedVWGorFeatureCommandWrapper.ID)
                    End If
                Next
                '<Für das Iterationsalignment muss gerade für einen Punkt bei einem Alignment Origin- und Rotationsachse vorhanden sein>
                alignCmd.IterativeLevelAxis = LevelFeatureAxisType
                alignCmd.IterativeRotateAxis = RotateFeatureAxisType
                alignCmd.IterativeOriginAxis = OriginFeatureAxisType

                ' Fixed value; TerminatingConditions is not used here.
                alignCmd.PointTolerance = 0.2

                alignCmd.MeasAllFeatAlways = False

                ' The default is 5 iterations, and a positive DNumberOfIterations replaces it.
                ' Example: "8" writes 8, while "" or "0" writes 5.
                Dim NumberOfIterations As String = 5.ToString
                If DNumberOfIterations > 0.0 Then NumberOfIterations = DNumberOfIterations.ToString
                cmd.PutText(NumberOfIterations, CType(356, PCDLRN.ENUM_FIELD_TYPES), 0)

                '(EXECUTE / ITERATION_TOLERANCE="0.00")
                cmd.PutText("0.00", CType(465, PCDLRN.ENUM_FIELD_TYPES), 0)
                cmd.ReDraw()

                'Den Abschluss suchen und den Cursor danach einfügen
                cmd = _UidALIGNClosed.FindCommandAndPositionCursorBehindIt
                cmds.InsertionPointAfter(cmd)

                '                LABEL/ = "STN,"Label_Alignment_S_Group_4""
                'ENDMEAS/ = "Label_Alignment_S_Group_4"

                'Auch muss der Endbefehl bekannt sein.
                Label.UidLabel_ALG_Done.FindCommandAndPositionCursorAboveIt()
                ' The insertion position for this Add comes from
                ' FindCommandAndPositionCursorAboveIt on UidLabel_ALG_Done, which runs after the
                ' InsertionPointAfter above.
                cmd = cmds.Add(CType(9, PCDLRN.OBTYPE), True)
                alignCmd = cmd.AlignmentCommand
                cmd.Marked = True
                cmd.ReDraw()

                'Der Alignnment Befehl kann die Parameter jetzt ausfüllen
                alignCmd.ExternalFileID = Label.ALG_ExternalFilename
                alignCmd.ExternalID = alignCmd.ID

                Retval = True
                ' Set only after every insertion has succeeded.
                IsPOWrittenAlignmentPresent = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return Retval

        End Function

        ''' <summary>
        ''' Ermittelt die Liste der aktuellen Alignments-Features
        ''' </summary>
        ''' <param name="_FeatureAndOprInAlignmentListView"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CreateCSVFeatureInALGAlignmentViewListSelectedAlignmentFeatures(_FeatureAndOprInAlignmentListView As MTObservableCollection(Of ClsFeatureAndOprInAlignmentView)) As Boolean
            ' Rebuilds CSVFeatureInALGAlignmentViewList from scratch and wraps it in a new
            ' collection view; earlier contents are discarded.
            ' CSVFeatureInALGAlignmentViewSortedList is not updated here.
            Dim Methode As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOf(CreateCSVFeatureInALGAlignmentViewListSelectedAlignmentFeatures))

            Dim retval As Boolean = False
            Try
                'Diese ALG-Bedingungen werden deshalb separat von den allen weiteren Alignment-Funktionsbedingungen definiertt,

                CSVFeatureInALGAlignmentViewList = New ObservableCollection(Of ClsCSVFeatureInAlignmentView)
                'Die Collection FeatureCollection enthält alle CSV-Features mit deren Koordinaten, Vektoren etc.
                For Each _FeatureAndOprInAlignmentListItem In _FeatureAndOprInAlignmentListView


                    For Each _CSVFeature_PresenterDictionaryItem In _FeatureAndOprInAlignmentListItem.FeatureAndOprView.ListCSVFeatureInAlignmentView
                        Dim _CSVFeatureInALGAlignmentViewListItem = New ClsCSVFeatureInAlignmentView(_CSVFeature_PresenterDictionaryItem, _FeatureAndOprInAlignmentListItem, Me)
                    Next

                Next

                'Aus der Liste der gelesenen Alignment-Feature-View-List wird jetzt ein ListCollectionView erstellt
                CSVFeatureInALGAlignmentListCollectionView = New ListCollectionView(CSVFeatureInALGAlignmentViewList)

                retval = True

            Catch ex As Exception

                CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return retval

        End Function

#Region "Implementations of the Interface INotifyPropertyChanged"
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


        ''' <summary>
        ''' Raised on the calling thread; nothing here passes the event to the UI dispatcher.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub


#End Region
    End Class
End Namespace
