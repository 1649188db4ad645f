Option Compare Text

Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data

Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.SharedProperties
Imports Common.WpfCustomControlLib

Imports CSVConverter.CommonEnumerations

Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports PCDLRN


Namespace ViewModel
    Public Class ClsIppQCSinglesPresenter

#Region "Declaration(s)"

        ''' <summary>
        ''' Presenter taken from the feature presenter; only read in the constructor to get the
        ''' localized tooltip texts.
        ''' </summary>
        Private ReadOnly FeatureAndOperationView As ViewModel_FeatureAndOperation
        ''' <summary>
        ''' Feature presenter supplying nominals, IPEPoint, ErrorHandling, Localize and the Name
        ''' appended to error messages; it stays Nothing after the parameterless constructor.
        ''' </summary>
        Private ReadOnly IppDMSFeatureView As ClsIppDMSFeaturePresenter

        ''' <summary>
        ''' Localized reason texts read once in the constructor: the axis texts feed the reasons
        ''' CompareAxis builds, the dimension text is applied when the routine has no location
        ''' dimension commands. They stay Nothing if the constructor fails before reaching them.
        ''' </summary>
        Private ReadOnly sAxisIsMissing As String
        Private ReadOnly sDimensionIsMissing As String
        Private ReadOnly sAxis As String

        ''' <summary>
        ''' Prefix of every message box title, followed by the failing method's name.
        ''' </summary>
        Private Const ConstClassName As String = "ClsIppQCSinglesPresenter"

        ''' <summary>
        ''' View over a copy of the raw QCSingle items.
        ''' </summary>
        Private _QCSinglesListCollectionView As ListCollectionView
        ''' <summary>
        ''' View over all presenters; CompareWithMeasurementRoutine walks it to mark every presenter
        ''' when the feature has no dimension command.
        ''' </summary>
        Private _QCSinglesListCollectionViewNew As ListCollectionView

        Private _QCSingles As QCSingles = New QCSingles()
        ''' <summary>
        ''' Key is the dimension layer derived from a presenter's name in
        ''' AddQCSingleViewItemToDictionary; the value holds that layer's presenters in input order.
        ''' Compare and update iterate only these lists, so a presenter whose name lacks its
        ''' characteristic suffix is never compared or updated.
        ''' </summary>
        Private _QCSingleViewListDictionary As Dictionary(Of String, List(Of ClsIppQCSinglePresenter)) = New Dictionary(Of String, List(Of ClsIppQCSinglePresenter))

#End Region 'Declaration(s)


#Region "Constructor(s)"

        ''' <summary>
        ''' Leaves the feature presenters and collection views unset; Localize and
        ''' CSVFeaturesPresenter rely on the feature presenter that only the other constructor
        ''' assigns.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' The parameter shadows the backing field, so the assignment goes through the QCSingles
        ''' property. Steps run in order and the first exception ends them, leaving the later fields
        ''' (views, localized texts) unset while the error is shown in a message box.
        ''' </summary>
        Public Sub New(ByRef _QCSingles As QCSingles, _IppDMSFeatureView As ClsIppDMSFeaturePresenter)
            Try
                FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter
                IppDMSFeatureView = _IppDMSFeatureView
                Me.QCSingles = _QCSingles

                ' One presenter per QCSingle in input order; the same list is split into the
                ' dictionary and then copied into the presenter view.
                Dim _QCSingleViewList = New List(Of ClsIppQCSinglePresenter)
                For Each _QCSingle In QCSingles
                    _QCSingleViewList.Add(New ClsIppQCSinglePresenter(_QCSingle, _IppDMSFeatureView))
                Next
                SplitDuplicateQCSingles(_QCSingleViewList)

                ' The ObservableCollection copies the items, so later additions to or removals
                ' from QCSingles do not appear in this view.
                Dim _QCSingleListNew = New ObservableCollection(Of IppDMSServiceLibraryNS.IppDMSwh.QCSingle)(_QCSingles)
                ' For a list source WPF's default view is a ListCollectionView; TryCast would give
                ' Nothing instead of throwing if it were not.
                _QCSinglesListCollectionView = TryCast(CollectionViewSource.GetDefaultView(_QCSingleListNew), ListCollectionView)

                Dim _QCSingleListNewViewModels = New ObservableCollection(Of ClsIppQCSinglePresenter)(_QCSingleViewList)
                _QCSinglesListCollectionViewNew = TryCast(CollectionViewSource.GetDefaultView(_QCSingleListNewViewModels), ListCollectionView)

                ' Read after the split, which does not need these texts.
                sAxisIsMissing = FeatureAndOperationView.Localize.ToolTip.ChangeManager_AxisIsMissing
                sAxis = FeatureAndOperationView.Localize.ToolTip.ChangeManager_Axis
                sDimensionIsMissing = FeatureAndOperationView.Localize.ToolTip.ChangeManager_DimensionIsMissing

            Catch ex As Exception
                Dim sMessage As String = String.Format("{0} - Sub New()", ConstClassName)
                CustomMessageBox.Show(ex.Message, sMessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region 'Constructor(s)


#Region "Property Definition(s)"

        Public ReadOnly Property QCSinglesListCollectionView() As ListCollectionView
            Get
                Return _QCSinglesListCollectionView
            End Get
        End Property

        Public ReadOnly Property QCSinglesListCollectionViewNew() As ListCollectionView
            Get
                Return _QCSinglesListCollectionViewNew
            End Get
        End Property

        ''' <summary>
        ''' Assigning a new collection does not rebuild the presenters, dictionaries or views made
        ''' in the constructor.
        ''' </summary>
        Public Property QCSingles() As QCSingles
            Get
                Return _QCSingles
            End Get
            Set(value As QCSingles)
                _QCSingles = value
            End Set
        End Property

        ''' <summary>
        ''' Replacing this dictionary leaves QCSingles.QCSingleSortedByDimensionDictionary
        ''' untouched, although the split fills both with the same keys.
        ''' </summary>
        Public Property QCSingleViewListDictionary() As Dictionary(Of String, List(Of ClsIppQCSinglePresenter))
            Get
                Return _QCSingleViewListDictionary
            End Get
            Set(value As Dictionary(Of String, List(Of ClsIppQCSinglePresenter)))
                _QCSingleViewListDictionary = value
            End Set
        End Property

        ''' <summary>
        ''' Forwarded from the feature presenter, so it needs the two-argument constructor.
        ''' </summary>
        Public ReadOnly Property Localize() As LocalizeCSV
            Get
                Return IppDMSFeatureView.Localize
            End Get
        End Property

        Public ReadOnly Property CSVFeaturesPresenter() As ViewModel_CSVFeatures
            Get
                Return IppDMSFeatureView.CSVFeaturesPresenter
            End Get
        End Property

#End Region 'Property Definition(s)


#Region "Method(s)"

#Region "Init"
        ''' <summary>
        ''' Teilt die QCSingles nach den Charakteristiken auf und sortiert die Liste nach
        ''' </summary>
        Private Sub SplitDuplicateQCSingles(_QCSingleViewList As List(Of ClsIppQCSinglePresenter))
            ' Title for the information and warning boxes of this method.
            Dim methodeBase As String = String.Format("{0} - {1}", ConstClassName, NameOf(SplitDuplicateQCSingles))

            Try
                ' Each presenter is filed by its Name under the suffix chosen from its tolerance
                ' Type; because of Option Compare Text the Case labels match regardless of letter
                ' case.
                For Each _QCSingleViewItem In _QCSingleViewList
                    Dim sToleranceType As String = _QCSingleViewItem.Type
                    Dim sName As String = _QCSingleViewItem.Name

                    Select Case sToleranceType
                        Case "Tol_AxisPos_X"
                            AddQCSingleViewItemToDictionary(sName, "_POINT_X", _QCSingleViewItem)
                        Case "Tol_AxisPos_Y"
                            AddQCSingleViewItemToDictionary(sName, "_POINT_Y", _QCSingleViewItem)
                        Case "Tol_AxisPos_Z"
                            AddQCSingleViewItemToDictionary(sName, "_POINT_Z", _QCSingleViewItem)
                        Case "Tol_Diameter"
                            AddQCSingleViewItemToDictionary(sName, "_DIAMETER", _QCSingleViewItem)
                        Case "Tol_ProfileOfPoint"
                            AddQCSingleViewItemToDictionary(sName, "_SURFACE_DISTANCE", _QCSingleViewItem)
                        ' A distance is tried under both suffixes; only a suffix that occurs in
                        ' the name stores the item, so a name holding both ends up in two layers.
                        Case "Tol_Distance"
                            AddQCSingleViewItemToDictionary(sName, "_TRIM_DIFF", _QCSingleViewItem)
                            AddQCSingleViewItemToDictionary(sName, "_SURFACE_DISTANCE", _QCSingleViewItem)
                        Case "Tol_AxisDist_X"
                            AddQCSingleViewItemToDictionary(sName, "_DISTANCE_X", _QCSingleViewItem)
                        Case "Tol_AxisDist_Y"
                            AddQCSingleViewItemToDictionary(sName, "_DISTANCE_Y", _QCSingleViewItem)
                        Case "Tol_AxisDist_Z"
                            AddQCSingleViewItemToDictionary(sName, "_DISTANCE_Z", _QCSingleViewItem)
                        Case "Tol_Position"
                            AddQCSingleViewItemToDictionary(sName, "_POSITION", _QCSingleViewItem)
                        Case "Tol_Circularity"
                            AddQCSingleViewItemToDictionary(sName, "_CIRCULARITY", _QCSingleViewItem)
                        Case "Tol_PlaneAngle_XY"
                            AddQCSingleViewItemToDictionary(sName, "_ANGLE_Z", _QCSingleViewItem)
                        Case "Tol_PlaneAngle_XZ"
                            AddQCSingleViewItemToDictionary(sName, "_ANGLE_Y", _QCSingleViewItem)
                        Case "Tol_PlaneAngle_YZ"
                            AddQCSingleViewItemToDictionary(sName, "_ANGLE_X", _QCSingleViewItem)
                        Case "Tol_AxisDist_A"
                            AddQCSingleViewItemToDictionary(sName, "_DISTANCE_A", _QCSingleViewItem)
                        ' Under Option Compare Text a Nothing type equals this label, and so does
                        ' an empty string, so such items are skipped without a message.
                        Case Nothing
                        ' Any other type calls Debugger.Break and shows an information box; the
                        ' loop then goes on, and that presenter stays out of the dictionary.
                        Case Else
                            Debugger.Break()
                            CustomMessageBox.Show("Not yet supported: " + sToleranceType, methodeBase, MessageBoxButton.OK, MessageBoxImage.Information)
                    End Select
                Next
            Catch ex As Exception
                ' Reached only for errors raised outside AddQCSingleViewItemToDictionary, which
                ' catches its own; such an error ends the split for all remaining presenters.
                CustomMessageBox.Show(ex.Message, methodeBase, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' sUuid receives the presenter's Name. A name not containing the suffix is ignored without
        ''' message; otherwise the text around the suffix becomes the layer key. Contains and Split
        ''' compare ordinally, so the suffix must match in case, unlike the Select Case in the
        ''' caller.
        ''' </summary>
        Private Sub AddQCSingleViewItemToDictionary(ByVal sUuid As String, ByVal sCharateristicString As String, _QCSingleViewItem As ClsIppQCSinglePresenter)
            Try
                If (sUuid.Contains(sCharateristicString)) Then
                    ' Examples with _POINT_X: P100_POINT_X gives {P100}, key P100; P100_POINT_X_2
                    ' gives {P100, _2}, key P100-2; P100_POINT_X2 gives {P100, 2} and is rejected;
                    ' a name equal to the suffix gives no parts and A_POINT_XB_POINT_XC gives
                    ' three, both falling to Case Else.
                    Dim sTempArray() As String = sUuid.Split(New String() {sCharateristicString}, StringSplitOptions.RemoveEmptyEntries)
                    Dim sDimensionLayer As String = String.Empty

                    Select Case sTempArray.Length
                        Case 1
                            sDimensionLayer = sTempArray(0)
                        Case 2
                            ' Substring(1, Length - 1) drops only the leading underscore, joining
                            ' the two parts with a hyphen.
                            If (sTempArray(1).StartsWith("_")) Then
                                sDimensionLayer = String.Format("{0}-{1}", sTempArray(0), sTempArray(1).Substring(1, sTempArray(1).Length - 1))
                            Else
                                Debugger.Break()
                                ' The throws are caught at the end of this method, so the name is
                                ' reported in a message box and the presenter is not stored.
                                Throw New Exception("Not yet supported : " + sUuid)
                            End If
                        Case Else
                            Debugger.Break()
                            Throw New Exception("Not yet supported : " + sUuid)
                    End Select

                    ' Both dictionaries receive a new key together to stay in step; if the model
                    ' dictionary already holds a key this one lacks, its Add throws and the item
                    ' is reported instead of stored.
                    If (Not QCSingleViewListDictionary.ContainsKey(sDimensionLayer)) Then
                        QCSingleViewListDictionary.Add(sDimensionLayer, New List(Of ClsIppQCSinglePresenter))
                        QCSingles.QCSingleSortedByDimensionDictionary.Add(sDimensionLayer, New List(Of QCSingle))
                    End If

                    ' Presenter and its model item go to the same key at the same position, so
                    ' while only this method fills them both lists stay index-aligned.
                    QCSingleViewListDictionary(sDimensionLayer).Add(_QCSingleViewItem)
                    QCSingles.QCSingleSortedByDimensionDictionary(sDimensionLayer).Add(_QCSingleViewItem.QCSingle)

                End If
            Catch ex As Exception
                Dim methodeBase As String = String.Format("{0} - {1}", ConstClassName, NameOf(AddQCSingleViewItemToDictionary))
                CustomMessageBox.Show(ex.Message, methodeBase, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region 'Init


#Region "Compare"

        ''' <summary>
        ''' True whenever the call finishes without an exception, including when QCSingles is
        ''' Nothing.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean
            Dim bResult As Boolean = False

            Try
                QCSingles?.ResetChangeStatus()
                bResult = True

            Catch ex As Exception
                Dim sMessage As String = String.Format("{0} - {1}", ConstClassName, NameOf(ResetChangeStatus))
                CustomMessageBox.Show(ex.Message + vbCrLf + vbCrLf + IppDMSFeatureView.Name, sMessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bResult
        End Function

        ''' <summary>
        ''' Two modes: with no location dimension commands, a whole dimension is written from the
        ''' CSV feature and True is returned; otherwise each grouped tolerance is pushed into the
        ''' matching commands through UpdateAxis and False is returned. An exception is shown in a
        ''' message box and gives False.
        ''' </summary>
        Public Function UpdateMeasurementRoutine(_VWFeature As ClsVWFeature, ByRef CSVFeaturesView As ViewModel_CSVFeatures, AsyncWorker As System.ComponentModel.BackgroundWorker) As Boolean
            Dim bMissingDimensionCommandsExist As Boolean = False

            Try
                Dim CMDimensionCmds As ChangeManager_LocationDimensionCommands = _VWFeature.ChangeManagerLocationDimensionCommands
                Dim DimensionCmd As Command
                Dim CurrentCmd As Commands = _VWFeature.PCDCmd.Parent
                Dim CSVSettings = _VWFeature.CSVFeature.CSVSettings

                'GDTs fehlen in der INS....
                If (CMDimensionCmds.Count = 0) Then
                    'GDT über das CSVFeature schreiben statt über die IPPDMSFeatures
                    Dim WritePCDCommandsFromCSVFeature = New Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature(_VWFeature.CSVFeature, AsyncWorker)

                    ' The command chosen from the CSV settings for inserting commands is the
                    ' starting point handed to Schreibe_DimensionIppDMS.
                    DimensionCmd = PositionCursor.BasedOnSettings(CurrentCmd, CSVSettings, PositionCursor.ENUM_FOR.InsertCmds)
                    DimensionCmd = WritePCDCommandsFromCSVFeature.Schreibe_DimensionIppDMS(DimensionCmd)

                    ' Adds the dimension command produced by the CSV writer to the collection read
                    ' from the feature.
                    CMDimensionCmds.Add(WritePCDCommandsFromCSVFeature.CM_DimensionCommand)

                    bMissingDimensionCommandsExist = True
                    ' Exit Try skips the tolerance loop, so on this pass nothing from the QC
                    ' singles is applied beyond what the CSV writer produced.
                    Exit Try
                End If

                ' Unsupported types found below are recorded in this ErrorHandling, taken over
                ' from the CSV features view.
                IppDMSFeatureView.ErrorHandling = CSVFeaturesView.ErrorHandling


                ' Walks layer by layer; sDictionaryKey is the layer that IsValidDimensionCommand
                ' matches against each command's ID.
                For Each _QCSingleViewItemPair In QCSingleViewListDictionary()
                    Dim sDictionaryKey As String = _QCSingleViewItemPair.Key
                    Dim _QCSingleViewItemList As List(Of ClsIppQCSinglePresenter) = _QCSingleViewItemPair.Value

                    For Each _QCSingleView In _QCSingleViewItemList
                        ' Presenters without a model item or tolerance type are skipped. The
                        ' Select below switches on the presenter's Type, whereas
                        ' CompareWithMeasurementRoutine switches on QCSingle.ToleranceType.Name.
                        If _QCSingleView.QCSingle Is Nothing Then Continue For
                        If _QCSingleView.QCSingle.ToleranceType Is Nothing Then Continue For

                        Select Case _QCSingleView.Type
                            ' Every command is offered this tolerance, but UpdateAxis acts only on
                            ' commands whose ID names this layer. The nominal is read once per
                            ' presenter and used only when the X axis has to be created.
                            Case "Tol_AxisPos_X"
                                'X-Wert suchen
                                Dim DimensionX_DEFAULT As Double = IppDMSFeatureView.IppDMSFeature.GetNominalFromAxisLetter("X")

                                For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    ' Tolerances are reread for each command and handed ByRef;
                                    ' UpdateAxis sets them only to the view's own values, so the
                                    ' write-back below keeps the numbers and stores them as
                                    ' Double.
                                    Dim DimensionX_UpTol As Double = _QCSingleView.UpperToleranceView.PropertyValue
                                    Dim DimensionX_LoTol As Double = _QCSingleView.LowerToleranceView.PropertyValue

                                    ' The X location is passed ByRef, so an axis that UpdateAxis
                                    ' creates for it is assigned back to that member when it is
                                    ' writable.
                                    UpdateAxis(CMDimensionCmd, CMDimensionCmd.DIMENSION_X_LOCATION, _QCSingleView, "X", DimensionX_UpTol, DimensionX_LoTol, DimensionX_DEFAULT, sDictionaryKey)

                                    'Aktualisierung der View
                                    _QCSingleView.LowerToleranceView.PropertyValue = DimensionX_LoTol
                                    _QCSingleView.UpperToleranceView.PropertyValue = DimensionX_UpTol
                                Next
                            ' Same pattern as X, using the Y location and the Y nominal.
                            Case "Tol_AxisPos_Y"
                                'Y-Wert suchen
                                Dim DimensionY_DEFAULT As Double = IppDMSFeatureView.IppDMSFeature.GetNominalFromAxisLetter("Y")

                                For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    Dim DimensionY_UpTol As Double = _QCSingleView.UpperToleranceView.PropertyValue
                                    Dim DimensionY_LoTol As Double = _QCSingleView.LowerToleranceView.PropertyValue

                                    UpdateAxis(CMDimensionCmd, CMDimensionCmd.DIMENSION_Y_LOCATION, _QCSingleView, "Y", DimensionY_UpTol, DimensionY_LoTol, DimensionY_DEFAULT, sDictionaryKey)

                                    'Aktualisierung der View
                                    _QCSingleView.LowerToleranceView.PropertyValue = DimensionY_LoTol
                                    _QCSingleView.UpperToleranceView.PropertyValue = DimensionY_UpTol
                                Next
                            ' Same pattern as X, using the Z location and the Z nominal.
                            Case "Tol_AxisPos_Z"
                                'Z-Wert suchen
                                Dim DimensionZ_DEFAULT As Double = IppDMSFeatureView.IppDMSFeature.GetNominalFromAxisLetter("Z")

                                For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    Dim DimensionZ_UpTol As Double = _QCSingleView.UpperToleranceView.PropertyValue
                                    Dim DimensionZ_LoTol As Double = _QCSingleView.LowerToleranceView.PropertyValue

                                    UpdateAxis(CMDimensionCmd, CMDimensionCmd.DIMENSION_Z_LOCATION, _QCSingleView, "Z", DimensionZ_UpTol, DimensionZ_LoTol, DimensionZ_DEFAULT, sDictionaryKey)

                                    'Aktualisierung der View
                                    _QCSingleView.LowerToleranceView.PropertyValue = DimensionZ_LoTol
                                    _QCSingleView.UpperToleranceView.PropertyValue = DimensionZ_UpTol
                                Next
                            ' Diameter takes its nominal from letter D and uses the diameter
                            ' location.
                            Case "Tol_Diameter"
                                Dim NominalLen As Double = IppDMSFeatureView.IppDMSFeature.GetNominalFromAxisLetter("D")

                                For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    Dim DimensionD_UpTol As Double = _QCSingleView.UpperToleranceView.PropertyValue
                                    Dim DimensionD_LoTol As Double = _QCSingleView.LowerToleranceView.PropertyValue

                                    UpdateAxis(CMDimensionCmd, CMDimensionCmd.DIMENSION_D_LOCATION, _QCSingleView, "D", DimensionD_UpTol, DimensionD_LoTol, NominalLen, sDictionaryKey)

                                    'Aktualisierung der View
                                    _QCSingleView.LowerToleranceView.PropertyValue = DimensionD_LoTol
                                    _QCSingleView.UpperToleranceView.PropertyValue = DimensionD_UpTol
                                Next

                            ' Roundness has no nominal lookup; 0.0 is the nominal handed on for a
                            ' created axis.
                            Case "Tol_Circularity"
                                Dim RoundnessCmdLoc As Double = 0.0

                                For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    Dim DimensionRN_UpTol As Double = _QCSingleView.UpperToleranceView.PropertyValue
                                    Dim DimensionRN_LoTol As Double = _QCSingleView.LowerToleranceView.PropertyValue

                                    ' RN is the letter passed to AddMissingDimensionAxis for this
                                    ' axis.
                                    UpdateAxis(CMDimensionCmd, CMDimensionCmd.DIMENSION_ROUNDNESS_LOCATION, _QCSingleView, "RN", DimensionRN_UpTol, DimensionRN_LoTol, RoundnessCmdLoc, sDictionaryKey)

                                    'Aktualisierung der View
                                    _QCSingleView.LowerToleranceView.PropertyValue = DimensionRN_LoTol
                                    _QCSingleView.UpperToleranceView.PropertyValue = DimensionRN_UpTol
                                Next

                            ' Profile of point also uses 0.0 as the nominal and the RT location.
                            Case "Tol_ProfileOfPoint"

                                Dim ProfileOfPointCmdLoc As Double = 0.0

                                For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    Dim DimensionRT_UpTol As Double = _QCSingleView.UpperToleranceView.PropertyValue
                                    Dim DimensionRT_LoTol As Double = _QCSingleView.LowerToleranceView.PropertyValue

                                    UpdateAxis(CMDimensionCmd, CMDimensionCmd.DIMENSION_RT_LOCATION, _QCSingleView, "RT", DimensionRT_UpTol, DimensionRT_LoTol, ProfileOfPointCmdLoc, sDictionaryKey)

                                    'Aktualisierung der View
                                    _QCSingleView.LowerToleranceView.PropertyValue = DimensionRT_LoTol
                                    _QCSingleView.UpperToleranceView.PropertyValue = DimensionRT_UpTol
                                Next

                            ' A distance is applied only when IPEPoint is an IPE_CutPoint, through
                            ' the RT location. Another IPEPoint records the type as unsupported; a
                            ' Nothing IPEPoint leaves the item untouched and unrecorded.
                            Case "Tol_Distance"

                                Dim DistanceCmdLoc As Double = 0.0

                                If (Not IppDMSFeatureView.IPEPoint Is Nothing) Then
                                    If (TypeOf IppDMSFeatureView.IPEPoint Is IPE_CutPoint) Then
                                        'RT ist der Radialabstand in der INS
                                        For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                            Dim DimensionRT_UpTol As Double = _QCSingleView.UpperToleranceView.PropertyValue
                                            Dim DimensionRT_LoTol As Double = _QCSingleView.LowerToleranceView.PropertyValue

                                            UpdateAxis(CMDimensionCmd, CMDimensionCmd.DIMENSION_RT_LOCATION, _QCSingleView, "RT", DimensionRT_UpTol, DimensionRT_LoTol, DistanceCmdLoc, sDictionaryKey)

                                            'Aktualisierung der View
                                            _QCSingleView.LowerToleranceView.PropertyValue = DimensionRT_LoTol
                                            _QCSingleView.UpperToleranceView.PropertyValue = DimensionRT_UpTol
                                        Next

                                    Else
                                        ' Keyed by ToleranceType.Name, so each unsupported type is
                                        ' recorded once however many presenters carry it.
                                        If (Not IppDMSFeatureView.ErrorHandling.UnsupportedToleranceTypeDictionary.ContainsKey(_QCSingleView.QCSingle.ToleranceType.Name)) Then
                                            IppDMSFeatureView.ErrorHandling.UnsupportedToleranceTypeDictionary.Add(_QCSingleView.QCSingle.ToleranceType.Name, _QCSingleView.QCSingle.ToleranceType)
                                        End If
                                        Continue For
                                    End If
                                End If

                            ' Every other type is recorded as unsupported, including those the
                            ' split does file (position, axis distances, plane angles, distance
                            ' A).
                            Case Else
                                If (Not IppDMSFeatureView.ErrorHandling.UnsupportedToleranceTypeDictionary.ContainsKey(_QCSingleView.QCSingle.ToleranceType.Name)) Then
                                    IppDMSFeatureView.ErrorHandling.UnsupportedToleranceTypeDictionary.Add(_QCSingleView.QCSingle.ToleranceType.Name, _QCSingleView.QCSingle.ToleranceType)
                                End If
                        End Select
                    Next
                Next

            Catch ex As Exception
                Dim sMessage As String = String.Format("{0} - {1}", ConstClassName, NameOf(UpdateMeasurementRoutine))
                CustomMessageBox.Show(ex.Message + vbCrLf + vbCrLf + IppDMSFeatureView.Name, sMessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            ' True only when the dimension was written from the CSV feature.
            Return bMissingDimensionCommandsExist
        End Function

        ''' <summary>
        ''' Marks differences between the grouped tolerances and the routine's dimension commands on
        ''' the presenters. Returns True only when the feature has no location dimension commands;
        ''' then every presenter just gets the dimension-missing status.
        ''' </summary>
        Public Function CompareWithMeasurementRoutine(_VWFeature As ClsVWFeature) As Boolean
            Dim bMissingDimensionCommandsExist As Boolean = False
            Dim methodeBase As String = String.Format("{0} - {1}", ConstClassName, NameOf(CompareWithMeasurementRoutine))

            Try
                If _VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                    ' Walks the presenter view, which holds every presenter, also those the split
                    ' left out of the dictionary.
                    For Each _QCSingleView As ClsIppQCSinglePresenter In QCSinglesListCollectionViewNew
                        _QCSingleView.SetDimensionIsMissingStatus(sDimensionIsMissing)
                    Next
                    bMissingDimensionCommandsExist = True
                    Exit Try
                End If

                ' Each command is compared for each presenter; a command naming another layer
                ' returns early from CompareAxis without touching the flags. CompareAxis resets
                ' the flags before comparing, so when several commands name the same layer only
                ' the last one's result remains.
                For Each _QCSingleViewItemPair In QCSingleViewListDictionary()
                    Dim sDictionaryKey As String = _QCSingleViewItemPair.Key
                    Dim _QCSingleViewItem As List(Of ClsIppQCSinglePresenter) = _QCSingleViewItemPair.Value

                    For Each _QCSingleView In _QCSingleViewItem
                        If _QCSingleView.QCSingle Is Nothing Then Continue For
                        If _QCSingleView.QCSingle.ToleranceType Is Nothing Then Continue For

                        ' Switches on the model's ToleranceType.Name, case-insensitively under
                        ' Option Compare Text.
                        Select Case _QCSingleView.QCSingle.ToleranceType.Name
                            Case "Tol_AxisPos_X"
                                For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    CompareAxis(CMDimensionCmd.DIMENSION_X_LOCATION, _QCSingleView, CMDimensionCmd.DIMENSION_START_LOCATION.ID, "X", sDictionaryKey)
                                Next

                            Case "Tol_AxisPos_Y"
                                For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    CompareAxis(CMDimensionCmd.DIMENSION_Y_LOCATION, _QCSingleView, CMDimensionCmd.DIMENSION_START_LOCATION.ID, "Y", sDictionaryKey)
                                Next

                                If (_VWFeature.ChangeManagerLocationDimensionCommands.Count = 0) Then
                                    CompareAxis(Nothing, _QCSingleView, Nothing, "Y", String.Empty)
                                End If

                            Case "Tol_AxisPos_Z"
                                For Each _CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    CompareAxis(_CMDimensionCmd.DIMENSION_Z_LOCATION, _QCSingleView, _CMDimensionCmd.DIMENSION_START_LOCATION.ID, "Z", sDictionaryKey)
                                Next

                                If (_VWFeature.ChangeManagerLocationDimensionCommands.Count = 0) Then
                                    CompareAxis(Nothing, _QCSingleView, Nothing, "Z", String.Empty)
                                End If

                            Case "Tol_Diameter"
                                For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    CompareAxis(CMDimensionCmd.DIMENSION_D_LOCATION, _QCSingleView, CMDimensionCmd.DIMENSION_START_LOCATION.ID, "D", sDictionaryKey)
                                Next

                                If (_VWFeature.ChangeManagerLocationDimensionCommands.Count = 0) Then
                                    CompareAxis(Nothing, _QCSingleView, Nothing, "D", String.Empty)
                                End If

                            Case "Tol_Circularity"
                                For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    CompareAxis(CMDimensionCmd.DIMENSION_ROUNDNESS_LOCATION, _QCSingleView, CMDimensionCmd.DIMENSION_START_LOCATION.ID, "RN", sDictionaryKey)
                                Next

                                If (_VWFeature.ChangeManagerLocationDimensionCommands.Count = 0) Then
                                    CompareAxis(Nothing, _QCSingleView, Nothing, "RN", String.Empty)
                                End If

                            Case "Tol_ProfileOfPoint"
                                For Each CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                    CompareAxis(CMDimensionCmd.DIMENSION_RT_LOCATION, _QCSingleView, CMDimensionCmd.DIMENSION_START_LOCATION.ID, "RT", sDictionaryKey)
                                Next

                                If (_VWFeature.ChangeManagerLocationDimensionCommands.Count = 0) Then
                                    CompareAxis(Nothing, _QCSingleView, Nothing, "RT", String.Empty)
                                End If

                            ' Same IPEPoint rule as in UpdateMeasurementRoutine: only an
                            ' IPE_CutPoint is compared, through the RT location.
                            Case "Tol_Distance"
                                If (Not IppDMSFeatureView.IPEPoint Is Nothing) Then
                                    If (TypeOf IppDMSFeatureView.IPEPoint Is IPE_CutPoint) Then
                                        For Each _CMDimensionCmd As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                                            CompareAxis(_CMDimensionCmd.DIMENSION_RT_LOCATION, _QCSingleView, _CMDimensionCmd.DIMENSION_START_LOCATION.ID, "RT", sDictionaryKey)
                                        Next

                                        If (_VWFeature.ChangeManagerLocationDimensionCommands.Count = 0) Then
                                            CompareAxis(Nothing, _QCSingleView, Nothing, "RT", sDictionaryKey)
                                        End If
                                    Else
                                        If (Not IppDMSFeatureView.ErrorHandling.UnsupportedToleranceTypeDictionary.ContainsKey(_QCSingleView.QCSingle.ToleranceType.Name)) Then
                                            IppDMSFeatureView.ErrorHandling.UnsupportedToleranceTypeDictionary.Add(_QCSingleView.QCSingle.ToleranceType.Name, _QCSingleView.QCSingle.ToleranceType)
                                        End If
                                        Continue For
                                    End If
                                End If

                            ' Recorded once per ToleranceType.Name in the feature presenter's
                            ' current ErrorHandling, which this method does not replace.
                            Case Else
                                If (Not IppDMSFeatureView.ErrorHandling.UnsupportedToleranceTypeDictionary.ContainsKey(_QCSingleView.QCSingle.ToleranceType.Name)) Then
                                    IppDMSFeatureView.ErrorHandling.UnsupportedToleranceTypeDictionary.Add(_QCSingleView.QCSingle.ToleranceType.Name, _QCSingleView.QCSingle.ToleranceType)
                                End If
                        End Select
                    Next
                Next
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message + vbCrLf + vbCrLf + IppDMSFeatureView.Name, methodeBase, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bMissingDimensionCommandsExist
        End Function

        ''' <summary>
        ''' Returns False when the command's ID does not name this layer; otherwise it clears the
        ''' presenter's three change flags and sets them from this command. True means the
        ''' comparison ran, not that the values agree.
        ''' </summary>
        Private Function CompareAxis(ByRef DimensionAxis As DimensionCmd, QCSingleView As ClsIppQCSinglePresenter, sLocationDimensinID As String, sAxisLetter As String, sDictionaryKey As String) As Boolean
            Dim bResult As Boolean = False

            Try
                'Point-ID über das Dictionary prüfen
                If (Not IsValidDimensionCommand(sLocationDimensinID, sDictionaryKey)) Then Return False

                'Alle ohne Änderungen
                QCSingleView.DimensionAxisView.ResetChangeStatus()
                QCSingleView.LowerToleranceView.ResetChangeStatus()
                QCSingleView.UpperToleranceView.ResetChangeStatus()

                ' A missing axis flags all three views with one reason, e.g. ID PNT1(P100) and
                ' letter X give PNT1(P100) - X followed by the axis-missing text.
                If (DimensionAxis Is Nothing) Then
                    QCSingleView.DimensionAxisView.IsChangeOnProperty = True
                    QCSingleView.LowerToleranceView.IsChangeOnProperty = True
                    QCSingleView.UpperToleranceView.IsChangeOnProperty = True
                    QCSingleView.DimensionAxisView.IsChangeOnPropertyReason = sLocationDimensinID + " - " + sAxisLetter + " " + sAxisIsMissing
                    QCSingleView.LowerToleranceView.IsChangeOnPropertyReason = QCSingleView.DimensionAxisView.IsChangeOnPropertyReason
                    QCSingleView.UpperToleranceView.IsChangeOnPropertyReason = QCSingleView.DimensionAxisView.IsChangeOnPropertyReason
                Else
                    ' Plus holds the upper tolerance with the same sign. Rounding the absolute
                    ' difference to four decimals removes floating noise: Plus 0.3 against a view
                    ' value of 0.1 + 0.2 (0.30000000000000004) gives 0, which no positive
                    ' TRESH_TOLERANZEN flags.
                    If (Math.Round(Math.Abs(DimensionAxis.Plus - CDbl(QCSingleView.UpperToleranceView.PropertyValue)), 4) >= TRESH_TOLERANZEN) Then
                        ' The reason shows the letter, the localized axis text, Plus with three
                        ' decimals (0.1 as 0.100) and the command ID in brackets.
                        QCSingleView.UpperToleranceView.IsChangeOnProperty = True
                        'sAxisLetter wäre der Name der Toleranz in der INS
                        QCSingleView.UpperToleranceView.IsChangeOnPropertyReason = sAxisLetter + " " + sAxis + String.Format("{0:0.000}", DimensionAxis.Plus.ToString("F3")) + " (" + sLocationDimensinID + ")"
                    End If
                    ' Minus holds the lower tolerance with opposite sign, so the check adds: Minus
                    ' 0.2 against a view value of -0.2 gives 0; against -0.1 it gives 0.1, flagged
                    ' when at least TRESH_TOLERANZEN.
                    If (Math.Round(Math.Abs(DimensionAxis.Minus + CDbl(QCSingleView.LowerToleranceView.PropertyValue)), 4) >= TRESH_TOLERANZEN) Then
                        ' The reason shows -Minus, i.e. the command's value in the view's sign
                        ' convention.
                        QCSingleView.LowerToleranceView.IsChangeOnProperty = True
                        'sAxisLetter wäre der Name der Toleranz in der INS
                        QCSingleView.LowerToleranceView.IsChangeOnPropertyReason = sAxisLetter + " " + sAxis + String.Format("{0:0.000}", (-DimensionAxis.Minus).ToString("F3")) + " (" + sLocationDimensinID + ")"
                    End If
                End If

                bResult = True

            Catch ex As Exception
                Dim methodeBase As String = String.Format("{0} - {1}", ConstClassName, NameOf(CompareAxis))
                CustomMessageBox.Show(ex.Message + vbCrLf + vbCrLf + IppDMSFeatureView.Name, methodeBase, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bResult
        End Function

        ''' <summary>
        ''' Writes a presenter's tolerances into one command's axis when the command's ID names this
        ''' layer. A missing axis is created by AddMissingDimensionAxis from the letter, model item
        ''' and nominal and returned through the ByRef DimensionAxis. An existing axis gets only
        ''' values flagged IsChangeOnProperty; in this class CompareAxis sets those flags, so a
        ''' compare must run first for edits to reach existing axes.
        ''' </summary>
        Private Function UpdateAxis(ByRef CMDimensionCmd As ChangeManager_LocationDimensionCommand, ByRef DimensionAxis As DimensionCmd, QCSingleView As ClsIppQCSinglePresenter, sAxisLetter As String, ByRef DimensionAxisUpTol As Double, ByRef DimensionAxisLoTol As Double, ByRef DimensionAxisNominal As Double, sDictionaryKey As String) As Boolean
            Dim bResult As Boolean = False

            Try
                ' A command whose start location is Nothing throws here; the message box below
                ' reports it and False is returned.
                Dim sLocationDimensinID As String = CMDimensionCmd.DIMENSION_START_LOCATION.ID

                If (Not IsValidDimensionCommand(sLocationDimensinID, sDictionaryKey)) Then Return False

                If (DimensionAxis Is Nothing) Then
                    DimensionAxis = CMDimensionCmd.AddMissingDimensionAxis(sAxisLetter, QCSingleView.QCSingle, DimensionAxisNominal)
                Else
                    If (QCSingleView.UpperToleranceView.IsChangeOnProperty = True) Then
                        DimensionAxis.Plus = CDbl(QCSingleView.UpperToleranceView.PropertyValue)
                        ' Written to the caller's local, which the caller then copies back into
                        ' the view.
                        DimensionAxisUpTol = CDbl(QCSingleView.UpperToleranceView.PropertyValue)
                    End If
                    If (QCSingleView.LowerToleranceView.IsChangeOnProperty = True) Then
                        ' Minus is stored with the opposite sign of the view's lower tolerance,
                        ' matching the check in CompareAxis: a view value of -0.2 becomes Minus
                        ' 0.2.
                        DimensionAxis.Minus = -CDbl(QCSingleView.LowerToleranceView.PropertyValue)
                        DimensionAxisLoTol = CDbl(QCSingleView.LowerToleranceView.PropertyValue)
                    End If
                End If

                bResult = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message + vbCrLf + vbCrLf + NameOf(UpdateAxis) + "()", ConstClassName + " - " + IppDMSFeatureView.Name, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bResult
        End Function

        ''' <summary>
        ''' True only when QCSingles exists and reports a change; Nothing or an exception gives
        ''' False.
        ''' </summary>
        Public Function GetChangeStatus() As Boolean
            Dim bResult As Boolean = False

            Try
                If (Not QCSingles Is Nothing) Then
                    If (QCSingles.GetChangeStatus() = True) Then bResult = True
                End If

            Catch ex As Exception
                Dim sMessage As String = String.Format("{0} - {1}", ConstClassName, NameOf(GetChangeStatus))
                CustomMessageBox.Show(ex.Message + vbCrLf + vbCrLf + IppDMSFeatureView.Name, sMessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bResult
        End Function


        ''' <summary>
        ''' Accepts a command only when its ID splits on round brackets into exactly two non-empty
        ''' parts and the second equals the layer key ordinally and case-sensitively. With key P100,
        ''' PNT1(P100) passes and PNT1(P10) fails the compare; (P100) gives one part and A(P100)B
        ''' three, both rejected. A key like P100-2 needs an ID ending in (P100-2).
        ''' </summary>
        Private Function IsValidDimensionCommand(sLocationDimensinID As String, sDictionaryKey As String) As Boolean
            Dim bIsValid As Boolean = False

            Try
                ' A Nothing ID throws here; the catch shows a message and False is returned.
                Dim sParts() As String = sLocationDimensinID.Split(New Char() {"("c, ")"c}, StringSplitOptions.RemoveEmptyEntries)

                If sParts.Length <> 2 Then
                    Return False
                End If

                If Not String.Equals(sDictionaryKey, sParts(1)) Then
                    Return False
                End If

                bIsValid = True
            Catch ex As Exception
                Dim sMessage As String = String.Format("{0} - {1}", ConstClassName, NameOf(IsValidDimensionCommand))
                CustomMessageBox.Show(ex.Message + vbCrLf + vbCrLf + IppDMSFeatureView.Name, sMessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bIsValid
        End Function

#End Region 'Compare

#End Region 'Method(s)

    End Class

End Namespace
