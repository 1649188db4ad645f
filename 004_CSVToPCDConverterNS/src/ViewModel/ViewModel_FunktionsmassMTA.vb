' Models one MTA characteristic read from a CSV operation. The constructor takes the operation's
' type, resolves its features into measuring-point view models, maps the type to Art, and copies
' the text items into Benennung, FMK and Kommentare. Every Art assignment prunes points, picks a
' dimension picture and reruns Verify_IsWritable, which sets IsWriteAbleToPP from Art, the point
' count and the points' presence in part programs. State shared with the parent
' VM_FunktionsmasseMTA is the marked-items list, localization and the import flag. Option Compare
' Text makes the Select Case string matches below case-insensitive.
Option Compare Text

Imports Common.PCDWrapper.PCDObjectWrapper
Imports Common.BasisKlassen
Imports System.ComponentModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports System.ComponentModel.DataAnnotations
Imports System.Drawing
Imports CSVToPCDConverter_NS.ViewModel
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.Windows.Interop
Imports Common.CommonEnumerations
Imports Common.WriteToPCD.ClsWritePCDCommands
Imports Common.MTObservableCollection
Imports Common.CADAccessLibrary
Imports CSVConverter.Viewmodel
Imports Common.ProcessINSFile
Imports System.Drawing.Imaging
Imports CSVConverter.Common
Imports PCDLRN
Imports Common.WpfCustomControlLib

Namespace ViewModel

    ''' <summary>
    ''' Represents a ViewModel for MTA "Funktionsmasse..." 
    ''' </summary>
    Public Class ViewModel_FunktionsmassMTA
        Implements INotifyPropertyChanged

#Region "Commands"
        ''' <summary>
        ''' Backing fields for the command properties below; each getter creates its command on
        ''' first read and returns the same instance after that.
        ''' </summary>
        Protected _Command_F9 As RelayCommand.RelayCommand
        Protected _Command_Copy As RelayCommand.RelayCommand
        Protected _Command_AddMesspunkt As RelayCommand.RelayCommand
        Protected _Command_AssignMesspunktFromPP As RelayCommand.RelayCommand
#End Region
#Region "PCD"
        ''' <summary>
        ''' PCD automation handles. The second constructor passes them by reference to
        ''' InitializePCD, and this class assigns them nowhere else. With the parameterless
        ''' constructor they stay Nothing, so OnClickExecute_F9 exits early.
        ''' </summary>
        Private ReadOnly i_PCD As PCDLRN.Application
        Private ReadOnly i_Pp As PCDLRN.PartProgram
        Private ReadOnly i_Cmds As PCDLRN.Commands
        Private ReadOnly i_Cmd As PCDLRN.Command
#End Region

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder

#Region "Constructor"

        ''' <summary>
        ''' Leaves VM_FunktionsmasseMTA as Nothing. Reading IsImportFromCSVFile or Localize then
        ''' throws, and IsMarkedToWriteIt skips the shared marked list.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the ViewModel_FunktionsmassMTA class.
        ''' </summary>
        ''' <param name="_ViewModel_FeaturesAndOperationsInExecutionOrder">The _ViewModel_FeaturesAndOperationsInExecutionOrder parameter represents 
        ''' a reference to a ViewModel_FeaturesAndOperationsInExecutionOrder object.
        ''' "ByRef" is used to indicate that the object can be modified within the constructor.
        ''' </param>
        Public Sub New(ByRef _ViewModel_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder, ByVal _FeaturesAndOperation As ICSVFeature)
            ' Any exception is shown as a warning and the instance keeps whatever was filled in
            ' before the failure.
            Try
                Dim vm_csv_Features As ViewModel_CSVFeatures = _ViewModel_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures
                ' Must be set before anything reads IsImportFromCSVFile, Localize or
                ' IsMarkedToWriteIt, because those members forward to this parent view model.
                Me.VM_FunktionsmasseMTA = vm_csv_Features.VM_FunktionsmasseMTA
                Dim w_write As New ClsWritePCDCommands(vm_csv_Features)
                w_write.InitializePCD(Me.i_PCD, Me.i_Pp, Me.i_Cmds, vm_csv_Features)
                ' OnClickExecute_F9 later uses this ID as the key to look up the command in the
                ' part program.
                Me.ID = _FeaturesAndOperation.ID

                ' Inputs that are not CSV_OPR operations keep only their ID; no points, Art or
                ' texts are read for them.
                Dim ipr As CSV_OPR = TryCast(_FeaturesAndOperation, Common.ProcessINSFile.ProcessINSFile.CSV_OPR)
                If ipr IsNot Nothing Then

                    Me._Typ = ipr.OperationType

                    Select Case ipr.OperationType
                        Case "TELRILIN_DIST_PT_2PT", "TELRILIN_DIST_PT_3PT", "DIST", "SYM", "TELRILIN_PROFILE", "TELRILIN_POS_SQUARE", "TELRILIN_REF"
                            ' Each feature name is resolved through the parent. Names with no
                            ' matching view model are skipped without a message, so the point
                            ' count can end up lower than the feature count, and Verify_IsWritable
                            ' then reports false.
                            For Each icsvObj As ClsCSVFeature In ipr.FeatureInExecutionOrder
                                Dim vm As ViewModel_CSVFeature = _ViewModel_FeaturesAndOperationsInExecutionOrder.Find_VM_CSVFeature_ById(icsvObj.CSVFeatureName)
                                If vm IsNot Nothing Then
                                    Me.MesspunkteMTA.Add(vm)
                                End If
                            Next

                            ' Art is assigned only after all points are added, because its setter
                            ' prunes the point list and counts it in Verify_IsWritable. Setting
                            ' Art first would validate an empty list.
                            Select Case ipr.OperationType
                                Case "TELRILIN_DIST_PT_2PT"
                                    Me.Art = ENUM_MERKMALART_MTA.PUNKT_GERADE
                                Case "TELRILIN_DIST_PT_3PT"
                                    Me.Art = ENUM_MERKMALART_MTA.PUNKT_EBENE
                                Case "DIST"
                                    Me.Art = ENUM_MERKMALART_MTA.DISTANZ
                                Case "SYM"
                                    Me.Art = ENUM_MERKMALART_MTA.SYMMETRIE
                                Case "TELRILIN_PROFILE"
                                    Me.Art = ENUM_MERKMALART_MTA.TMAX
                                Case "TELRILIN_POS_SQUARE"
                                    Me.Art = ENUM_MERKMALART_MTA.LAGE

                                ' TELRILIN_REF is treated as DISTANZ, so like DIST it needs exactly two
                                ' points to be writable.
                                Case "TELRILIN_REF"
                                    Me.Art = ENUM_MERKMALART_MTA.DISTANZ

                                Case Else
                            End Select


                        ' Unsupported types get a warning. Art stays UNKNOWN and MesspunkteMTA
                        ' stays empty, but the text items below are still read.
                        Case Else
                            CustomMessageBox.Show("Not yet supported Operation type: " & ipr.OperationType, "ViewModel_FunktionsmassMTA - Sub New(2)", MessageBoxButton.OK, MessageBoxImage.Warning)
                    End Select

                    ' The first text item of the operation becomes the fixed designation.
                    Me.Benennung = ipr.CSVFeature.TXT.Items(0)
                    ' Holds whatever FindItemByString returns for the "FMK" key.
                    Me.FMK = ipr.CSVFeature.TXT.FindItemByString("FMK")
                    ' Keeps only non-empty items. Example: items "A", "", "B" give Kommentare
                    ' ["A", "B"].
                    For Each s As String In ipr.CSVFeature.TXT.AllItems
                        If Not String.IsNullOrEmpty(s) Then
                            Me.Kommentare.Add(s)
                        End If
                    Next
                End If


            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FunktionsmassMTA - Sub New(2) ", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
#End Region
#Region "Properties"
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_FeatureAndOperation As ViewModel_FeatureAndOperation
        Property VM_FeatureAndOperation As ViewModel_FeatureAndOperation
            Get
                Return Me._VM_FeatureAndOperation
            End Get
            Set(value As ViewModel_FeatureAndOperation)
                Me._VM_FeatureAndOperation = value
                OnPropertyChanged(NameOf(Me.VM_FeatureAndOperation))
            End Set
        End Property

        ''' <summary>
        ''' Stores nothing itself; it reads and writes the flag on the parent VM_FunktionsmasseMTA.
        ''' </summary>
        Property IsImportFromCSVFile As Boolean
            Get
                Return Me.VM_FunktionsmasseMTA.IsImportFromCSVFile
            End Get
            Set(value As Boolean)
                Me.VM_FunktionsmasseMTA.IsImportFromCSVFile = value
                OnPropertyChanged(NameOf(Me.IsImportFromCSVFile))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _LfdNr As Integer
        ''' <summary>
        ''' LfdNr represents the sequence number in the first column
        ''' </summary>
        Property LfdNr As Integer
            Get
                Return Me._LfdNr
            End Get
            Set(value As Integer)
                Me._LfdNr = value
                OnPropertyChanged(NameOf(Me.LfdNr))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _PosNr As String
        Property PosNr As String
            Get
                Return Me._PosNr
            End Get
            Set(value As String)
                Me._PosNr = value
                OnPropertyChanged(NameOf(Me.PosNr))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _ID As String
        Property ID As String
            Get
                Return Me._ID
            End Get
            Set(value As String)
                Me._ID = value
                OnPropertyChanged(NameOf(Me.ID))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _FZStrukturKz As String
        Property FZStrukturKz As String
            Get
                Return Me._FZStrukturKz
            End Get
            Set(value As String)
                Me._FZStrukturKz = value
                OnPropertyChanged(NameOf(Me.FZStrukturKz))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Typ As String
        ''' <summary>
        ''' Checktype -> 1st value of column 3
        ''' </summary>
        ReadOnly Property Typ As String
            Get
                Return Me._Typ
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Benennung As String
        ''' <summary>
        ''' Benennung -> not editable value of column 3
        ''' </summary>
        Property Benennung As String
            Get
                Return Me._Benennung
            End Get
            Set(value As String)
                Me._Benennung = value
                OnPropertyChanged(NameOf(Me.Benennung))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Kommentare As New List(Of String)
        ''' <summary>
        ''' Kommentare -> not editable further values of column 3
        ''' </summary>
        Property Kommentare As List(Of String)
            Get
                Return Me._Kommentare
            End Get
            Set(value As List(Of String))
                Me._Kommentare = value
                OnPropertyChanged(NameOf(Me.Kommentare))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _FMK As String
        ''' <summary>
        ''' Stand of and the Toleranzen stand from the "FMK" string
        ''' </summary>
        Property FMK As String
            Get
                Return Me._FMK
            End Get
            Set(value As String)
                Me._FMK = value
                OnPropertyChanged(NameOf(Me.FMK))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Bemerkung As String
        Property Bemerkung As String
            Get
                Return Me._Bemerkung
            End Get
            Set(value As String)
                Me._Bemerkung = value
                OnPropertyChanged(NameOf(Me.Bemerkung))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Cpk As String
        Property Cpk As String
            Get
                Return Me._Cpk
            End Get
            Set(value As String)
                Me._Cpk = value
                OnPropertyChanged(NameOf(Me.Cpk))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Image As BitmapSource
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _DimensionBitmap As Bitmap
        Property Image As BitmapSource
            Set(value As BitmapSource)
                ' Stores the value without raising PropertyChanged. The getter returns it as is
                ' until a DimensionBitmap assignment clears it.
                Me._Image = value
            End Set

            Get
                ' Converted once per bitmap: setting DimensionBitmap clears _Image and raises
                ' PropertyChanged for Image, so the next read converts the new bitmap.
                If Me._Image Is Nothing AndAlso Me.DimensionBitmap IsNot Nothing Then
                    Me._Image = Converter.Converter_ErrorWarningMessageTypeToImage.CreateSourceFromBitmap(Me.DimensionBitmap)
                End If

                Return Me._Image
            End Get
        End Property


        ''' <summary>
        ''' Dimension bitmap
        ''' </summary>
        Public Property DimensionBitmap As Bitmap
            Get
                Return Me._DimensionBitmap
            End Get
            Set(value As Bitmap)
                Me._DimensionBitmap = value
                Me._Image = Nothing
                OnPropertyChanged(NameOf(Me.DimensionBitmap))
                OnPropertyChanged(NameOf(Me.Image))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _MesspunkteMTA As New ViewModel_MesspunkteMTA
        ''' <summary>
        ''' Meßpunkte contains the messpunkte for this MTA feature
        ''' </summary>
        Property MesspunkteMTA As ViewModel_MesspunkteMTA
            Get
                Return Me._MesspunkteMTA
            End Get
            Set(value As ViewModel_MesspunkteMTA)
                Me._MesspunkteMTA = value
                OnPropertyChanged(NameOf(Me.MesspunkteMTA))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _ToleranzAusrichtung As New MTObservableCollection(Of ViewModel_Toleranzausrichtung)
        ''' <summary>
        '''Toleranzausrichtung for Art = Position
        ''' </summary>
        Property ToleranzAusrichtung As MTObservableCollection(Of ViewModel_Toleranzausrichtung)
            Get
                Return Me._ToleranzAusrichtung
            End Get
            Set(value As MTObservableCollection(Of ViewModel_Toleranzausrichtung))
                Me._ToleranzAusrichtung = value
                OnPropertyChanged(NameOf(Me.ToleranzAusrichtung))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _Art As ENUM_MERKMALART_MTA = ENUM_MERKMALART_MTA.UNKNOWN

        ''' <summary>
        ''' Art 
        ''' </summary>
        Property Art As ENUM_MERKMALART_MTA
            Get
                Return Me._Art
            End Get
            Set(value As ENUM_MERKMALART_MTA)
                Try
                    ' The new value is stored first so that Verify_IsWritable further down checks
                    ' against it.
                    _Art = value

                    ' Runs for every Art, before the type-specific pruning, so the counts in
                    ' Verify_IsWritable ignore blank points except the last one.
                    Remove_MesspunkteWithEmptyIDs()

                    Select Case value
                        Case ENUM_MERKMALART_MTA.TMAX
                            Me.DimensionBitmap = My.Resources.Dimension_Profile

                        Case ENUM_MERKMALART_MTA.LAGE
                            Me.DimensionBitmap = My.Resources.Dimension_Location1

                            ' Only LAGE also drops user-selectable points, leaving the single
                            ' fixed point that Verify_IsWritable needs for LAGE.
                            Remove_MesspunkteWhichAreUserSelectable()

                        Case ENUM_MERKMALART_MTA.PUNKT_GERADE, ENUM_MERKMALART_MTA.PUNKT_EBENE, ENUM_MERKMALART_MTA.DISTANZ
                            Me.DimensionBitmap = My.Resources.Dimension_Distance1

                        Case ENUM_MERKMALART_MTA.DISTANZMAX, ENUM_MERKMALART_MTA.DISTANZMIN
                            Me.DimensionBitmap = My.Resources.Dimension_Distance1

                        Case ENUM_MERKMALART_MTA.POSITION
                            Me.DimensionBitmap = My.Resources.Dimension_Position1

                        Case ENUM_MERKMALART_MTA.SYMMETRIE
                            Me.DimensionBitmap = My.Resources.Dimension_Symmetry1

                        ' UNKNOWN and any value not listed get no picture; DimensionBitmap =
                        ' Nothing also clears Image.
                        Case Else
                            Me.DimensionBitmap = Nothing
                    End Select

                    ' Recomputes IsWriteAbleToPP from the pruned list. The Boolean result is not
                    ' used here.
                    Me.Verify_IsWritable()

                Catch ex As Exception
                    CustomMessageBox.Show(ex.Message, "Property Art()", MessageBoxButton.OK, MessageBoxImage.Warning)

                Finally
                    ' Raised in Finally, so bindings are notified even when pruning or validation
                    ' threw.
                    OnPropertyChanged(NameOf(Me.Art))
                End Try
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_AttachPPs As New ViewModel_AttachPPs
        ''' <summary>
        '''"Unverküpftes Programm" - VM to get access of the attached PPs and the Commands
        ''' </summary>
        Property VM_AttachPPs As ViewModel_AttachPPs
            Get
                Return Me._VM_AttachPPs
            End Get
            Set(value As ViewModel_AttachPPs)
                Me._VM_AttachPPs = value
                OnPropertyChanged(NameOf(Me.VM_AttachPPs))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_Distanzen As New ViewModel_DistanzenMinMax
        ''' <summary>
        ''' For e.g. Distanzen. Distance MIN and MAX 
        ''' </summary>
        Property VM_Distanzen As ViewModel_DistanzenMinMax
            Get
                Return Me._VM_Distanzen
            End Get
            Set(value As ViewModel_DistanzenMinMax)
                Me._VM_Distanzen = value
                OnPropertyChanged(NameOf(Me.VM_Distanzen))
            End Set
        End Property

        Private _VM_FunktionsmasseMTA As ViewModel_FunktionsmasseMTA
        ''' <summary>
        ''' For a Class to have access to global objects
        ''' </summary>
        Property VM_FunktionsmasseMTA As ViewModel_FunktionsmasseMTA
            Get
                Return Me._VM_FunktionsmasseMTA
            End Get
            Set(value As ViewModel_FunktionsmasseMTA)
                Me._VM_FunktionsmasseMTA = value
                OnPropertyChanged(NameOf(Me.VM_FunktionsmasseMTA))
            End Set
        End Property

#Region "Import From Powerpoint"
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Slide As Microsoft.Office.Interop.PowerPoint.Slide
        Property Slide As Microsoft.Office.Interop.PowerPoint.Slide
            Get
                Return Me._Slide
            End Get
            Set(value As Microsoft.Office.Interop.PowerPoint.Slide)
                Me._Slide = value
                OnPropertyChanged(NameOf(Me.Slide))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IndexShade As Integer
        Property IndexShade As Integer
            Get
                Return Me._IndexShade
            End Get
            Set(value As Integer)
                Me._IndexShade = value
                OnPropertyChanged(NameOf(Me.IndexShade))
            End Set
        End Property


#End Region
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelected As Boolean
        Public Property IsSelected As Boolean
            Get
                Return Me._IsSelected
            End Get
            Set(value As Boolean)
                Me._IsSelected = value
                OnPropertyChanged(NameOf(Me.IsSelected))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsErrorFoundDuringImport As Boolean
        Public Property IsErrorFoundDuringImport As Boolean
            Get
                Return Me._IsErrorFoundDuringImport
            End Get
            Set(value As Boolean)
                Me._IsErrorFoundDuringImport = value
                OnPropertyChanged(NameOf(Me.IsErrorFoundDuringImport))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsAlreadyPresentInPP As Boolean
        Public Property IsAlreadyPresentInPP As Boolean
            Get
                Return Me._IsAlreadyPresentInPP
            End Get
            Set(value As Boolean)
                Me._IsAlreadyPresentInPP = value
                OnPropertyChanged(NameOf(Me.IsAlreadyPresentInPP))
            End Set
        End Property


        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsMarkedToWriteIt As Boolean
        ''' <summary>
        ''' Keeps the parent's MarkedItems list in step with this flag. True adds this instance
        ''' once; setting it true twice still leaves one entry. False removes it.
        ''' </summary>
        Public Property IsMarkedToWriteIt As Boolean
            Get
                Return Me._IsMarkedToWriteIt
            End Get
            Set(value As Boolean)
                Me._IsMarkedToWriteIt = value

                If Me.VM_FunktionsmasseMTA IsNot Nothing Then
                    If value = True Then
                        Me.VM_FunktionsmasseMTA.MarkedItems.IndexOf(Me)
                        If Me.VM_FunktionsmasseMTA.MarkedItems.IndexOf(Me) = -1 Then
                            Me.VM_FunktionsmasseMTA.MarkedItems.Add(Me)
                        End If
                    Else
                        Me.VM_FunktionsmasseMTA.MarkedItems.Remove(Me)
                    End If
                    ' Assigning the list to itself runs the MarkedItems setter again with the same
                    ' reference.
                    Me.VM_FunktionsmasseMTA.MarkedItems = Me.VM_FunktionsmasseMTA.MarkedItems
                End If

                OnPropertyChanged(NameOf(Me.IsMarkedToWriteIt))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsWriteAbleToPP As Boolean
        Public Property IsWriteAbleToPP As Boolean
            Get
                Return Me._IsWriteAbleToPP
            End Get
            Set(value As Boolean)
                Me._IsWriteAbleToPP = value
                OnPropertyChanged(NameOf(Me.IsWriteAbleToPP))
            End Set
        End Property

        ''' <summary>
        ''' Pure pass-through to the parent view model. The setter raises no PropertyChanged here.
        ''' </summary>
        Public Property Localize() As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                Return Me.VM_FunktionsmasseMTA.Localize
            End Get

            Set(ByVal value As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV)
                Me.VM_FunktionsmasseMTA.Localize = value
            End Set
        End Property
#End Region
#Region "INotifyPropertyChanged Members"
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raises the PropertyChanged event.
        ''' </summary>
        ''' <param name="propertyName">The name of the property that changed.</param>
        Protected Overridable Overloads Sub OnPropertyChanged(ByVal propertyName As String)
            ' Raised for every setter that calls it, even when the new value equals the old one.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
#End Region

        ''' <summary>
        ''' Runs OnClickExecute_F9; CanExecute always returns True.
        ''' </summary>
        Public ReadOnly Property Command_F9 As RelayCommand.RelayCommand
            Get
                If Me._Command_F9 Is Nothing Then
                    Me._Command_F9 = New RelayCommand.RelayCommand(Sub() Me.OnClickExecute_F9(),
                                                              Function() True
                                                              )
                End If

                Return Me._Command_F9
            End Get
        End Property

        Public ReadOnly Property Command_Copy As RelayCommand.RelayCommand
            Get
                If Me._Command_Copy Is Nothing Then
                    Me._Command_Copy = New RelayCommand.RelayCommand(Sub()
                                                                     End Sub,
                                                              Function() True
                                                              )
                End If

                Return Me._Command_Copy
            End Get
        End Property

        Public ReadOnly Property Command_AddMesspunkt As RelayCommand.RelayCommand
            Get
                If Me._Command_AddMesspunkt Is Nothing Then
                    ' Adds a new point through OnClickExecute_AddMesspunkt. Art is not reassigned,
                    ' so IsWriteAbleToPP is not re-evaluated until the next Art change.
                    Me._Command_AddMesspunkt = New RelayCommand.RelayCommand(Sub() Me.OnClickExecute_AddMesspunkt(),
                                                              Function() True
                                                              )
                End If

                Return Me._Command_AddMesspunkt
            End Get
        End Property

        Public ReadOnly Property Command_AssignMesspunktFromPP As RelayCommand.RelayCommand
            Get
                If Me._Command_AssignMesspunktFromPP Is Nothing Then
                    ' Opens Window_PCDCommands modally; ShowDialog blocks until the window closes.
                    ' Errors are shown as a warning instead of escaping the command.
                    Me._Command_AssignMesspunktFromPP = New RelayCommand.RelayCommand(Sub()
                                                                                          Try
                                                                                              Dim w_PPCommands As New Window_PCDCommands

                                                                                              w_PPCommands.ShowDialog()
                                                                                          Catch ex As Exception
                                                                                              CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Command_AssignMesspunktFromPP()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                          End Try
                                                                                      End Sub,
                                                              Function() True
                                                              )
                End If

                Return Me._Command_AssignMesspunktFromPP
            End Get
        End Property


        ''' <summary>
        ''' Returns true only when every check passes, and mirrors that in IsWriteAbleToPP. Required
        ''' point counts: DISTANZ and SYMMETRIE exactly 2, PUNKT_GERADE 3, PUNKT_EBENE 4, LAGE 1,
        ''' TMAX at least 1. Example: PUNKT_GERADE with 3 points, each found in the part program or
        ''' an attached one, gives True; with 2 points it gives False.
        ''' </summary>
        Public Function Verify_IsWritable() As Boolean
#Region "Determine if we can write to PCD"
            Dim ret As Boolean = True
            ' Cleared up front, so any early Exit Try or exception leaves the item marked not
            ' writable.
            Me.IsWriteAbleToPP = False
            Try
                ' An item already in the program, or one with no known Art, is never writable.
                If Me.IsAlreadyPresentInPP = True OrElse Me.Art = ENUM_MERKMALART_MTA.UNKNOWN Then
                    ret = False
                    ' Exit Try jumps past End Try straight to Return ret, skipping the line that
                    ' sets IsWriteAbleToPP to True.
                    Exit Try
                End If

                Select Case Me.Art
                    Case ENUM_MERKMALART_MTA.DISTANZ, ENUM_MERKMALART_MTA.SYMMETRIE
                        If Me.MesspunkteMTA.Count <> 2 Then
                            ret = False
                            Exit Try
                        End If

                    Case ENUM_MERKMALART_MTA.PUNKT_GERADE
                        If Me.MesspunkteMTA.Count <> 3 Then
                            ret = False
                            Exit Try
                        End If

                    Case ENUM_MERKMALART_MTA.PUNKT_EBENE
                        If Me.MesspunkteMTA.Count <> 4 Then
                            ret = False
                            Exit Try
                        End If

                    Case ENUM_MERKMALART_MTA.TMAX
                        If Me.MesspunkteMTA.Count < 1 Then
                            ret = False
                            Exit Try
                        End If
                    Case ENUM_MERKMALART_MTA.LAGE
                        If Me.MesspunkteMTA.Count <> 1 Then
                            ret = False
                            Exit Try
                        End If

                    Case Else
                        CustomMessageBox.Show("Unsupported Art: " & Me.Art, "ViewModel_FunktionsmassMTA - Verify_IsWritable()", MessageBoxButton.OK, MessageBoxImage.Warning)
                End Select

                ' Every point must exist either in the current part program or in an attached one.
                ' A single missing point blocks writing.
                For Each msga In Me.MesspunkteMTA
                    If msga.IsAlreadyPresentInPP = False AndAlso msga.IsPresentInAttachedPP = False Then
                        ret = False
                        Exit Try
                    End If
                Next

                'OK - Write_To_PP() now
                Me.IsWriteAbleToPP = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FunktionsmassMTA - Verify_IsWritable()", MessageBoxButton.OK, MessageBoxImage.Warning)

                ' The exception path returns False directly. IsWriteAbleToPP is already False from
                ' the start of the method.
                Return False
            End Try

            Return ret

#End Region
        End Function

        ''' <summary>
        ''' Walks the desktop's top-level windows in z-order (first GW_CHILD of the desktop, then
        ''' GW_HWNDNEXT). For each visible window that has child windows, a non-empty caption and a
        ''' class name, and whose caption starts with one of the listed prefixes, it calls
        ''' Click_ButtonsInDialog.
        ''' </summary>
        Private Sub Click_ButtonToCloseTheCommandDialog(ByVal cmd As PCDLRN.Command)
            Dim h_wndCurrent As IntPtr
            ' Find first of all windows (parent window) that matches a certain caption.
            h_wndCurrent = NativeMethods.GetDesktopWindow()
            h_wndCurrent = NativeMethods.GetWindow(h_wndCurrent, NativeMethods.GetWindowConstants.GW_CHILD)

            Try
                ' Nun haben wir erstes Fenster

                Dim w_PCD_Version As String = cmd.SolveExpression("GETSETTING(""LangStr(26113)"")").StringValue
                Dim w_anzahlZeilenversion = w_PCD_Version.Split(vbCrLf)
                'PCD 6.x : "Version 6.1.3531.0 " & vbCrLf & "Modul 6.1.3531.0 " -> 2
                'PCD 5.x: "Version 5.4.2445 "  -> 1 

                While Not h_wndCurrent.ToInt32 = 0

                    ' Windows without child controls are skipped, since there would be no button
                    ' to press.
                    Dim h_wndTmp As IntPtr = NativeMethods.GetWindow(h_wndCurrent, NativeMethods.GetWindowConstants.GW_CHILD)
                    If Not h_wndTmp.ToInt32 = 0 Then
                        Dim h_style As Integer = NativeMethods.GetWindowLong(h_wndCurrent, NativeMethods.GWL_STYLE)
                        If (h_style And NativeMethods.WS_VISIBLE) = NativeMethods.WS_VISIBLE Then
                            ' Both buffers start as 255 spaces. Trim strips the unused padding,
                            ' and the final remaining character is then cut off before the caption
                            ' is compared.
                            Dim h_windowtext As New String(" "c, 255) '  lpWindowText As String
                            NativeMethods.GetWindowText(h_wndCurrent, h_windowtext, 255)
                            h_windowtext = h_windowtext.Trim
                            If Not h_windowtext.Length = 0 Then
                                h_windowtext = h_windowtext.Substring(0, h_windowtext.Length - 1)

                                Dim h_classname As New String(" "c, 255) '  lpClassName As String
                                NativeMethods.GetClassName(h_wndCurrent, h_classname, 255)
                                h_classname = h_classname.Trim
                                If Not h_classname.Length = 0 Then
                                    h_classname = h_classname.Substring(0, h_classname.Length - 1)

                                    ' String.StartsWith is not covered by Option Compare Text, so
                                    ' these prefixes are matched with case sensitivity.
                                    If h_windowtext.StartsWith("Construct") OrElse h_windowtext.StartsWith("Abhängig") OrElse h_windowtext.StartsWith("Benutzerdefiniert") Then
                                        Me.Click_ButtonsInDialog(h_wndCurrent.ToInt32)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    h_wndCurrent = NativeMethods.GetWindow(h_wndCurrent, NativeMethods.GetWindowConstants.GW_HWNDNEXT)
                End While
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Click_ButtonToCloseTheCommandDialog()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Scans the dialog's child windows for a visible control whose class name contains
        ''' "button" (any case) and whose upper-cased text is CLOSE, ABBRECHEN, SCHLIEßEN or OK. It
        ''' then sends it a left mouse down (wParam 1, left button held) followed by a mouse up,
        ''' which acts as a click.
        ''' </summary>
        Private Sub Click_ButtonsInDialog(ByVal lhWndParent As Integer)
            Dim h_wndCurrent As IntPtr
            Try
                h_wndCurrent = NativeMethods.GetWindow(New IntPtr(lhWndParent), NativeMethods.GetWindowConstants.GW_CHILD)
                While (Not h_wndCurrent.ToInt32 = 0)
                    If (NativeMethods.GetWindowLong(h_wndCurrent, NativeMethods.GWL_STYLE) And NativeMethods.WS_VISIBLE) = NativeMethods.WS_VISIBLE Then

                        Dim h_classname As New String(" "c, 255) '  lpClassName As String
                        NativeMethods.GetClassName(h_wndCurrent, h_classname, 255)
                        ' Class names without "button" are skipped before their text is read, so
                        ' only button controls are compared against the caption list.
                        If h_classname.ToLower.IndexOf("button") <> -1 Then
                            h_classname = h_classname.Trim
                            h_classname = h_classname.Substring(0, h_classname.Length - 1)

                            Dim h_windowtext As New String(" "c, 255) '  lpWindowText As String
                            NativeMethods.GetWindowText(h_wndCurrent, h_windowtext, 255)
                            h_windowtext = h_windowtext.Trim
                            If Not h_windowtext.Length = 0 Then
                                h_windowtext = h_windowtext.Substring(0, h_windowtext.Length - 1)
                            End If

                            If String.Equals(h_windowtext.ToUpper, "CLOSE") OrElse String.Equals(h_windowtext.ToUpper, ("ABBRECHEN")) OrElse String.Equals(h_windowtext.ToUpper, ("SCHLIEßEN")) OrElse String.Equals(h_windowtext.ToUpper, ("OK")) Then
                                ' Leaving the loop here keeps h_wndCurrent on the matching button.
                                ' When no button matches, the loop ends at a zero handle and the
                                ' two messages below go to that handle.
                                Exit While
                            End If

                        End If
                    End If
                    h_wndCurrent = NativeMethods.GetWindow(h_wndCurrent, NativeMethods.GetWindowConstants.GW_HWNDNEXT)
                End While

                NativeMethods.SendMessage(h_wndCurrent, 513, 1, 0) ' WM_LBUTTONDOWN
                NativeMethods.SendMessage(h_wndCurrent, 514, 0, 0) ' WM_LBUTTONUP

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Click_ButtonsInDialog()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Takes out points whose ID is null or empty, except the last point in the list, which is
        ''' kept even when blank. Example: IDs "P1", "", "" leave "P1" and the final "". Removals
        ''' are collected first and applied after the loop, so the collection is not changed while
        ''' it is being enumerated.
        ''' </summary>
        Private Sub Remove_MesspunkteWithEmptyIDs()
            Try
                Dim remove_it As New List(Of ViewModel_CSVFeature)

                For Each msgp In Me.MesspunkteMTA
                    ' IndexOf finds the item's position; reaching the last position ends the scan
                    ' without checking that item.
                    If Me.MesspunkteMTA.IndexOf(msgp) = Me.MesspunkteMTA.Count - 1 Then
                        Exit For
                    End If

                    If String.IsNullOrEmpty(msgp.ID) Then
                        remove_it.Add(msgp)
                    End If
                Next

                For Each msgp In remove_it
                    Me.MesspunkteMTA.Remove(msgp)
                Next
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_FunktionsmassMTA - Remove_MesspunkteWithEmptyIDs", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Same two-pass removal as Remove_MesspunkteWithEmptyIDs, but the condition is
        ''' IsSelectableByUser, and the last point is again always kept.
        ''' </summary>
        Private Sub Remove_MesspunkteWhichAreUserSelectable()
            Try
                Dim remove_it As New List(Of ViewModel_CSVFeature)

                For Each msgp In Me.MesspunkteMTA
                    If Me.MesspunkteMTA.IndexOf(msgp) = Me.MesspunkteMTA.Count - 1 Then
                        Exit For
                    End If
                    If msgp.IsSelectableByUser = True Then
                        remove_it.Add(msgp)
                    End If
                Next

                For Each msgp In remove_it
                    Me.MesspunkteMTA.Remove(msgp)
                Next
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Remove_MesspunkteWhichAreUserSelectable", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Looks up the command for this item's ID in the part program and makes PCD the active
        ''' application. It sets the insertion point after that command and opens its dialog, then
        ''' calls Click_ButtonToCloseTheCommandDialog to press a close or OK button in any matching
        ''' dialog window.
        ''' </summary>
        Private Sub OnClickExecute_F9()
            Try
                ' With the parameterless constructor these handles are Nothing, so the handler
                ' returns without doing anything.
                If Me.i_Cmds Is Nothing OrElse Me.i_PCD Is Nothing Then
                    Exit Try
                End If

                Dim cmds As PCDLRN.Commands = Me.i_Pp.Commands
                Dim cmd As PCDLRN.Command = cmds.Item(Me.ID)
                ' When no command has this ID, nothing is activated or opened.
                If cmd IsNot Nothing Then

                    Me.i_PCD.SetActive()

                    cmds.InsertionPointAfter(cmd)

                    cmd.Dialog()
                    Me.Click_ButtonToCloseTheCommandDialog(cmd)


                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Command_F9 - OnClickExecute_F9()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Create a empty new measuring point "Messpunkt"
        ''' </summary>
        Private Sub OnClickExecute_AddMesspunkt()
            Try
                ' The point is built from a new ClsCSVFeature and appended at the end, so the
                ' pruning helpers, which always keep the last point, leave it in place.
                Dim icsv As New ClsCSVFeature

                Dim msga As New ViewModel_CSVFeature(icsv)
                Me.MesspunkteMTA.Add(msga)


            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Command_AddMesspunkt()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
    End Class


End Namespace
