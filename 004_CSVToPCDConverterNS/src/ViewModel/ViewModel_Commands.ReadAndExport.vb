' Provides six async UI commands on the partial view-model class, and each one hands its work to
' the CSVFeaturesPresenter. The commands read attached measurement programs, check functional
' dimensions against the CAD model, and export measured values to FUM or XYZ files. Each command
' body traces its name and awaits the presenter's worker. Any exception becomes a warning message
' box, so the failure stays inside the command instead of reaching the caller. Each backing field
' is created on first read and returned afterwards. Two commands have a real CanExecute test: one
' needs VM_PCD.IsPPAccessible and the other needs a non-empty execution-order list.
Imports System.Windows
Imports Common.MeasuredFeatures.View.ViewModel_MeasureNominalFeature
Imports Common.PCDInfo
Imports CSVConverter.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.ViewModel_Commands
Imports CSVToPCDWriter

Namespace ViewModel

    Partial Public Class ViewModel_Commands

#Region "Importieren aus eine vorhandene *.CSV-File in die *.PCD-File eine Pavemensabwicklung erstellen"

        'Importieren aus eine beliebige *.CSV-File
        Public ReadOnly Property Command_ImportPP As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
            Get
                ' The command is built only on the first read and then cached, so every binding
                ' gets the same command instance.
                If _Command_ImportPP Is Nothing Then
                    _Command_ImportPP = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                        Async Function() As Task

                            ' The reader's return value is only assigned here; nothing later in
                            ' this lambda reads it.
                            Dim dummy As ViewModel_PCDCommands
                            Try

                                ' This trace writes only the command name, while the other read
                                ' command also adds ConstClassName.
                                Trace.WriteLine("Command_ImportPP")
                                ' Passing False is the only thing that separates this call from
                                ' the attached-program command, which passes True. The presenter
                                ' is both the object that owns the reader and the argument given
                                ' to it.
                                dummy = Await CSVFeaturesPresenter.EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(CSVFeaturesPresenter, False)
                            Catch ex As Exception

                                ' The exception is caught and shown here, so the awaited task
                                ' never faults. The title joins the class constant and the command
                                ' name, for example "<ConstClassName> - Command_ImportPP".
                                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message,
                                                                                 $"{ConstClassName} - {NameOf(Command_ImportPP)}",
                                                                                 MessageBoxButton.OK, MessageBoxImage.Warning)

                            End Try

                        End Function, Function() As Boolean
                                          ' No precondition applies, so this command can always
                                          ' run.
                                          Return True
                                      End Function)
                End If
                Return _Command_ImportPP
            End Get
        End Property
#End Region


#Region "Angehängtes *.PP einlesen"

        Public ReadOnly Property Command_AngehängteMessprogrammsEinlesen As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
            Get

                ' This uses the same lazy pattern: the first read creates the command and later
                ' reads return the cached instance.
                If _Command_AngehängteMessprogrammsEinlesen Is Nothing Then
                    _Command_AngehängteMessprogrammsEinlesen = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                        Async Function() As Task

                            Dim dummy As ViewModel_PCDCommands
                            Try
                                Trace.WriteLine($"{ConstClassName} - {NameOf(Command_AngehängteMessprogrammsEinlesen)}")
                                ' This is the same reader as the import command, but with True.
                                ' Errors surface through the message box below.
                                dummy = Await CSVFeaturesPresenter.EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(CSVFeaturesPresenter, True)

                            Catch ex As Exception
                                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message,
                                                                                 $"{ConstClassName} - {NameOf(Command_AngehängteMessprogrammsEinlesen)}",
                                                                                 MessageBoxButton.OK, MessageBoxImage.Warning)

                            End Try

                        End Function, Function() As Boolean

                                          ' The command is enabled only while the PCD view-model
                                          ' reports the measurement program as accessible. When
                                          ' that flag is false, the predicate returns False and
                                          ' the bound control is disabled.
                                          If Me.CSVFeaturesPresenter.VM_PCD.IsPPAccessible Then
                                              Return True
                                          End If
                                          Return False
                                      End Function)
                End If

                Return _Command_AngehängteMessprogrammsEinlesen
            End Get
        End Property
#End Region

#Region "Funktionsmasse gegen die CAD_Flächen und/oder Körperkanten testen"

        Public ReadOnly Property Command_VerifyFunktionsmasse As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
            Get

                ' The backing field name is spelled with a capital M, unlike the property name, so
                ' both names must be kept when renaming.
                If _Command_VerifyFunktionsMasse Is Nothing Then
                    _Command_VerifyFunktionsMasse = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                        Async Function() As Task
                            Try
                                Trace.WriteLine($"{ConstClassName} - {NameOf(Command_VerifyFunktionsmasse)}")
                                ' When there are no functional dimensions, the command does
                                ' nothing and shows no message.
                                If Me.CSVFeaturesPresenter.VM_Funktionsmasse.Count > 0 Then

                                    ' A new verifier is built on each run from the current
                                    ' presenter, so no verifier state is kept from one run to the
                                    ' next.
                                    Dim verify As New ClsVerifyFunktionsmasse(CSVFeaturesPresenter)
                                    ' An exception thrown inside the async verification is caught
                                    ' by the Catch below, because it is awaited here.
                                    Await verify.VerifyFunktionsMasseAsync()

                                End If


                            Catch ex As Exception


                                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message,
                                                                                         $"{ConstClassName} - {NameOf(Command_VerifyFunktionsmasse)}",
                                                                                         MessageBoxButton.OK, MessageBoxImage.Warning)

                            End Try

                        End Function, Function() As Boolean
                                          ' This command is always enabled; the empty-list check
                                          ' happens inside the execute body instead.
                                          Return True
                                      End Function)

                End If

                Return _Command_VerifyFunktionsMasse
            End Get
        End Property

#End Region


#Region "Alle Messwerte der Feature in einer CSV-Datei abspeichern"

        Public ReadOnly Property Command_ExportToFUMFile As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
            Get
                ' The first read creates the command; later reads return the cached instance.
                If _Command_ExportToFUMFile Is Nothing Then
                    _Command_ExportToFUMFile = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                         Async Function() As Task
                             Try
                                 Trace.WriteLine($"{NameOf(Command_ExportToFUMFile)}")
                                 ' Passing False asks the exporter for all features, as the region
                                 ' title describes; the marked-only variant below passes True.
                                 Await CSVFeaturesPresenter.ExportToFumFile.ExportToFUMFileAsync(CSVFeaturesPresenter, False)

                             Catch ex As Exception

                                 ' Export failures such as file errors end up here as a warning.
                                 ' They are not rethrown.
                                 Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message,
                                                                                 $"{ConstClassName} - {NameOf(Command_ExportToFUMFile)}",
                                                                                 MessageBoxButton.OK, MessageBoxImage.Warning)

                             End Try

                         End Function, Function() As Boolean
                                           ' The export can always be started, even when no
                                           ' features are loaded.
                                           Return True
                                       End Function
                        )
                End If

                Return _Command_ExportToFUMFile
            End Get
        End Property

#End Region


#Region "Alle Messwerte der Featuren, die zum Schreiben markiert sind, werden in einer CSV-Datei abgespeichert"

        Public ReadOnly Property Command_ExportMarkedToFUMFile As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
            Get
                If _Command_ExportMarkedToFUMFile Is Nothing Then
                    _Command_ExportMarkedToFUMFile = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                         Async Function() As Task
                             Try
                                 Trace.WriteLine($"{NameOf(Command_ExportMarkedToFUMFile)}")
                                 ' When True, the flag limits the export to features marked for
                                 ' writing; this is the only difference from the FUM export above.
                                 Dim flag As Boolean = True
                                 Await CSVFeaturesPresenter.ExportToFumFile.ExportToFUMFileAsync(CSVFeaturesPresenter, flag)

                             Catch ex As Exception

                                 ' The title names this command, so the user can tell which export
                                 ' failed.
                                 Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message,
                                                                                 $"{ConstClassName} - {NameOf(Command_ExportMarkedToFUMFile)}",
                                                                                 MessageBoxButton.OK, MessageBoxImage.Warning)

                             End Try

                         End Function, Function() As Boolean
                                           ' Like the full export, this command is always enabled,
                                           ' whether or not any features are marked.
                                           Return True
                                       End Function
                        )
                End If

                Return _Command_ExportMarkedToFUMFile
            End Get
        End Property

#End Region

#Region "Speichern der Messwerte aller Merkmale in einen dem Messprogramm(und Repeat-Count) zugewiesenen Dateinamen zur XYZ-Auswertung"

        Public ReadOnly Property Command_ExportToXYZFiles As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
            Get
                ' The first read creates the command; later reads return the cached instance.
                If _Command_ExportToXYZFiles Is Nothing Then
                    _Command_ExportToXYZFiles = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                        Async Function() As Task

                            Try
                                Trace.WriteLine($"{NameOf(Command_ExportToXYZFiles)}")
                                ' The XYZ exporter receives the presenter and False. Per the
                                ' region title, it writes per-program files that take the repeat
                                ' count into account.
                                Await CSVFeaturesPresenter.ExportToXYZFiles.ExportToXYZFilesAsync(CSVFeaturesPresenter, False)

                            Catch ex As Exception
                                ' As in the other commands, any exception from the exporter is
                                ' turned into a warning box here.
                                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message,
                                                                                 $"{ConstClassName} - {NameOf(Command_ExportToXYZFiles)}",
                                                                                 MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try

                        End Function, Function() As Boolean

                                          ' With an empty execution-order list, the predicate
                                          ' returns False and the command is disabled. With one or
                                          ' more entries, it returns True.
                                          If Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Count = 0 Then
                                              Return False
                                          Else
                                              Return True
                                          End If
                                      End Function)
                End If
                ' The same instance is returned on every read, so the CanExecute state belongs to
                ' one object.
                Return _Command_ExportToXYZFiles
            End Get
        End Property

#End Region

    End Class

End Namespace
