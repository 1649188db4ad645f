Option Explicit On
Option Strict On
Option Infer On
Imports CSVToPCDConverter_NS.ViewModel
Imports Common
Imports Common.BasisKlassen
Imports Common.PCDInfo.ClsPCDInfo
Imports Common.PCDInfo.XMLPCDInfo
Imports System.Diagnostics
Imports Common.ProcessThePPCommands
Imports System.ComponentModel
Imports Common.WriteToPCD
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Common.MTObservableCollection
Imports Common.ProcessIPDFile
Imports PCDLRN
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile.modProcessINSFile
Imports System.Runtime.CompilerServices
Imports Common.WriteToPCD.NS_SharedModuleForWritePCDCommands
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeatures
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports Common.ProcessINSFile.ProcessINSFile.oNORRALORAttributes
Imports Common.WpfCustomControlLib
Imports System.Windows

Namespace ViewModel
    ''' <summary>
    ''' View model for the NORRALOR attributes of one CSV feature view. Its commands write seat,
    ''' deep-hole and measurement routines into the active part program, and UpdateView marks the
    ''' entries that are already present there.
    ''' </summary>
    Public Class ViewModel_NorralorAttributes
        Inherits ViewModel_Base

        Public Property CorrespondingElementsitzView As ViewModel_CSVFeature
        Public Property CorrespondingTieflochbohrungView As ViewModel_CSVFeature

        ''' <summary>
        ''' The view this object was built for. The constructor takes every other reference from it,
        ''' and ID reads through it, so replacing it later changes ID but not the references already
        ''' copied.
        ''' </summary>
        Public Property CSVFeatureView As ViewModel_CSVFeature
        ''' <summary>
        ''' Supplies the IPD file name and the IPDDefaults that Command_SchreibeElementsitz hands to
        ''' the IPD import, so one setting file governs every entry of the list.
        ''' </summary>
        Public Property CSVFeaturesView As ViewModel_CSVFeatures

        Public Property FeatureAndOperationView As ViewModel_FeatureAndOperation
        ''' <summary>
        ''' Holds the PCD connection. Every command reads VM_PCD.PCD.ActivePartProgram again when it
        ''' runs, so switching the active part program between clicks changes where later commands
        ''' write.
        ''' </summary>
        Public Property VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect

        ''' <summary>
        ''' The collections start out empty but never Nothing, because each is created with New at
        ''' construction. A caller can still assign a different instance through the setter.
        ''' </summary>
        Public Property ElementstiftCollection As New CSVFeaturesViewCollectionClass
        ''' <summary>
        ''' Command_SchreibeAlleTieflochbohrungenFromButton walks this collection in its stored
        ''' order, so that order is the order in which the deep-hole routines are written.
        ''' </summary>
        Public Property TieflochbohrungCollection As New CSVFeaturesViewCollectionClass


        Public Property MessbareTieflochbohrungCollection As New CSVFeaturesViewCollectionClass
        Public Property MessungenPerTieflochbohrungCollection As New CSVFeaturesViewCollectionClass
        ''' <summary>
        ''' UpdateView compares this collection against the part program. Each entry has to expose
        ''' ID, IsAlreadyPresentInPP and IsMarkedForWriteIt.
        ''' </summary>
        Public Property AlleMessungenProNorralorElementCollection As New CSVFeaturesViewCollectionClass

        ''' <summary>
        ''' Taken from the CSV feature in the constructor and may be Nothing. WinkelZuTipZweiVektor
        ''' and Formelementtyp both check for that case before they read it.
        ''' </summary>
        Property NorralorAttributes As Common.ProcessINSFile.ProcessINSFile.oNORRALORAttributes

        ''' <summary>
        ''' CSVFeatureView is assigned first because every later line reads from it. If the argument
        ''' is Nothing, the next line throws and the error goes to a message box. All other
        ''' properties then stay Nothing, so later members that read them will fail.
        ''' </summary>
        Sub New(ByRef _CSVFeatureView As ViewModel_CSVFeature)
            ' Each assignment depends on the one before it. If CSVFeatureView.CSVFeature is
            ' Nothing, only the last line throws, so the three views are already set while
            ' NorralorAttributes stays Nothing.
            Try
                CSVFeatureView = _CSVFeatureView
                CSVFeaturesView = CSVFeatureView.VM_CSVFeatures
                VM_PCD = CSVFeatureView.VM_PCD
                FeatureAndOperationView = CSVFeatureView.VM_FeatOrOPR
                NorralorAttributes = CSVFeatureView.CSVFeature.NorralorAttributes
            Catch ex As Exception
                ' Gives the message box caption "ViewModel_NorralorAttributes - Sub New()", so the
                ' failing constructor can be told apart from the command failures, which have
                ' their own captions.
                Dim ProcedureName As String = $"{NameOf(ViewModel_NorralorAttributes)} - Sub New()"
                ' The error is shown and not rethrown. The caller therefore always gets an object
                ' back, which may be only partly filled.
                CustomMessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Reads through CSVFeatureView, so this only works after the constructor has set it.
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                Return CSVFeatureView.ID
            End Get
        End Property

        ''' <summary>
        ''' Returns NaN when there are no attributes, so a bound control shows no angle instead of
        ''' zero. Without attributes the setter drops the value but still raises the change, and the
        ''' binding reads NaN back.
        ''' </summary>
        Public Property WinkelZuTipZweiVektor As Double
            Get
                Dim retVal As Double = Double.NaN
                If NorralorAttributes IsNot Nothing Then
                    retVal = NorralorAttributes.WinkelZuTipZweiVektor
                End If
                Return retVal
            End Get
            Set(value As Double)
                If NorralorAttributes IsNot Nothing Then
                    NorralorAttributes.WinkelZuTipZweiVektor = value
                End If
                ' Raised on every assignment, even when the value has not changed or there is no
                ' attributes object. Setting 45 with attributes stores 45 and notifies. Setting 45
                ' without attributes only notifies.
                OnPropertyChanged(NameOf(WinkelZuTipZweiVektor))
            End Set
        End Property

        ''' <summary>
        ''' Without attributes this returns the enum's zero value, which looks the same as a real
        ''' type with that value.
        ''' </summary>
        ReadOnly Property Formelementtyp As ENUM_FORMELEMENTTYP
            Get
                If NorralorAttributes IsNot Nothing Then
                    Return NorralorAttributes.Formelementtyp
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Created once on first access. CanExecute is always True.
        ''' </summary>
        Private _Command_SchreibeAlleMessbarenTieflochbohrungen As RelayCommand.RelayCommand
        ''' <summary>
        ''' The first read by a binding creates the command, and every later read returns the same
        ''' instance.
        ''' </summary>
        Public ReadOnly Property Command_SchreibeAlleMessbarenTieflochbohrungen As RelayCommand.RelayCommand
            Get
                If _Command_SchreibeAlleMessbarenTieflochbohrungen Is Nothing Then
                    ' A plain Sub lambda, so the loop runs on whichever thread calls Execute. From
                    ' a button that is the UI thread, and the UI is blocked until every feature
                    ' has been processed.
                    _Command_SchreibeAlleMessbarenTieflochbohrungen = New RelayCommand.RelayCommand(Sub(obj As Object)
                                                                                                       Try
                                                                                                           ' The parameter must be an MTObservableCollection(Of
                                                                                                           ' ViewModel_CSVFeature). Anything else, including
                                                                                                           ' Nothing, throws here, so nothing is written and
                                                                                                           ' only a message box appears.
                                                                                                           Dim CSVFeatureViewCollection = TryCast(obj, MTObservableCollection(Of ViewModel_CSVFeature))
                                                                                                           If CSVFeatureViewCollection Is Nothing Then
                                                                                                               Throw New Exception($" CSVFeatureViewCollection Is Nothing")
                                                                                                           End If
                                                                                                           ' Fetching the active part program before the loop
                                                                                                           ' means a missing VM_PCD throws before any feature
                                                                                                           ' is touched. With three features where the second
                                                                                                           ' fails, the first is written, the third is not, and
                                                                                                           ' a single message box reports the error.
                                                                                                           Dim Cmds As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands
                                                                                                           'Add all Elements to Commands-Collection
                                                                                                           For Each SingleCSVFeatureView In CSVFeatureViewCollection
                                                                                                               ' Each feature's own command does the writing. If
                                                                                                               ' one Execute throws, the remaining features in the
                                                                                                               ' collection are skipped.
                                                                                                               SingleCSVFeatureView.Command_WriteMessbareTieflochbohrungFromButton.Execute(SingleCSVFeatureView)
                                                                                                           Next
                                                                                                       Catch ex As Exception
                                                                                                           ' The caption is built from the class name and the
                                                                                                           ' command name, and the exception text becomes the
                                                                                                           ' body.
                                                                                                           Dim ProcedureName As String = $"{NameOf(ViewModel_CSVFeature)} - {NameOf(Command_SchreibeAlleMessbarenTieflochbohrungen)}()"
                                                                                                           CustomMessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                                                                                       End Try
                                                                                                   End Sub,
                                                                                                   Function() True)
                End If
                Return _Command_SchreibeAlleMessbarenTieflochbohrungen
            End Get
        End Property

        Private _Command_SchreibeElementMessungFromUIButton As RelayCommand.RelayCommand
        ''' <summary>
        ''' Writes exactly one chosen feature-and-operation entry. The parameter has to be that
        ''' entry, and its VM_FeaturesAndOperationsInExecutionOrder and VM_CSVFeatures must be set.
        ''' </summary>
        Public ReadOnly Property Command_SchreibeElementMessungFromUIButton As RelayCommand.RelayCommand
            Get
                If _Command_SchreibeElementMessungFromUIButton Is Nothing Then
                    ' An Async Sub lambda. Execute returns to the caller at the first Await that
                    ' has not finished yet, so the caller cannot wait for the write to complete.
                    ' Errors are handled only by the Try inside.
                    _Command_SchreibeElementMessungFromUIButton = New RelayCommand.RelayCommand(Async Sub(obj As Object)
                                                                                                   Try
                                                                                                       ' TryCast gives Nothing for any other parameter
                                                                                                       ' type. The next line then throws, and the outer
                                                                                                       ' Catch reports it.
                                                                                                       Dim FOVM = TryCast(obj, ViewModel_FeatureAndOperation)
                                                                                                       ' The execution-order list holds all
                                                                                                       ' feature-and-operation entries, not only this
                                                                                                       ' feature's. The loop below therefore clears marks
                                                                                                       ' throughout the whole program plan.
                                                                                                       Dim FOOIEOVM As ViewModel_FeaturesAndOperationsInExecutionOrder = FOVM.VM_FeaturesAndOperationsInExecutionOrder
                                                                                                       Dim CSVFeaturesVM As ViewModel_CSVFeatures = FOVM.VM_CSVFeatures
                                                                                                       ' All marks are cleared first, so only the entry
                                                                                                       ' passed in stays marked for writing.
                                                                                                       For Each SingleFOVM In FOOIEOVM
                                                                                                           SingleFOVM.IsMarkedForWriteIt = False
                                                                                                       Next
                                                                                                       ' Example: if the list holds four entries and two
                                                                                                       ' are marked, passing the third leaves only the
                                                                                                       ' third marked after this line.
                                                                                                       FOVM.IsMarkedForWriteIt = True
                                                                                                       Dim CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature = FOVM.VM_CSVFeature.CSVFeature
                                                                                                       CSVFeaturesVM.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.IndexOf(CSVFeature)
                                                                                                       ' The writer is built from the whole features view
                                                                                                       ' model rather than from the single entry, so the
                                                                                                       ' marks set above are in place before it starts.
                                                                                                       Dim oWritePCDCommands = New ClsWritePCDCommands(CSVFeaturesVM)
                                                                                                       ' The task is awaited, so an exception rethrown inside
                                                                                                       ' the task is written to the trace output and then
                                                                                                       ' reaches the outer Catch, which reports it.
                                                                                                       Await Task.Run(Async Function()
                                                                                                                    Try
                                                                                                                        Await oWritePCDCommands.WritePCDCommandsAsync(False)
                                                                                                                    Catch ex As Exception
                                                                                                                        ' The trace line keeps a record of the failure even
                                                                                                                        ' if the message box is dismissed. The bare Throw
                                                                                                                        ' keeps the original exception and its stack for the
                                                                                                                        ' outer handler.
                                                                                                                        Trace.WriteLine($"Error in WritePCDCommandsAsync: {ex.Message}")
                                                                                                                        Throw
                                                                                                                    End Try
                                                                                                                End Function)
                                                                                                   Catch ex As Exception
                                                                                                       ' Shows the exception text from any step, whether
                                                                                                       ' from the casts, the marking loop or the awaited
                                                                                                       ' write.
                                                                                                       Dim ProcedureName As String = $"{NameOf(ViewModel_CSVFeature)} - {NameOf(Command_SchreibeAlleMessbarenTieflochbohrungen)}()"
                                                                                                       CustomMessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                                                                                   End Try
                                                                                               End Sub,
                                                                                               Function() True)
                End If
                Return _Command_SchreibeElementMessungFromUIButton
            End Get
        End Property

        Private _Command_SchreibeAlleTieflochbohrungenFromButton As RelayCommand.RelayCommand
        ''' <summary>
        ''' Ignores its parameter. The features come from this view model's
        ''' TieflochbohrungCollection, while the measurable deep-hole command takes its list as the
        ''' command parameter.
        ''' </summary>
        Public ReadOnly Property Command_SchreibeAlleTieflochbohrungenFromButton As RelayCommand.RelayCommand
            Get
                If _Command_SchreibeAlleTieflochbohrungenFromButton Is Nothing Then
                    _Command_SchreibeAlleTieflochbohrungenFromButton = New RelayCommand.RelayCommand(Sub(obj As Object)
                                                                                                         Try
                                                                                                             ' As in the measurable variant, a missing PCD
                                                                                                             ' connection fails here, before any deep-hole
                                                                                                             ' routine is written.
                                                                                                             Dim Cmds As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands
                                                                                                             'Add all Elements to Commands-Collection
                                                                                                             For Each SingleCSVFeatureView In TieflochbohrungCollection
                                                                                                                 ' Each feature view passes itself as the parameter
                                                                                                                 ' of its own command. A throw ends the loop, and the
                                                                                                                 ' features after it are not written.
                                                                                                                 SingleCSVFeatureView.Command_WriteTieflochbohrungFromButton.Execute(SingleCSVFeatureView)
                                                                                                             Next
                                                                                                         Catch ex As Exception
                                                                                                             Dim ProcedureName As String = $"{NameOf(ViewModel_CSVFeature)} - {NameOf(Command_SchreibeAlleMessbarenTieflochbohrungen)}()"
                                                                                                             CustomMessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                                                                                         End Try
                                                                                                     End Sub,
                                                                                                     Function() True)
                End If
                Return _Command_SchreibeAlleTieflochbohrungenFromButton
            End Get
        End Property

        Private _Command_SchreibeElementsitz As RelayCommand.RelayCommand
        ''' <summary>
        ''' Writes a seat routine for one feature-and-operation entry, which is passed as the
        ''' parameter. It first checks for an existing command with the same ID, then imports the
        ''' IPD file, then adds four commands at a cursor position taken from the feature's CSV
        ''' settings.
        ''' </summary>
        Public ReadOnly Property Command_SchreibeElementsitz As RelayCommand.RelayCommand
            Get
                If _Command_SchreibeElementsitz Is Nothing Then
                    _Command_SchreibeElementsitz = New RelayCommand.RelayCommand(Sub(obj As Object)
                                                                                     Try
                                                                                         ' Any parameter that is not a
                                                                                         ' ViewModel_FeatureAndOperation gives Nothing here,
                                                                                         ' and the duplicate check below is then skipped.
                                                                                         Dim FOVM = TryCast(obj, ViewModel_FeatureAndOperation)
                                                                                         Dim FOOIEOVM As ViewModel_FeaturesAndOperationsInExecutionOrder = Nothing
                                                                                         ' The command collection is read before the ID check
                                                                                         ' because the lookup needs it. A missing PCD
                                                                                         ' connection therefore fails at once, even for an
                                                                                         ' entry that would have been skipped.
                                                                                         Dim Cmds As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands
                                                                                         Dim CMD As PCDLRN.Command = Nothing
                                                                                         ' If the part program already holds a command with
                                                                                         ' this entry's ID, nothing is written. Running the
                                                                                         ' command twice therefore does not duplicate the
                                                                                         ' routine.
                                                                                         If FOVM IsNot Nothing Then
                                                                                             FOOIEOVM = FOVM.VM_FeaturesAndOperationsInExecutionOrder
                                                                                             CMD = Cmds.Item(FOVM.ID)
                                                                                             If CMD IsNot Nothing Then
                                                                                                 Exit Sub
                                                                                             End If
                                                                                         End If

                                                                                         ' Only entries linked to a CSV feature get a
                                                                                         ' routine. If VM_CSV is Nothing, the command ends
                                                                                         ' without writing anything and without a message.
                                                                                         If FOVM.VM_CSV IsNot Nothing Then
                                                                                             Dim CSVFeatureViewModel As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature = FOVM.VM_CSV.CSVFeature
                                                                                             ' The insertion point comes from the feature's CSV
                                                                                             ' settings. Every following write receives this CMD
                                                                                             ' as its reference.
                                                                                             CMD = ProcessINSFile.ProcessINSFile.PositionCursor.BasedOnSettings(Cmds, CSVFeatureViewModel.CSVSettings)

                                                                                             ' The file name comes from the shared CSV settings
                                                                                             ' of the feature list, not from the single feature,
                                                                                             ' so every seat routine imports the same IPD file.
                                                                                             Dim IPDFileName As String = CSVFeaturesView.VM_CSVSettings.IPDFileName
                                                                                             ' The IPD file is imported before anything is
                                                                                             ' written. A result of 0 ends the command silently,
                                                                                             ' with no commands added and no message.
                                                                                             Dim IPDFileResult As Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults.ENUM_IPDFILE = Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults.ImportIPDFileAndManageAllConditions(CSVFeaturesView.CSVFeatures.IPDDefaults, IPDFileName, Avalon_Window.WindowTitle)
                                                                                             If IPDFileResult = 0 Then
                                                                                                 Exit Sub
                                                                                             End If

                                                                                             ' A new BackgroundWorker is handed to the writer,
                                                                                             ' but nothing here starts it. The four writes below
                                                                                             ' are called directly from this Sub and run on the
                                                                                             ' calling thread.
                                                                                             Dim oWritePCDCommandsFromCSVFeature = New ClsWritePCDCommandsFromCSVFeature(CSVFeatureViewModel, New BackgroundWorker)
                                                                                             ' These four writes build the routine in this order,
                                                                                             ' each against the same CMD. The moves have to come
                                                                                             ' before the auto feature.
                                                                                             oWritePCDCommandsFromCSVFeature.Schreibe_MOVE_CLEARP(CMD)
                                                                                             oWritePCDCommandsFromCSVFeature.Schreibe_Taster(CMD, 1, 5)
                                                                                             oWritePCDCommandsFromCSVFeature.Schreibe_MoveCenterElementsitz(CMD, 1, 10D)
                                                                                             oWritePCDCommandsFromCSVFeature.Schreibe_AutoFeature(CMD)
                                                                                             If FOOIEOVM IsNot Nothing Then
                                                                                                 ' The entry found by CMD's ID is flagged as present.
                                                                                                 ' If no entry has that ID, nothing is flagged.
                                                                                                 Dim FOVMAD As ViewModel_FeatureAndOperation = FOOIEOVM.FindByID(CMD.ID)
                                                                                                 If FOVMAD IsNot Nothing AndAlso FOVMAD IsNot Nothing Then
                                                                                                     FOVMAD.IsAlreadyPresentInPP = True
                                                                                                 End If
                                                                                             End If
                                                                                         End If
                                                                                     Catch ex As Exception
                                                                                         ' Every failure in the duplicate check, the cursor
                                                                                         ' placement, the IPD import or the four writes is
                                                                                         ' reported here. Commands written before the failure
                                                                                         ' stay in the part program.
                                                                                         Dim ProcedureName As String = $"{NameOf(ViewModel_CSVFeature)} - {NameOf(Command_SchreibeElementsitz)}()"
                                                                                         CustomMessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                                                                     End Try
                                                                                 End Sub,
                                                                                 Function() True)
                End If
                Return _Command_SchreibeElementsitz
            End Get
        End Property

        ''' <summary>
        ''' Every entry whose ID already exists in Cmds is marked present and unmarked for writing.
        ''' Entries not found keep their current flags and are never reset. Returns True when the
        ''' whole collection was checked. Returns False after an exception, and entries handled
        ''' before the failure keep their new flags.
        ''' </summary>
        Public Function UpdateView(Cmds As Commands) As Boolean
            ' Starts as False so that any path ending in the Catch returns False.
            Dim retval As Boolean = False
            Try
                ' Example: the collection holds entries A, B and C, and the program contains A and
                ' C. A and C become present and unmarked, B keeps its flags, and the function
                ' returns True.
                For Each SingleInsertedCSVFeatureView In AlleMessungenProNorralorElementCollection
                    ' One lookup in the part program for each entry. The match is by ID alone, so
                    ' any command with an equal ID counts as present, whatever it contains.
                    Dim cmd = Cmds.Item(SingleInsertedCSVFeatureView.ID)
                    If cmd IsNot Nothing Then
                        SingleInsertedCSVFeatureView.IsAlreadyPresentInPP = True
                        ' Clearing the write mark together with setting present means an entry
                        ' that is already in the program is no longer flagged for writing.
                        SingleInsertedCSVFeatureView.IsMarkedForWriteIt = False
                    End If
                Next
                ' Reached only after every entry has been checked. An empty collection also gets
                ' here and returns True without touching any flags.
                retval = True
            Catch ex As Exception
                Dim ProcedureName As String = $"Class {NameOf(ViewModel_NorralorAttributes)} - {NameOf(UpdateView)}()"
                ' The exception is shown and not rethrown, so callers learn of the failure only
                ' through the False return.
                CustomMessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return retval
        End Function
    End Class
End Namespace
