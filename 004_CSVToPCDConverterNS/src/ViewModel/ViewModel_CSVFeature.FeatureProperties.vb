' Exposes the fields of a wrapped CSV feature model to WPF data binding. Most properties read from
' and write to _CSVFeature, and most setters raise OnPropertyChanged with the property's own name
' so bound views refresh. A handful of flags and texts are kept in fields of this view model
' instead of the model. Tolerance items come from one of two places: a TG group, where they are
' looked up by type code, or the single TOL object when TG is absent. Change management links
' IsChangeFeature and the per-coordinate reason texts through the shared isInternalChange flag,
' which stops a value pushed to a linked view model from being echoed back into this one.
Imports System.ComponentModel
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CSVConverter.Viewmodel.Base
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.CommonEnumerations
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.WpfCustomControlLib.SearchBox
Imports CSVConverter.Viewmodel.Interfaces
Imports Common.BasisKlassen.Interfaces
Imports Common.BasisKlassen
Imports System.Xml.Serialization

Namespace ViewModel
    Partial Public Class ViewModel_CSVFeature
        Inherits ViewModelBase_Feature
        Implements ISearchableFeature
        Implements IViewModel_CSVFeature
        Implements IViewModel_FeatureProperties
        Implements Interface_AlignmentStatus

#Region "Properties"

#Region "CSVFeature"
#End Region

#Region "K1 - Direction Vector I Element"


        ''' <summary>
        ''' K1 is the accessor used through IViewModel_FeatureProperties, so callers holding only
        ''' that interface reach the same model string. The value is stored exactly as given, with
        ''' no parsing or range check. The notification uses the literal name "K1", so renaming the
        ''' property also means changing that string.
        ''' </summary>
        Property K1 As String Implements IViewModel_FeatureProperties.K1
            Get
                Return _CSVFeature.K1
            End Get
            Set(value As String)
                _CSVFeature.K1 = value
                Me.OnPropertyChanged("K1")

            End Set
        End Property
#End Region

#Region "Direction Vector Elements - Flipped"

        ''' <summary>
        ''' I2, J2 and K2 hold the flipped second direction vector as three separate strings.
        ''' Setting one touches neither of the other two nor any unflipped component, so replacing a
        ''' whole vector takes three sets and raises three notifications.
        ''' </summary>
        Public Property I2 As String
            Get
                Return _CSVFeature.I2
            End Get
            Set(value As String)
                _CSVFeature.I2 = value
                Me.OnPropertyChanged("I2")

            End Set
        End Property

        Public Property J2 As String
            Get
                Return _CSVFeature.J2
            End Get
            Set(value As String)
                _CSVFeature.J2 = value
                Me.OnPropertyChanged("J2")

            End Set
        End Property

        Public Property K2 As String
            Get
                Return _CSVFeature.K2
            End Get
            Set(value As String)
                _CSVFeature.K2 = value
                Me.OnPropertyChanged("K2")

            End Set
        End Property
#End Region

#Region "unflipped_Vector"
        ''' <summary>
        ''' Durchzugsrichtung , Richtungswinkel Komponente I
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IUnflipped As String
            Get
                Return _CSVFeature.IUnflipped
            End Get
            Set(value As String)
                ' Writing an unflipped component does not recompute the flipped I2/J2/K2 values;
                ' the model stores the two vector sets independently.
                _CSVFeature.IUnflipped = value
                Me.OnPropertyChanged("IUnflipped")
            End Set
        End Property

        ''' <summary>
        ''' Durchzugsrichtung , Richtungswinkel Komponente J
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property JUnflipped As String
            Get
                Return _CSVFeature.JUnflipped
            End Get
            Set(value As String)
                _CSVFeature.JUnflipped = value
                Me.OnPropertyChanged("JUnflipped")
            End Set
        End Property

        ''' <summary>
        ''' Durchzugsrichtung , Richtungswinkel Komponente K
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property KUnflipped As String
            Get
                Return _CSVFeature.KUnflipped
            End Get
            Set(value As String)
                _CSVFeature.KUnflipped = value
                Me.OnPropertyChanged("KUnflipped")
            End Set
        End Property

        ''' <summary>
        ''' The unflipped first and second vector components follow the same pass-through as
        ''' IUnflipped. Each getter returns the model string unchanged, and each setter stores the
        ''' value and raises a notification named after itself.
        ''' </summary>
        Public Property I1Unflipped As String
            Get
                Return _CSVFeature.I1Unflipped
            End Get
            Set(value As String)
                _CSVFeature.I1Unflipped = value
                Me.OnPropertyChanged("I1Unflipped")
            End Set
        End Property

        Public Property J1Unflipped As String
            Get
                Return _CSVFeature.J1Unflipped
            End Get
            Set(value As String)
                _CSVFeature.J1Unflipped = value
                Me.OnPropertyChanged("J1Unflipped")
            End Set
        End Property

        Public Property K1Unflipped As String
            Get
                Return _CSVFeature.K1Unflipped
            End Get
            Set(value As String)
                _CSVFeature.K1Unflipped = value
                Me.OnPropertyChanged("K1Unflipped")
            End Set
        End Property

        Public Property I2Unflipped As String
            Get
                Return _CSVFeature.I2Unflipped
            End Get
            Set(value As String)
                _CSVFeature.I2Unflipped = value
                Me.OnPropertyChanged("I2Unflipped")
            End Set
        End Property

        Public Property J2Unflipped As String
            Get
                Return _CSVFeature.J2Unflipped
            End Get
            Set(value As String)
                _CSVFeature.J2Unflipped = value
                Me.OnPropertyChanged("J2Unflipped")
            End Set
        End Property

        Public Property K2Unflipped As String
            Get
                Return _CSVFeature.K2Unflipped
            End Get
            Set(value As String)
                _CSVFeature.K2Unflipped = value
                Me.OnPropertyChanged("K2Unflipped")
            End Set
        End Property

#End Region 'Nachfolgeozeile Auflistung des Attributes der Features

#Region "BoundingBox_Attr1"

        ''' <summary>
        ''' Read-only, so no change notification is raised from here, and a binding shows whatever
        ''' the model holds when it reads the value. FlangeRadius, FlangeHeight, TOLName, Orient,
        ''' ZGS, TXTName and MSTName work the same way.
        ''' </summary>
        Public ReadOnly Property Attr1 As String


            Get
                Return _CSVFeature.Attr1
            End Get
        End Property

#End Region

#Region "Var1 - Contact Point Definition Model (2 Polygons)"

        ''' <summary>
        ''' Var1 and Var2 write through to the model but, unlike K1, raise no PropertyChanged. Other
        ''' bindings to them only see a new value when they read it again.
        ''' </summary>
        Public Property Var1 As String
            Get
                Return _CSVFeature.Var1
            End Get
            Set(value As String)
                _CSVFeature.Var1 = value

            End Set
        End Property

#End Region

#Region "Var2 - variable for distance to flange plate (Anfahrabstand der Flanschplatte)"

        Public Property Var2 As String
            Get
                Return _CSVFeature.Var2
            End Get
            Set(value As String)
                _CSVFeature.Var2 = value

            End Set
        End Property

#End Region

#Region "FlangeRadius - Flanschradius"

        Public ReadOnly Property FlangeRadius As String


            Get
                Return _CSVFeature.FlangeRadius
            End Get

        End Property

#End Region

#Region "FlangeHeight - Flanschhöhe"

        Public ReadOnly Property FlangeHeight As String


            Get
                Return _CSVFeature.FlangeHeight
            End Get

        End Property

#End Region

#Region "TOLName  TOL=Standard Tolerance changed by line:0.08 0 -0.13;"
        ''' <summary>
        ''' Name Definition gemäss R06/R07
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TOLName As String


            Get
                Return _CSVFeature.TOLName
            End Get
        End Property
#End Region

#Region "BOunding Circle Attribute"
        ''' <summary>
        ''' R1.0 ED 713
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Orient As String


            Get
                Return _CSVFeature.Orient
            End Get
        End Property

#End Region

#Region "LayerProperty Layer"
        ''' <summary>
        ''' Layer belongs to IViewModel_CSVFeature, so it is reached both through that interface and
        ''' through this class. Both paths end in the same model field and the same "Layer"
        ''' notification.
        ''' </summary>
        Property Layer As String Implements IViewModel_CSVFeature.Layer
            Get
                Return _CSVFeature.Layer
            End Get
            Set(value As String)
                _CSVFeature.Layer = value
                Me.OnPropertyChanged("Layer")
            End Set
        End Property
#End Region

#Region "for Circle Nenngeometrie, für Exzenter radiale Lage"
        ''' <summary>
        ''' for Circle Nenngeometrie, für Exzenter radiale Lage
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Rad As String
            Get
                Return _CSVFeature.Rad
            End Get
            Set(value As String)
                ' As with Var1, setting Rad raises no change notification.
                _CSVFeature.Rad = value
            End Set
        End Property
#End Region

#Region "ZGS"
        ''' <summary>
        ''' Temporäre Flanschgeometrie mit bestimmter Winkelung (Prozessteil aber keine Funktionsteil). Keine Auswertung.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ZGS As String


            Get
                Return _CSVFeature.ZGS

            End Get

        End Property

#End Region

#Region " "
        ''' <summary>
        ''' nicht leserelevanter Bezeichner, optional
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TXTName As String


            Get
                Return _CSVFeature.TXTName
            End Get
        End Property

#End Region

#Region "Text Feature"
        ''' <summary>
        ''' CSV Text.Item[0]
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property T1 As String Implements IViewModel_FeatureProperties.T1
            Get
                ' TXT may be absent or may hold fewer lines than requested. In both cases, and
                ' when the entry itself is Nothing, the result is String.Empty instead of an
                ' exception, so a binding never receives Nothing.
                If Me.CSVFeature.TXT IsNot Nothing AndAlso Me.CSVFeature.TXT.Items.Count > 0 Then
                    Return If(Me.CSVFeature.TXT.Items(0), String.Empty)
                Else
                    Return String.Empty
                End If
            End Get

        End Property

        ''' <summary>
        ''' CSV Text.Item[1]
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property T2 As String Implements IViewModel_FeatureProperties.T2
            Get
                ' Count > 1 means index 1 exists: with two items T2 returns Items(1), and with one
                ' item it returns String.Empty.
                If Me.CSVFeature.TXT IsNot Nothing AndAlso Me.CSVFeature.TXT.Items.Count > 1 Then
                    Return If(Me.CSVFeature.TXT.Items(1), String.Empty)
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' CSV Text.Item[2]
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property T3 As String Implements IViewModel_FeatureProperties.T3
            Get
                ' Example: a TXT with exactly two items gives T1 and T2 from the list but T3 as
                ' String.Empty, because Count > 2 is false.
                If Me.CSVFeature.TXT IsNot Nothing AndAlso Me.CSVFeature.TXT.Items.Count > 2 Then
                    Return If(Me.CSVFeature.TXT.Items(2), String.Empty)
                Else
                    Return String.Empty
                End If
            End Get
        End Property

#End Region

#Region "IsUpdateInCADCoordinates"

        ''' <summary>
        ''' Backed by the model flag; every set raises the notification, even when the value does
        ''' not change.
        ''' </summary>
        Public Property IsUpdateInCADCoordinates As Boolean
            Get
                Return _CSVFeature.IsUpdateInCADCoordinates
            End Get
            Set(value As Boolean)
                _CSVFeature.IsUpdateInCADCoordinates = value
                OnPropertyChanged("IsUpdateInCADCoordinates")
            End Set
        End Property

#End Region


#Region "Prozessrelevante Toleranzgruppe anhand einer eigenen Flagg , ERULE"
        ''' <summary>
        ''' The ERule flags live in the model's OutputFlags object. Items 1 to 3 can be set and
        ''' notify under their own names. Items 4 and 5 have no setter here and are read-only to the
        ''' view.
        ''' </summary>
        Public Property Is_TolItem_1_ERuleDimension As Boolean
            Get
                Return _CSVFeature.OutputFlags.Is_TolItem_1_ERuleDimension
            End Get
            Set(value As Boolean)
                _CSVFeature.OutputFlags.Is_TolItem_1_ERuleDimension = value
                OnPropertyChanged("Is_TolItem_1_ERuleDimension")
            End Set
        End Property

        Public Property Is_TolItem_2_ERuleDimension As Boolean
            Get
                Return _CSVFeature.OutputFlags.Is_TolItem_2_ERuleDimension
            End Get
            Set(value As Boolean)
                _CSVFeature.OutputFlags.Is_TolItem_2_ERuleDimension = value
                OnPropertyChanged("Is_TolItem_2_ERuleDimension")
            End Set
        End Property

        Public Property Is_TolItem_3_ERuleDimension As Boolean
            Get
                Return _CSVFeature.OutputFlags.Is_TolItem_3_ERuleDimension
            End Get
            Set(value As Boolean)
                _CSVFeature.OutputFlags.Is_TolItem_3_ERuleDimension = value
                OnPropertyChanged("Is_TolItem_3_ERuleDimension")
            End Set
        End Property

        Public ReadOnly Property Is_TolItem_4_ERuleDimension As Boolean
            Get
                Return _CSVFeature.OutputFlags.Is_TolItem_4_ERuleDimension
            End Get
        End Property

        Public ReadOnly Property Is_TolItem_5_ERuleDimension As Boolean
            Get
                Return _CSVFeature.OutputFlags.Is_TolItem_5_ERuleDimension
            End Get
        End Property
#End Region

#Region "TOLItems"
        ''' <summary>
        ''' Tolerance item 1 has two possible sources. When the model has a TG group, the item with
        ''' type code "10" is looked up in TG.TolItems. When TG is Nothing, the single TOL object is
        ''' used, but only if it has a Name. If neither yields an item, the getter returns Nothing.
        ''' </summary>
        Public Property TolItem_1 As CSV_TOL
            Get
                Dim res As CSV_TOL = Nothing

                ' The presence of TG alone decides the branch: once TG exists, TOL is never
                ' consulted, even if TG.TolItems is Nothing.
                If _CSVFeature.TG IsNot Nothing Then
                    'TG Form bei R06/R07
                    If _CSVFeature.TG.TolItems IsNot Nothing Then
                        res = _CSVFeature.TG.TolItems.FindByType("10")
                    End If
                Else
                    'TOL Form bei R08++
                    If Me.CSVFeature.TOL IsNot Nothing AndAlso Me.CSVFeature.TOL.Name IsNot Nothing Then
                        ' A TOL whose Name is Nothing counts as no tolerance, so the getter
                        ' returns Nothing rather than an unnamed object.
                        res = Me.CSVFeature.TOL
                    End If
                End If
                Return res
            End Get
            Set(value As CSV_TOL)
                ' The setter always replaces the model's TOL and never edits TG. While TG is set,
                ' the getter keeps reading TG, so the assigned value is only returned once TG is
                ' Nothing.
                Me.CSVFeature.TOL = value
                OnPropertyChanged("TolItem_1")
            End Set
        End Property

        ''' <summary>
        ''' Same shape as TolItem_1, with type code "11" in TG. In the TOL branch all five TolItem
        ''' properties return the same object, so they only differ while TG is present.
        ''' </summary>
        Public Property TolItem_2 As CSV_TOL
            Get
                Dim res As CSV_TOL = Nothing
                If _CSVFeature.TG IsNot Nothing Then
                    'TG Form bei R06/R07
                    If _CSVFeature.TG.TolItems IsNot Nothing Then
                        res = _CSVFeature.TG.TolItems.FindByType("11")
                    End If
                Else
                    'TOL Form bei R08++
                    If Me.CSVFeature.TOL IsNot Nothing AndAlso Me.CSVFeature.TOL.Name IsNot Nothing Then
                        res = Me.CSVFeature.TOL
                    End If
                End If
                Return res
            End Get
            Set(value As CSV_TOL)
                ' Setting any TolItem_n overwrites the one shared TOL, but only "TolItem_2" is
                ' announced here. Bindings to the other four TolItem properties get no
                ' notification that their TOL-branch value changed.
                Me.CSVFeature.TOL = value
                OnPropertyChanged("TolItem_2")
            End Set
        End Property

        ''' <summary>
        ''' Type code "12" in TG; otherwise the shared named TOL.
        ''' </summary>
        Public Property TolItem_3 As CSV_TOL
            Get
                Dim res As CSV_TOL = Nothing
                If _CSVFeature.TG IsNot Nothing Then
                    'TG Form bei R06/R07
                    If _CSVFeature.TG.TolItems IsNot Nothing Then
                        res = _CSVFeature.TG.TolItems.FindByType("12")
                    End If
                Else
                    'TOL Form bei R08++
                    If Me.CSVFeature.TOL IsNot Nothing AndAlso Me.CSVFeature.TOL.Name IsNot Nothing Then
                        res = Me.CSVFeature.TOL
                    End If
                End If
                Return res
            End Get
            Set(value As CSV_TOL)
                Me.CSVFeature.TOL = value
                OnPropertyChanged("TolItem_3")
            End Set
        End Property

        ''' <summary>
        ''' Tolerance item 4 tries several TG type codes in a fixed order and returns the first
        ''' match. The order depends on the company in the model's CSVSettings. When TG is Nothing,
        ''' both company branches fall back to the named TOL, as the other TolItem properties do.
        ''' </summary>
        Public Property TolItem_4 As CSV_TOL
            Get
                Dim toleranzItem = CType(Nothing, CSV_TOL)

                ' For IPPInternalTest the order is "1", "4", "3", "2"; for every other company it
                ' is "4", "2", "3", "1".
                Select Case _CSVFeature.CSVSettings.Firma

                    Case ENUM_COMPANIES.IPPInternalTest 'IPP
                        'FZG Längenermittlung:
                        '--------------------
                        'TOL=0.2X 0.1;	            91 position
                        'TG=FZG_Bottom_Sqaure_2	,SPE, 1	,50,ZTL,	18	,,0	,0	,	,		,,,,,,0,3,
                        'TG=FZG_Bottom_Sqaure_2	,SPE, 4	,		,ZTYP,	arc_objekt								,,,,,,,3,
                        'TG=FZG_Bottom_Sqaure_2	,SPE, 3	,		,ZD	,0			,0			,0			,			,		,,,,,,0,4,
                        'TG=FZG_Bottom_Sqaure_2	,SPE, 2	,		,ZETYP,perimeter_schutz						,	,		,,,,,,0,6,
                        '.	0	    1	    2	        3	4	5	6	7	        8	9	10	11	12	13	14	15	16	17	18	19	20	21	22	23	24	25	26	27	28	29	30	31	32	33	34	35	36	37	38	39	40	41
                        'Änder	Ebene	ID	        K1	T1	T2	T3	T1+	T2+	T3+	T1-	T2-	T3-	ZGS	    Typ	    Hd	Var	Var	ZB	ZF	ZE	Z-	Vz	    Vy	    Fkt	Fkt2	Fkt3	Bez4Fkt3	Name	Name1	Name2 ZC	ZH	Wink	ZI
                        '	    FZG_Inner_Ein-Ausstieg_Vert.Flansch	    6	        		10	1	    0	linie	D	1	0	0	        0	-1	    0	-1	1	-1	0	0	0	0	-1	0	0	0	0	0	0	PR	        NOMINAL	0	0	ZTL	0	0	F

                        If _CSVFeature.TG IsNot Nothing Then
                            'TG Form bei R06/R07
                            If _CSVFeature.TG.TolItems IsNot Nothing Then
                                'found: pp orientierung längen

                                toleranzItem = _CSVFeature.TG.TolItems.FindByType("1")

                                ' Each further lookup runs only while nothing has been found yet,
                                ' so an earlier code wins. Example: a TG holding types "2" and "3"
                                ' gives type "3" here, because "1" and "4" miss, whereas the
                                ' default order below gives type "2".
                                If toleranzItem Is Nothing AndAlso _CSVFeature.TG.TolItems IsNot Nothing Then
                                    toleranzItem = _CSVFeature.TG.TolItems.FindByType("4")

                                End If

                                If toleranzItem Is Nothing AndAlso _CSVFeature.TG.TolItems IsNot Nothing Then
                                    toleranzItem = _CSVFeature.TG.TolItems.FindByType("3")

                                End If

                                If toleranzItem Is Nothing AndAlso _CSVFeature.TG.TolItems IsNot Nothing Then
                                    toleranzItem = _CSVFeature.TG.TolItems.FindByType("2")

                                End If

                            End If
                        Else
                            'TOL Form bei R08++
                            If Me.CSVFeature.TOL IsNot Nothing AndAlso Me.CSVFeature.TOL.Name IsNot Nothing Then
                                toleranzItem = Me.CSVFeature.TOL
                            End If
                        End If

                    ' Default order, starting with "4". Example: a TG with types "1" and "4" gives
                    ' type "4" here but type "1" under IPPInternalTest.
                    Case Else
                        If _CSVFeature.TG IsNot Nothing Then
                            'TG Form bei R06/R07
                            If _CSVFeature.TG.TolItems IsNot Nothing Then

                                'found:
                                toleranzItem = _CSVFeature.TG.TolItems.FindByType("4")

                                If toleranzItem Is Nothing AndAlso _CSVFeature.TG.TolItems IsNot Nothing Then
                                    toleranzItem = _CSVFeature.TG.TolItems.FindByType("2")

                                End If

                                If toleranzItem Is Nothing AndAlso _CSVFeature.TG.TolItems IsNot Nothing Then
                                    toleranzItem = _CSVFeature.TG.TolItems.FindByType("3")

                                End If

                                If toleranzItem Is Nothing AndAlso _CSVFeature.TG.TolItems IsNot Nothing Then
                                    toleranzItem = _CSVFeature.TG.TolItems.FindByType("1")

                                End If
                            End If
                        Else
                            'TOL Form bei R08++
                            If Me.CSVFeature.TOL IsNot Nothing AndAlso Me.CSVFeature.TOL.Name IsNot Nothing Then
                                toleranzItem = Me.CSVFeature.TOL
                            End If
                        End If

                End Select

                ' The result is Nothing when TG has none of the four codes, or when TG is absent
                ' and TOL is missing or unnamed.
                Return toleranzItem

            End Get
            Set(value As CSV_TOL)

                ' Like the other TolItem setters, this writes only TOL; the TG lookup above is not
                ' affected.
                Me.CSVFeature.TOL = value
                OnPropertyChanged("TolItem_4")
            End Set
        End Property

        Public Property TolItem_5 As CSV_TOL
            Get
                Dim res As CSV_TOL = Nothing
                If _CSVFeature.TG IsNot Nothing Then
                    'TG Form bei R06/R07
                    If _CSVFeature.TG.TolItems IsNot Nothing Then
                        ' Type code "13" in TG; otherwise the shared named TOL.
                        res = _CSVFeature.TG.TolItems.FindByType("13")
                    End If
                Else
                    'TOL Form bei R08++
                    If Me.CSVFeature.TOL IsNot Nothing AndAlso Me.CSVFeature.TOL.Name IsNot Nothing Then
                        res = Me.CSVFeature.TOL
                    End If
                End If
                Return res
            End Get
            Set(value As CSV_TOL)
                Me.CSVFeature.TOL = value
                OnPropertyChanged("TolItem_5")
            End Set
        End Property
#End Region

#Region "MST - MST MSTName"
        Public ReadOnly Property MSTName As String
            Get
                Return _CSVFeature.MSTName
            End Get
        End Property
#End Region

#Region "Thickness of a feature"

        ''' <summary>
        ''' Thickness is kept as the model's string; no numeric conversion happens here.
        ''' </summary>
        Public Property Thick As String
            Get
                Return _CSVFeature.Thick
            End Get
            Set(value As String)
                _CSVFeature.Thick = value
                OnPropertyChanged("Thick")
            End Set
        End Property
#End Region

#Region "IsMarkedForWriteIt"

        ''' <summary>
        ''' Overrides the base feature view model, so code holding a ViewModelBase_Feature reads and
        ''' writes the model's flag. Every set notifies, even when the value is unchanged.
        ''' </summary>
        Public Overrides Property IsMarkedForWriteIt As Boolean
            Get
                Return _CSVFeature.IsMarkedForWriteIt
            End Get
            Set(value As Boolean)
                _CSVFeature.IsMarkedForWriteIt = value
                OnPropertyChanged("IsMarkedForWriteIt")
            End Set
        End Property

        Property IsDeletionCandidate As Boolean Implements IViewModel_CSVFeature.IsDeletionCandidate
            Get
                Return _CSVFeature.IsDeletionCandidate
            End Get
            Set(value As Boolean)
                _CSVFeature.IsDeletionCandidate = value
                OnPropertyChanged("IsDeletionCandidate")
            End Set
        End Property
#End Region

#Region "IsAlreadyPresentInPP"

        Public Overrides Property IsAlreadyPresentInPP As Boolean Implements IViewModel_CSVFeature.IsAlreadyPresentInPP
            Get
                Return _CSVFeature.IsAlreadyPresentInPP
            End Get
            Set(value As Boolean)
                ' A value is stored and announced only when it differs, so setting the same value
                ' repeatedly raises no events.
                If Not _CSVFeature.IsAlreadyPresentInPP = value Then
                    _CSVFeature.IsAlreadyPresentInPP = value

                    ' IsCanBeWrittenToPCD is derived from this flag and has no setter, so its
                    ' notification is raised here. Both notifications come after the model is
                    ' updated, so handlers read the new value.
                    OnPropertyChanged("IsCanBeWrittenToPCD")
                    OnPropertyChanged("IsAlreadyPresentInPP")
                End If

            End Set
        End Property

        ''' <summary>
        ''' Three states: True, False, or Nothing when no comparison result has been stored. The
        ''' value lives in a field of this view model, not in the model.
        ''' </summary>
        Public Property IsFeatureVektorGleichDurchzugsVektor As Boolean?
            Get
                Return _IsFeatureVektorGleichDurchzugsVektor
            End Get
            Set(value As Boolean?)
                _IsFeatureVektorGleichDurchzugsVektor = value
                OnPropertyChanged("IsFeatureVektorGleichDurchzugsVektor")
            End Set
        End Property

        ''' <summary>
        ''' Unlike IsAlreadyPresentInPP, this setter stores and notifies on every call, whether or
        ''' not the value changed.
        ''' </summary>
        Public Overrides Property IsAlreadyPresentPartially As Boolean Implements IViewModel_CSVFeature.IsAlreadyPresentPartially
            Get
                Return _CSVFeature.IsAlreadyPresentPartially
            End Get
            Set(value As Boolean)
                _CSVFeature.IsAlreadyPresentPartially = value
                OnPropertyChanged("IsAlreadyPresentPartially")
            End Set
        End Property

        Public ReadOnly Property IsCanBeWrittenToPCD As Boolean
            Get
                ' The result is exactly IsAlreadyPresentInPP: True when the feature is already
                ' present in the PP, False otherwise.
                If Not IsAlreadyPresentInPP Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        Public ReadOnly Property IsMeasureableFromMSTParameters As Boolean

            Get
                ' Returns False instead of throwing when there is no model.
                If Me.CSVFeature IsNot Nothing Then
                    Return Me.CSVFeature.IsMeasureableFromMSTParameters
                Else
                    Return False
                End If
            End Get

        End Property
#End Region ' IsAlreadyPresentInPP

        ''' <summary>
        ''' IsNormteilMissing is stored in the model, while IsNormteilTypNotSupported below is held
        ''' in a field of this view model.
        ''' </summary>
        Public Property IsNormteilMissing As Boolean
            Get
                Return _CSVFeature.IsNormteilMissing
            End Get
            Set(value As Boolean)
                _CSVFeature.IsNormteilMissing = value
                OnPropertyChanged("IsNormteilMissing")
            End Set
        End Property

        Public Property IsNormteilTypNotSupported As Boolean
            Get
                Return _IsNormteilTypNotSupported
            End Get
            Set(value As Boolean)
                _IsNormteilTypNotSupported = value
                OnPropertyChanged("IsNormteilTypNotSupported")
            End Set
        End Property


        Public ReadOnly Property IsFeatureSupported As Boolean
            Get
                Return _CSVFeature.IsFeatureSupported
            End Get
        End Property

        Public ReadOnly Property IsMeasureableWithNormteil As Boolean
            Get
                Return _CSVFeature.IsMeasureableWithNormteil
            End Get
        End Property

        ''' <summary>
        ''' The interface member is spelled IsIncompletlyDefined while the model property is
        ''' IsIncompletelyDefined. The setter raises both names so listeners using either spelling
        ''' refresh. IsChangeFeature sets this to False whenever it is switched on.
        ''' </summary>
        Property IsIncompletlyDefined As Boolean Implements IViewModel_CSVFeature.IsIncompletlyDefined
            Get
                Return _CSVFeature.IsIncompletelyDefined
            End Get
            Set(value As Boolean)
                _CSVFeature.IsIncompletelyDefined = value
                OnPropertyChanged("IsIncompletelyDefined")
                OnPropertyChanged("IsIncompletlyDefined")
            End Set
        End Property

        Public ReadOnly Property IsMappedFully As Boolean
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IsReadyForESFMatchCADUpdate As Boolean
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IsSkippedForChangeManagement As Boolean
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IsNotChangeManagementSupported As Boolean
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property StatusEinstellpunktView As ViewModel_StatusEinstellpunkt
            Get
                Return Nothing
            End Get
        End Property


        ''' <summary>
        ''' IsPresentInAttachedPP, IsSelectableByUser, IsSelectedItem, IsToolkitInPP and IDFullName
        ''' are kept in fields of this class rather than in _CSVFeature, so the model does not carry
        ''' them. Each set notifies unconditionally.
        ''' </summary>
        Public Property IsPresentInAttachedPP As Boolean
            Get
                Return _IsPresentInAttachedPP
            End Get
            Set(value As Boolean)
                _IsPresentInAttachedPP = value
                Me.OnPropertyChanged("IsPresentInAttachedPP")
            End Set
        End Property
        Public Property IsSelectableByUser As Boolean
            Get
                Return _IsSelectableByUser
            End Get
            Set(value As Boolean)
                _IsSelectableByUser = value
                OnPropertyChanged("IsSelectableByUser")
            End Set
        End Property
        Public Property IsSelectedItem As Boolean
            Get
                Return _IsSelectedItem
            End Get
            Set(value As Boolean)
                _IsSelectedItem = value
                OnPropertyChanged("IsSelectedItem")
            End Set
        End Property

        Public Property IsToolkitInPP As Boolean
            Get
                Return _IsToolkitInPP
            End Get
            Set(value As Boolean)
                _IsToolkitInPP = value
                OnPropertyChanged("IsToolkitInPP")
            End Set
        End Property

        Property IDFullName As String
            Get
                Return _IDFullName
            End Get
            Set(value As String)
                _IDFullName = value
                OnPropertyChanged("IDFullName")
            End Set
        End Property
        ''' <summary>
        ''' Only the flag is stored; setting it does not swap any flipped or unflipped vector
        ''' component here.
        ''' </summary>
        Public Property IsMarkedForFlipVector As Boolean
            Get
                Return _CSVFeature.IsMarkedForFlipVector
            End Get
            Set(value As Boolean)
                _CSVFeature.IsMarkedForFlipVector = value
                OnPropertyChanged("IsMarkedForFlipVector")
            End Set
        End Property

        ''' <summary>
        ''' The IsChangeFeature setter also reaches this OPR object and copies the change flag into
        ''' it when the two differ.
        ''' </summary>
        Public Property OPR As CSV_OPR
            Get
                Return _CSVFeature.OPR
            End Get
            Set(value As CSV_OPR)
                _CSVFeature.OPR = value
                OnPropertyChanged("OPR")
            End Set
        End Property

#Region "Measurement Reference ID "

        Public ReadOnly Property ID_TELRILIN_MEASURE_REF As String Implements IViewModel_CSVFeature.ID_TELRILIN_MEASURE_REF
            ''' <summary>
            ''' Retrieves a common name measurement reference. For each OEM a suitabe entry is taken accordingly
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Get


                ' The role name depends on the company. BMW, VW and AUDI read TELRILIN_MEASURE_REF, and
                ' FORDR06 reads LANROMEX_RMEAS. Any other company, or a missing MST, gives "".
                If Me.CSVFeature.MST IsNot Nothing Then
                    Select Case Me.CSVFeature.CSVSettings.Firma

                        Case ENUM_COMPANIES.BMW
                            Return Me.CSVFeature.MST.FindParamValueByRolename("TELRILIN_MEASURE_REF")

                        Case ENUM_COMPANIES.FORDR06
                            Return Me.CSVFeature.MST.FindParamValueByRolename("LANROMEX_RMEAS")

                        Case ENUM_COMPANIES.VW
                            Return Me.CSVFeature.MST.FindParamValueByRolename("TELRILIN_MEASURE_REF")

                        Case ENUM_COMPANIES.AUDI
                            Return Me.CSVFeature.MST.FindParamValueByRolename("TELRILIN_MEASURE_REF")

                    End Select
                End If
                Return String.Empty
            End Get

        End Property
#End Region

#Region "Set-ID"

        Public Property SetID As String Implements IViewModel_CSVFeature.SetID
            Get
                ' The getter tolerates a missing model or parent set and returns Nothing in that
                ' case.
                If _CSVFeature IsNot Nothing AndAlso _CSVFeature.ParentCSV_SET IsNot Nothing Then
                    Return _CSVFeature.ParentCSV_SET.Name
                Else
                    Return Nothing
                End If
            End Get
            Set(value As String)
                ' The setter renames the parent set object itself, so every feature that refers to
                ' the same set sees the new name. It dereferences ParentCSV_SET without the
                ' getter's check and raises no notification.
                _CSVFeature.ParentCSV_SET.Name = value
            End Set
        End Property

        Public ReadOnly Property Alignment_ID As String Implements IViewModel_CSVFeature.Alignment_ID
            Get
                Return _CSVFeature.Alignment_ID
            End Get
        End Property

#End Region

#Region "IsFoundInPPButNotPresentInCSVList"
        ''' <summary>
        ''' Retrieves true, if measurement reference belongs to a feature which is found in Pp but not or partial depicted by CSV list
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsFoundInPPButNotPresentInCSVList As Boolean Implements IViewModel_CSVFeature.IsFoundInPPButNotPresentInCSVList
            Get
                Return _CSVFeature.IsFoundInPPButNotPresentInCSVList
            End Get
            Set(value As Boolean)
                _CSVFeature.IsFoundInPPButNotPresentInCSVList = value
                OnPropertyChanged("IsFoundInPPButNotPresentInCSVList")

            End Set
        End Property

#End Region

        ''' <summary>
        ''' ToolKitID and IsDuplicateFeature are fields of this view model, not model values, and
        ''' notify on every set.
        ''' </summary>
        Public Property ToolKitID As String
            Get
                Return _ToolKitID
            End Get
            Set(value As String)
                _ToolKitID = value
                OnPropertyChanged("ToolKitID")
            End Set
        End Property

        Public Property IsDuplicateFeature As Boolean
            Get
                Return _IsDuplicateFeature
            End Get
            Set(value As Boolean)
                _IsDuplicateFeature = value
                OnPropertyChanged("IsDuplicateFeature")
            End Set
        End Property

#Region "IsMarkedToReplaceWithATKFeature"


        ''' <summary>
        ''' Model-backed flag exposed through IViewModel_CSVFeature; it notifies on every set.
        ''' IsMeasuredAsLaserFeature below follows the same pattern.
        ''' </summary>
        Public Property IsMarkedToReplaceWithATKFeature As Boolean Implements IViewModel_CSVFeature.IsMarkedToReplaceWithATKFeature
            Get
                Return _CSVFeature.IsMarkedToReplaceWithATKFeature
            End Get
            Set(value As Boolean)
                _CSVFeature.IsMarkedToReplaceWithATKFeature = value

                OnPropertyChanged("IsMarkedToReplaceWithATKFeature")
            End Set
        End Property
#End Region

#Region "IsMeasuredAsLaserFeature"


        Public Property IsMeasuredAsLaserFeature As Boolean Implements IViewModel_CSVFeature.IsMeasuredAsLaserFeature
            Get
                Return _CSVFeature.IsMeasuredAsLaserFeature
            End Get
            Set(value As Boolean)
                _CSVFeature.IsMeasuredAsLaserFeature = value

                OnPropertyChanged("IsMeasuredAsLaserFeature")
            End Set
        End Property
#End Region


#Region "IsChangeFeature"

        ''' <summary>
        ''' IsChangeFeature marks the feature for change management and keeps two other objects in
        ''' step with it: the linked feature-or-OPR view model and the model's OPR. The
        ''' isInternalChange field guards against re-entry. While it is True, this setter and the
        ''' coordinate reason setters of this instance return immediately.
        ''' </summary>
        Public Property IsChangeFeature As Boolean Implements IViewModel_CSVFeature.IsChangeFeature
            Get
                Return _CSVFeature.IsChangeFeature
            End Get
            Set(value As Boolean)

                'Wert wird von PRoperty IsChangeFeture fuer ReferencedPLane (Bezugsebene) aufgerufen - Die Prop LastMessage muss auch entsprechnend anders geschrie<bn werden
                If Me.isInternalChange Then

                    ' A set that arrives while this instance is already propagating a change is
                    ' dropped. This stops VM_FeatOrOPR from echoing the value back into this
                    ' setter.
                    Return

                End If

                ' When the value is unchanged, nothing happens, not even a notification.
                If _CSVFeature.IsChangeFeature <> value Then
                    ' The guard is set before the model and the linked objects are written and
                    ' cleared only after both. Any re-entry during propagation therefore hits the
                    ' early return above.
                    Me.isInternalChange = True
                    ' The model is written first. Then the same value goes to the linked view
                    ' model, if it is present in the PP and differs, and to the model's OPR, if it
                    ' differs.
                    _CSVFeature.IsChangeFeature = value

                    'Child Property
                    If Me.VM_FeatOrOPR IsNot Nothing AndAlso Me.VM_FeatOrOPR.IsAlreadyPresentInPP = True AndAlso Me.VM_FeatOrOPR.IsChangeFeature <> value Then

                        'Wert wird von PRoperty IsChangeFeture fuer ReferencedPLane (Bezugsebene) aufgerufen - Die Prop LastMessage muss auch entsprechnend anders geschrie<bn werden
                        Me.VM_FeatOrOPR.IsChangeFeature = value

                    End If

                    If _CSVFeature.OPR IsNot Nothing AndAlso _CSVFeature.OPR.IsChangeFeature <> value Then
                        _CSVFeature.OPR.IsChangeFeature = value
                    End If

                    ' The guard is cleared before the follow-up steps, so the IsIncompletlyDefined
                    ' setter and the event handlers below run with the guard down. They may set
                    ' change properties on this instance.
                    Me.isInternalChange = False

                    ' Only switching on has side effects: it clears the incomplete-definition
                    ' flag, raising its two notifications, and raises
                    ' IsChangeOnICSVFeaturePresenterEvent with this instance. Switching off does
                    ' neither.
                    If value Then
                        IsIncompletlyDefined = False
                        RaiseEvent IsChangeOnICSVFeaturePresenterEvent(Me, New IsChangeCSVFeaturePresenterEventArgs(Me))

                    End If

                    ' The IsChangeFeature notification comes last, after any event handlers have
                    ' run.
                    OnPropertyChanged("IsChangeFeature")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Writes go through SetPropertyState with the property name and value, while reads come
        ''' straight from the model. IsChangeOn_ReferencedPlane, IsChangeOn_DimensionID and
        ''' IsChangeOn_Normteil use the same pair.
        ''' </summary>
        Property IsChangeOn_ID As Boolean
            Get
                Return _CSVFeature.IsChangeOn_ID
            End Get
            Set(value As Boolean)
                SetPropertyState("IsChangeOn_ID", value)

            End Set
        End Property

        Property IsChangeOn_ReferencedPlane As Boolean
            Get
                Return _CSVFeature.IsChangeOn_ReferencedPlane
            End Get
            Set(value As Boolean)
                SetPropertyState("IsChangeOn_ReferencedPlane", value)
            End Set
        End Property


        ''' <summary>
        ''' Unlike the neighbouring change flags, the XYZ and IJK change flags are held in fields of
        ''' this view model and set directly.
        ''' </summary>
        Public Property IsChangeOn_XYZFeature As Boolean Implements IViewModel_CSVFeature.IsChangeOn_XYZFeature
            Get
                Return _IsChangeOnFeature_XYZ
            End Get
            Set(value As Boolean)
                _IsChangeOnFeature_XYZ = value
                OnPropertyChanged("IsChangeOn_XYZFeature")
            End Set
        End Property


        Public Property IsChangeOn_IJKFeature As Boolean Implements IViewModel_CSVFeature.IsChangeOn_IJKFeature
            Get
                Return _IsChangeOn_IJKFeature
            End Get
            Set(value As Boolean)
                _IsChangeOn_IJKFeature = value
                OnPropertyChanged("IsChangeOn_IJKFeature")
            End Set
        End Property

        Public Property IsChangeOn_DimensionID As Boolean
            Get
                Return _CSVFeature.IsChangeOn_DimensionID
            End Get
            Set(value As Boolean)
                SetPropertyState("IsChangeOn_DimensionID", value)
            End Set
        End Property

        Public Property IsChangeOn_ID_Reason As String
            Get
                ' The reasons are stored as a list in the model and shown as one text with one
                ' entry per line. Example: after setting "moved" and then "renamed", the getter
                ' returns "moved", a newline, "renamed". An empty list gives String.Empty.
                Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_ID_Reason)

            End Get
            Set(value As String)
                ' A null or empty value is the only way to remove reasons, and it clears them all.
                ' Any other value is appended, so setting the same text twice stores it twice.
                If String.IsNullOrEmpty(value) Then
                    _CSVFeature.IsChangeOn_ID_Reason.Clear()
                Else
                    _CSVFeature.IsChangeOn_ID_Reason.Add(value)

                End If

                ' This setter has no isInternalChange guard and forwards the text nowhere, unlike
                ' the coordinate reason setters below.
                OnPropertyChanged("IsChangeOn_ID_Reason")
            End Set
        End Property

        Public Property IsChangeOn_InternalRMEASFeatureID_Reason As String
            Get
                ' A plain string, not a list: a set replaces the previous text and raises no
                ' notification.
                Return _CSVFeature.IsChangeOn_InternalRMEASFeatureID_Reason
            End Get
            Set(value As String)
                _CSVFeature.IsChangeOn_InternalRMEASFeatureID_Reason = value

            End Set
        End Property

        Public Property IsChangeOn_Normteil As Boolean
            Get
                Return _CSVFeature.IsChangeOn_Normteil
            End Get
            Set(value As Boolean)
                SetPropertyState("IsChangeOn_Normteil", value)
            End Set
        End Property

#Region "IsChangeOn_X_Reason"


        Public Property IsChangeOn_X_Reason As String
            Get

                ' The X change reason uses the same list-backed join and append-or-clear scheme as
                ' IsChangeOn_ID_Reason. It adds the isInternalChange guard and forwarding to the
                ' linked change view model.
                Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_X_Reason)

            End Get
            Set(value As String)

                'Wert wird von PRoperty IsChangeFeture fuer ReferencedPLane (Bezugsebene) aufgerufen - Die Prop LastMessage muss auch entsprechnend anders geschrie<bn werden
                If Me.isInternalChange Then

                    ' The value is dropped while the guard is up. That happens, for example, while
                    ' IsChangeFeature on this instance is propagating, or when the forwarded set
                    ' below calls back into this property.
                    Return

                End If
                ' The guard is set before forwarding. If the linked VM_IsChangeFeature sets the
                ' reason back on this instance, that call returns early instead of appending the
                ' text a second time.
                Me.isInternalChange = True
                If String.IsNullOrEmpty(value) Then
                    ' Clearing is local: the linked view model is not told to clear its reasons.
                    _CSVFeature.IsChangeOn_X_Reason.Clear()
                Else
                    _CSVFeature.IsChangeOn_X_Reason.Add(value)
                    ' Only appended values are forwarded, and only when both VM_BMWIppProperties
                    ' and its VM_IsChangeFeature exist.
                    If Not VM_BMWIppProperties Is Nothing AndAlso Not VM_BMWIppProperties.VM_IsChangeFeature Is Nothing Then
                        VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_X_Reason = value
                    End If

                End If
                Me.isInternalChange = False

                ' Raised after every accepted set, including a clear of an already empty list.
                OnPropertyChanged("IsChangeOn_X_Reason")
            End Set
        End Property
#End Region

#Region "IsChangeOn_Y_Reason"

        ''' <summary>
        ''' Feature / Px = Py 100 / 200 -> 30 / 200 
        ''' This Y Coordinate is changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Public Property IsChangeOn_Y_Reason As String
            Get
                ' Joined the same way as the X reasons: one stored entry per line, String.Empty
                ' when none are stored.
                Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_Y_Reason)

            End Get
            Set(value As String)
                'Wert wird von PRoperty IsChangeFeture fuer ReferencedPLane (Bezugsebene) aufgerufen - Die Prop LastMessage muss auch entsprechnend anders geschrie<bn werden
                If Me.isInternalChange Then

                    Return

                End If

                ' Same guard, append-or-clear and forwarding sequence as IsChangeOn_X_Reason,
                ' applied to the Y reason list.
                Me.isInternalChange = True
                If String.IsNullOrEmpty(value) Then
                    _CSVFeature.IsChangeOn_Y_Reason.Clear()
                Else
                    _CSVFeature.IsChangeOn_Y_Reason.Add(value)
                    If Not VM_BMWIppProperties Is Nothing AndAlso Not VM_BMWIppProperties.VM_IsChangeFeature Is Nothing Then
                        VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_Y_Reason = value
                    End If

                End If
                Me.isInternalChange = False
                OnPropertyChanged("IsChangeOn_Y_Reason")
            End Set
        End Property

#End Region

#Region "IsChangeOn_Z_Reason"
        ''' <summary>
        ''' Feature / Px = Pz 100 / 200 -> 30 / 200
        ''' This Z Coordinate is changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Public Property IsChangeOn_Z_Reason As String
            Get

                Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_Z_Reason)

            End Get
            Set(value As String)

                'Wert wird von PRoperty IsChangeFeture fuer ReferencedPLane (Bezugsebene) aufgerufen - Die Prop LastMessage muss auch entsprechnend anders geschrie<bn werden
                If Me.isInternalChange Then
                    Return

                End If

                ' Same guard, append-or-clear and forwarding sequence as IsChangeOn_X_Reason,
                ' applied to the Z reason list.
                Me.isInternalChange = True
                If String.IsNullOrEmpty(value) Then
                    _CSVFeature.IsChangeOn_Z_Reason.Clear()
                Else
                    _CSVFeature.IsChangeOn_Z_Reason.Add(value)
                    If Not VM_BMWIppProperties Is Nothing AndAlso Not VM_BMWIppProperties.VM_IsChangeFeature Is Nothing Then
                        VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_Z_Reason = value
                    End If

                End If
                Me.isInternalChange = False
                OnPropertyChanged("IsChangeOn_Z_Reason")
            End Set
        End Property

#End Region

#Region "IsChangeOn_I_Reason"
        ''' <summary>
        ''' Feature / Px = Py 100 / 200 -> 30 / 200
        ''' This X Coordinate is changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Public Property IsChangeOn_I_Reason As String
            Get

                Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_I_Reason)

            End Get
            Set(value As String)
                'Wert wird von PRoperty IsChangeFeture fuer ReferencedPLane (Bezugsebene) aufgerufen - Die Prop LastMessage muss auch entsprechnend anders geschrie<bn werden
                If Me.isInternalChange Then

                    Return

                End If

                Me.isInternalChange = True
                If String.IsNullOrEmpty(value) Then
                    _CSVFeature.IsChangeOn_I_Reason.Clear()
                Else
                    _CSVFeature.IsChangeOn_I_Reason.Add(value)
                    If Not VM_BMWIppProperties Is Nothing AndAlso Not VM_BMWIppProperties.VM_IsChangeFeature Is Nothing Then
                        VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_I_Reason = value
                    End If

                End If
                Me.isInternalChange = False
                OnPropertyChanged("IsChangeOn_I_Reason")
            End Set
        End Property

#End Region

#Region "IsChangeOn_J_Reason"
        ''' <summary>
        ''' Feature / Px = Py 100 / 200 -> 30 / 200
        ''' This X Coordinate is changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Public Property IsChangeOn_J_Reason As String
            Get

                Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_J_Reason)
            End Get
            Set(value As String)

                'Wert wird von PRoperty IsChangeFeture fuer ReferencedPLane (Bezugsebene) aufgerufen - Die Prop LastMessage muss auch entsprechnend anders geschrie<bn werden
                If Me.isInternalChange Then

                    Return

                End If
                ' Same sequence as the X reason, for the J direction component. A value set while
                ' the guard is up is lost, not queued.
                Me.isInternalChange = True
                If String.IsNullOrEmpty(value) Then
                    _CSVFeature.IsChangeOn_J_Reason.Clear()
                Else
                    _CSVFeature.IsChangeOn_J_Reason.Add(value)
                    If Not VM_BMWIppProperties Is Nothing AndAlso Not VM_BMWIppProperties.VM_IsChangeFeature Is Nothing Then
                        VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_J_Reason = value
                    End If

                End If
                Me.isInternalChange = False
                OnPropertyChanged("IsChangeOn_J_Reason")
            End Set
        End Property

#End Region

#Region "IsChangeOn_K_Reason"
        ''' <summary>
        ''' Feature / Px = Py 100 / 200 -> 30 / 200
        ''' This X Coordinate is changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Public Property IsChangeOn_K_Reason As String
            Get
                Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_K_Reason)

            End Get
            Set(value As String)

                'Wert wird von PRoperty IsChangeFeture fuer ReferencedPLane (Bezugsebene) aufgerufen - Die Prop LastMessage muss auch entsprechnend anders geschrie<bn werden
                If Me.isInternalChange Then

                    Return

                End If

                ' Same sequence as the X reason, for the K direction component. Clearing empties
                ' only this model's list.
                Me.isInternalChange = True
                If String.IsNullOrEmpty(value) Then
                    _CSVFeature.IsChangeOn_K_Reason.Clear()
                Else
                    _CSVFeature.IsChangeOn_K_Reason.Add(value)
                    If Not VM_BMWIppProperties Is Nothing AndAlso Not VM_BMWIppProperties.VM_IsChangeFeature Is Nothing Then
                        VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_K_Reason = value
                    End If

                End If
                Me.isInternalChange = False
                OnPropertyChanged("IsChangeOn_K_Reason")
            End Set
        End Property

#End Region

#Region "IsChangeOn_I1_Reason"
        ''' <summary>
        ''' Feature / Px = Py 100 / 200 -> 30 / 200
        ''' This I1 Coordinate is changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_I1_Reason As String
            Get

                Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_I1_Reason)
            End Get
            Set(value As String)

                'Wert wird von PRoperty IsChangeFeture fuer ReferencedPLane (Bezugsebene) aufgerufen - Die Prop LastMessage muss auch entsprechnend anders geschrie<bn werden
                If Me.isInternalChange Then

                    Return

                End If

                ' Same sequence as the X reason, for the I1 component of the first direction
                ' vector.
                Me.isInternalChange = True
                If String.IsNullOrEmpty(value) Then
                    _CSVFeature.IsChangeOn_I1_Reason.Clear()
                Else
                    _CSVFeature.IsChangeOn_I1_Reason.Add(value)
                    If Not VM_BMWIppProperties Is Nothing AndAlso Not VM_BMWIppProperties.VM_IsChangeFeature Is Nothing Then
                        VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_I1_Reason = value
                    End If

                End If
                Me.isInternalChange = False
                OnPropertyChanged("IsChangeOn_I1_Reason")
            End Set
        End Property

#End Region

#Region "IsChangeOn_J1_Reason"
        ''' <summary>
        ''' Feature / Px = Py 100 / 200 -> 30 / 200
        ''' This J1 Coordinate is changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_J1_Reason As String
            Get

                Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_J1_Reason)

            End Get
            Set(value As String)

                'Wert wird von PRoperty IsChangeFeture fuer ReferencedPLane (Bezugsebene) aufgerufen - Die Prop LastMessage muss auch entsprechnend anders geschrie<bn werden
                If Me.isInternalChange Then

                    Return

                End If

                ' Same sequence as the X reason, for the J1 component. No K1 reason counterpart is
                ' defined alongside it.
                Me.isInternalChange = True
                If String.IsNullOrEmpty(value) Then
                    _CSVFeature.IsChangeOn_J1_Reason.Clear()
                Else
                    _CSVFeature.IsChangeOn_J1_Reason.Add(value)
                    If Not VM_BMWIppProperties Is Nothing AndAlso Not VM_BMWIppProperties.VM_IsChangeFeature Is Nothing Then
                        VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_J1_Reason = value
                    End If

                End If
                Me.isInternalChange = False
                OnPropertyChanged("IsChangeOn_J1_Reason")
            End Set
        End Property

#End Region


#End Region 'Change Management

#End Region 'Properties

    End Class

End Namespace
