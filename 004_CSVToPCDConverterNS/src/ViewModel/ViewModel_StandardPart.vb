' Wraps one Normteil model as a WPF view model that serves both as an AvalonDock pane and as the
' data context of an add/edit dialog. The scalar properties read and write the model directly, and
' one child view model per part type is kept in its own property and mirrored into VM_Children.
' The constructor builds the child for the model's current type. Choosing TypToAdd later creates
' or reuses a child and makes it SelectedNormteilView, and the OK command copies that child's
' model object back into Normteil before closing the dialog. Setting ID runs attribute validation
' plus custom checks, which feed INotifyDataErrorInfo and disable OK while any error remains.
' Option Compare Text makes = and <> on strings in this file case-insensitive.
Option Compare Text
Imports System.Xaml
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.Messages
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.BasisKlassen.RelayCommand
Imports System.ComponentModel
Imports AvalonDock.Presentation.ViewModel
Imports Common.WpfCustomControlLib
Imports System.ComponentModel.DataAnnotations

Namespace ViewModel
    ''' <summary>
    ''' Raises its own PropertyChanged event (declared Shadows further down) and keeps its own error
    ''' dictionary, so bindings see this class's notifications and validation state.
    ''' </summary>
    Public Class ViewModel_StandardPart : Inherits Common.Presentation.ViewModel.ViewModelBaseCommon
        Implements INotifyPropertyChanged, IAvalonPane, INotifyDataErrorInfo



        ''' <summary>
        ''' Backing model that ID, FuerCSVFeature, Typ and the TypToAdd setter read and write
        ''' directly. The parameterless constructor leaves it Nothing, and those members then throw
        ''' NullReferenceException.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Normteil As Common.ProcessINSFile.ProcessINSFile.Normteil
        ''' <summary>
        ''' The dialog window this view model drives; the OK and Cancel commands only set a
        ''' DialogResult and request closing when it is set.
        ''' </summary>
        Property ParentWindow As Window

        ''' <summary>
        ''' Filled from the CSV features' layout document in the constructor; the ID validation
        ''' searches this list for an existing part with the same ID.
        ''' </summary>
        Property VorhandeneNormteileView As ViewModel_StandardParts
        Property BenötigteNormteileView As ViewModel_StandardParts

        Private _FeatAndOprView As ViewModel_FeatureAndOperation
        ''' <summary>
        ''' Plain notifying property; nothing else in this class reads it.
        ''' </summary>
        Property FeatAndOprView() As ViewModel_FeatureAndOperation
            Get
                Return _FeatAndOprView
            End Get
            Set(value As ViewModel_FeatureAndOperation)
                _FeatAndOprView = value
                OnPropertyChanged("FeatAndOprView")
            End Set
        End Property

        Public Event ActiveDocumentChanged As EventHandler
        Private _activeDocument As Object = Nothing
        ''' <summary>
        ''' The reference comparison means that assigning the same object again raises neither
        ''' PropertyChanged nor ActiveDocumentChanged.
        ''' </summary>
        Public Property ActiveDocument() As Object
            Get
                Return _activeDocument
            End Get
            Set(value As Object)
                If _activeDocument IsNot value Then
                    _activeDocument = value
                    OnPropertyChanged("ActiveDocument")
                    RaiseEvent ActiveDocumentChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The constructor adds the instance itself, so from this class's own code each instance's
        ''' list holds just that one entry.
        ''' </summary>
        Public _files As New ObservableCollection(Of ViewModel_StandardPart)()
        Dim _readonyFiles As ReadOnlyObservableCollection(Of ViewModel_StandardPart) = Nothing
        ''' <summary>
        ''' The read-only wrapper is created on first access and stays a live view over _files, so
        ''' later additions to _files show through it.
        ''' </summary>
        Public ReadOnly Property Files As System.Collections.ObjectModel.ReadOnlyObservableCollection(Of ViewModel_StandardPart)
            Get
                If _readonyFiles Is Nothing Then
                    _readonyFiles = New ReadOnlyObservableCollection(Of ViewModel_StandardPart)(_files)
                End If
                Return _readonyFiles
            End Get
        End Property
        ''' <summary>
        ''' Set by the TypToAdd setter to the child view model of the chosen type; the OK command
        ''' refuses to run while it is Nothing.
        ''' </summary>
        Private _SelectedNormteilView As IViewModel_StandardPart
        Public Property SelectedNormteilView() As IViewModel_StandardPart
            Get
                Return _SelectedNormteilView
            End Get
            Set(value As IViewModel_StandardPart)
                _SelectedNormteilView = value
                OnPropertyChanged("SelectedNormteilView")
            End Set
        End Property

        ''' <summary>
        ''' Required makes Validator reject Nothing and empty or whitespace-only strings, and that
        ''' check runs before the custom ID checks in ValidateProperty.
        ''' </summary>
        <Required>
        Public Property ID As String
            Get
                Return _Normteil.ID
            End Get
            Set(value As String)
                ' The model is written first, so the duplicate search in ValidateProperty, which
                ' reads the ID property, already sees the new value.
                _Normteil.ID = value
                ' The pane title becomes the bare ID here, while the constructor formats it with
                ' the localized prefix.
                Title = value
                ' VB passes a property ByRef by copying it in and writing the result back to
                ' Normteil.ID after the call. The overridden SetProperty then validates under the
                ' caller name "ID".
                SetProperty(Normteil.ID, value)
                OnPropertyChanged("ID")
            End Set
        End Property

        ''' <summary>
        ''' Forwards to CSVFeaturesView and throws when that is Nothing.
        ''' </summary>
        Public ReadOnly Property VM_Workspace As ViewModel_Workspace
            Get
                Return CSVFeaturesView.VM_AvalonWorkspace
            End Get
        End Property

        <BrowsableAttribute(False)>
        Protected _CSVFeaturesView As ViewModel_CSVFeatures
        Public Property CSVFeaturesView() As ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesView
            End Get
            Set(value As ViewModel_CSVFeatures)
                _CSVFeaturesView = value
                OnPropertyChanged("CSVFeaturesView")
            End Set
        End Property

        ''' <summary>
        ''' Pass-through to the model with no storage of its own.
        ''' </summary>
        Public Property FuerCSVFeature As String
            Get
                Return _Normteil.FuerCSVFeature
            End Get
            Set(value As String)
                _Normteil.FuerCSVFeature = value
                OnPropertyChanged("FuerCSVFeature")
            End Set
        End Property

        ''' <summary>
        ''' Pass-through to the model's type; TypToAdd also writes it.
        ''' </summary>
        Public Property Typ As ENUM_NORMTEIL
            Get
                Return _Normteil.Typ
            End Get
            Set(value As ENUM_NORMTEIL)
                _Normteil.Typ = value
                OnPropertyChanged("Typ")
            End Set
        End Property


        <BrowsableAttribute(False)>
        Protected _IsSelected As Boolean
        ''' <summary>
        ''' Separate from the IAvalonPane IsSelected state, which is stored in _IsPaneSelected.
        ''' </summary>
        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged("IsSelected")
            End Set
        End Property

        <BrowsableAttribute(False)>
        Protected _TypToAdd As ENUM_NORMTEIL_TO_ADD = ENUM_NORMTEIL_TO_ADD.GEWINDE
        Public Property TypToAdd As ENUM_NORMTEIL_TO_ADD
            Get
                Return _TypToAdd
            End Get
            Set(value As ENUM_NORMTEIL_TO_ADD)
                _TypToAdd = value

                ' VB converts one enum to the other by its underlying number, so the model's Typ
                ' only matches the chosen kind if both enums give their members the same values.
                Me.Typ = value

                ' For example, choosing KEGEL, then GEWINDE, then KEGEL again creates the cone
                ' child once and reuses it on the third change. The model then keeps both the
                ' Kegel and the Gewinde objects.
                Select Case TypToAdd
                    Case ENUM_NORMTEIL_TO_ADD.GEWINDE
                        ' A child created earlier is reused as is, so edits made in it survive
                        ' switching the type away and back.
                        If VM_StandartPart_Gewinde Is Nothing Then
                            ' Creates an empty sub-object when the model has none, so the new
                            ' child never wraps Nothing.
                            If Me.Normteil.Gewinde Is Nothing Then
                                Me.Normteil.Gewinde = New Common.ProcessINSFile.ProcessINSFile.Gewinde
                            End If
                            Dim val_Gewinde As ViewModel_StandartPart_Gewinde
                            With Me.Normteil
                                val_Gewinde = New ViewModel_StandartPart_Gewinde(.Gewinde, Me)
                                ' Assigning through the property also points VM_Children at the
                                ' new child.
                                VM_StandartPart_Gewinde = val_Gewinde
                            End With
                        End If
                        ' The OK command later copies from this selection.
                        Me.SelectedNormteilView = VM_StandartPart_Gewinde

                    Case ENUM_NORMTEIL_TO_ADD.GEWINDESTIFT
                        If VM_StandartPart_Gewindestift Is Nothing Then
                            If Me.Normteil.Gewindestift Is Nothing Then
                                Me.Normteil.Gewindestift = New Common.ProcessINSFile.ProcessINSFile.Gewindestift
                            End If
                            Dim val_Gewindestift As ViewModel_StandartPart_Gewindestift
                            With Me.Normteil
                                val_Gewindestift = New ViewModel_StandartPart_Gewindestift(.Gewindestift, Me)
                                VM_StandartPart_Gewindestift = val_Gewindestift
                            End With

                        End If
                        Me.SelectedNormteilView = VM_StandartPart_Gewindestift

                    Case ENUM_NORMTEIL_TO_ADD.KEGEL
                        If VM_StandartPart_Kegel Is Nothing Then
                            If Me.Normteil.Kegel Is Nothing Then
                                Me.Normteil.Kegel = New Common.ProcessINSFile.ProcessINSFile.Kegel
                            End If
                            Dim val_Kegel As ViewModel_StandartPart_Kegel
                            With Me.Normteil
                                val_Kegel = New ViewModel_StandartPart_Kegel(.Kegel, Me)
                                VM_StandartPart_Kegel = val_Kegel
                            End With

                        End If
                        Me.SelectedNormteilView = VM_StandartPart_Kegel

                    Case ENUM_NORMTEIL_TO_ADD.KUGEL
                        If VM_StandartPart_Kugel Is Nothing Then
                            If Me.Normteil.Kugel Is Nothing Then
                                Me.Normteil.Kugel = New Common.ProcessINSFile.ProcessINSFile.Kugel
                            End If
                            Dim val_Kugel As ViewModel_StandartPart_Kugel
                            With Me.Normteil
                                val_Kugel = New ViewModel_StandartPart_Kugel(.Kugel, Me)
                                VM_StandartPart_Kugel = val_Kugel
                            End With

                        End If
                        Me.SelectedNormteilView = VM_StandartPart_Kugel

                    Case ENUM_NORMTEIL_TO_ADD.ZYLINDER
                        If VM_StandartPart_Zylinder Is Nothing Then
                            If Me.Normteil.Zylinder Is Nothing Then
                                Me.Normteil.Zylinder = New Common.ProcessINSFile.ProcessINSFile.Zylinder
                            End If
                            Dim val_Zylinder As ViewModel_StandartPart_Zylinder
                            With Me.Normteil
                                val_Zylinder = New ViewModel_StandartPart_Zylinder(.Zylinder, Me)
                                VM_StandartPart_Zylinder = val_Zylinder
                            End With

                        End If
                        Me.SelectedNormteilView = VM_StandartPart_Zylinder
                    Case ENUM_NORMTEIL_TO_ADD.TBOLT
                        If VM_StandartPart_TBolt Is Nothing Then
                            If Me.Normteil.TBolt Is Nothing Then
                                Me.Normteil.TBolt = New Common.ProcessINSFile.ProcessINSFile.TBolt
                            End If
                            Dim val_TBolt As ViewModel_StandartPart_TBolt
                            With Me.Normteil
                                val_TBolt = New ViewModel_StandartPart_TBolt(.TBolt, Me)
                                VM_StandartPart_TBolt = val_TBolt
                            End With

                        End If
                        Me.SelectedNormteilView = VM_StandartPart_TBolt
                    Case ENUM_NORMTEIL_TO_ADD.HUTMUTTER
                        If VM_StandartPart_Hutmutter Is Nothing Then
                            If Me.Normteil.Hutmutter Is Nothing Then
                                Me.Normteil.Hutmutter = New Common.ProcessINSFile.ProcessINSFile.Hutmutter
                            End If
                            Dim val_Hutmutter As ViewModel_StandartPart_Hutmutter
                            With Me.Normteil
                                val_Hutmutter = New ViewModel_StandartPart_Hutmutter(.Hutmutter, Me)
                                VM_StandartPart_Hutmutter = val_Hutmutter
                            End With

                        End If
                        Me.SelectedNormteilView = VM_StandartPart_Hutmutter
                End Select
                OnPropertyChanged("TypToAdd")
            End Set
        End Property

        ''' <summary>
        ''' Replacing the model does not rebuild the child view models, so they keep wrapping the
        ''' previous model's sub-objects.
        ''' </summary>
        Property Normteil As Common.ProcessINSFile.ProcessINSFile.Normteil
            Get
                Return _Normteil
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.Normteil)
                _Normteil = value
                OnPropertyChanged("Normteil")
            End Set
        End Property
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_StandardParts As ViewModel_StandardParts
        ''' <summary>
        ''' The owning collection, set by the constructor from its Parent argument.
        ''' </summary>
        Public Property VM_StandardParts As ViewModel_StandardParts
            Get
                Return _VM_StandardParts
            End Get
            Set(value As ViewModel_StandardParts)
                _VM_StandardParts = value
                OnPropertyChanged("VM_StandardParts")

            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsReadyForMeasurement As Boolean = True
        ''' <summary>
        ''' Starts True and is not changed anywhere in this class.
        ''' </summary>
        Public Property IsReadyForMeasurement As Boolean
            Get
                Return _IsReadyForMeasurement
            End Get
            Set(value As Boolean)
                _IsReadyForMeasurement = value
                OnPropertyChanged("IsReadyForMeasurement")
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _IsReadOnly As Boolean = True
        ''' <summary>
        ''' Starts True; only switching AddEditMode to EDIT_EXISTING clears it from inside this
        ''' class.
        ''' </summary>
        Public Property IsReadOnly As Boolean
            Get
                Return _IsReadOnly
            End Get
            Set(value As Boolean)
                _IsReadOnly = value
                OnPropertyChanged("IsReadOnly")
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanWriteID As Boolean = True
        ''' <summary>
        ''' Starts True; nothing in this class reads it.
        ''' </summary>
        Public Property CanWriteID As Boolean
            Get
                Return _CanWriteID
            End Get
            Set(value As Boolean)
                _CanWriteID = value
                OnPropertyChanged("CanWriteID")
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsReadOnlyNormteilID As Boolean = False
        ''' <summary>
        ''' Starts False; EDIT_EXISTING sets it to lock the ID of a part that already exists.
        ''' </summary>
        Public Property IsReadOnlyNormteilID As Boolean
            Get
                Return _IsReadOnlyNormteilID
            End Get
            Set(value As Boolean)
                _IsReadOnlyNormteilID = value
                OnPropertyChanged("IsReadOnlyNormteilID")
            End Set
        End Property


        ''' <summary>
        ''' Stays UNKNOWN until assigned; the duplicate-ID check only applies in ADD_NEW.
        ''' </summary>
        Protected _AddEditMode As ENUM_NORMTEIL_ADD_EDIT_MODE = ENUM_NORMTEIL_ADD_EDIT_MODE.UNKNOWN
        Public Enum ENUM_NORMTEIL_ADD_EDIT_MODE
            UNKNOWN
            EDIT_EXISTING
            ADD_NEW
            CREATE_NEW_FOR_MISSING
        End Enum
        ''' <summary>
        ''' Only EDIT_EXISTING changes other flags. The other modes keep IsReadOnly and
        ''' IsReadOnlyNormteilID as they were, so their defaults (True and False) hold unless set
        ''' from outside.
        ''' </summary>
        Property AddEditMode() As ENUM_NORMTEIL_ADD_EDIT_MODE
            Get
                Return _AddEditMode
            End Get
            Set(value As ENUM_NORMTEIL_ADD_EDIT_MODE)
                _AddEditMode = value
                Select Case value
                    Case ENUM_NORMTEIL_ADD_EDIT_MODE.EDIT_EXISTING
                        Me.IsReadOnlyNormteilID = True
                        Me.IsReadOnly = False
                    Case ENUM_NORMTEIL_ADD_EDIT_MODE.CREATE_NEW_FOR_MISSING

                End Select
                OnPropertyChanged("AddEditMode")
            End Set
        End Property

        <BrowsableAttribute(False)>
        Protected _VM_StandartPart_Gewinde As ViewModel_StandartPart_Gewinde
        ''' <summary>
        ''' Each child setter first points VM_Children at the new value, so VM_Children always holds
        ''' the last child assigned, and assigning Nothing clears it.
        ''' </summary>
        Public Property VM_StandartPart_Gewinde() As ViewModel_StandartPart_Gewinde
            Get
                Return _VM_StandartPart_Gewinde
            End Get
            Set(value As ViewModel_StandartPart_Gewinde)
                VM_Children = value
                _VM_StandartPart_Gewinde = value
                OnPropertyChanged("VM_StandartPart_Gewinde")

            End Set
        End Property

        <BrowsableAttribute(False)>
        Protected _VM_StandartPart_Gewindestift As ViewModel_StandartPart_Gewindestift
        Public Property VM_StandartPart_Gewindestift() As ViewModel_StandartPart_Gewindestift
            Get
                Return _VM_StandartPart_Gewindestift
            End Get
            Set(value As ViewModel_StandartPart_Gewindestift)
                VM_Children = value
                _VM_StandartPart_Gewindestift = value
                OnPropertyChanged("VM_StandartPart_Gewindestift")

            End Set
        End Property
        <BrowsableAttribute(False)>
        Protected _VM_StandartPart_TBolt As ViewModel_StandartPart_TBolt
        Public Property VM_StandartPart_TBolt() As ViewModel_StandartPart_TBolt
            Get
                Return _VM_StandartPart_TBolt
            End Get
            Set(value As ViewModel_StandartPart_TBolt)
                VM_Children = value
                _VM_StandartPart_TBolt = value
                OnPropertyChanged("VM_StandartPart_TBolt")

            End Set
        End Property
        <BrowsableAttribute(False)>
        Protected _VM_StandartPart_Kegel As ViewModel_StandartPart_Kegel
        Public Property VM_StandartPart_Kegel() As ViewModel_StandartPart_Kegel
            Get
                Return _VM_StandartPart_Kegel
            End Get
            Set(value As ViewModel_StandartPart_Kegel)
                VM_Children = value
                _VM_StandartPart_Kegel = value
                OnPropertyChanged("VM_StandartPart_Kegel")

            End Set
        End Property
        <BrowsableAttribute(False)>
        Protected _VM_StandartPart_Kugel As ViewModel_StandartPart_Kugel
        Public Property VM_StandartPart_Kugel() As ViewModel_StandartPart_Kugel
            Get
                Return _VM_StandartPart_Kugel
            End Get
            Set(value As ViewModel_StandartPart_Kugel)
                VM_Children = value
                _VM_StandartPart_Kugel = value
                OnPropertyChanged("VM_StandartPart_Kugel")

            End Set
        End Property

        <BrowsableAttribute(False)>
        Protected _VM_StandartPart_Zylinder As ViewModel_StandartPart_Zylinder
        Public Property VM_StandartPart_Zylinder() As ViewModel_StandartPart_Zylinder
            Get
                Return _VM_StandartPart_Zylinder
            End Get
            Set(value As ViewModel_StandartPart_Zylinder)
                VM_Children = value
                _VM_StandartPart_Zylinder = value
                OnPropertyChanged("VM_StandartPart_Zylinder")

            End Set
        End Property

        <BrowsableAttribute(False)>
        Protected _VM_StandartPart_Hutmutter As ViewModel_StandartPart_Hutmutter
        Public Property VM_StandartPart_Hutmutter() As ViewModel_StandartPart_Hutmutter
            Get
                Return _VM_StandartPart_Hutmutter
            End Get
            Set(value As ViewModel_StandartPart_Hutmutter)
                VM_Children = value
                _VM_StandartPart_Hutmutter = value
                OnPropertyChanged("VM_StandartPart_Hutmutter")
            End Set
        End Property
        <BrowsableAttribute(False)>
        Protected _VM_Children As IViewModel_StandardPart
        ''' <summary>
        ''' Holds whichever child view model was assigned most recently, whatever its type.
        ''' </summary>
        Public Property VM_Children As IViewModel_StandardPart
            Get
                Return _VM_Children
            End Get
            Set(value As IViewModel_StandardPart)
                _VM_Children = value
                OnPropertyChanged("VM_Children")
            End Set
        End Property
        ''' <summary>
        ''' Forwards to CSVFeaturesView and throws when that is Nothing, which the constructor
        ''' relies on for the title.
        ''' </summary>
        Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                Return Me.CSVFeaturesView.Localize
            End Get
        End Property

        ''' <summary>
        ''' Leaves the model and CSVFeaturesView unset, so the model-backed properties, Localize and
        ''' VM_Workspace throw until they are assigned.
        ''' </summary>
        Sub New()
        End Sub
        ''' <summary>
        ''' The order matters: the model and CSVFeaturesView must be stored before Title uses
        ''' Localize and before InitializeNormteilView reads Normteil.Typ. Any exception jumps to
        ''' the catch, which skips the remaining steps and leaves the icon, the Files entry and the
        ''' child view model unset.
        ''' </summary>
        Sub New(ByRef Normteil As Common.ProcessINSFile.ProcessINSFile.Normteil, ByVal Parent As ViewModel_StandardParts, VM_CSVFeatures As ViewModel_CSVFeatures)
            Try
                Me._Normteil = Normteil
                Me._VM_StandardParts = Parent
                _Normteil.ID = Normteil.ID

                Me._CSVFeaturesView = VM_CSVFeatures
                ' Without a layout document both lists stay Nothing, and the duplicate-ID
                ' validation then finds no existing part.
                If CSVFeaturesView.VM_StandardParts_LayoutDocument IsNot Nothing Then
                    Me.VorhandeneNormteileView = CSVFeaturesView.VM_StandardParts_LayoutDocument.VM_VorhandeneNormteile
                    Me.BenötigteNormteileView = CSVFeaturesView.VM_StandardParts_LayoutDocument.VM_BenötigteNormteile
                End If

                ' For example, with a localized prefix "Normteil" and the ID "M6", the pane title
                ' reads "Normteil M6".
                Title = String.Format("{0} {1}", Localize.Title.Normteil, ID)
                ' Symbol festlegen
                Dim sourceString = "pack://application:,,,/CSVToPCDConverter;component/Inkscape/Logo.png"
                ' The pack URI loads Inkscape/Logo.png as a resource of the CSVToPCDConverter
                ' assembly; if it is missing, the exception ends the constructor in the catch.
                Dim tmpImageSource As New BitmapImage(New Uri(sourceString))
                IconSource = tmpImageSource

                _files.Add(Me)

                InitializeNormteilView()

            Catch ex As Exception
                ' The error is only shown to the user; the caller still gets a partly initialised
                ' object.
                CustomMessageBox.Show(ex.Message, "ViewModel_StandardPart - Sub New()", MessageBoxButton.OK,
                                            MessageBoxImage.Warning)
            End Try

        End Sub
        Public Overrides Function ToString() As String
            ' An enum in an interpolated string prints its member name, so an ID "M8" gives "M8 -
            ' (" followed by the Typ name and ")".
            Return $"{ID} - ({Typ})"
        End Function
        ''' <summary>
        ''' Returns the first child that is set, checked in the order Gewinde, Kegel, Kugel,
        ''' Zylinder. It returns Nothing when only a Gewindestift, TBolt or Hutmutter child exists,
        ''' and Gewinde wins when several children were created through TypToAdd.
        ''' </summary>
        Public Function Get_VM_Normteil() As IViewModel_StandardPart
            Dim erg As IViewModel_StandardPart = Nothing
            Dim errMsg As String = String.Format("{0} - {1}", "ViewModel_StandardPart", "Get_VM_Normteil")
            Try
                If VM_StandartPart_Gewinde IsNot Nothing Then
                    erg = VM_StandartPart_Gewinde
                    Return erg
                End If
                If VM_StandartPart_Kegel IsNot Nothing Then
                    erg = VM_StandartPart_Kegel
                    Return erg
                End If
                If VM_StandartPart_Kugel IsNot Nothing Then
                    erg = VM_StandartPart_Kugel
                    Return erg
                End If
                If VM_StandartPart_Zylinder IsNot Nothing Then
                    erg = VM_StandartPart_Zylinder
                    Return erg
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, errMsg, MessageBoxButton.OK,
                                            MessageBoxImage.Warning)
            End Try

            Return erg
        End Function
        ''' <summary>
        ''' Builds the child for the model's stored NORMTEILTYP. Unlike TypToAdd, it passes the
        ''' sub-object as is, even when it is Nothing, and types that no Case lists get no child at
        ''' all.
        ''' </summary>
        Private Sub InitializeNormteilView()
            Dim errMsg As String = String.Format("{0} - {1}", "ViewModel_StandardPart", "InitializeNormteilView")
            Try
                ' A Nothing model throws here, and the catch reports it as a warning.
                Select Case Normteil.Typ
                    Case Common.ProcessINSFile.ProcessINSFile.NORMTEILTYP.ZYLINDER
                        With _Normteil
                            Dim val_Zylinder = New ViewModel_StandartPart_Zylinder(.Zylinder, Me)
                            VM_StandartPart_Zylinder = val_Zylinder
                        End With
                        VM_Children = VM_StandartPart_Zylinder
                    Case Common.ProcessINSFile.ProcessINSFile.NORMTEILTYP.KEGEL
                        With _Normteil
                            Dim val_Kegel = New ViewModel_StandartPart_Kegel(.Kegel, Me)
                            VM_StandartPart_Kegel = val_Kegel
                        End With
                        VM_Children = VM_StandartPart_Kegel
                    Case Common.ProcessINSFile.ProcessINSFile.NORMTEILTYP.KUGEL
                        With _Normteil
                            Dim val_Kugel = New ViewModel_StandartPart_Kugel(.Kugel, Me)
                            VM_StandartPart_Kugel = val_Kugel
                        End With
                        VM_Children = VM_StandartPart_Kugel
                    Case Common.ProcessINSFile.ProcessINSFile.NORMTEILTYP.GEWINDE
                        With _Normteil
                            Dim val_Gewinde = New ViewModel_StandartPart_Gewinde(.Gewinde, Me)
                            VM_StandartPart_Gewinde = val_Gewinde
                        End With
                        VM_Children = VM_StandartPart_Gewinde
                    Case Common.ProcessINSFile.ProcessINSFile.NORMTEILTYP.GEWINDESTIFT
                        With _Normteil
                            Dim val_Gewindestift = New ViewModel_StandartPart_Gewindestift(.Gewindestift, Me)
                            VM_StandartPart_Gewindestift = val_Gewindestift
                        End With
                        VM_Children = VM_StandartPart_Gewindestift
                    Case Common.ProcessINSFile.ProcessINSFile.NORMTEILTYP.TBOLT
                        With _Normteil
                            Dim val_T_Bolt = New ViewModel_StandartPart_TBolt(.TBolt, Me)
                            VM_StandartPart_TBolt = val_T_Bolt
                        End With
                        VM_Children = VM_StandartPart_TBolt
                    Case Common.ProcessINSFile.ProcessINSFile.NORMTEILTYP.HUTMUTTER
                        With _Normteil
                            Dim val_Hutmutter = New ViewModel_StandartPart_Hutmutter(.Hutmutter, Me)
                            VM_StandartPart_Hutmutter = val_Hutmutter
                        End With
                        VM_Children = VM_StandartPart_Hutmutter
                End Select

            Catch ex As Exception
                ' Hier Fehler abfangen!
                CustomMessageBox.Show(ex.Message, errMsg, MessageBoxButton.OK,
                                                          MessageBoxImage.Warning)
            End Try
        End Sub
    #Region "Befehl für Buttons"

        Protected _Command_ButtonOk As RelayCommand
        Public ReadOnly Property Command_ButtonOk() As RelayCommand
            Get
                If _Command_ButtonOk Is Nothing Then
                    ' Created on first access and cached, so every binding shares one command
                    ' instance.
                    _Command_ButtonOk = New RelayCommand(AddressOf Command_ButtonOk_Executed, AddressOf Command_ButtonOk_CanExecute)
                End If
                Return _Command_ButtonOk
            End Get
        End Property
        ''' <summary>
        ''' Copies the chosen child's model object back into Normteil and then closes the dialog
        ''' with a positive result.
        ''' </summary>
        Private Sub Command_ButtonOk_Executed()
            Dim errMsg As String = String.Format("{0} - {1}", "ViewModel_StandardPart", "Command_ButtonOk")
            Try
                ' The thrown message ends up in the warning box shown by the catch below.
                If Me.SelectedNormteilView Is Nothing Then Throw New ArgumentException("SelectedNormteilView Is Nothing")
                ' Each assignment narrows the interface to the concrete child type. If
                ' SelectedNormteilView holds another type, an InvalidCastException ends in the
                ' catch before the model is touched.
                Select Case TypToAdd
                    Case ENUM_NORMTEIL_TO_ADD.GEWINDE
                        VM_StandartPart_Gewinde = SelectedNormteilView
                        ' Puts the child's object back into the model slot; when TypToAdd created
                        ' it, this is the same object it already placed there.
                        Me.Normteil.Gewinde = VM_StandartPart_Gewinde.Gewinde

                    Case ENUM_NORMTEIL_TO_ADD.GEWINDESTIFT
                        VM_StandartPart_Gewindestift = SelectedNormteilView
                        Me.Normteil.Gewindestift = VM_StandartPart_Gewindestift.Gewindestift

                    Case ENUM_NORMTEIL_TO_ADD.KEGEL
                        VM_StandartPart_Kegel = SelectedNormteilView
                        Me.Normteil.Kegel = VM_StandartPart_Kegel.Kegel

                    Case ENUM_NORMTEIL_TO_ADD.KUGEL
                        VM_StandartPart_Kugel = SelectedNormteilView
                        Me.Normteil.Kugel = VM_StandartPart_Kugel.Kugel

                    Case ENUM_NORMTEIL_TO_ADD.ZYLINDER
                        VM_StandartPart_Zylinder = SelectedNormteilView
                        Me.Normteil.Zylinder = VM_StandartPart_Zylinder.Zylinder
                    Case ENUM_NORMTEIL_TO_ADD.TBOLT
                        VM_StandartPart_TBolt = SelectedNormteilView
                        Me.Normteil.TBolt = VM_StandartPart_TBolt.TBolt
                    Case ENUM_NORMTEIL_TO_ADD.HUTMUTTER
                        VM_StandartPart_Hutmutter = SelectedNormteilView
                        Me.Normteil.Hutmutter = VM_StandartPart_Hutmutter.Hutmutter
                End Select
                ' Without a ParentWindow the model is still updated, but nothing is closed.
                If Me.ParentWindow IsNot Nothing Then
                    ' In WPF, setting DialogResult throws InvalidOperationException unless the
                    ' window was opened with ShowDialog, and that exception lands in the catch.
                    Me.ParentWindow.DialogResult = True
                    Dim value = New CloseWindowMessage(Me.ParentWindow)
                    ' Sent through WeakReferenceMessenger, so whichever recipient registered for
                    ' CloseWindowMessage handles the actual close.
                    WeakReferenceMessenger.Default.Send(value)
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, errMsg, MessageBoxButton.OK,
                                             MessageBoxImage.Warning)
            End Try

        End Sub
        ''' <summary>
        ''' The parameter is ignored; OK is disabled while any property has a recorded error.
        ''' </summary>
        Private Function Command_ButtonOk_CanExecute(parameter As Object) As Boolean
            If Me.HasErrors Then
                Return False
            Else
                Return True
            End If
        End Function
        Protected _Command_ButtonCancel As RelayCommand
        Public ReadOnly Property Command_ButtonCancel() As RelayCommand
            Get
                If _Command_ButtonCancel Is Nothing Then
                    ' Always executable, even while validation errors exist.
                    _Command_ButtonCancel = New RelayCommand(AddressOf Command_ButtonCancel_Executed, Function() True)
                End If
                Return _Command_ButtonCancel
            End Get
        End Property
        ''' <summary>
        ''' Only closes with a negative result. Changes already written to Normteil by the property
        ''' setters and by TypToAdd are not undone.
        ''' </summary>
        Private Sub Command_ButtonCancel_Executed()
            Dim errMsg As String = String.Format("{0} - {1}", "ViewModel_StandardPart", "Command_ButtonCancel")
            Try
                If Me.ParentWindow IsNot Nothing Then
                    Me.ParentWindow.DialogResult = False
                    Dim value = New CloseWindowMessage(Me.ParentWindow)
                    WeakReferenceMessenger.Default.Send(value)
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, errMsg, MessageBoxButton.OK,
                                            MessageBoxImage.Warning)
            End Try

        End Sub
        Public Enum ENUM_NORMTEILPROPERTY
            ID
            TYPE
        End Enum
    #End Region

        ''' <summary>
        ''' Declared Shadows, so this event is separate from any PropertyChanged of the base class;
        ''' bindings through INotifyPropertyChanged subscribe to this one.
        ''' </summary>
        Public Shadows Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Also Shadows, so every call inside this class raises the event declared above.
        ''' </summary>
        Protected Shadows Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    #Region "Implementierung der Schnittstelle IAvalonPane"

        Protected _IsPaneSelected As Boolean
        Protected _IsActive As Boolean
        ''' <summary>
        ''' Placeholder that the constructor replaces with the localized part title.
        ''' </summary>
        Protected _Title As String = "Prüfplan"
        Protected _CanClose As Boolean = False
        Protected _IsVisible As Boolean = False

        Property ContentId As String Implements IAvalonPane.ContentId
        Property IconSource As ImageSource Implements IAvalonPane.IconSource

        ''' <summary>
        ''' Private implementation of IAvalonPane.IsSelected that the docking layer reaches only
        ''' through the interface. It notifies as "IsPaneSelected" and is independent of the public
        ''' IsSelected.
        ''' </summary>
        Private Property IsPaneSelected As Boolean Implements IAvalonPane.IsSelected
            Set(ByVal value As Boolean)
                _IsPaneSelected = value
                OnPropertyChanged("IsPaneSelected")
            End Set
            Get
                Return _IsPaneSelected
            End Get
        End Property

        Property IsActive As Boolean Implements IAvalonPane.IsActive
            Set(ByVal value As Boolean)
                _IsActive = value
                OnPropertyChanged("IsActive")

            End Set
            Get
                Return _IsActive
            End Get

        End Property

        Property Title As String Implements IAvalonPane.Title
            Set(ByVal value As String)

                _Title = value
                OnPropertyChanged("Title")

            End Set
            Get
                Return _Title
            End Get
        End Property

        Property CanClose As Boolean Implements IAvalonPane.CanClose
            Set(ByVal value As Boolean)

                _CanClose = value
                OnPropertyChanged("CanClose")
            End Set
            Get
                Return _CanClose
            End Get
        End Property

        Property IsVisible As Boolean Implements IAvalonPane.IsVisible
            Set(ByVal value As Boolean)

                _IsVisible = value
                OnPropertyChanged("IsVisible")

            End Set
            Get
                Return _IsVisible
            End Get
        End Property


#End Region
        ''' <summary>
        ''' Maps a property name to its current error messages. An entry exists only while that
        ''' property has at least one error, which is what HasErrors counts.
        ''' </summary>
        Private _errors As New Dictionary(Of String, List(Of String))()

        ''' <summary>
        ''' Returns Nothing for a Nothing name and for properties without errors, rather than an
        ''' empty list.
        ''' </summary>
        Public Function GetErrors(ByVal propertyName As String) As IEnumerable Implements INotifyDataErrorInfo.GetErrors
            If propertyName IsNot Nothing AndAlso _errors.ContainsKey(propertyName) Then

                Return _errors(propertyName)

            Else
                Return Nothing
            End If

        End Function


        ''' <summary>
        ''' True while at least one property has an entry, for example after an ID containing "*"
        ''' was set and not yet corrected.
        ''' </summary>
        Public ReadOnly Property HasErrors() As Boolean Implements INotifyDataErrorInfo.HasErrors
            Get
                Return _errors.Count > 0
            End Get

        End Property


        ''' <summary>
        ''' Every SetProperty call in this class validates right after the base assignment.
        ''' CallerMemberName supplies the calling property's name, which is "ID" when called from
        ''' the ID setter.
        ''' </summary>
        Protected Overrides Sub SetProperty(Of T)(ByRef member As T, val As T, <System.Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            MyBase.SetProperty(member, val, propertyName)
            ValidateProperty(propertyName, val)

        End Sub


        ''' <summary>
        ''' Runs the data-annotation attributes of the named property first. Only when they pass and
        ''' the property is ID are the custom checks added, and the result then replaces that
        ''' property's entry in _errors.
        ''' </summary>
        Private Sub ValidateProperty(Of T)(propertyName As String, value As T)
            Dim results = New List(Of ValidationResult)()

            ' TryValidateProperty looks up MemberName on this instance's type and throws
            ' ArgumentException if no such property exists, so callers must pass a real property
            ' name.
            Dim context = New ValidationContext(Me)
            context.MemberName = propertyName
            Validator.TryValidateProperty(value, context, results)
            Dim info As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture

            ' A failed Required check already produced a message, so the custom ID checks are
            ' skipped for an empty ID.
            If results.FirstOrDefault() Is Nothing Then
                ' Under Option Compare Text this comparison also matches "id" or "Id".
                If propertyName = "ID" Then
                    ' String.Equals on two strings is ordinal and case-sensitive, so "M6" and "m6"
                    ' count as different parts, even though Option Compare Text makes the
                    ' propertyName test above case-insensitive. SingleOrDefault throws if the list
                    ' already holds two parts with this ID. Without VorhandeneNormteileView no
                    ' existing part is found.
                    Dim IstSchonVorhanden = If(VorhandeneNormteileView Is Nothing, Nothing,
                                               (From x As ViewModel_StandardPart In VorhandeneNormteileView
                                                Where (String.Equals(ID, x.ID))).SingleOrDefault)

                    ' Check if there is any error "ID.IsNullOrEmpty or = "*" 
                    If String.IsNullOrEmpty(value.ToString) Then
                        Dim Meldung As String = String.Format("""{0}"" - {1}", ID, Localize.Validation.SternIstKeinGültigesZeichen)
                    ElseIf value.ToString.Contains("*") Then
                        ' For example, the ID "M6*" is rejected here with a message that begins
                        ' with the ID in quotes.
                        Dim Meldung As String = String.Format("""{0}"" - {1}", ID, Localize.Validation.SternIstKeinGültigesZeichen)
                        results.Add(New ValidationResult(Meldung))
                    ElseIf IstSchonVorhanden IsNot Nothing AndAlso AddEditMode = ENUM_NORMTEIL_ADD_EDIT_MODE.ADD_NEW Then
                        Dim Meldung As String = String.Format("""{0}"" - {1}", ID, Localize.Validation.DiesesNormteilIstBereitsVorhanden)
                        results.Add(New ValidationResult(Meldung))
                    End If
                End If
            End If

            ' Keeps only the message texts and overwrites any earlier list for this property, so
            ' errors from an earlier value do not pile up.
            If results.Any() Then
                _errors(propertyName) = results.Select(Function(c) c.ErrorMessage).ToList()
            Else
                ' Removing the entry once the property is valid lets HasErrors fall back to False
                ' when no other property has errors.
                _errors.Remove(propertyName)
            End If
            ' Raised after every validation, even when the error state did not change, so bound
            ' controls refresh their error display each time.
            RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(propertyName))

        End Sub
        Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements INotifyDataErrorInfo.ErrorsChanged

    End Class
End Namespace
