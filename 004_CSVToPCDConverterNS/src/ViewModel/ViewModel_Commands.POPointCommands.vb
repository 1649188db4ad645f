' Adds lazily built asynchronous commands to the ViewModel_Commands partial class, all working
' through the shared CSVFeaturesPresenter. Each property creates its AsyncRelayCommand on first
' read and stores it in a backing field, so every later read returns that same instance. The
' execute delegates hand the work to presenter helpers: reading and wrapping the measuring
' program, replacing PO points with different operation modes, writing alignment points, and
' comparing against CAD. Exceptions are caught inside each delegate and shown to the user, so a
' failure ends that run without leaving the command. The can-execute delegates gate on part
' program access, on PO point features being present, or on an active part program.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Threading
Imports CommunityToolkit.Mvvm.Input
Imports CommunityToolkit.Mvvm.Messaging

Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.CADAccess
Imports Common.CommonEnumerations
Imports Common.Helper.Tools
Imports Common.MeasuredFeatures.ViewModel
Imports Common.PCDmis.Functions.ProbeService
Imports Common.WpfCustomControlLib
Imports Common.WriteToIPP
Imports CSVConverter.Common
Imports CSVConverter.Common.ClassENUMs
Imports CSVConverter.Common.Solver.Constants
Imports CSVConverter.DataAccessFromXMLFile

Namespace ViewModel
    Partial Public Class ViewModel_Commands

        ''' <summary>
        ''' Reads the measuring program only when the presenter flags it as needed, then always
        ''' builds and initializes a fresh program presenter on top of it. It is enabled only while
        ''' VM_PCD reports the part program as accessible.
        ''' </summary>
        Public ReadOnly Property Command_MessprogrammEinlesenUndWrappen As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
            Get
                If _Command_MessprogrammEinlesenUndWrappen Is Nothing Then
                    _Command_MessprogrammEinlesenUndWrappen = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                        Async Function()
                            Const Cmd_Name = "Command_MessprogrammEinlesenUndWrappen"
                            Dim aTitle As String = $"{ConstClassName} - {Cmd_Name}"
                            Dim aMessage As String
                            Try

                                'NEW_ASYNCHRON
                                Trace.WriteLine(Cmd_Name)

                                ' The flag is cleared only after a successful read. A failed read
                                ' leaves it True, so the next execution tries the read again.
                                If CSVFeaturesPresenter.IsReadMessprogrammNecessary = True Then

                                    Dim aMessprogramm = Await NeuesMessprogrammEinlesenAsync(True, False, Nothing)
                                    If aMessprogramm Is Nothing Then
                                        ' The message has the read error, a blank line, then the
                                        ' abort notice, and each sentence ends with a period.
                                        aMessage = String.Format("{1}.{0}{0}{2}.", Environment.NewLine,
                                                                 CSVFeaturesPresenter.Localize.Message.Fehler_BeimEinlesenDesMessprogramms,
                                                                 CSVFeaturesPresenter.Localize.Message.Fehler_DerVorgangWirdAbgebrochen)
                                        ' The error goes out through the messenger instead of
                                        ' being shown directly, so it appears only if some
                                        ' recipient is registered for SentMessagboxMessage.
                                        WeakReferenceMessenger.Default.Send(New SentMessagboxMessage(aMessage, aTitle, MessageBoxButton.OK, MessageBoxImage.Error))
                                        ' Leaving the Try here skips creating a presenter below,
                                        ' so the previous MessprogrammPresenter stays in place
                                        ' after a failed read.
                                        Exit Try
                                    End If
                                    CSVFeaturesPresenter.IsReadMessprogrammNecessary = False
                                Else
                                    'nur initialisieren
                                    If CSVFeaturesPresenter.Messprogramm Is Nothing Then
                                        ' With no read required, an empty program tied to the
                                        ' presenter is created only if none exists yet, so the
                                        ' presenter built next always has a program to wrap.
                                        CSVFeaturesPresenter.Messprogramm = New ClsMessprogramm(CSVFeaturesPresenter)
                                    End If
                                End If

                                'nach  Command_CreateMergedMessprogramm
                                CSVFeaturesPresenter.MessprogrammPresenter = New ClsAktivesMessprogrammPresenter(CSVFeaturesPresenter.Messprogramm)
                                ' Each execution replaces the earlier presenter, and the command
                                ' finishes only after initialization has completed.
                                Await CSVFeaturesPresenter.MessprogrammPresenter.InitializeAsync(Nothing)
                                'Ende////NEW_ASYNCHRON

                            Catch ex As Exception
                                ' Errors from reading or initializing appear as a warning, and the
                                ' command still completes normally.
                                CustomMessageBox.Show(ex.Message, aTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Function,
                        Function()
                            'soll true zurück geben, wenn das Kommando ausgeführt werden kann 
                            Return If(CSVFeaturesPresenter.VM_PCD.IsPPAccessible = True, True, False)
                        End Function)
                End If
                Return (_Command_MessprogrammEinlesenUndWrappen)
            End Get
        End Property


        ''' <summary>
        ''' Runs the PO feature replacement with MoveTo. It is enabled only while the PO point
        ''' feature view exists and has at least one entry, so an empty list disables it.
        ''' </summary>
        Public ReadOnly Property Command_ReplacePOVectorPoints As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
            Get
                If _Command_ReplacePOVectorPoints Is Nothing Then
                    _Command_ReplacePOVectorPoints = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                        Async Function()
                            'Öbebnimmt alle Vektorpunkte vom PO und ersetzt bzw. aktualisiert sie auf die Zielposition
                            Dim aTitle As String = $"{ConstClassName} - Command_ReplacePOVectorPoints"
                            Try

                                '---- hier 3 Punkte (1. Punkt, "akt." Zielpunkt 2 Punkte, Richtungsvektorpunkte)
                                Await CSVFeaturesPresenter.ReplacePOVectorPoints.ReplacePOFeaturesAsync(CSVFeaturesPresenter, ENUM_OPERATION.MoveTo, False, Nothing)
                            Catch ex As Exception
                                ' Invoking through the dispatcher shows the box on the UI thread,
                                ' whatever thread the awaited work resumed on.
                                Application.Current.Dispatcher.Invoke(Sub() CustomMessageBox.Show(ex.Message, aTitle))
                            End Try
                        End Function,
                        Function() FeaturesAndOperationsPresenter.CollectionView_POPointFeatures IsNot Nothing AndAlso FeaturesAndOperationsPresenter.CollectionView_POPointFeatures.Count > 0)
                End If
                Return (_Command_ReplacePOVectorPoints)
            End Get
        End Property
        ''' <summary>
        ''' Same replacement call as the MoveTo command, but with Add2IsFictius as the operation. It
        ''' has the same error handling and is not wrapped in a command here.
        ''' </summary>
        Private Async Function ReplaceMarkedPOVectorPoints() As System.Threading.Tasks.Task
            Dim aTitle As String = $"{ConstClassName} - Command_ReplaceMarkedPOVectorPoints"
            Try

                '---- hier 3 Punkte (1. Punkt, "akt." Zielpunkt 2 Punkte, Richtungsvektorpunkte)
                Await CSVFeaturesPresenter.ReplacePOVectorPoints.ReplacePOFeaturesAsync(CSVFeaturesPresenter, ENUM_OPERATION.Add2IsFictius, False, Nothing)
            Catch ex As Exception
                Application.Current.Dispatcher.Invoke(Sub() CustomMessageBox.Show(ex.Message, aTitle))
            End Try

        End Function
        ''' <summary>
        ''' Runs the same replacement with the Updating operation. Its can-execute always returns
        ''' True, so it stays enabled no matter what state the features are in.
        ''' </summary>
        Public ReadOnly Property Command_ReplacePOEinstellpunkte As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
            Get
                If _Command_ReplacePOEinstellpunkte Is Nothing Then
                    _Command_ReplacePOEinstellpunkte = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                        Async Function()
                            'Updaten der PO_Einstellpunkte mit den Werten des CSV-einstellpunktes (nach erzeugen Messprogramm)
                            Dim aTitle As String = $"{ConstClassName} - Command_ReplacePOEinstellpunkte"
                            Try
                                '---- hier 3 Punkte (1. Punkt, "akt." Zielpunkt 2 Punkte, Richtungsvektorpunkte)
                                Await CSVFeaturesPresenter.ReplacePOVectorPoints.ReplacePOFeaturesAsync(CSVFeaturesPresenter, ENUM_OPERATION.Updating, False, Nothing)
                            Catch ex As Exception
                                Application.Current.Dispatcher.Invoke(Sub() CustomMessageBox.Show(ex.Message, aTitle))
                            End Try
                        End Function,
                        Function() True)
                End If
                Return (_Command_ReplacePOEinstellpunkte)
            End Get
        End Property

        ''' <summary>
        ''' Passes the CSV alignment points on to the part program through WritePOAlignment, using
        ''' the measured current best-fit coordinate system mode.
        ''' </summary>
        Public ReadOnly Property Command_WritePOEinstellpunkte As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
            Get
                If _Command_WritePOEinstellpunkte Is Nothing Then
                    _Command_WritePOEinstellpunkte = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                        Async Function()
                            'Command  soll die Einstellpunkte der CSV-datei in die PP_Datei des Messprogramms durchreichen
                            Const Cmd_Name = "Command_WritePOEinstellpunkte"
                            Dim aTitle As String = $"{ConstClassName} - {Cmd_Name}"
                            Try

                                Await CSVFeaturesPresenter.WritePOAlignment.WriteAlignmentAsync(ENUM_EINSTELLPUNKTE_SCHREIBEN.MeasuredAktBestKoordSys)

                            Catch ex As Exception
                                ' Unlike the replacement commands, this one shows the warning
                                ' without going through the dispatcher.
                                CustomMessageBox.Show(ex.Message, aTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Function,
                        Function()
                            ' The nested checks return False when the presenter, VM_PCD or the
                            ' active part program is Nothing, rather than throwing a null
                            ' reference while the UI queries the command state.
                            If Not CSVFeaturesPresenter Is Nothing Then
                                If Not CSVFeaturesPresenter.VM_PCD Is Nothing Then
                                    If Not CSVFeaturesPresenter.VM_PCD.ActivePartProgramm Is Nothing Then Return True
                                End If
                            End If
                            Return False
                        End Function)
                End If
                Return (_Command_WritePOEinstellpunkte)
            End Get
        End Property
        ''' <summary>
        ''' Starts a CAD comparison through a change manager presenter. It is always enabled.
        ''' </summary>
        Public ReadOnly Property Command_ChangeManagerMappenCAD As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
            Get
                If _Command_ChangeManagerMappenCAD Is Nothing Then
                    _Command_ChangeManagerMappenCAD = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                        Async Function()
                            ' der Changemanager hat in Modellbaum unterschiedl. Möglichkeiten relevante Messdaten des CAD's zu exportieren => wähle die Exportdateien aus, um sie mit PCs Vorgaben zu erzeugen 
                            Try
                                'NEW_ASYNCHRON
                                Trace.WriteLine("Command_ChangeManagerMappenCAD")
                                ' False is passed on as the first argument of CompareWithCAD_Async
                                ' below.
                                Dim saveElementsExts As Boolean
                                saveElementsExts = False
                                ' A new comparison presenter is created on every execution, so no
                                ' state from an earlier comparison is carried over.
                                Dim ChangeManagerPresenter = New ClsChangeManagerCompareCAD(CSVFeaturesPresenter)
                                Await ChangeManagerPresenter.CompareWithCAD_Async(saveElementsExts, False, Nothing)


                            Catch ex As Exception
                                ' This title is a fixed string, while the other commands build
                                ' theirs from ConstClassName.
                                CustomMessageBox.Show(ex.Message, "ViewModel_Commands - Command_ChangeManagerMappenCAD()", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Function,
                        Function() True)
                End If
                Return (_Command_ChangeManagerMappenCAD)
            End Get
        End Property
    End Class
End Namespace
