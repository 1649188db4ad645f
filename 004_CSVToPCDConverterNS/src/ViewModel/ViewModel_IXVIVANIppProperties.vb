' Builds the WPF view model behind a feature's IPE property view: type, comment, origin point,
' main and additional axes, output control, attribute flags, and nine characteristic rows. The
' second constructor reads all of these from the feature's import dictionary and attributes. For
' each characteristic it creates a nested view model, which reads its own nominal and tolerances,
' decides whether it is visible and mandatory, and relabels its axis letter by feature type.
' Status view, texts, image and settings are not stored here but forwarded from the owning
' ViewModel_CSVFeature. Option Compare Text makes every string comparison here case-insensitive,
' including each Select Case.
Option Compare Text

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports Common.MeasuredFeatureProperties.ProcessPCDCommands
Imports Common.ProcessThePPCommands
Imports Common.WpfCustomControlLib
Imports CSVConverter.Viewmodel.Base
Imports CSVConverter.Viewmodel.Interfaces
Imports CSVToPCDConverter_NS.Common
Imports CSVToPCDConverter_NS.View
Imports ValueAreaControlLib
Imports Common.CommonEnumerations

Namespace ViewModel
''' <summary>
''' Property view model for one imported feature. Most setters notify through the OnPropertyChanged
''' inherited from ViewModelBase_TreeView. VM_CSVFeature, CSVFeature and Localize are the exceptions
''' and raise nothing.
''' </summary>
Public Class ViewModel_IXVIVANIppProperties
    Inherits ViewModelBase_TreeView
    Implements IViewModel_FeatureProperties

    ''' <summary>
    ''' Used as the caption prefix of warning message boxes, including those from the nested class's
    ''' Initialize_AxisLetter, so errors there also show this outer class name.
    ''' </summary>
    Const ConstClassName = "ViewModel_IXVIVANIppProperties"

    Private ReadOnly CSVFeaturePresenter As ViewModel_CSVFeature

#Region " Constructors "
    ''' <summary>
    ''' Parameterless constructor for the XAML designer. Outside design mode it sets nothing, so
    ''' strings stay Nothing, flags stay False and every characteristic slot stays Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Dim sProcedure As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")

        Try
            ' A throwaway DependencyObject is enough here, because the design-mode flag is
            ' inherited and resolves the same for any new object.
            If DesignerProperties.GetIsInDesignMode(New DependencyObject()) Then
                ' Nehmen Sie hier Ihren benutzerdefinierten Code für den Designer auf
                FunctionalMeasureDescription = "Funktionale Messbeschreibung"
                Comment = "Dies ist ein Beispiel-Kommentar."

                ' Objekttyp
                MaterialThickness = "2.5"
                Type = "ABS"

                ' Punkt
                X = "123.45"
                Y = "67.89"
                Z = "10.11"

                ' Orientierung
                I = "1.0"
                J = "0.0"
                K = "0.0"
                I1 = "0.1"
                J1 = "0.2"
                K1 = "0.3"

                TouchDirection = "+X"
                Symmetry = True

                FunctionBereich = "Karosserie"
                IsFunctionCPK = True
                IsFunctionBodyInWhite = False
                IsFunctionAlignment = True
                IsFunctionInline = False
                IsFunctionProductionRun = True

                ' The object initializer goes through the nested parameterless constructor, so no
                ' dictionary lookup or axis relabelling runs. Only the X slot gets sample data.
                Characteristic_X = New ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic With
                {
                    .IXVIVANIppPropertiesView = Me,
                    .AxisLetter = "X",
                    .Characteristic = "123.45",
                    .LoTol = "-0.1",
                    .UpTol = "0.2",
                    .IsVisible = True,
                    .IsMandatory = True
                }
            End If
        Catch ex As Exception
            ' Errors are shown, not rethrown, so the designer keeps whatever sample values were
            ' set before the failure.
            CustomMessageBox.Show(ex.Message, sProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Runtime constructor. CurCSVFeature is never reassigned, so ByRef leaves the caller's
    ''' variable unchanged. On any exception the instance keeps whatever was filled in up to that
    ''' point.
    ''' </summary>
    Public Sub New(ByRef CurCSVFeature As Global.Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature, _ViewModel_CSVFeature As ViewModel_CSVFeature)
        MyBase.New()

        Try
            ' These three assignments must come before the characteristics are created, because
            ' each nested constructor reads CSVFeature and VM_CSVFeature back from this instance.
            CSVFeature = CurCSVFeature
            Localize = _ViewModel_CSVFeature.Localize
            VM_CSVFeature = _ViewModel_CSVFeature

            ' With no imported values the constructor stops here. VM_IsChangeFeature, Type, the
            ' coordinates and all nine characteristic slots then stay Nothing, and the attribute
            ' flags stay False.
            If CSVFeature.ImportDictionary Is Nothing OrElse CSVFeature.ImportDictionary.Count = 0 Then Return

            VM_IsChangeFeature = New ViewModel_IsChangeOnFeature(VM_CSVFeature)

            '' Objekttyp 
            'Bohrungsmessung = type c 
            'Bezugssystem = type b 
            'Flächenmessung = IllType F, Flächenpunkt = type p 
            'Kontrollmaß = type k 
            'Kreis = type c 
            'Winkel = type a 
            'Linienmessung = IllType L, Linienpunkt = type p 

            Type = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.Type")
            ' The upper-case key is tried only when the first lookup yields Nothing.
            If Type Is Nothing Then Type = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.TYPE")
            Comment = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.Comment.Text")
            ' Unlike the other values, Comment is normalised to an empty string, so a binding
            ' never receives Nothing for it.
            If Comment Is Nothing Then Comment = String.Empty

            '' Punkt
            X = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.Origin.X")
            Y = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.Origin.Y")
            Z = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.Origin.Z")

            '' Orientierung
            I = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.MainAxis.X")
            J = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.MainAxis.Y")
            K = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.MainAxis.Z")

            I1 = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.AdditionalAxis.1")
            J1 = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.AdditionalAxis.2")
            K1 = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.AdditionalAxis.3")

            '' Ausgabesteuerung
            'QC.GeoObjectDetail
            Ausgabesteuerung = CSVFeature.Get_ValueFromDictionaryIfKeyExist("QC.GeoObjectDetail")

            ' Characteristics
            Characteristic_X = New ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic(Me, "X")
            Characteristic_Y = New ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic(Me, "Y")
            Characteristic_Z = New ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic(Me, "Z")
            Characteristic_1 = New ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic(Me, "1")
            Characteristic_2 = New ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic(Me, "2")
            Characteristic_3 = New ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic(Me, "3")
            Characteristic_4 = New ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic(Me, "4")
            Characteristic_5 = New ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic(Me, "5")
            Characteristic_6 = New ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic(Me, "6")

            ' This loop can only switch rows on. For example, "X/Z/2" makes X, Z and 2 visible. A
            ' row already made visible by its own constructor stays visible even when it is not
            ' listed. Tokens are not trimmed, so " Y" matches no case and is ignored.
            If Ausgabesteuerung IsNot Nothing Then
                For Each _CharacteristicLetter In Ausgabesteuerung.Split("/"c)
                    Select Case _CharacteristicLetter
                        Case "X"
                            Characteristic_X.IsVisible = True
                        Case "Y"
                            Characteristic_Y.IsVisible = True
                        Case "Z"
                            Characteristic_Z.IsVisible = True
                        Case "1"
                            Characteristic_1.IsVisible = True
                        Case "2"
                            Characteristic_2.IsVisible = True
                        Case "3"
                            Characteristic_3.IsVisible = True
                        Case "4"
                            Characteristic_4.IsVisible = True
                        Case "5"
                            Characteristic_5.IsVisible = True
                        Case "6"
                            Characteristic_6.IsVisible = True
                    End Select
                Next
            End If

            ' The attribute values are copied once. The setters below store them locally and never
            ' write back into IXVIVANAttributes.
            If CSVFeature IsNot Nothing AndAlso CSVFeature.IXVIVANAttributes IsNot Nothing Then
                ' Attribute

                'DEVICEBARCODE 
                'DISPDEVDEFLELAH
                'DispDevicedeflelad

                TouchDirection = CSVFeature.IXVIVANAttributes.TouchDirection
                'ElementId.KOORD_SYS.TOUCH_DIR
                MaterialThickness = CSVFeature.IXVIVANAttributes.MaterialThickness
                IsFlipped = CSVFeature.IXVIVANAttributes.IsFlipped
                Symmetry = CSVFeature.IXVIVANAttributes.Symmetry
                FunctionalMeasureDescription = CSVFeature.IXVIVANAttributes.FunctionalMeasureDescription
                IsFunctionCPK = CSVFeature.IXVIVANAttributes.IsFunctionCPK
                IsFunctionBodyInWhite = CSVFeature.IXVIVANAttributes.IsFunctionBodyInWhite
                IsFunctionAlignment = CSVFeature.IXVIVANAttributes.IsFunctionAlignment
                IsFunctionInline = CSVFeature.IXVIVANAttributes.IsFunctionInline
                IsFunctionProductionRun = CSVFeature.IXVIVANAttributes.IsFunctionProductionRun
                FunctionBereich = CSVFeature.IXVIVANAttributes.FunctionBereich
            End If

            '' QualityCriteria
            CSVFeature.ProcessTOLItemIXVIVAN()

        Catch ex As Exception
            ' The feature name is appended so the warning identifies which imported feature failed
            ' to load.
            CustomMessageBox.Show(ex.Message & vbNewLine & vbNewLine & _CSVFeature.CSVFeatureName, "ViewModel_IXVIVANIppProperties - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region ' Constructors

#Region "Properties"
    ''' <summary>
    ''' Forwarded from the presenter on each read, so it needs VM_CSVFeature to be set. The runtime
    ''' constructor guarantees this; the designer constructor does not.
    ''' </summary>
    Public ReadOnly Property StatusView() As CSVFeatureStatusView Implements IViewModel_FeatureProperties.StatusView
        Get
            Return VM_CSVFeature.StatusView
        End Get
    End Property

    ''' <summary>
    ''' The CSV texts T1 to T3, forwarded to the presenter like StatusView.
    ''' </summary>
    Public ReadOnly Property T1 As String Implements IViewModel_FeatureProperties.T1
        Get
            Return VM_CSVFeature.T1
        End Get
    End Property
    Public ReadOnly Property T2 As String Implements IViewModel_FeatureProperties.T2
        Get
            Return VM_CSVFeature.T2
        End Get
    End Property
    Public ReadOnly Property T3 As String Implements IViewModel_FeatureProperties.T3
        Get
            Return VM_CSVFeature.T3
        End Get
    End Property

    ''' <summary>
    ''' Created only when the feature has imported values; otherwise it stays Nothing.
    ''' </summary>
    Public Property VM_IsChangeFeature() As ViewModel_IsChangeOnFeature
        Get
            Return _VM_IsChangeFeature
        End Get
        Set(value As ViewModel_IsChangeOnFeature)
            _VM_IsChangeFeature = value
            OnPropertyChanged("VM_IsChangeFeature")
        End Set
    End Property
    Protected _VM_IsChangeFeature As ViewModel_IsChangeOnFeature

    ''' <summary>
    ''' Back reference to the presenter that created this view model. Setting it raises no change
    ''' notification, so bindings on the values forwarded from it are not refreshed.
    ''' </summary>
    Public Property VM_CSVFeature() As ViewModel_CSVFeature
        Get
            Return _VM_CSVFeature
        End Get
        Set(value As ViewModel_CSVFeature)
            _VM_CSVFeature = value
        End Set
    End Property
    Protected _VM_CSVFeature As ViewModel_CSVFeature

    ''' <summary>
    ''' Walks presenter to collection, so both links must be non-Nothing when this is read.
    ''' </summary>
    Public ReadOnly Property VM_CSVFeatures() As ViewModel_CSVFeatures
        Get
            Return VM_CSVFeature.VM_CSVFeatures
        End Get
    End Property

    ''' <summary>
    ''' Walks two links, presenter then collection, to reach the shared settings.
    ''' </summary>
    Public ReadOnly Property VM_CSVSettings As ViewModel_Settings
        Get
            Return VM_CSVFeatures.VM_CSVSettings
        End Get
    End Property

    ''' <summary>
    ''' The imported feature whose dictionary and attributes feed every value here. Its setter
    ''' raises no notification.
    ''' </summary>
    Public Property CSVFeature() As Global.Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature
        Get
            Return _CSVFeature
        End Get
        Set(value As Global.Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature)
            _CSVFeature = value
        End Set
    End Property
    Protected _CSVFeature As Global.Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature

    ''' <summary>
    ''' Taken from the presenter in the runtime constructor and left Nothing by the designer
    ''' constructor.
    ''' </summary>
    Public Property Localize() As Global.Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
        Get
            Return _Localize
        End Get
        Set(value As Global.Common.Localization.CSVConverterView.ViewModel.LocalizeCSV)
            _Localize = value
        End Set
    End Property
    Protected _Localize As Global.Common.Localization.CSVConverterView.ViewModel.LocalizeCSV

#Region " Attribute "

    ''' <summary>
    ''' Filled from IXVIVANAttributes only when that object exists; otherwise it stays Nothing.
    ''' </summary>
    Public Property TouchDirection As String
        Get
            Return _TouchDirection
        End Get
        Set(value As String)
            _TouchDirection = value
            OnPropertyChanged("TouchDirection")
        End Set
    End Property
    Private _TouchDirection As String

    ''' <summary>
    ''' Kept as text exactly as delivered by the attributes; nothing here parses it.
    ''' </summary>
    Public Property MaterialThickness As String
        Get
            Return _MaterialThickness
        End Get
        Set(value As String)
            _MaterialThickness = value
            OnPropertyChanged("MaterialThickness")
        End Set
    End Property
    Private _MaterialThickness As String

    Public Property IsFlipped As Boolean
        Get
            Return _IsFlipped
        End Get
        Set(value As Boolean)
            _IsFlipped = value
            OnPropertyChanged("IsFlipped")
        End Set
    End Property
    Private _IsFlipped As Boolean

    Public Property Symmetry As Boolean
        Get
            Return _Symmetry
        End Get
        Set(value As Boolean)
            _Symmetry = value
            OnPropertyChanged("Symmetry")
        End Set
    End Property
    Private _Symmetry As Boolean

    Public Property FunctionalMeasureDescription As String
        Get
            Return _FunctionalMeasureDescription
        End Get
        Set(value As String)
            _FunctionalMeasureDescription = value
            OnPropertyChanged("FunctionalMeasureDescription")
        End Set
    End Property
    Private _FunctionalMeasureDescription As String

    Public Property IsFunctionCPK As Boolean
        Get
            Return _IsFunctionCPK
        End Get
        Set(value As Boolean)
            _IsFunctionCPK = value
            OnPropertyChanged("IsFunctionCPK")
        End Set
    End Property
    Private _IsFunctionCPK As Boolean

    Public Property IsFunctionBodyInWhite As Boolean
        Get
            Return _IsFunctionBodyInWhite
        End Get
        Set(value As Boolean)
            _IsFunctionBodyInWhite = value
            OnPropertyChanged("IsFunctionBodyInWhite")
        End Set
    End Property
    Private _IsFunctionBodyInWhite As Boolean

    Public Property IsFunctionAlignment As Boolean
        Get
            Return _IsFunctionAlignment
        End Get
        Set(value As Boolean)
            _IsFunctionAlignment = value
            OnPropertyChanged("IsFunctionAlignment")
        End Set
    End Property
    Private _IsFunctionAlignment As Boolean

    Public Property IsFunctionInline As Boolean
        Get
            Return _IsFunctionInline
        End Get
        Set(value As Boolean)
            _IsFunctionInline = value
            OnPropertyChanged("IsFunctionInline")
        End Set
    End Property
    Private _IsFunctionInline As Boolean

    Public Property IsFunctionProductionRun As Boolean
        Get
            Return _IsFunctionProductionRun
        End Get
        Set(value As Boolean)
            _IsFunctionProductionRun = value
            OnPropertyChanged("IsFunctionProductionRun")
        End Set
    End Property
    Private _IsFunctionProductionRun As Boolean

    Public Property FunctionBereich As String
        Get
            Return _FunctionBereich
        End Get
        Set(value As String)
            _FunctionBereich = value
            OnPropertyChanged("FunctionBereich")
        End Set
    End Property
    Private _FunctionBereich As String

#End Region ' Attribute

    ''' <summary>
    ''' Raw text of the IPE.Origin.X value. The nested X row reads the same key again but formats it
    ''' for its nominal.
    ''' </summary>
    Public Property X As String Implements IViewModel_FeatureProperties.X
        Get
            Return _X
        End Get
        Set(value As String)
            _X = value
            OnPropertyChanged("X")
        End Set
    End Property
    Private _X As String
    Public Property Y As String Implements IViewModel_FeatureProperties.Y
        Get
            Return _Y
        End Get
        Set(value As String)
            _Y = value
            OnPropertyChanged("Y")
        End Set
    End Property
    Private _Y As String
    Public Property Z As String Implements IViewModel_FeatureProperties.Z
        Get
            Return _Z
        End Get
        Set(value As String)
            _Z = value
            OnPropertyChanged("Z")
        End Set
    End Property
    Private _Z As String

    ''' <summary>
    ''' I, J and K hold the main axis components from IPE.MainAxis.X, .Y and .Z as unparsed strings.
    ''' </summary>
    Public Property I As String Implements IViewModel_FeatureProperties.I
        Get
            Return _I
        End Get
        Set(value As String)
            _I = value
            OnPropertyChanged("I")
        End Set
    End Property
    Protected _I As String
    Public Property J As String Implements IViewModel_FeatureProperties.J
        Get
            Return _J
        End Get
        Set(value As String)
            _J = value
            OnPropertyChanged("J")
        End Set
    End Property
    Protected _J As String
    Public Property K As String Implements IViewModel_FeatureProperties.K
        Get
            Return _K
        End Get
        Set(value As String)
            _K = value
            OnPropertyChanged("K")
        End Set
    End Property
    Protected _K As String
    ''' <summary>
    ''' I1, J1 and K1 come from IPE.AdditionalAxis.1 to .3 as unparsed strings.
    ''' </summary>
    Public Property I1 As String Implements IViewModel_FeatureProperties.I1
        Get
            Return _I1
        End Get
        Set(value As String)
            _I1 = value
            OnPropertyChanged("I1")
        End Set
    End Property
    Protected _I1 As String
    Public Property J1 As String Implements IViewModel_FeatureProperties.J1
        Get
            Return _J1
        End Get
        Set(value As String)
            _J1 = value
            OnPropertyChanged("J1")
        End Set
    End Property
    Protected _J1 As String
    Public Property K1 As String Implements IViewModel_FeatureProperties.K1
        Get
            Return _K1
        End Get
        Set(value As String)
            _K1 = value
            OnPropertyChanged("K1")
        End Set
    End Property
    Protected _K1 As String

    ' Punkt QuerSchnitt
    Public ReadOnly Property ImageSource As BitmapSource
        Get
            ' Returns Nothing when no presenter is attached. This property never raises a change
            ' notification, so a changed presenter image shows only when the binding re-reads it.
            Dim _DieImageSource As BitmapSource = Nothing

            If VM_CSVFeature IsNot Nothing Then _DieImageSource = VM_CSVFeature.ImageSource

            Return _DieImageSource
        End Get
    End Property

    Public Property Comment As String
        Get
            Return _Comment
        End Get
        Set(value As String)
            _Comment = value
            OnPropertyChanged("Comment")
        End Set
    End Property
    Private _Comment As String

    ''' <summary>
    ''' Feature type code; the nested rows relabel their axis letters from it. Setting it after
    ''' construction does not relabel existing rows.
    ''' </summary>
    Public Property Type As String
        Get
            Return _Type
        End Get
        Set(value As String)
            _Type = value
            OnPropertyChanged("Type")
        End Set
    End Property
    Protected _Type As String

    ''' <summary>
    ''' Nine slots: X, Y and Z read origin positions, while 1 to 6 read IPE.Characteristic entries.
    ''' Each slot stays Nothing if the constructor returned early.
    ''' </summary>
    Public Property Characteristic_X As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic
        Get
            Return _Characteristic_X
        End Get
        Set(value As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic)
            _Characteristic_X = value
            OnPropertyChanged("Characteristic_X")
        End Set
    End Property
    Protected _Characteristic_X As ViewModel_Chacteristic
    Public Property Characteristic_Y As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic
        Get
            Return _Characteristic_Y
        End Get
        Set(value As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic)
            _Characteristic_Y = value
            OnPropertyChanged("Characteristic_Y")
        End Set
    End Property
    Protected _Characteristic_Y As ViewModel_Chacteristic
    Public Property Characteristic_Z As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic
        Get
            Return _Characteristic_Z
        End Get
        Set(value As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic)
            _Characteristic_Z = value
            OnPropertyChanged("Characteristic_Z")
        End Set
    End Property
    Protected _Characteristic_Z As ViewModel_Chacteristic
    Public Property Characteristic_1 As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic
        Get
            Return _Characteristic_1
        End Get
        Set(value As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic)
            _Characteristic_1 = value
            OnPropertyChanged("Characteristic_1")
        End Set
    End Property
    Protected _Characteristic_1 As ViewModel_Chacteristic
    Public Property Characteristic_2 As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic
        Get
            Return _Characteristic_2
        End Get
        Set(value As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic)
            _Characteristic_2 = value
            OnPropertyChanged("Characteristic_2")
        End Set
    End Property
    Protected _Characteristic_2 As ViewModel_Chacteristic
    Public Property Characteristic_3 As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic
        Get
            Return _Characteristic_3
        End Get
        Set(value As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic)
            _Characteristic_3 = value
            OnPropertyChanged("Characteristic_3")
        End Set
    End Property
    Protected _Characteristic_3 As ViewModel_Chacteristic
    Public Property Characteristic_4 As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic
        Get
            Return _Characteristic_4
        End Get
        Set(value As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic)
            _Characteristic_4 = value
            OnPropertyChanged("Characteristic_4")
        End Set
    End Property
    Protected _Characteristic_4 As ViewModel_Chacteristic
    Public Property Characteristic_5 As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic
        Get
            Return _Characteristic_5
        End Get
        Set(value As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic)
            _Characteristic_5 = value
            OnPropertyChanged("Characteristic_5")
        End Set
    End Property
    Protected _Characteristic_5 As ViewModel_Chacteristic
    Public Property Characteristic_6 As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic
        Get
            Return _Characteristic_6
        End Get
        Set(value As ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic)
            _Characteristic_6 = value
            OnPropertyChanged("Characteristic_6")
        End Set
    End Property
    Protected _Characteristic_6 As ViewModel_Chacteristic

    ''' <summary>
    ''' Parsed for visibility only inside the runtime constructor. Changing it later does not show
    ''' or hide any row.
    ''' </summary>
    Public Property Ausgabesteuerung As String
        Get
            Return _Ausgabesteuerung
        End Get
        Set(value As String)
            _Ausgabesteuerung = value
            OnPropertyChanged("Ausgabesteuerung")
        End Set
    End Property
    Private _Ausgabesteuerung As String

    ''' <summary>
    ''' Requires CSVFeature and its IXVIVANAttributes to be set. There is no Nothing check along
    ''' this chain.
    ''' </summary>
    Public ReadOnly Property IsDefinedWithTolerances As Boolean
        Get
            Return CSVFeature.IXVIVANAttributes.QualityCriteria.IsDefinedWithTolerances
        End Get
    End Property

#End Region ' Properties    

    ''' <summary>
    ''' One row of the characteristics grid. It holds a nominal, lower and upper tolerance as
    ''' formatted strings, and derives numeric values and output state from them.
    ''' </summary>
    Public Class ViewModel_Chacteristic
        Implements ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Taken from the parent during construction and read-only afterwards.
        ''' </summary>
        Private ReadOnly CSVFeaturePresenter As ViewModel_CSVFeature
        Private ReadOnly CSVFeature As Global.Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature
        ''' <summary>
        ''' The key the row was created with. AxisLetter may be relabelled for display, but all
        ''' lookups and the mandatory flag use this value.
        ''' </summary>
        Private ReadOnly AxisLetterCSV As String

#Region " Constructors "
        ''' <summary>
        ''' Used by the designer's object initializer. It leaves AxisLetterCSV and the read-only
        ''' references Nothing, so no lookup runs.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' The parent's CSVFeature and Type must already be set. Any exception is shown, and the
        ''' row keeps its values up to the failing step.
        ''' </summary>
        Public Sub New(_VM_IXVIVANIppProperties As ViewModel_IXVIVANIppProperties, _AxisLetter As String)
            MyBase.New()

            Try
                IXVIVANIppPropertiesView = _VM_IXVIVANIppProperties
                CSVFeaturePresenter = _VM_IXVIVANIppProperties.VM_CSVFeature

                CSVFeature = _VM_IXVIVANIppProperties.CSVFeature

                AxisLetter = _AxisLetter
                AxisLetterCSV = _AxisLetter


                ' Identifier
                ' IPE.Characteristic.Z

                ' Nominal
                ' IPE.Characteristic.Z

                ' Tol.
                ' TolCharacteristicX.LowerToleranceValue
                ' TolCharacteristicX.UpperToleranceValue


                Select Case AxisLetter

                    ' Position rows use origin keys. For example, AxisLetter "Y" reads
                    ' IPE.Origin.Y, TolAxisPosY.LowerToleranceValue and
                    ' TolAxisPosY.UpperToleranceValue, each passed through
                    ' ConvertToFormattedString with argument 3.
                    Case "X", "Y", "Z"
                        Characteristic = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.Origin." & AxisLetter), 3)

                        LoTol = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolAxisPos" & AxisLetter & ".LowerToleranceValue"), 3)
                        UpTol = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolAxisPos" & AxisLetter & ".UpperToleranceValue"), 3)

                    ' Any other key reads characteristic entries. For example, "2" reads
                    ' IPE.Characteristic.2 and TolCharacteristic2.LowerToleranceValue and
                    ' .UpperToleranceValue.
                    Case Else
                        Characteristic = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.Characteristic." & AxisLetter), 3)

                        LoTol = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic" & AxisLetter & ".LowerToleranceValue"), 3)
                        UpTol = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic" & AxisLetter & ".UpperToleranceValue"), 3)

                End Select

                ' Visibility is set only when all three values are empty (hidden) or all three are
                ' present (shown). A mix leaves the default False, and only the parent's
                ' Ausgabesteuerung list can then show the row.
                If String.IsNullOrEmpty(Characteristic) AndAlso
                   String.IsNullOrEmpty(LoTol) AndAlso
                   String.IsNullOrEmpty(UpTol) Then
                    IsVisible = False
                End If

                If Not String.IsNullOrEmpty(Characteristic) AndAlso
                   Not String.IsNullOrEmpty(LoTol) AndAlso
                   Not String.IsNullOrEmpty(UpTol) Then
                    IsVisible = True
                End If

                ' The mandatory flag is taken from the quality criteria by the original key
                ' letter. A letter outside X, Y, Z and 1 to 6, or a feature without attributes,
                ' leaves IsMandatory False.
                Select Case If(CSVFeature.IXVIVANAttributes Is Nothing, "", AxisLetterCSV)
                    Case "X"
                        IsMandatory = CSVFeature.IXVIVANAttributes.QualityCriteria.Characteristic_X.IsMandatory
                    Case "Y"
                        IsMandatory = CSVFeature.IXVIVANAttributes.QualityCriteria.Characteristic_Y.IsMandatory
                    Case "Z"
                        IsMandatory = CSVFeature.IXVIVANAttributes.QualityCriteria.Characteristic_Z.IsMandatory
                    Case "1"
                        IsMandatory = CSVFeature.IXVIVANAttributes.QualityCriteria.Characteristic_1.IsMandatory
                    Case "2"
                        IsMandatory = CSVFeature.IXVIVANAttributes.QualityCriteria.Characteristic_2.IsMandatory
                    Case "3"
                        IsMandatory = CSVFeature.IXVIVANAttributes.QualityCriteria.Characteristic_3.IsMandatory
                    Case "4"
                        IsMandatory = CSVFeature.IXVIVANAttributes.QualityCriteria.Characteristic_4.IsMandatory
                    Case "5"
                        IsMandatory = CSVFeature.IXVIVANAttributes.QualityCriteria.Characteristic_5.IsMandatory
                    Case "6"
                        IsMandatory = CSVFeature.IXVIVANAttributes.QualityCriteria.Characteristic_6.IsMandatory
                End Select

                ' Must run after the lookups above. Those lookups build their keys from
                ' AxisLetter, which this call may replace with a display label such as "D".
                Initialize_AxisLetter(_VM_IXVIVANIppProperties.Type)

            Catch ex As Exception
                ' Errors are reported per row, so one failing characteristic does not stop the
                ' parent constructor from building the rest.
                CustomMessageBox.Show(ex.Message, "ViewModel_Chacteristic - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
#End Region ' Constructors

#Region " Properties "
        ''' <summary>
        ''' Back reference to the parent view model. It is set by either constructor path, but
        ''' nothing else in this class reads it.
        ''' </summary>
        Public Property IXVIVANIppPropertiesView As ViewModel_IXVIVANIppProperties

        Public Property Characteristic As String
            Get
                Return _Characteristic
            End Get
            Set(value As String)
                _Characteristic = value
                OnPropertyChanged("Characteristic")
            End Set
        End Property
        Private _Characteristic As String

        ''' <summary>
        ''' Bound to row visibility. The constructor's value can later be raised to True by the
        ''' parent's output-control loop.
        ''' </summary>
        Public Property IsVisible As Boolean
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged("IsVisible")
            End Set
        End Property
        Private _IsVisible As Boolean

        ''' <summary>
        ''' Copied once from the quality criteria during construction and not re-read afterwards.
        ''' </summary>
        Public Property IsMandatory As Boolean
            Get
                Return _IsMandatory
            End Get
            Set(value As Boolean)
                _IsMandatory = value
                OnPropertyChanged("IsMandatory")
            End Set
        End Property
        Private _IsMandatory As Boolean

        ''' <summary>
        ''' Display label. It starts as the constructor key and may be replaced by
        ''' Initialize_AxisLetter according to the parent's Type.
        ''' </summary>
        Public Property AxisLetter As String
            Get
                Return _AxisLetter
            End Get
            Set(value As String)
                _AxisLetter = value
                OnPropertyChanged("AxisLetter")
            End Set
        End Property
        Private _AxisLetter As String

        Public Property LoTol As String
            Get
                Return _LoTol
            End Get
            Set(value As String)
                _LoTol = value
                OnPropertyChanged("LoTol")
            End Set
        End Property
        Private _LoTol As String

        Public Property UpTol As String
            Get
                Return _UpTol
            End Get
            Set(value As String)
                _UpTol = value
                OnPropertyChanged("UpTol")
            End Set
        End Property
        Private _UpTol As String

        ''' <summary>
        ''' NaN marks an empty nominal. Otherwise the value comes from Double.TryParse, which uses
        ''' the current culture.
        ''' </summary>
        Public ReadOnly Property dNennwert As Double
            Get
                Dim Nennwert As Double = Double.NaN

                If Not String.IsNullOrEmpty(Characteristic) AndAlso
                  Double.TryParse(Characteristic, Nennwert) Then
                    Return Nennwert
                End If

                Return Nennwert
            End Get
        End Property

        ''' <summary>
        ''' An empty lower tolerance becomes 0 when an upper one exists. For example, LoTol "" with
        ''' UpTol "0.5" gives 0 here and 0.5 from dUpTol, while two empty strings give NaN for both.
        ''' CDbl parses with the current culture and throws on text that is not a number.
        ''' </summary>
        Public ReadOnly Property dLoTol As Double
            Get
                Dim LoTolIPE As Double = Double.NaN

                If Not String.IsNullOrEmpty(LoTol) Then
                    LoTolIPE = CDbl(LoTol)
                ElseIf Not String.IsNullOrEmpty(UpTol) Then
                    LoTolIPE = 0
                End If

                Return LoTolIPE
            End Get
        End Property

        ''' <summary>
        ''' Mirrors dLoTol: an empty upper tolerance becomes 0 when a lower one exists, and NaN only
        ''' when both are empty.
        ''' </summary>
        Public ReadOnly Property dUpTol As Double
            Get
                Dim UpTolIPE As Double = Double.NaN

                If Not String.IsNullOrEmpty(UpTol) Then
                    UpTolIPE = CDbl(UpTol)
                ElseIf Not String.IsNullOrEmpty(LoTol) Then
                    UpTolIPE = 0
                End If

                Return UpTolIPE
            End Get
        End Property

        ''' <summary>
        ''' True as soon as either tolerance has text. The nominal does not affect the result, so a
        ''' row with only a nominal reports False.
        ''' </summary>
        Public ReadOnly Property IsOutputRequested As Boolean
            Get
                Dim AreOutputRequested As Boolean
                If String.IsNullOrEmpty(LoTol) AndAlso String.IsNullOrEmpty(UpTol) Then
                    AreOutputRequested = False
                Else
                    AreOutputRequested = True
                End If

                Return AreOutputRequested
            End Get
        End Property

        ''' <summary>
        ''' Maps the numeric keys to display labels per feature type. Unlisted types and unlisted
        ''' keys keep the letter unchanged, so X, Y and Z rows are never relabelled.
        ''' </summary>
        Private Sub Initialize_AxisLetter(sType As String)
            Dim sProcedure As String = String.Format("{0} - {1}", ConstClassName, "Initialize_AxisLetter")

            Try
                ' Because of Option Compare Text, a type such as "abs" matches "ABS" as well.
                Select Case sType
                    ' For ABS, keys 1 to 6 become D, X, Y, Z, A and B. For example, key "4" is
                    ' shown as "Z" even though its values came from IPE.Characteristic.4.
                    Case "ABS"
                        Select Case AxisLetterCSV
                            Case "1"
                                AxisLetter = "D"
                            Case "2"
                                AxisLetter = "X"
                            Case "3"
                                AxisLetter = "Y"
                            Case "4"
                                AxisLetter = "Z"
                            Case "5"
                                AxisLetter = "A"
                            Case "6"
                                AxisLetter = "B"
                        End Select
                    ' These three types relabel only key 1, as RT.
                    Case "BPT", "FPT", "KPT"
                        If AxisLetterCSV = "1" Then
                            AxisLetter = "RT"
                        End If
                    Case "KRE"
                        If AxisLetterCSV = "1" Then
                            AxisLetter = "D"
                        End If
                    ' For WIN, key 1 becomes W and keys 2 to 4 become X, Y and Z. Keys 5 and 6
                    ' keep their numbers.
                    Case "WIN"
                        Select Case AxisLetterCSV
                            Case "1"
                                AxisLetter = "W"
                            Case "2"
                                AxisLetter = "X"
                            Case "3"
                                AxisLetter = "Y"
                            Case "4"
                                AxisLetter = "Z"
                        End Select
                    ' For LLO and RLO, key 1 becomes D and key 2 becomes L.
                    Case "LLO", "RLO"
                        Select Case AxisLetterCSV
                            Case "1"
                                AxisLetter = "D"
                            Case "2"
                                AxisLetter = "L"
                        End Select
                    ' For FUG, keys 1 to 4 become S, V, Rp and Rs.
                    Case "FUG"
                        Select Case AxisLetterCSV
                            Case "1"
                                AxisLetter = "S"
                            Case "2"
                                AxisLetter = "V"
                            Case "3"
                                AxisLetter = "Rp"
                            Case "4"
                                AxisLetter = "Rs"
                        End Select

                End Select
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, sProcedure, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#Region "INotifyPropertyChanged"
        ''' <summary>
        ''' The nested class implements change notification itself because, unlike its parent, it
        ''' has no base class that provides it.
        ''' </summary>
        Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

#End Region ' INotifyPropertyChanged


#End Region ' Properties

    End Class
End Class
End Namespace
