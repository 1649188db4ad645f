' Compares two inspection files by walking one merged list of feature names and filling each
' file's observable collection so that row n on both sides belongs to the same name. The merged
' order puts file one's names first, then the names that appear only in file two. A name found in
' both files is paired with its counterpart and checked by CompareTwoProperties. A name found in
' only one file is paired with a new placeholder item for the other side, and both items are
' flagged. The method reads i_VM_MainWindow and i_VM_StatusBar, which the constructor sets, and
' i_Date1, the start time used for the elapsed-time display. The status bar and cursor are changed
' through the UI dispatcher before the work starts, and the Finally block restores them.
Imports Common.BasisKlassen
Imports Common.Presentation.StatusBarViewModel
Imports System.Globalization
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel

    Partial Public Class ViewModel_CompareTwoIppFormattedInspectionFiles

#Region "Properties"

        ''' <summary>
        ''' Start time of the current comparison, stamped at the start of CompareFilesAsync; the
        ''' progress callback subtracts it from the current time to show elapsed time.
        ''' </summary>
        Private i_Date1 As Date
        Private i_VM_MainWindow As ViewModel_MainWindow
        Private i_VM_Workspace As ViewModel_Workspace
        Private i_VM_StatusBar As ClsStatusBarPresenter

#End Region

#Region "Commands"

        ''' <summary>
        ''' Compares two inspection files formatted in CSV format with IPP header.
        ''' <para/>
        ''' Runs on a thread-pool thread so the UI stays responsive.
        ''' </summary>
        Public Async Function CompareFilesAsync(Optional ByVal cancellationToken As CancellationToken = Nothing) As Task(Of Boolean)
            Dim isOK As Boolean = False

            Dim asSender As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}",
                                                   NameOf(ViewModel_CompareTwoIppFormattedInspectionFiles), NameOf(CompareFilesAsync))

            Try
                ' Any count other than exactly two (zero, one or three) reaches the general Catch,
                ' which shows an error and returns False; the Finally block still hides the
                ' progress bar and resets the cursor.
                If Me.InspectionFilesToCompareList.Count <> 2 Then Throw New Exception("Number of files must be 2.")

                ' Stamped before the UI setup, so the elapsed time covers the whole run.
                Me.i_Date1 = System.DateTime.Now

                ' Awaited, so the wait cursor and a progress bar reset to 0 are in place before
                ' the pool work starts.
                Await s_uiDispatcherService.InvokeAsync(Sub()
                                                            Me.i_VM_MainWindow.Cursor = Cursors.Wait
                                                            Me.i_VM_StatusBar.ProgressBar.IsIndeterminate = False
                                                            Me.i_VM_StatusBar.ProgressBar.Value = 0
                                                            Me.i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible
                                                            Me.i_VM_StatusBar.Progress.Visibility = Visibility.Visible
                                                        End Sub)

                ' Each report is passed on to the application dispatcher, so every status bar
                ' change happens on the UI thread.
                Dim progress = New Progress(Of ClsStatusBarInfo)(Sub(statusBarInfo)
                                                                     System.Windows.Application.Current.Dispatcher.InvokeAsync(
                                                                         Sub()
                                                                             Dim now As DateTime = DateTime.Now
                                                                             Dim elapsed As New TimeSpan(now.Ticks - Me.i_Date1.Ticks)
                                                                             Dim elapsedText As String
                                                                             ' Built from the Hours, Minutes and Seconds parts,
                                                                             ' each zero-padded to two digits; for example, 3725
                                                                             ' seconds gives "01:02:05".
                                                                             elapsedText = elapsed.Hours.ToString.PadLeft(2, "0"c) & ":" & elapsed.Minutes.ToString.PadLeft(2, "0"c) & ":" & elapsed.Seconds.ToString.PadLeft(2, "0"c)

                                                                             If statusBarInfo IsNot Nothing Then
                                                                                 Me.i_VM_StatusBar.Hauptaktivität.Text = statusBarInfo.Message
                                                                             End If
                                                                             Me.i_VM_StatusBar.Progress.Visibility = Visibility.Visible
                                                                             Me.i_VM_StatusBar.Progress.Text = elapsedText

                                                                             With Me.i_VM_StatusBar.ProgressBar
                                                                                 .IsIndeterminate = False
                                                                                 .Visibility = Visibility.Visible
                                                                                 ' A Nothing report still refreshes the elapsed time,
                                                                                 ' but the message, maximum and value are left
                                                                                 ' unchanged.
                                                                                 If statusBarInfo IsNot Nothing Then
                                                                                     .Maximum = statusBarInfo.PGBMaximum
                                                                                     ' Values above 480000 are shifted down by 480000
                                                                                     ' before display, so 480250 shows as 250; 480000
                                                                                     ' itself is shown unchanged.
                                                                                     If statusBarInfo.Value > 480000 Then
                                                                                         .Value = statusBarInfo.Value - 480000
                                                                                     Else
                                                                                         .Value = statusBarInfo.Value
                                                                                     End If
                                                                                 End If
                                                                             End With
                                                                         End Sub)
                                                                 End Sub)

                ' The token is passed to Task.Run as well as checked inside the loop, so a
                ' cancellation before start or during the loop ends up in the
                ' OperationCanceledException handler.
                Await Task.Run(Sub()
                                   cancellationToken.ThrowIfCancellationRequested()
                                   Me.InspectionFileOneView = Me.InspectionFilesToCompareList(0)
                                   Me.InspectionFileTwoView = Me.InspectionFilesToCompareList(1)
                                   ' Both views are prepared here, before the loops below read
                                   ' their NamesInFileOneOrder and SortedByFeatureNameList.
                                   Me.InspectionFileOneView.CreateView()
                                   Me.InspectionFileTwoView.CreateView()

                                   Dim Dict_Features_File1_File2 As List(Of String) = New List(Of String)

                                   '--> File Eins
                                   For Each item As String In Me.InspectionFileOneView.NamesInFileOneOrder
                                       Dict_Features_File1_File2.Add(item)
                                   Next

                                   '--> File Zwei
                                   For Each item As String In Me.InspectionFileTwoView.NamesInFileOneOrder
                                       ' IndexOf returns -1 only for names not already taken from
                                       ' file one, so each name appears once; for example, file
                                       ' one A,B,C and file two B,D give A,B,C,D.
                                       If Dict_Features_File1_File2.IndexOf(item) = -1 Then
                                           Dict_Features_File1_File2.Add(item)
                                       End If
                                   Next

                                   ' The query only passes the merged list through, so enumeration
                                   ' follows its insertion order.
                                   Dim Features = From Feature In Dict_Features_File1_File2
                                                  Select Feature


                                   '--> Die übergebene Liste mit den Namen von File-One und File-Two,
                                   '    enthält nun die Namen der jeweiligen Inspection Features (z. B. 'AUS_PT_Punkt_0102') in der defninierten Reihenfolge! Jetzt gehts los ...
                                   Dim IndexInFileOneSorted As Integer = 0
                                   For Each FeatureName In Features

                                       cancellationToken.ThrowIfCancellationRequested()

                                       ' Incremented before use, so the first name gets 1; in the
                                       ' A,B,C,D example, D gets 4. FeatureByIndexInFileOneSorter
                                       ' sorts both views by this shared number, which keeps their
                                       ' rows aligned.
                                       IndexInFileOneSorted = IndexInFileOneSorted + 1
                                       Dim IndexInFileOneOfItemF1F2 As Integer = Me.InspectionFileOneView.NamesInFileOneOrder.IndexOf(FeatureName)
                                       Dim IndexInFileTwoOfItemF1F2 As Integer = Me.InspectionFileTwoView.NamesInFileOneOrder.IndexOf(FeatureName)

                                       ' SingleOrDefault throws if two items share the name, which
                                       ' ends the whole comparison through the general Catch; it
                                       ' returns Nothing if no item matches.
                                       Dim ItemF1 = Me.InspectionFileOneView.SortedByFeatureNameList.Where(Function(Feature) String.Equals(Feature.Name, FeatureName)).SingleOrDefault
                                       Dim ItemF2 = Me.InspectionFileTwoView.SortedByFeatureNameList.Where(Function(Feature) String.Equals(Feature.Name, FeatureName)).SingleOrDefault

                                       ' Every merged name comes from at least one of the two
                                       ' files, so at least one index is 0 or above, and the two
                                       ' ElseIf branches cover the remaining cases.
                                       If IndexInFileOneOfItemF1F2 >= 0 AndAlso IndexInFileTwoOfItemF1F2 >= 0 Then
                                           '--> Das Feature wurde in beiden Dateien gefunden!
                                           '    Die Indizes den Features zuordnen!
                                           ItemF1.IndexInFile = IndexInFileOneOfItemF1F2
                                           ItemF2.IndexInFile = IndexInFileTwoOfItemF1F2
                                           ItemF1.IndexInFileOneOrder = IndexInFileOneSorted
                                           ItemF2.IndexInFileOneOrder = IndexInFileOneSorted

                                           ' Only pairs found in both files are checked for a
                                           ' GeoObjectDetail difference; ChangeFeatureFilter keeps
                                           ' these pairs and the one-sided rows.
                                           Me.CompareTwoProperties(ItemF1, ItemF2)
                                           Me.InspectionFileOneView.PropertiesForCompareObservableCollectionView.Add(ItemF1)
                                           ' Adding both items in the same step keeps the two
                                           ' collections the same length, which the SelectedIndex
                                           ' setter relies on when it reads the same index from
                                           ' both.
                                           Me.InspectionFileTwoView.PropertiesForCompareObservableCollectionView.Add(ItemF2)

                                       ElseIf IndexInFileTwoOfItemF1F2 = -1 Then
                                           '--> Das Feature wurde nur in der ersten aber nicht in der zweiten der beiden Dateien gefunden!
                                           '    Die Features, sowohl Feature eins (H1) als auch Feature zwei (H2), anderenfalls mit 'Nothing' ausfüllen!
                                           ItemF2 = New ViewModel_PropertiesForCompare(ItemF1.Name, Me.CSVFeaturesPresenter)

                                           ' Both sides are flagged, so the CHANGES filter keeps
                                           ' the row in each view.
                                           ItemF1.IsPresentOnlyInOneOfTheTwoLists = True
                                           ItemF2.IsPresentOnlyInOneOfTheTwoLists = True

                                           ItemF1.IndexInFile = IndexInFileOneOfItemF1F2
                                           ' Stays -1 here, marking the placeholder as absent from
                                           ' file two.
                                           ItemF2.IndexInFile = IndexInFileTwoOfItemF1F2
                                           ItemF1.IndexInFileOneOrder = IndexInFileOneSorted
                                           ItemF2.IndexInFileOneOrder = IndexInFileOneSorted

                                           Me.InspectionFileOneView.PropertiesForCompareObservableCollectionView.Add(ItemF1)
                                           Me.InspectionFileTwoView.PropertiesForCompareObservableCollectionView.Add(ItemF2)

                                       ElseIf IndexInFileOneOfItemF1F2 = -1 Then
                                           '--> Das Feature wurde nur in der zweiten und nicht in der ersten der beiden Dateien gefunden!
                                           '    Die Features, sowohl Feature eins (H1) als auch Feature zwei (H2), anderenfalls mit 'Nothing' ausfüllen!
                                           ItemF1 = New ViewModel_PropertiesForCompare(ItemF2.Name, Me.CSVFeaturesPresenter)

                                           ItemF1.IsPresentOnlyInOneOfTheTwoLists = True
                                           ItemF2.IsPresentOnlyInOneOfTheTwoLists = True

                                           ' IndexInFileOneOfItemF1F2 is -1 in this branch, so the
                                           ' placeholder records that it is absent from file one.
                                           ItemF1.IndexInFile = IndexInFileOneOfItemF1F2
                                           ItemF2.IndexInFile = IndexInFileTwoOfItemF1F2
                                           ItemF1.IndexInFileOneOrder = IndexInFileOneSorted
                                           ItemF2.IndexInFileOneOrder = IndexInFileOneSorted

                                           Me.InspectionFileOneView.PropertiesForCompareObservableCollectionView.Add(ItemF1)
                                           Me.InspectionFileTwoView.PropertiesForCompareObservableCollectionView.Add(ItemF2)

                                       End If
                                   Next

                               End Sub, cancellationToken)

                Await s_uiDispatcherService.InvokeAsync(Sub()
                                                            '--> Bei asynchroner Laufweise sind die folgenden Befehle, die den Zugriff auf UI-Elemente darstellen,
                                                            '    wieder in den Kontext des UI-Threads zu verlagern, denn sonst ergibt sich der Fehler
                                                            '    'Das daurch wurde verursacht, dass der aufrufende Thread nicht für den Zugriff auf dieses Objekt konfiguriert wurde'!
                                                            Me.InspectionFileOneView.PropertiesForCompareListCollectionView = System.Windows.Data.CollectionViewSource.GetDefaultView(Me.InspectionFileOneView.PropertiesForCompareObservableCollectionView)
                                                            ' UpdateView and the FilterString setter act on
                                                            ' these collection views, so they need this step to
                                                            ' have run first.
                                                            Me.InspectionFileTwoView.PropertiesForCompareListCollectionView = System.Windows.Data.CollectionViewSource.GetDefaultView(Me.InspectionFileTwoView.PropertiesForCompareObservableCollectionView)

                                                            Me.i_VM_StatusBar.Hauptaktivität.Text = s_localizationService.GetString("Activity_Ready")
                                                            Me.i_VM_StatusBar.Progress.Text = String.Empty
                                                        End Sub)

                isOK = True

            Catch ex As OperationCanceledException
                ' The same localized text is shown in the dialog, with a period added, and in the
                ' status bar without it.
                Dim _message As String = s_localizationService.GetString("Activity_DerVorgangWurdeBeendet")
                Dim message = String.Format(CultureInfo.CurrentCulture, "{0}.", _message)
                s_dialogService.ShowInformation(message, NameOf(CompareFilesAsync))
                ' Invoke is synchronous, so the status text is set before the Finally block runs.
                s_uiDispatcherService.Invoke(Sub()
                                                 Me.i_VM_StatusBar.Hauptaktivität.Text = _message
                                                 Me.i_VM_StatusBar.Progress.Text = String.Empty
                                             End Sub)
                isOK = False

            Catch exc As Exception
                s_dialogService.ShowError(exc.Message, asSender)
                isOK = False

            Finally

                ' The Nothing checks cover an instance made with the parameterless constructor,
                ' where neither reference is set.
                s_uiDispatcherService.Invoke(Sub()
                                                 If Me.i_VM_StatusBar IsNot Nothing Then
                                                     Me.i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
                                                     Me.i_VM_StatusBar.Progress.Visibility = Visibility.Hidden
                                                 End If
                                                 If Me.i_VM_MainWindow IsNot Nothing Then
                                                     Me.i_VM_MainWindow.Cursor = Cursors.Arrow
                                                 End If
                                             End Sub)

            End Try

            ' True only when the pool work and the final UI update both finished; cancellation and
            ' errors return False.
            Return isOK
        End Function

#End Region

    End Class

End Namespace
