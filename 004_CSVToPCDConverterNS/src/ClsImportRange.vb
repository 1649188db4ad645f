' Imports a table from an Excel range into ViewModel_Funktionsmass objects tied to a PowerPoint
' slide, and adds each one to the VM_Funktionsmasse collection of the CSV-features presenter.
' Sub_ImportRange_FromBackGroundWorker stores the range and slide in fields, starts a
' BackgroundWorker whose DoWork handler walks the range row by row, and pumps UI events until the
' worker stops, so callers see a blocking call. The walk first finds the header row to set column
' indexes. It then reads each data block through the Get_* range readers, classifies its Art from
' keywords, and builds tolerance-orientation entries whose limits are parsed from the tolerance
' strings. Option Compare Text makes VB string operators and Select Case case-insensitive, while
' String.Contains, StartsWith and String.Equals stay case-sensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports Common.MTObservableCollection
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports System.Windows
Imports Microsoft.Office.Interop

''' <summary>
''' The import state lives in fields because the DoWork handler gets no input of its own, so i_Range
''' and i_slide must be set before the worker starts.
''' </summary>
Friend Class ClsImportRange

    ''' <summary>
    ''' Supplies VM_Funktionsmasse, the execution-order feature list used to reuse existing
    ''' Messpunkte, and the localized status texts.
    ''' </summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private ReadOnly MainWindowPresenter As ViewModel_MainWindow
    ''' <summary>
    ''' Assigned at the start of each import rather than in the constructor; the progress handler
    ''' reads it.
    ''' </summary>
    Private StatusBarPresenter As ClsStatusBarPresenter
    ''' <summary>
    ''' Every Cells(row, col) call in DoWork is relative to the top-left cell of this range.
    ''' </summary>
    Private i_Range As Excel.Range
    Private i_slide As PowerPoint.Slide
    Private i_AsyncWorker As BackgroundWorker
    Private i_Date1 As Date
    Private ReadOnly IDToFind As String

    Private Const ConstClassName As String = NameOf(ClsImportRange)

    ''' <summary>
    ''' Only caches the two presenters. An exception is shown in a warning box instead of being
    ''' rethrown, so construction always completes.
    ''' </summary>
    Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)

        Dim StrFehlermeldung As String = $"{ConstClassName} - Sub New()"
        Try

            CSVFeaturesPresenter = _CSVFeaturesPresenter
            MainWindowPresenter = CSVFeaturesPresenter.VM_MainWindow

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, StrFehlermeldung, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Entry point for one slide. The caller blocks in the pump loop until DoWork has finished, so
    ''' when this returns the range's Funktionsmaß entries are already in VM_Funktionsmasse.
    ''' </summary>
    Public Sub Sub_ImportRange_FromBackGroundWorker(ByRef Range As Excel.Range, Slide As PowerPoint.Slide)

        Try

            ' Fetched here so BwAsync_ProgressChanged_ImportRange has a target before any progress
            ' event arrives.
            StatusBarPresenter = MainWindowPresenter.VM_StatusBar

            ' Both fields must be set before RunWorkerAsync, because the DoWork handler reads only
            ' these fields.
            i_Range = Range
            i_slide = Slide
            ' A fresh worker per call keeps handlers from earlier imports off this one.
            i_AsyncWorker = New BackgroundWorker
            i_Date1 = DateTime.Now
            ' Shows the localized activity text followed by the slide number, for example "<text>
            ' 4 ...".
            StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Einlesen_Bereich & " " & Slide.SlideNumber & " ..."

            ' Handlers are attached before RunWorkerAsync so no event is missed.
            AddHandler i_AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged_ImportRange
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted_ImportRange
            AddHandler i_AsyncWorker.DoWork, AddressOf BwAsync_DoWork_ImportRange_ByRow

            ' Needed for any ReportProgress call on this worker; without it BackgroundWorker
            ' throws InvalidOperationException on ReportProgress.
            i_AsyncWorker.WorkerReportsProgress = True
            If i_AsyncWorker.IsBusy Then

                i_AsyncWorker.CancelAsync()

            Else

                i_AsyncWorker.RunWorkerAsync()

            End If

            ' Keeps the UI responsive while waiting. PumpEvents is called repeatedly until the
            ' worker clears IsBusy, which turns the asynchronous run into a blocking call for the
            ' caller.
            Do While i_AsyncWorker.IsBusy
                PresenterServices.PumpEvents()
            Loop

        Catch ex As Exception
            ' The slide number in the caption identifies which slide's range failed.
            CustomMessageBox.Show(ex.Message, $"{NameOf(Sub_ImportRange_FromBackGroundWorker)} - Slidenumber: {Slide.SlideNumber}", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. The row loop first finds the header row, where column 1 contains
    ''' "Pos.-Nr.", and sets column indexes through Get_ColumnIndex. It then treats each later row
    ''' as the start of a block whose height is the merge height of its Funktionsmaß cell. An
    ''' exception anywhere ends the whole loop, so rows after the failing one are not imported.
    ''' </summary>
    Private Sub BwAsync_DoWork_ImportRange_ByRow(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        ' Declared outside the Try so the catch block can show the Funktionsmaß text being
        ' processed when the failure happened.
        Dim StrAktFunktionsmass As String = String.Empty

        Try
            Dim matches As MatchCollection = Nothing

            With i_Range

                ' Defaults used until a header row is found: Funktionsmaß in column 2 and
                ' Messpunkt in column 3; -1 marks a column not yet located.
                Dim iColFunktionsmass As Integer = 2
                Dim iColMesspunkt As Integer = 3
                Dim iColToleranzgrenze As Integer = -1
                Dim iColToleranzausrichtung As Integer = -1
                Dim iColBenennung As Integer = -1
                Dim iColBemerkung As Integer = -1
                Dim iColCpk As Integer = -1

                ' Has three slots, but Get_ColumnIndex fills at most the first two; an entry of 0
                ' marks the end of the list.
                Dim iColElse(2) As Integer
                Dim iCol As Integer = .Columns.Count
                ' Number of header rows. Data starts at row ZahlDerReihenFürBeschriftung + 1,
                ' which is row 3 by default or row 2 when the header reads "Toleranz-grenze" on
                ' one line.
                Dim ZahlDerReihenFürBeschriftung As Integer = 2

                For row As Integer = 1 To .Rows.Count

                    ' Only the first line of a multi-line cell is used; for a merged cell, the
                    ' first non-empty cell of its merge area supplies the value.
                    Dim Values_Col1 As String = Get_ValueFromMergedCells(CType(.Cells(row, 1), Excel.Range))(0)
                    ' A merged, empty column-1 cell ends the table.
                    If CBool(CType(.Cells(row, 1), Excel.Range).MergeCells) AndAlso String.IsNullOrEmpty(Values_Col1) Then Exit For
                    ' On a header row all column indexes are derived again. Get_ColumnIndex reads
                    ' the header text from rows 1 and 2 of the range, not from this row.
                    If Not (String.IsNullOrEmpty(Values_Col1) OrElse Not Values_Col1.Contains("Pos.-Nr.")) Then
                        Get_ColumnIndex(iCol, iColFunktionsmass, iColMesspunkt, iColToleranzgrenze, iColToleranzausrichtung, iColBenennung, iColBemerkung, iColCpk, iColElse, ZahlDerReihenFürBeschriftung)
                    ElseIf row >= ZahlDerReihenFürBeschriftung + 1 Then

                        ' An unmerged empty column-1 cell yields Nothing and also ends the table.
                        If Values_Col1 Is Nothing Then Exit For

                        ' The merge area of this cell sets the block height used by every column
                        ' range below; an unmerged cell gives height 1.
                        Dim CurCell As Excel.Range = CType(.Cells(row, iColFunktionsmass), Excel.Range)

                        ' For a merged Funktionsmaß cell, the text comes from the first non-empty
                        ' cell of its merge area.
                        If CBool(CurCell.MergeCells) Then
                            For Each MergedCell As Excel.Range In CurCell.MergeArea
                                Dim Value_MergedCell As String = CType(MergedCell(1, 1), Excel.Range).Value
                                If Not String.IsNullOrEmpty(Value_MergedCell) Then
                                    StrAktFunktionsmass = Value_MergedCell
                                    Exit For
                                End If
                            Next
                        Else
                            StrAktFunktionsmass = CType(.Cells(row, iColFunktionsmass), Excel.Range).Value
                        End If

                        Dim ActWorksheet As Excel.Worksheet = CType(i_Range.Parent, Excel.Worksheet)

                        ' Each column range spans the block rows. For example, a Funktionsmaß
                        ' merged over rows 5 to 7 gives height 3, so every range covers rows 5 to
                        ' 7 of the range.
                        Dim ActRange As Excel.Range = ActWorksheet.Range(.Cells(row, iColMesspunkt), .Cells(row + CurCell.MergeArea.Rows.Count - 1, iColMesspunkt))
                        Dim ActRangeMesspunkt As Excel.Range = ActWorksheet.Range(.Cells(row, iColMesspunkt), .Cells(row + CurCell.MergeArea.Rows.Count - 1, iColMesspunkt))
                        Dim ActRangeToleranzgrenze As Excel.Range = ActWorksheet.Range(.Cells(row, iColToleranzgrenze), .Cells(row + CurCell.MergeArea.Rows.Count - 1, iColToleranzgrenze))
                        ' Spans three columns starting at iColToleranzausrichtung, matching the
                        ' three slots per row that Get_ToleranzAusrichtungFromRange returns.
                        Dim ActRangeToleranzAusrichtung As Excel.Range = ActWorksheet.Range(.Cells(row, iColToleranzausrichtung), .Cells(row + CurCell.MergeArea.Rows.Count - 1, iColToleranzausrichtung + 2))
                        Dim ActRangeBenennung As Excel.Range = ActWorksheet.Range(.Cells(row, iColBenennung), .Cells(row + CurCell.MergeArea.Rows.Count - 1, iColBenennung))
                        Dim ActRangeBemerkung As Excel.Range = ActWorksheet.Range(.Cells(row, iColBemerkung), .Cells(row + CurCell.MergeArea.Rows.Count - 1, iColBemerkung))
                        Dim ActRangeCpk As Excel.Range = Nothing
                        ' Cpk is optional; a Nothing range makes Get_StringsFromRange return {""}.
                        If iColCpk > 0 Then ActRangeCpk = ActWorksheet.Range(.Cells(row, iColCpk), .Cells(row + CurCell.MergeArea.Rows.Count - 1, iColCpk))


                        ' Prüfen ob es sich um eine Distanz handelt
                        Dim strDistPoints As New List(Of String)
                        ' Used only to test whether all values in a column are distance
                        ' identifiers.
                        Dim regex As New Regex(Common.ProcessThePPCommands.SharedPattern.RegexPattern.PatternDistanz)

                        ' Checks the extra columns in order and stops at the first whose distinct
                        ' values all match the pattern. A column with no values also qualifies,
                        ' because its inner loop never sets IsOk to False. If no column qualifies,
                        ' strDistPoints keeps the values of the last column checked.
                        For i As Integer = 0 To iColElse.Count - 1

                            If iColElse(i) = 0 Then Exit For
                            Dim DistRange As Excel.Range = ActWorksheet.Range(.Cells(row, iColElse(i)),
                                                                          .Cells(row + CurCell.MergeArea.Rows.Count - 1, iColElse(i)))
                            strDistPoints = Get_ValuesFromRange(DistRange)

                            Dim IsOk As Boolean = True

                            For Each sDistPoint As String In strDistPoints

                                matches = regex.Matches(sDistPoint)
                                If matches.Count = 0 Then IsOk = False : Exit For

                            Next

                            If IsOk Then Exit For

                        Next

                        Dim strMesspunkte As New List(Of String)

                        strMesspunkte = Get_MesspunkteFromRange(ActRangeMesspunkt)
                        ' Skips the rest of the block. With height 3 starting at row 5, row
                        ' becomes 7 and the loop's Next moves on to row 8.
                        row += (ActRangeMesspunkt.Rows.Count - 1)
                        Dim strToleranzgrenze As String() = Get_ToleranzValueFromRange(ActRangeToleranzgrenze)
                        Dim strToleranzAusrichtung As String()() = Get_ToleranzAusrichtungFromRange(ActRangeToleranzAusrichtung)
                        Dim strBenennung As String() = Get_StringsFromRange(ActRangeBenennung)
                        Dim strBemerkung As String() = Get_StringsFromRange(ActRangeBemerkung)
                        Dim strCpk As String() = Get_StringsFromRange(ActRangeCpk)

                        ' The Funktionsmaß text must contain exactly one match of the pattern,
                        ' starting at index 0; otherwise the block is skipped and nothing is
                        ' created.
                        matches = New Regex(Common.ProcessThePPCommands.SharedPattern.RegexPattern.PatternFunktionsMass).Matches(StrAktFunktionsmass)

                        If matches.Count = 1 Then


                            ' Dann sind wir in der ersten Spalte mit dem Funktionsmaß

                            Dim VM_Fum As ViewModel_Funktionsmass = Nothing

                            If matches(0).Index = 0 Then

                                ' dann sind wir in der ersten Spalte mit dem Funktionsmaß
                                VM_Fum = New ViewModel_Funktionsmass(_FunktionsmassePresenter:=CSVFeaturesPresenter.VM_Funktionsmasse)
                                VM_Fum.Slide = i_slide
                                CSVFeaturesPresenter.VM_Funktionsmasse.Add(VM_Fum)
                                ' The running number is 1-based, taken from the collection size
                                ' right after Add.
                                VM_Fum.LfdNr = CSVFeaturesPresenter.VM_Funktionsmasse.Count
                                VM_Fum.ID = StrAktFunktionsmass
                                VM_Fum.PosNr = Values_Col1


                                ' Messpunkte jetzt füllen
                                For Each CurStr As String In strMesspunkte

                                    ' Reuses an existing feature with the same ID from the
                                    ' execution-order list, so the Funktionsmaß shares it; only
                                    ' unknown IDs get a new ClsCSVFeature.
                                    Dim VM_Punkt As ViewModel_CSVFeature = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_CSVFeature_ById(CurStr)
                                    If VM_Punkt Is Nothing Then
                                        Dim CSVFeature As New ClsCSVFeature With {.CSVFeatureName = CurStr}
                                        VM_Punkt = New ViewModel_CSVFeature(CSVFeature:=CSVFeature)
                                    End If
                                    VM_Fum.Messpunkte.Add(Item:=VM_Punkt, VM_Funktionsmass:=VM_Fum)

                                Next

                                With VM_Fum

                                    ' Multi-line cells are joined with single spaces, so lines "a"
                                    ' and "b" become "a b"; an empty cell gives "".
                                    .Benennung = String.Join(" ", strBenennung)
                                    .Bemerkung = String.Join(" ", strBemerkung)
                                    .Cpk = String.Join(" ", strCpk)

                                    ' These keyword tests use String.Contains, which stays
                                    ' case-sensitive despite Option Compare Text, so capitalised
                                    ' and lower-case spellings are listed in pairs. The first
                                    ' matching branch wins. The Fuge/Bündigkeit branch sets TMAX
                                    ' only when Bemerkung contains "max" and otherwise leaves Art
                                    ' unchanged.
                                    If .Benennung.Contains("Position") OrElse
                                .Benennung.Contains("position") Then
                                        .Art = ENUM_MERKMALART.POSITION
                                    ElseIf .Benennung.Contains("Lage") OrElse
                                .Benennung.Contains("Location") Then
                                        .Art = ENUM_MERKMALART.LAGE
                                    ElseIf .Benennung.Contains("Fuge") OrElse
                                .Benennung.StartsWith("Bündigkeit") OrElse
                                .Benennung.Contains("Formverlauf") OrElse
                                .Benennung.Contains("Messung") Then
                                        If .Bemerkung.Contains("max") Then
                                            .Art = ENUM_MERKMALART.TMAX
                                        End If
                                    ElseIf .Benennung.Contains("Stichmaß") OrElse
                                .Benennung.Contains("stichmaß") OrElse
                                .Benennung.Contains("Stichmass") OrElse
                                .Benennung.Contains("stichmass") OrElse
                                .Benennung.Contains("Breitenstich") OrElse
                                .Benennung.Contains("Höhenstich") OrElse
                                .Benennung.Contains("Längenstich") OrElse
                                .Benennung.Contains("Distanz") OrElse
                                .Benennung.Contains("distanz") OrElse
                                .Benennung.Contains("Versatz") OrElse
                                .Benennung.Contains("versatz") Then
                                        .Art = ENUM_MERKMALART.DISTANZ
                                    ElseIf .Benennung.Contains("Symmetrie") OrElse
                                .Benennung.Contains("symmetrie") OrElse
                                .Benennung.Contains("Symmetry") OrElse
                                .Benennung.Contains("symmetry") Then
                                        .Art = ENUM_MERKMALART.SYMMETRIE
                                    End If

                                    ' These overrides run after the chain. For example, Benennung
                                    ' "maximales Distanzmaß" first matches "Distanz" and gets
                                    ' DISTANZ, then is changed here to DISTANZMAX. A Bemerkung
                                    ' containing "max Auswertung in Normalenrichtung" forces TMAX
                                    ' whatever the Benennung.
                                    If .Bemerkung.Contains("max Auswertung in Normalenrichtung") Then .Art = ENUM_MERKMALART.TMAX
                                    If .Benennung.Contains("maximales Distanzmaß") Then .Art = ENUM_MERKMALART.DISTANZMAX
                                    If .Benennung.Contains("minimales Distanzmaß") Then .Art = ENUM_MERKMALART.DISTANZMIN


                                    ' Only blocks without exactly two Messpunkte are adjusted.
                                    If .Messpunkte.Count <> 2 Then
                                        Select Case VM_Fum.Art

                                            Case ENUM_MERKMALART.DISTANZ

                                                ' A distance needs two points. With none, two empty
                                                ' user-selectable placeholder features are added;
                                                ' with one, a single placeholder completes the pair.
                                                ' More than two points are left as they are.
                                                If .Messpunkte.Count = 0 Then
                                                    Dim CSVFeature As New ClsCSVFeature
                                                    Dim VM_Punkt As New ViewModel_CSVFeature(CSVFeature:=CSVFeature) With {.IsSelectableByUser = True}
                                                    .Messpunkte.Add(Item:=VM_Punkt, VM_Funktionsmass:=VM_Fum)
                                                    CSVFeature = New ClsCSVFeature
                                                    VM_Punkt = New ViewModel_CSVFeature(CSVFeature:=CSVFeature) With {.IsSelectableByUser = True}
                                                    .Messpunkte.Add(Item:=VM_Punkt, VM_Funktionsmass:=VM_Fum)
                                                End If

                                                If .Messpunkte.Count = 1 Then
                                                    Dim CSVFeature = New ClsCSVFeature
                                                    Dim VM_Punkt = New ViewModel_CSVFeature(CSVFeature:=CSVFeature) With {.IsSelectableByUser = True}
                                                    .Messpunkte.Add(Item:=VM_Punkt, VM_Funktionsmass:=VM_Fum)
                                                End If

                                            Case ENUM_MERKMALART.DISTANZMAX, ENUM_MERKMALART.DISTANZMIN

                                                ' Adds one ViewModel_Distanz per distinct value
                                                ' found in the distance column. Distance i indexes
                                                ' Messpunkte 2i and 2i+1, so the block needs at
                                                ' least twice as many points as distance values;
                                                ' otherwise the index throws and the outer Catch
                                                ' ends the import.
                                                .VM_Distanzen = New ViewModel_DistanzenMinMax
                                                For i As Integer = 0 To strDistPoints.Count - 1

                                                    Dim nr As String = strDistPoints(i)
                                                    Dim idx As Integer = 2 * i
                                                    Dim VM1 As ViewModel_CSVFeature = .Messpunkte(idx)
                                                    Dim VM2 As ViewModel_CSVFeature = .Messpunkte(idx + 1)

                                                    .VM_Distanzen.Add(New ViewModel_Distanz(VM_Funktionsmass:=VM_Fum, ID:=nr))

                                                Next

                                        End Select

                                    End If


                                    ' Built from the orientation cells and tolerance strings read
                                    ' above; Create_VMToleranzAusrichtung decides how limits are
                                    ' paired with orientations.
                                    .ToleranzAusrichtung = Create_VMToleranzAusrichtung(VM_Fum:=VM_Fum, sToleranzAusrichtungCells:=strToleranzAusrichtung, sToleranz:=strToleranzgrenze)

                                    ' Es wird die FZ//Struktur-Kennzeichnung ermittelt
                                    .FZStrukturKz = .ID.Substring(2, 3)
                                    ' The previous line takes three characters from index 2 of the
                                    ' ID, and an ID shorter than five characters throws. Each code
                                    ' is added to VM_FzStrukturKz only once.
                                    If CSVFeaturesPresenter.VM_Funktionsmasse.VM_FzStrukturKz.IndexOf(.FZStrukturKz) = -1 Then CSVFeaturesPresenter.VM_Funktionsmasse.VM_FzStrukturKz.Add(.FZStrukturKz)

                                    ' Each point of this Funktionsmaß, placeholders included, is
                                    ' also listed in the shared VM_Messpunkte collection.
                                    For Each CurMesspunkt As ViewModel_CSVFeature In .Messpunkte
                                        CSVFeaturesPresenter.VM_Funktionsmasse.VM_Messpunkte.Add(CurMesspunkt)
                                    Next

                                End With

                            End If

                        End If

                    End If

                Next

            End With

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message & vbNewLine & vbNewLine & StrAktFunktionsmass, NameOf(BwAsync_DoWork_ImportRange_ByRow), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Shows errors from DoWork, and cancellation ends silently. DoWork catches its own exceptions,
    ''' so this path reports only failures that escape that handler.
    ''' </summary>
    Private Sub BwAsync_RunWorkerCompleted_ImportRange(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

        Try
            If e.Error IsNot Nothing Then CustomMessageBox.Show(e.Error.Message) : Return
            If e.Cancelled Then Exit Sub

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(BwAsync_RunWorkerCompleted_ImportRange), MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the percentage into the status-bar progress bar, relying on StatusBarPresenter having
    ''' been set by the entry method.
    ''' </summary>
    Private Sub BwAsync_ProgressChanged_ImportRange(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)

        Try
            StatusBarPresenter.ProgressBar.Value = e.ProgressPercentage

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(BwAsync_ProgressChanged_ImportRange), MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the tolerance-limit strings of a block. A merged range gives the trimmed lines of
    ''' its first cell, or that value alone if it has no line feed. Otherwise non-empty cells are
    ''' collected trimmed, but the first cell containing a line feed returns its trimmed lines at
    ''' once. For example, cells "±0,5" and "±1" give {"±0,5", "±1"}; a range with no values gives
    ''' an empty array.
    ''' </summary>
    Private Function Get_ToleranzValueFromRange(CurRange As Excel.Range) As String()
        ' Returned if an exception occurs before a result is assigned, for example when a merged
        ' cell's value is Nothing.
        Dim strTolgrenze As String() = {""}
        Try
            Dim lstString As New List(Of String)
            Dim CurString As String() = {""}

            If CBool(CurRange.MergeCells) Then

                Dim CurMergedString As String = CType(CurRange(1, 1), Excel.Range).Value

                If CurMergedString.Contains(vbLf) Then
                    CurString = CurMergedString.Trim.Split(vbLf, StringSplitOptions.None)
                    For j As Integer = 0 To CurString.Length - 1
                        CurString(j) = CurString(j).Trim
                    Next
                    strTolgrenze = CurString
                Else
                    lstString.Add(CurMergedString)
                    strTolgrenze = lstString.ToArray
                End If

            Else

                For Each ActCell As Excel.Range In CurRange

                    Dim Values_Cell As String = CType(ActCell(1, 1), Excel.Range).Value

                    If Not String.IsNullOrEmpty(Values_Cell) Then

                        If Values_Cell.Contains(vbLf) Then
                            CurString = Values_Cell.Trim.Split(vbLf, StringSplitOptions.None)
                            For j As Integer = 0 To CurString.Length - 1
                                CurString(j) = CurString(j).Trim
                            Next
                            strTolgrenze = CurString
                            Return strTolgrenze
                        Else
                            lstString.Add(Values_Cell.Trim)
                        End If
                    End If

                Next

                strTolgrenze = lstString.ToArray
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(ClsImportRange) & " - " & NameOf(Get_ToleranzValueFromRange), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return strTolgrenze

    End Function

    ''' <summary>
    ''' Returns the Messpunkt IDs of a block. A merged range takes the line-feed-separated lines of
    ''' its first non-empty row. For unmerged cells, each cell adds its lines, and a single-line
    ''' cell is split on spaces instead, so "P1 P2" and "P1" LF "P2" both yield {"P1", "P2"}.
    ''' Consecutive spaces give empty entries, because StringSplitOptions.None keeps them.
    ''' </summary>
    Private Function Get_MesspunkteFromRange(CurRange As Excel.Range) As List(Of String)

        Dim lstString As New List(Of String)

        Try
            Dim CurString As String() = {""}

            If CBool(CurRange.MergeCells) Then

                Dim CurMergedString As String = CType(CurRange(1, 1), Excel.Range).Value
                Dim dummy = CType(CurRange(3, 1), Excel.Range).Value

                For row As Integer = 1 To CurRange.Rows.Count

                    CurMergedString = CType(CurRange(row, 1), Excel.Range).Value
                    If Not String.IsNullOrEmpty(CurMergedString) Then

                        CurString = CurMergedString.Trim.Split(vbLf, StringSplitOptions.None)

                        For Each CurStr As String In CurString

                            lstString.Add(CurStr)

                        Next

                        Exit For

                    End If

                Next

                Get_MesspunkteFromRange = lstString

            Else

                For Each ActCell As Excel.Range In CurRange

                    Dim Values_Cell As String = CType(ActCell(1, 1), Excel.Range).Value

                    If Not String.IsNullOrEmpty(Values_Cell) Then

                        CurString = Values_Cell.Trim.Split(vbLf, StringSplitOptions.None)
                        If CurString.Length = 1 Then
                            CurString = CurString(0).Split(" ", StringSplitOptions.None)
                        End If

                        For Each CurStr As String In CurString
                            lstString.Add(CurStr)
                        Next

                    End If

                Next

                Get_MesspunkteFromRange = lstString
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(ClsImportRange) & " - " & NameOf(Get_MesspunkteFromRange), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return lstString

    End Function

    ''' <summary>
    ''' Returns the space-trimmed lines of the first non-empty cell only, and later cells are
    ''' ignored. A Nothing range or a range without values gives {""}, which the caller joins to an
    ''' empty string.
    ''' </summary>
    Private Function Get_StringsFromRange(CurRange As Excel.Range) As String()
        Dim strString As String() = {""}
        Try
            Dim CurString As String() = {""}

            If CurRange Is Nothing Then
                Return strString
            End If

            If CBool(CurRange.MergeCells) Then

                Dim CurMergedString As String = CType(CurRange(1, 1), Excel.Range).Value
                If Not String.IsNullOrEmpty(CurMergedString) Then
                    CurString = CurMergedString.Trim.Split(vbLf, StringSplitOptions.None)
                    Dim lstElements As New List(Of String)
                    lstElements = CurString.ToList

                    For Each element As String In lstElements
                        ' Only space characters are trimmed from each line.
                        Dim newElement As String = element.Trim(" "c)
                        Dim index As Integer = lstElements.IndexOf(element)
                        CurString(index) = newElement
                    Next

                    Return CurString
                End If

            Else

                For Each ActCell As Excel.Range In CurRange

                    Dim Values_Cell As String = CType(ActCell(1, 1), Excel.Range).Value

                    If Not String.IsNullOrEmpty(Values_Cell) Then

                        CurString = Values_Cell.Trim.Split(vbLf, StringSplitOptions.None)
                        Dim lstElements As New List(Of String)
                        lstElements = CurString.ToList

                        For Each element As String In lstElements
                            Dim newElement As String = element.Trim(" "c)
                            Dim index As Integer = lstElements.IndexOf(element)
                            CurString(index) = newElement
                        Next

                        Return CurString

                    End If

                Next

            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(ClsImportRange) & " - " & NameOf(Get_StringsFromRange), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return strString

    End Function
    ''' <summary>
    ''' Collects distinct lines across all non-empty cells in the order they are first seen.
    ''' String.Equals compares ordinally and case-sensitively, so "A1" and "a1" are both kept. Only
    ''' the whole cell text is trimmed, not each line.
    ''' </summary>
    Private Function Get_ValuesFromRange(CurRange As Excel.Range) As List(Of String)

        Dim lstOfUniqueValues As New List(Of String)

        Try

            For Each ActCell As Excel.Range In CurRange

                Dim Values_Cell As String = CType(ActCell(1, 1), Excel.Range).Value

                If Not String.IsNullOrEmpty(Values_Cell) Then
                    Dim CurString = Values_Cell.Trim.Split(vbLf, StringSplitOptions.None)
                    For Each CurStr As String In CurString
                        Dim IsUnique As Boolean = False
                        For Each lstItem As String In lstOfUniqueValues
                            If String.Equals(lstItem, CurStr) Then IsUnique = True : Exit For
                        Next

                        If Not IsUnique Then lstOfUniqueValues.Add(CurStr)
                    Next
                End If

            Next

            Return lstOfUniqueValues
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(ClsImportRange) & " - " & NameOf(Get_ValuesFromRange), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return lstOfUniqueValues

    End Function
    ''' <summary>
    ''' Returns one three-slot array per range row holding orientation codes. A merged column
    ''' contributes only its top value, stored in row 0; an unmerged column stores each non-empty
    ''' cell at its own row. For example, two rows with column 1 merged "X" and "Y" in row 1 of
    ''' column 2 give {{"X","Y",""},{"","",""}}. A range wider than three columns overflows the
    ''' slots, and the catch then returns Nothing.
    ''' </summary>
    Private Function Get_ToleranzAusrichtungFromRange(CurRange As Excel.Range) As String()()

        Dim ToleranzAusrichtungCells As String()() = Nothing

        Try

            Dim lstAllCells As String()() = New String(CurRange.Rows.Count - 1)() {}

            Dim lstString As String()() = New String(CurRange.Rows.Count - 1)() {}
            For i As Integer = 0 To CurRange.Rows.Count - 1
                ' Slots start as empty strings, not Nothing, so Create_VMToleranzAusrichtung can
                ' skip unused slots with IsNullOrEmpty.
                lstAllCells(i) = New String() {"", "", ""}
                lstString(i) = New String() {"", "", ""}
            Next

            Dim RowIndex As Integer = 0
            Dim ColIndex As Integer = 0
            For Each ActualColumn As Excel.Range In CurRange.Columns

                ColIndex += 1
                If CBool(ActualColumn.MergeCells) Then
                    Dim ActualValue As String = CType(CurRange(1, ColIndex), Excel.Range).Value
                    lstAllCells(0)(ColIndex - 1) = ActualValue
                Else
                    RowIndex = 0
                    For Each ActualRow As Excel.Range In ActualColumn.Rows

                        RowIndex += 1
                        Dim ActualValue As String = CType(CurRange(RowIndex, ColIndex), Excel.Range).Value

                        If Not String.IsNullOrEmpty(ActualValue) Then
                            lstAllCells(RowIndex - 1)(ColIndex - 1) = ActualValue
                        End If
                    Next

                End If

            Next

            ToleranzAusrichtungCells = lstAllCells

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(ClsImportRange) & " - " & NameOf(Get_ToleranzAusrichtungFromRange), MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

        Return ToleranzAusrichtungCells

    End Function

    ''' <summary>
    ''' For a merged cell, returns the lines of the first non-empty cell in its merge area. The
    ''' two-line header "Toleranz-" / "grenze" is joined to {"Toleranzgrenze"} so Get_ColumnIndex
    ''' can match it. An unmerged cell gives its raw value as a one-element array, which may be
    ''' Nothing, and a merged area with no value gives {""}.
    ''' </summary>
    Private Function Get_ValueFromMergedCells(CurCell As Excel.Range) As String()

        Dim strValue As String() = {""}

        Try

            If CBool(CurCell.MergeCells) Then

                Dim rng As Excel.Range = CurCell.MergeArea
                For Each cell As Excel.Range In rng

                    Dim Values_Cell As String = CType(cell(1, 1), Excel.Range).Value

                    If Not String.IsNullOrEmpty(Values_Cell) Then
                        Dim lstOfStrings = Values_Cell.Trim.Split(vbLf, StringSplitOptions.None)
                        If lstOfStrings.Length = 2 AndAlso String.Equals(lstOfStrings(0), "Toleranz-") AndAlso String.Equals(lstOfStrings(1), "grenze") Then
                            Return {"Toleranzgrenze"}
                        Else
                            strValue = lstOfStrings
                            Exit For
                        End If
                    End If

                Next

            Else

                strValue = {CType(CurCell(1, 1), Excel.Range).Value}

            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(ClsImportRange) & " - " & NameOf(Get_ValueFromMergedCells), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return strValue

    End Function
    ''' <summary>
    ''' Maps an orientation code to ENUM_MERKMALACHSE. Select Case compares under Option Compare
    ''' Text, so "x" or "di" also match, and any other code falls back to X.
    ''' </summary>
    Private Function Get_Ausrichtung(sToleranzAusrichtung As String) As ENUM_MERKMALACHSE

        Dim ColOrientation As ENUM_MERKMALACHSE = ENUM_MERKMALACHSE.X

        Try
            Select Case sToleranzAusrichtung
                Case "X"
                    ColOrientation = ENUM_MERKMALACHSE.X
                Case "Y"
                    ColOrientation = ENUM_MERKMALACHSE.Y
                Case "Z"
                    ColOrientation = ENUM_MERKMALACHSE.Z
                Case "D"
                    ColOrientation = ENUM_MERKMALACHSE.D3
                Case "DI"
                    ColOrientation = ENUM_MERKMALACHSE.T
            End Select

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(ClsImportRange) & " - " & NameOf(Get_Ausrichtung) & "()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ColOrientation

    End Function

    ''' <summary>
    ''' Creates one orientation entry per non-empty cell, scanning rows then columns, and fills each
    ''' entry's limits. When there are as many tolerance strings as entries, entry n gets string n
    ''' through Get_Toleranz_2; for example, orientations X and Z with tolerances "±0,5" and "±1"
    ''' pair X with ±0,5. Otherwise every entry is passed the whole array through Get_Toleranz_New.
    ''' </summary>
    Private Function Create_VMToleranzAusrichtung(ByRef VM_Fum As ViewModel_Funktionsmass, sToleranzAusrichtungCells As String()(), sToleranz As String()) As MTObservableCollection(Of ViewModel_Toleranzausrichtung)

        Dim VM_ToleranzAusrichtung As New MTObservableCollection(Of ViewModel_Toleranzausrichtung)

        Try

            For i As Integer = 0 To sToleranzAusrichtungCells.Length - 1
                Dim lstLine As String() = sToleranzAusrichtungCells(i)
                For j As Integer = 0 To lstLine.Length - 1

                    Dim strCell As String = lstLine(j)

                    If Not String.IsNullOrEmpty(strCell) Then
                        ' Each entry gets a back-reference to VM_Fum, which the tolerance parsers
                        ' use for error flags and messages.
                        Dim ToleranzAusrichtung As New ViewModel_Toleranzausrichtung(ViewModel_Funktionsmass:=VM_Fum)
                        ToleranzAusrichtung.Ausrichtung = Get_Ausrichtung(strCell)
                        VM_ToleranzAusrichtung.Add(ToleranzAusrichtung)
                    End If
                Next
            Next

            For Each VM_TA As ViewModel_Toleranzausrichtung In VM_ToleranzAusrichtung
                If sToleranz.Length = VM_ToleranzAusrichtung.Count Then
                    Dim index As Integer = VM_ToleranzAusrichtung.IndexOf(VM_TA)
                    Dim result As Boolean = Get_Toleranz_2(Toleranz:=sToleranz(index), VM_Toleranzausrichtung:=VM_TA)
                Else
                    Dim result As Boolean = Get_Toleranz_New(Toleranz:=sToleranz, VM_Toleranzausrichtung:=VM_TA)
                End If
            Next


        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(ClsImportRange) & " - " & NameOf(Create_VMToleranzAusrichtung) & "()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return VM_ToleranzAusrichtung

    End Function

    ''' <summary>
    ''' Parses one tolerance string into OTol and UTol. IsErrorFoundDuringImport is set True first
    ''' and cleared only after parsing completes, so an exception leaves this entry flagged, and the
    ''' catch also flags the Funktionsmaß.
    ''' </summary>
    Private Function Get_Toleranz_2(Toleranz As String, ByRef VM_Toleranzausrichtung As ViewModel_Toleranzausrichtung) As Boolean

        Dim Result As Boolean = False

        Try
            Dim VM_Fum As ViewModel_Funktionsmass = VM_Toleranzausrichtung.VM_Funktionsmass

            VM_Toleranzausrichtung.IsErrorFoundDuringImport = True
            Dim Mstr As String = Toleranz

            ' es wird auch der Fall abgehandelt, dass der/die Operator/in die BOM-Toleranz in der Form "+a/-b" eingegeben hat
            Dim strTextCol = Mstr.Split("/"c, StringSplitOptions.None)
            ' Splits on "/". One part means a symmetric "±a" or a single value, two parts mean
            ' "a/b" with both limits given, and three or more parts set nothing.
            Select Case strTextCol.Length

                Case 1

                    ' Dann wurde die Toleranz in der Form ± a eingegeben
                    Dim strText As String = ""
                    ' Keeps only digits, commas, "±" and spaces, so "±0,5 mm" becomes "±0,5 " and
                    ' any "+" or "-" sign is dropped.
                    For Each sign As Char In Mstr
                        If Char.IsNumber(sign) OrElse sign = ","c OrElse sign = "±"c OrElse sign = " "c Then strText &= sign
                    Next
                    Mstr = strText

                    ' Symmetric case: "±0,5" becomes "0.5", OTol is set to "0.5", and UTol is its
                    ' negation, which converts the string to a number.
                    If Mstr.StartsWith("±") Then
                        Mstr = Mstr.Replace("±", "")
                        Mstr = Mstr.Replace(",", ".")
                        Dim strOTol As String() = Mstr.Split("/", StringSplitOptions.None)

                        If strOTol.Length > 0 Then
                            Dim OberTol As String = strOTol(0).Replace(",", ".")
                            VM_Toleranzausrichtung.OTol = OberTol
                            VM_Toleranzausrichtung.UTol = -OberTol
                        End If
                        If strOTol.Length > 1 Then
                            Dim UnterTol As String = strOTol(1).Replace(",", ".")
                            VM_Toleranzausrichtung.UTol = UnterTol
                        End If
                    Else
                        ' Without "±", spaces are removed and the value becomes OTol only; UTol
                        ' keeps whatever it already held.
                        Mstr = Mstr.Replace(" ", "")
                        Dim strOTol As String() = Mstr.Split("/", StringSplitOptions.None)

                        If strOTol.Length > 0 Then
                            Dim OberTol As String = strOTol(0).Replace(",", ".")
                            VM_Toleranzausrichtung.OTol = OberTol
                        End If
                        If strOTol.Length > 1 Then
                            Dim UnterTol As String = strOTol(1).Replace(",", ".")
                            VM_Toleranzausrichtung.UTol = UnterTol
                        End If
                    End If

                ' Two-part case: "+0,3/-0,2" gives OTol "+0.3" and UTol "-0.2". Commas become
                ' points, but signs and spaces are kept.
                Case 2

                    ' Dann wurde die Toleranz in der Form a/b eingegeben
                    Dim OberTol As String = strTextCol(0).Replace(",", ".")
                    VM_Toleranzausrichtung.OTol = OberTol
                    Dim UnterTol As String = strTextCol(1).Replace(",", ".")
                    VM_Toleranzausrichtung.UTol = UnterTol

            End Select

            ' Reached only when parsing succeeded.
            VM_Toleranzausrichtung.IsErrorFoundDuringImport = False

        Catch ex As Exception
            VM_Toleranzausrichtung.VM_Funktionsmass.IsErrorFoundDuringImport = True
            CustomMessageBox.Show(ex.Message & vbNewLine & vbNewLine & VM_Toleranzausrichtung.VM_Funktionsmass.ID, NameOf(ClsImportRange) & " - " & NameOf(Get_Toleranz_New) & "()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Parses like Get_Toleranz_2 but chooses the string itself. A single tolerance string applies
    ''' to every entry; otherwise the element at the position equal to the current count of
    ''' VM_Fum.ToleranzAusrichtung is used, which throws if the array is shorter. The string is
    ''' trimmed before the split.
    ''' </summary>
    Private Function Get_Toleranz_New(Toleranz As String(), ByRef VM_Toleranzausrichtung As ViewModel_Toleranzausrichtung) As Boolean

        Dim Result As Boolean = False

        Try
            Dim VM_Fum As ViewModel_Funktionsmass = VM_Toleranzausrichtung.VM_Funktionsmass

            VM_Toleranzausrichtung.IsErrorFoundDuringImport = True
            Dim intToleranzausrichtungen = VM_Fum.ToleranzAusrichtung.Count - 1
            Dim Mstr As String = String.Empty
            If Toleranz.Length = 1 Then
                Mstr = Toleranz(0)
            Else
                ' For example, with three tolerance strings and one entry already in
                ' VM_Fum.ToleranzAusrichtung, index 1 is used.
                Mstr = Toleranz(intToleranzausrichtungen + 1)
            End If
            Mstr = Mstr.Trim

            ' es wird auch der Fall abgehandelt, dass der/die Operator/in die BOM-Toleranz in der Form "+a/-b" eingegeben hat
            Dim strTextCol = Mstr.Split("/"c, StringSplitOptions.None)
            Select Case strTextCol.Length

                Case 1

                    ' Dann wurde die Toleranz in der Form ± a eingegeben
                    Dim strText As String = ""
                    For Each sign As Char In Mstr
                        If Char.IsNumber(sign) OrElse sign = ","c OrElse sign = "±"c OrElse sign = " "c Then strText &= sign
                    Next
                    Mstr = strText

                    If Mstr.StartsWith("±") Then
                        Mstr = Mstr.Replace("±", "")
                        Mstr = Mstr.Replace(",", ".")
                        Dim strOTol As String() = Mstr.Split("/", StringSplitOptions.None)

                        If strOTol.Length > 0 Then
                            Dim OberTol As String = strOTol(0).Replace(",", ".")
                            VM_Toleranzausrichtung.OTol = OberTol
                            VM_Toleranzausrichtung.UTol = -OberTol
                        End If
                        If strOTol.Length > 1 Then
                            Dim UnterTol As String = strOTol(1).Replace(",", ".")
                            VM_Toleranzausrichtung.UTol = UnterTol
                        End If
                    Else
                        Mstr = Mstr.Replace(" ", "")
                        Dim strOTol As String() = Mstr.Split("/", StringSplitOptions.None)

                        If strOTol.Length > 0 Then
                            Dim OberTol As String = strOTol(0).Replace(",", ".")
                            VM_Toleranzausrichtung.OTol = OberTol
                        End If
                        If strOTol.Length > 1 Then
                            Dim UnterTol As String = strOTol(1).Replace(",", ".")
                            VM_Toleranzausrichtung.UTol = UnterTol
                        End If
                    End If

                Case 2

                    ' Dann wurde die Toleranz in der Form a/b eingegeben
                    Dim OberTol As String = strTextCol(0).Replace(",", ".")
                    VM_Toleranzausrichtung.OTol = OberTol
                    Dim UnterTol As String = strTextCol(1).Replace(",", ".")
                    VM_Toleranzausrichtung.UTol = UnterTol

            End Select

            VM_Toleranzausrichtung.IsErrorFoundDuringImport = False

        Catch ex As Exception
            VM_Toleranzausrichtung.VM_Funktionsmass.IsErrorFoundDuringImport = True
            CustomMessageBox.Show(ex.Message & vbNewLine & vbNewLine & VM_Toleranzausrichtung.VM_Funktionsmass.ID, NameOf(ClsImportRange) & " - " & NameOf(Get_Toleranz_New) & "()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Result

    End Function
    ''' <summary>
    ''' Chooses the string the same way as Get_Toleranz_New, but parses it without the "/" pre-split
    ''' and without dropping characters. For example, "±0,5" gives OTol "0.5" and the negated UTol,
    ''' and "+0,3/-0,2" gives OTol "+0.3" and UTol "-0.2".
    ''' </summary>
    Private Function Get_Toleranz(Toleranz As String(), ByRef VM_Toleranzausrichtung As ViewModel_Toleranzausrichtung) As Boolean

        Dim Result As Boolean = False

        Try
            Dim VM_Fum As ViewModel_Funktionsmass = VM_Toleranzausrichtung.VM_Funktionsmass

            VM_Toleranzausrichtung.IsErrorFoundDuringImport = True
            Dim intToleranzausrichtungen = VM_Fum.ToleranzAusrichtung.Count - 1
            Dim Mstr As String = String.Empty
            If Toleranz.Length = 1 Then
                Mstr = Toleranz(0)
            Else
                Mstr = Toleranz(intToleranzausrichtungen + 1)
            End If
            Mstr = Mstr.Trim

            If Mstr.StartsWith("±") Then
                Mstr = Mstr.Replace("±", "")
                Mstr = Mstr.Replace(",", ".")
                Dim strOTol As String() = Mstr.Split("/", StringSplitOptions.None)

                If strOTol.Length > 0 Then
                    Dim OberTol As String = strOTol(0).Replace(",", ".")
                    VM_Toleranzausrichtung.OTol = OberTol
                    VM_Toleranzausrichtung.UTol = -OberTol
                End If
                If strOTol.Length > 1 Then
                    Dim UnterTol As String = strOTol(1).Replace(",", ".")
                    VM_Toleranzausrichtung.UTol = UnterTol
                End If

            Else

                Mstr = Mstr.Replace(" ", "")
                Dim strOTol As String() = Mstr.Split("/", StringSplitOptions.None)

                If strOTol.Length > 0 Then
                    Dim OberTol As String = strOTol(0).Replace(",", ".")
                    VM_Toleranzausrichtung.OTol = OberTol
                End If
                If strOTol.Length > 1 Then
                    Dim UnterTol As String = strOTol(1).Replace(",", ".")
                    VM_Toleranzausrichtung.UTol = UnterTol
                End If
            End If

            VM_Toleranzausrichtung.IsErrorFoundDuringImport = False

        Catch ex As Exception
            VM_Toleranzausrichtung.VM_Funktionsmass.IsErrorFoundDuringImport = True
            CustomMessageBox.Show(ex.Message & vbNewLine & vbNewLine & VM_Toleranzausrichtung.VM_Funktionsmass.ID, NameOf(ClsImportRange) & " - " & NameOf(Get_Toleranz) & "()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Result

    End Function
    ''' <summary>
    ''' Scans header row 1 from column 2 to iCol and stores the column of each recognised heading
    ''' through the ByRef arguments. Columns after the tolerance heading and before Benennung that
    ''' are blank or unrecognised go into iColElse, at most two of them. The scan stops at the Cpk
    ''' column, so headings to its right are not examined.
    ''' </summary>
    Private Sub Get_ColumnIndex(iCol As Integer, ByRef iColFunktionsmass As Integer, ByRef iColMesspunkt As Integer, ByRef iColToleranzgrenze As Integer, ByRef iColToleranzausrichtung As Integer, ByRef iColBenennung As Integer, ByRef iColBemerkung As Integer, ByRef iColCpk As Integer, ByRef iColElse As Integer(), ByRef iZahlDerReihenFürBeschriftung As Integer)

        Try
            Dim intColElse As Integer = 0
            For i As Integer = 2 To iCol

                ' Spaces are removed before matching, so "Toleranz grenze" also equals
                ' "Toleranzgrenze"; a Nothing value becomes empty.
                Dim Value As String = If(Get_ValueFromMergedCells(CType(i_Range.Cells(1, i), Excel.Range))(0), "").Replace(" ", "")
                If String.IsNullOrEmpty(Value) Then

                    ' A blank header counts as an extra column only after the tolerance heading
                    ' has been found and before Benennung.
                    If (iColToleranzausrichtung > -1) AndAlso (iColBenennung = -1) AndAlso (intColElse < iColElse.Count - 1) Then
                        iColElse(intColElse) = i
                        intColElse += 1
                    End If

                Else

                    ' The tests run in order, so a heading containing both "Funktionsmaß" and
                    ' "Meßpunkt" counts as Funktionsmaß; Contains is case-sensitive here.
                    If Value.Contains("Funktionsmaß") Then
                        iColFunktionsmass = i
                    ElseIf Value.Contains("Meßpunkt") Then
                        iColMesspunkt = i
                    ElseIf String.Equals(Value, "Toleranzgrenze") OrElse String.Equals(Value, "Toleranz-grenze") Then
                        iColToleranzgrenze = i
                        iColToleranzausrichtung = i + 1
                        If String.Equals(Value, "Toleranz-grenze") Then iZahlDerReihenFürBeschriftung = 1
                    ElseIf Value.Contains("Toleranz") Then
                        ' Two-row header: "Toleranz" in row 1 counts as the tolerance heading only
                        ' if row 2 below it contains "grenze".
                        Dim StrTemp = Get_ValueFromMergedCells(CType(i_Range.Cells(2, i), Excel.Range))(0)
                        If Not String.IsNullOrEmpty(StrTemp) AndAlso StrTemp.Contains("grenze") Then
                            iColToleranzgrenze = i
                            iColToleranzausrichtung = i + 1
                        End If

                    ElseIf Value.Contains("Benennung") Then
                        iColBenennung = i
                    ElseIf Value.Contains("Bemerkung") Then
                        iColBemerkung = i
                    ElseIf Value.Contains("Cpk") OrElse Value.Contains("CPK") Then
                        iColCpk = i
                        Exit For
                    Else
                        ' An unrecognised heading between the tolerance column and Benennung is
                        ' kept as an extra column, under the same two-slot limit as blank
                        ' headings.
                        If (iColToleranzausrichtung > -1) AndAlso (iColBenennung = -1) AndAlso (intColElse < iColElse.Count - 1) Then
                            iColElse(intColElse) = i
                            intColElse += 1
                        End If

                    End If
                End If

            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(ClsImportRange) & " - " & NameOf(Get_ColumnIndex) & "()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

End Class
