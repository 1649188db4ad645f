' Exports the feature list of a CSV features view model to a semicolon-separated FUM text file.
' The export method first asks for a target file on the UI thread, then shows a header dialog, and
' then writes the header and one line per feature on a background task. Progress is sent back to
' the status bar through the UI dispatcher. All UI services are shared and replaceable statically,
' and the Finally block resets the status bar and cursor on every exit path.
Option Compare Text

Imports CSVConverter.Common
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports System.IO
Imports System.Threading
Imports System.Threading.CancellationTokenSource
Imports System.Windows.Input

Public Class ClsExportToFumFile

    ' Best Practice: Dependency Injection statt gemeinsam genutzter Services
    Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()
    ''' <summary>
    ''' These services are Shared, so a replacement set through the Set…Service methods affects
    ''' every instance and every later export, not just one object.
    ''' </summary>
    Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()
    Private Shared s_uiDispatcherService As IUIDispatcherService = New WpfUIDispatcherService()

    ''' <summary>
    ''' The main window and status bar fields are filled at the start of each export call; the
    ''' Finally block reads them, which is why it checks them for Nothing.
    ''' </summary>
    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    ''' <summary>
    ''' When True, only features whose IsMarkedToWriteIt is set are written; otherwise every feature
    ''' is written.
    ''' </summary>
    Private i_IsExportOnlyMarkedFum As Boolean
    Private locStatusBarInfo As New Common.BasisKlassen.ClsStatusBarInfo
    Private CSVFeaturesPresenter As ViewModel_CSVFeatures

    ''' <summary> Optional: Setzt einen alternativen Localization-Service (default: ResxLocalizationService, dient der statischen Überschreibung) </summary>
    Public Shared Sub SetLocalizationService(ByVal localizationService As ILocalizationService)
        ' Rejecting Nothing here means the shared service field can never become Nothing through
        ' this setter.
        ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
        s_localizationService = localizationService
    End Sub

    ''' <summary> Optional: Setzt einen alternativen Dialog-Service (default: MessageBoxUserDialogService, dient der statischen Überschreibung) </summary>
    Public Shared Sub SetDialogService(ByVal dialogService As IUserDialogService)
        ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
        s_dialogService = dialogService
    End Sub

    ''' <summary> Optional: Setzt einen alternativen UI-Dispatcher-Service (default: WpfUIDispatcherService, dient der statischen Überschreibung) </summary>
    Public Shared Sub SetUIDispatcherService(ByVal uiDispatcherService As IUIDispatcherService)
        ArgumentNullException.ThrowIfNull(uiDispatcherService, NameOf(uiDispatcherService))
        s_uiDispatcherService = uiDispatcherService
    End Sub

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Only stores the presenter; ExportToFUMFileAsync overwrites the same field with its own
    ''' argument, so the export does not depend on which constructor was used.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        ' Variable, um den Namen der Klasse und der Methode für Meldungen immer bereit zu haben.
        ' Das erleichtert den Copy&Paste-Aufwand.
        Dim strAktMethode As String = $"{NameOf(ClsExportToFumFile)} - {"Sun New()"}"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter

        Catch ex As Exception
            ' Errors during construction are shown to the user instead of being rethrown.
            s_dialogService.ShowError(ex.Message, strAktMethode)
        End Try

    End Sub


    ''' <summary>
    ''' Flow: pick the target file, then confirm the header data, then write the file on a worker
    ''' thread. If the user cancels either dialog, nothing is written, but the Finally block still
    ''' resets the UI.
    ''' </summary>
    Public Async Function ExportToFUMFileAsync(_CSVFeaturesPresenter As ViewModel_CSVFeatures, Optional IsExportOnlyMarkedFum As Boolean = False, Optional cancellationToken As CancellationToken = Nothing) As Task
        Dim strAktMethode As String = $"{NameOf(ClsExportToFumFile)} - {NameOf(ExportToFUMFileAsync)}"

        Try
            ' Wenn es eine Anfrage zum Abbrechen des Programms gibt, diesen Abbruch mit OperationCanceledException
            ' durchführen.

            CSVFeaturesPresenter = _CSVFeaturesPresenter
            i_VM_MainWindow = _CSVFeaturesPresenter.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
            i_IsExportOnlyMarkedFum = IsExportOnlyMarkedFum

            locStatusBarInfo.Message = "Writing to FUM file..."


            ' An empty stored setting falls back to the user's Documents folder. The text
            ' comparison follows Option Compare Text.
            Dim FUMExportFileInitialValue As String = My.Settings.sLastSelectedFUMExportFile
            If FUMExportFileInitialValue = String.Empty Then
                FUMExportFileInitialValue = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            End If

            Dim FUMExportFile As String = Nothing
            ' The file dialog must run on the UI thread. FUMExportFile is captured by the lambda
            ' and stays Nothing when the dialog is not confirmed with OK, which skips the whole
            ' export below.
            Await s_uiDispatcherService.InvokeAsync(
                (Sub()
                     ' Set the status bar
                     Dim progressBar = i_VM_StatusBar.ProgressBar
                     progressBar.IsIndeterminate = False
                     progressBar.Maximum = 100
                     progressBar.Visibility = Windows.Visibility.Visible

                     Dim dialog As New Windows.Forms.SaveFileDialog
                     dialog.Title = s_localizationService.GetString("SaveAsDialog_SelectFUMFile_Title")
                     ' If the remembered value is an existing file, the dialog opens in that
                     ' file's folder. Otherwise the value itself is used as the starting
                     ' directory.
                     If File.Exists(FUMExportFileInitialValue) Then
                         Dim fileInfo As New FileInfo(FUMExportFileInitialValue)
                         dialog.InitialDirectory = fileInfo.DirectoryName
                     Else
                         dialog.InitialDirectory = FUMExportFileInitialValue
                     End If
                     dialog.AddExtension = True
                     dialog.CheckPathExists = True
                     dialog.DefaultExt = "*.FUM"
                     ' The filter string is the localized description followed by "
                     ' (*.FUM)|*.FUM", so only the FUM pattern is offered.
                     dialog.Filter = $"{s_localizationService.GetString("SaveAsDialog_SelectFUMFile_Filter") & " (*.FUM)|*.FUM"}"

                     If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                         FUMExportFile = dialog.FileName
                     End If

                     dialog = Nothing
                 End Sub))

            If Not String.IsNullOrEmpty(FUMExportFile) Then
                ' The chosen path is saved right away, so the next export dialog starts at this
                ' file even if the rest of the export fails.
                My.Settings.sLastSelectedFUMExportFile = FUMExportFile
                My.Settings.Save()

                Dim FUMExportFileInfo As New FileInfo(FUMExportFile)
                If FUMExportFileInfo.Exists Then
                    ' Any existing file is removed before the header dialog is shown, so this
                    ' deletion happens even if that dialog is then cancelled.
                    FUMExportFileInfo.Delete()
                End If

                Dim IsUserInfoOk As Boolean = False
                Await s_uiDispatcherService.InvokeAsync(
                    (Sub()
                        'Prüft, ob alle Info zum Header vorhanden ist
                        Dim window As New Window_FUMHeader(CSVFeaturesPresenter.VM_Funktionsmasse)
                        window.ShowDialog()
                        ' DialogResult is nullable. Only an explicit True counts as confirmation;
                        ' closing the window leaves it False or without a value.
                        If window.DialogResult.HasValue Then
                            If window.DialogResult = True Then
                                IsUserInfoOk = True
                                ' After confirmation, the header info is stored as
                                ' DefaultFUMHeaderInfo.xml under
                                ' ApplicationData\CompanyName\ProductName.
                                Dim _di_XML As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & System.Windows.Forms.Application.CompanyName & "\" & System.Windows.Forms.Application.ProductName)
                                Dim defaultHeadersettingsFile As New FileInfo($"{_di_XML.FullName}\DefaultFUMHeaderInfo.xml")
                                CSVFeaturesPresenter.VM_Funktionsmasse._HeaderInfo.XMLSerialize(defaultHeadersettingsFile.FullName)
                            End If
                        End If
                    End Sub))

                If IsUserInfoOk Then
                    ' The wait cursor is set here and restored to the default in the Finally
                    ' block.
                    i_VM_MainWindow.Cursor = Cursors.Wait

                    ' Each reported percentage is pushed onto the WPF application dispatcher,
                    ' because the report comes from the worker task started below.
                    Dim progress As New Progress(Of Integer)(
                            Sub(iProgressPercentage)
                                ' Hauptfenster aktualisieren
                                Windows.Application.Current.Dispatcher.InvokeAsync(Sub()
                                                                                        Dim _locProgressBarPresenter = i_VM_StatusBar.ProgressBar
                                                                                        _locProgressBarPresenter.Value = iProgressPercentage
                                                                                        _locProgressBarPresenter.Visibility = Windows.Visibility.Visible
                                                                                    End Sub)
                            End Sub)


                    ' Writing runs on a thread-pool task. The cancellation token is passed both to
                    ' Task.Run and to the per-feature check, so cancellation surfaces as an
                    ' OperationCanceledException.
                    Await Task.Run(Sub()
                                       Using fumFile As New FileStream(FUMExportFile, FileMode.Create, FileAccess.Write)
                                           Using writer As StreamWriter = New StreamWriter(fumFile)

                                               ' The header consists of five lines prefixed with
                                               ' "$$", followed by one empty line, before any
                                               ' feature line.
                                               writer.WriteLine("$$" & CSVFeaturesPresenter.VM_Funktionsmasse._HeaderInfo.Teilenummer)
                                               writer.WriteLine("$$" & CSVFeaturesPresenter.VM_Funktionsmasse._HeaderInfo.Teilename)
                                               writer.WriteLine("$$" & "Ersteller:" & CSVFeaturesPresenter.VM_Funktionsmasse._HeaderInfo.Ersteller)
                                               writer.WriteLine("$$" & "Datum:" & CSVFeaturesPresenter.VM_Funktionsmasse._HeaderInfo.Datum)
                                               writer.WriteLine("$$" & "FuMaKat " & CSVFeaturesPresenter.VM_Funktionsmasse._HeaderInfo.FuMaKat)
                                               writer.WriteLine("")

                                               ' Variable, um den Fortschritt zu berechnen
                                               Dim count = 0
                                               ' YetAnalyzed counts only exported features, while
                                               ' CountAll counts all features. With an empty list
                                               ' the loop never runs, so no division by zero
                                               ' occurs.
                                               Dim YetAnalyzed = 0
                                               Dim CountAll = CSVFeaturesPresenter.VM_Funktionsmasse.Count

                                               For Each _feature As ViewModel_Funktionsmass In CSVFeaturesPresenter.VM_Funktionsmasse

                                                   ' Cancellation is checked once per feature, before
                                                   ' that feature's line is built.
                                                   cancellationToken.ThrowIfCancellationRequested()
                                                   ' A feature is skipped only when marked-only export
                                                   ' is on and the feature is not marked. Both operands
                                                   ' are Boolean, so the non-short-circuit And gives
                                                   ' the same result.
                                                   If Not (i_IsExportOnlyMarkedFum And Not _feature.IsMarkedToWriteIt) Then
                                                       YetAnalyzed += 1
                                                       ' Example: with CountAll = 4, the first exported
                                                       ' feature gives CInt(1 / 4 * 100) = 25, and the
                                                       ' fourth gives 100.
                                                       count = CInt((YetAnalyzed / CountAll) * 100)

                                                       CType(progress, IProgress(Of Integer)).Report(count)

                                                       'wo fing es an = Texte, Kommentare, Sonderzeichen
                                                       Dim stringAnfang As String = "&&"

                                                       'Merkmalart
                                                       Select Case _feature.Art
                                                           ' Each line starts with "&&" and the feature type.
                                                           ' Any type other than DISTANZ, POSITION or TMAX is
                                                           ' written as "Unkown", exactly as spelled here.
                                                           Case ENUM_MERKMALART.DISTANZ
                                                               stringAnfang = stringAnfang & "Distanz" & ";"
                                                           Case ENUM_MERKMALART.POSITION
                                                               stringAnfang = stringAnfang & "Position" & ";"
                                                           Case ENUM_MERKMALART.TMAX
                                                               stringAnfang = stringAnfang & "FormMax" & ";"
                                                           Case ENUM_MERKMALART.UNKNOWN
                                                               stringAnfang = stringAnfang & "Unkown" & ";"
                                                           Case Else
                                                               stringAnfang = stringAnfang & "Unkown" & ";"
                                                       End Select

                                                       'wo?
                                                       stringAnfang = stringAnfang & _feature.PosNr & ";"
                                                       ' After the type come the position number and the
                                                       ' ID, each followed by a semicolon.
                                                       stringAnfang = stringAnfang & _feature.ID & ";"

                                                       'Messpunkte
                                                       For Each _MesspunktEle As ViewModel_CSVFeature In _feature.Messpunkte
                                                           ' One field is added per measuring point, so the
                                                           ' number of fields per line varies with the number
                                                           ' of points.
                                                           stringAnfang = stringAnfang & _MesspunktEle.CSVFeatureName & ";"
                                                       Next

                                                       'nur bei Position
                                                       Select Case _feature.Art
                                                           ' Only position features get two extra empty fields
                                                           ' after the measuring points.
                                                           Case ENUM_MERKMALART.POSITION
                                                               stringAnfang = stringAnfang & ";;"
                                                       End Select

                                                       'Tol 1
                                                       stringAnfang = stringAnfang & _feature.ToleranzAusrichtung(0).UTol & ";"
                                                       'Tol 2
                                                       stringAnfang = stringAnfang & _feature.ToleranzAusrichtung(0).OTol & ";"
                                                       'AuswerteRichtung
                                                       Select Case _feature.ToleranzAusrichtung(0).Ausrichtung
                                                           ' Only the first entry of ToleranzAusrichtung is
                                                           ' used, and it must exist. Only axis T maps to "D";
                                                           ' every other axis is written as "Unkown".
                                                           Case ENUM_MERKMALACHSE.T
                                                               stringAnfang = stringAnfang & "D" & ";"
                                                           Case ENUM_MERKMALACHSE.NONE
                                                               stringAnfang = stringAnfang & "Unkown" & ";"
                                                           Case Else
                                                               stringAnfang = stringAnfang & "Unkown" & ";"
                                                       End Select

                                                       ' Bei diesem Export gibt es ein Problem mit CR LF 
                                                       _feature.Benennung = _feature.Benennung.Replace(vbLf, " ")
                                                       ' Line breaks are replaced by spaces on the
                                                       ' feature's own Benennung property, so the view
                                                       ' model keeps the flattened text after the export.
                                                       ' Example line:
                                                       ' "&&Distanz;10;3;P1;P2;-0.1;0.1;D;Text;1.33". The
                                                       ' Cpk is the last field and has no trailing
                                                       ' semicolon.
                                                       _feature.Benennung = _feature.Benennung.Replace(vbCr, " ")
                                                       If _feature.Benennung.Contains(vbLf) Then
                                                           Dim einzelteile = _feature.Benennung.Split(vbLf, StringSplitOptions.None)
                                                           ' Verwenden der Join-Methode, um die Zeichenfolge zu erstellen
                                                           Dim ganzerString As String = String.Join(" "c, einzelteile)
                                                           _feature.Benennung = ganzerString
                                                       End If

                                                       'Bemaßungstext
                                                       stringAnfang = stringAnfang & _feature.Benennung & ";"
                                                       'Pk
                                                       stringAnfang = stringAnfang & _feature.Cpk

                                                       ' Writing to FUM file
                                                       writer.WriteLine(stringAnfang)
                                                   End If
                                               Next

                                               ' Stream in die Datei zwingen 
                                               writer.Flush()

                                           End Using
                                       End Using
                                   End Sub, cancellationToken)
                    ' Abschlussbehandlung in einem Block gestalten
                    i_VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready

                End If
            End If
        Catch ocex As OperationCanceledException
            ' A cancelled export is only logged to the trace output; no dialog is shown to the
            ' user.
            Trace.WriteLine($"{strAktMethode}: {ocex.Message}")
        Catch ex As Exception
            ' Any other failure, such as a missing tolerance entry or an I/O error, is shown as an
            ' error dialog and ends the export.
            s_dialogService.ShowError(ex.Message, strAktMethode)
        Finally
            ' Abschlussbehandlung in einem Block gestalten
            s_uiDispatcherService.Invoke(
                (Sub()
                    ' Update UI und Ressourcen im UI-Thread freigeben
                    ' Dem Hauptprogramm Bescheid sagen, dass der Benutzer eine Eingabe machen kann:
                    If Not i_VM_StatusBar Is Nothing Then
                        ' This runs synchronously on the UI thread on every exit path, including
                        ' when no file was chosen.
                        i_VM_StatusBar.Progress.Text = String.Empty
                        i_VM_StatusBar.ProgressBar.Visibility = Windows.Visibility.Hidden
                    End If
                    If Not i_VM_MainWindow Is Nothing Then
                        ' This restores the default cursor that was replaced by the wait cursor
                        ' before the file writing started.
                        PresenterServices.SetCursorDefault(i_VM_MainWindow)
                    End If
                End Sub))
        End Try
    End Function

End Class
