' Automatically pairs each feature of the active part program with a feature from the imported CSV
' data. It first tries a name pattern built from the feature ID, then a coordinate search within
' the mapping threshold from the settings. The synchronous FeaturesMappen_FromBackgroundWorker
' does the whole pass in one call and hides the PCD while it runs. The BackgroundWorker handlers
' do the same matching in three steps: DoWork reports each feature through one ClsStatusBarInfo,
' ProgressChanged writes that info onto the main window status bar, and RunWorkerCompleted
' refreshes the candidate views, hides the progress display and shows the PCD again. The match
' results are kept on each part-program feature (candidate list, mapped feature, indexes, flags,
' MappenCase), and chosen candidates are flagged IsUseForMappingAlready.
Option Strict On
Option Explicit On


Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports Common.BasisKlassen
Imports Common.Resources
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Setting


Public Class ClsAutoMappenFeatures

#Region "Data"

  ''' <summary>
  ''' Start time that RunWorkerCompleted subtracts from Date.Now to build the elapsed hh:mm:ss text.
  ''' </summary>
  Dim i_Date1 As Date
  ''' <summary>
  ''' Created anew by the synchronous method; DoWork replaces it with the sender so that
  ''' ReportProgress goes to the worker that is actually running.
  ''' </summary>
  Dim i_AsyncWorker As System.ComponentModel.BackgroundWorker
  ''' <summary>
  ''' These view models are filled by the synchronous method from the passed CSV view model, and
  ''' they stay set after the call returns.
  ''' </summary>
  Dim i_VM_Workspace As ViewModel_Workspace
  Dim i_VM_CSVFeatures As ViewModel_CSVFeatures
  Dim i_VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
  Dim i_VM_MainWindow As ViewModel_MainWindow

  ''' <summary>
  ''' Filtered views are cast to ListCollectionView, so a view of another type throws
  ''' InvalidCastException, which the surrounding Catch reports.
  ''' </summary>
  Dim VM_FeaturesInPP As ListCollectionView
  Dim VM_FeaturesMarkedAndMapped As ListCollectionView
#End Region ' Data

#Region "Public Methods"

  ''' <summary>
  ''' Holds no setup; all state is assigned by the mapping methods.
  ''' </summary>
  Public Sub New()
  End Sub


  ''' <summary>
  ''' Returns True only when the whole pass, including the final refresh, finishes without an
  ''' exception. It returns False early when there is no PCD or no active part program, and also
  ''' when the Catch runs.
  ''' </summary>
  Public Function FeaturesMappen_FromBackgroundWorker(ByRef _ViewModel_CSVFeatures As ViewModel_CSVFeatures) As Boolean

    ' Serves as the trace text and as the message box caption.
    Dim Methode As String = String.Format("{0} - {1}", Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name)
    Dim err As Boolean = False
    Dim i_PCDHidden As Boolean = False

    Try

      Trace.WriteLine(Methode)

      i_AsyncWorker = New BackgroundWorker

      '' VMs belegen
      i_VM_CSVFeatures = _ViewModel_CSVFeatures
      i_VM_Workspace = i_VM_CSVFeatures.VM_AvalonWorkspace
      i_VM_MainWindow = i_VM_CSVFeatures.VM_MainWindow
      i_VM_PCD = i_VM_Workspace.VM_PCD

      ' These early returns happen before the PCD is hidden, so i_PCDHidden is still False and the
      ' Finally leaves visibility alone.
      If i_VM_PCD.PCD Is Nothing Then Return False
      If i_VM_PCD.PCD.ActivePartProgram Is Nothing Then Return False

      ' PCD stays hidden during mapping when the setting asks for it.
      ' The Finally below makes it visible again.
      If i_VM_CSVFeatures.VM_CSVSettings.IsPCDVisible = False Then
        i_VM_PCD.PCD.Visible = False
        ' Records that this call hid the PCD, so the Finally restores only what this call changed.
        i_PCDHidden = True
      End If

      ' Referenzieren der für die Mappen benötigten CVS
      Me.VM_FeaturesInPP = CType(i_VM_CSVFeatures.VM_Mappen.CollectionView_FeaturesOnlyInPP, ListCollectionView)                    ' gibt nur die verfügbaren Features aus dem PP zurück
      Me.VM_FeaturesMarkedAndMapped = CType(i_VM_CSVFeatures.VM_Mappen.CollectionView_MarkedMappedFeatures, ListCollectionView)     '  gibt nur die markierten und gemappten Features zurück

      ' Clears the flag on every CSV-only feature so that marks from an earlier run do not carry
      ' over.
      For Each feat As ViewModel_FeatureAndOperation In i_VM_CSVFeatures.VM_Mappen.CollectionView_FeaturesOnlyInCSV
        feat.IsAlreadyUsedForMapping = False
      Next

      Dim i_PartProgramIndex As Integer = 0
      Dim tresh As Double = i_VM_CSVFeatures.VM_CSVSettings.Threshold_Mappen                                  ' Maximalen Abstand zum Suchen der Features aus dem Settings-Objekt holen

      For Each pp_Feat As ViewModel_FeatureAndOperation In Me.VM_FeaturesInPP
        i_PartProgramIndex += 1

        'Suche nach Features mit den gleichen Punktnamen wie im PCDMIS
        pp_Feat.VM_FeaturesToMap = Nothing    ' Werte zurücksetzen
        ' Each feature is reset before its search, so a feature that finds no match ends unmarked,
        ' not fully mapped and showing the remove image.
        pp_Feat.IsMappedFully = False
        pp_Feat.IsMarkedForMapping = False
        pp_Feat.Image = New BitmapImage(GlobalImageSourceUriClass.remove)
        pp_Feat.MappenCase = ENUM_MAPPEN.UNIQUE_POINTID

        Dim val As String = pp_Feat.ID

        Dim Zahl As String = String.Empty
        ' Only 12-character IDs get a name pattern; IDs of any other length go straight to the
        ' coordinate search. Example: "AB12CDXEF345" becomes "AB12CD[A-Z]EF[0-9][0-9][0-9]",
        ' because character 6 is replaced by a letter class and the last three digits by digit
        ' classes. A tail with any non-digit, such as "E3A", is kept as it is.
        If pp_Feat.ID.Length = 12 Then
          Zahl = pp_Feat.ID.Substring(9, 3)
          Dim i_IsZahl As Boolean = True
          For Each kar As Char In Zahl.ToCharArray
            If Char.IsDigit(kar) = False Then i_IsZahl = False
          Next
          If i_IsZahl = True Then Zahl = "[0-9][0-9][0-9]"

          val = pp_Feat.ID.Substring(0, 6) & "[A-Z]" & pp_Feat.ID.Substring(7, 2) & Zahl
          pp_Feat.VM_FeaturesToMap = i_VM_CSVFeatures.VM_Mappen.Find_FeaturesInCSV_ByRegex(pp_Feat, val)
        End If

        If pp_Feat.VM_FeaturesToMap IsNot Nothing Then
          ' A name match counts only when there is exactly one candidate and a closest feature
          ' exists; the selected index is then 0. Any other result falls through to the coordinate
          ' search, which overwrites VM_FeaturesToMap.
          If pp_Feat.VM_FeaturesToMap.Count = 1 AndAlso pp_Feat.VM_FeaturesToMap.VM_ClosestFeature IsNot Nothing Then      '' Es wurde ein Feature gefunden
            pp_Feat.VM_MappedFeature = pp_Feat.VM_FeaturesToMap.VM_ClosestFeature
            pp_Feat.IndexSelectedMappedFeature = 0
            pp_Feat.IndexInList = pp_Feat.VM_MappedFeature.VM_Feature.IndexInList

            ' Marks the chosen CSV feature as taken; Continue For skips the coordinate search for
            ' this feature.
            pp_Feat.VM_FeaturesToMap.VM_ClosestFeature.IsUseForMappingAlready = True
            pp_Feat.IsMappedFully = True
            pp_Feat.IsMarkedForMapping = True
            pp_Feat.MappenCase = ENUM_MAPPEN.UNIQUE_POINTID
            Continue For
          End If
        End If

        'Wenn Punktnamen nicht gefunden wurden, suche nach Features mit näherungsweisen Koordinaten
        pp_Feat.VM_FeaturesToMap = i_VM_CSVFeatures.VM_Mappen.Find_FeaturesInCSV_ByThreshold(pp_Feat, tresh)  'Das Feature mit übereinstimmenden Punktnamen suchen

        If pp_Feat.VM_FeaturesToMap IsNot Nothing Then
          ' When the list has entries but ClosestFeature is Nothing, the feature stays unmapped.
          If pp_Feat.VM_FeaturesToMap.Count > 0 Then      'Wenn der Abstand kleiner als das Threshold ist wird das entsprechende Feature gemappt
            pp_Feat.VM_MappedFeature = pp_Feat.VM_FeaturesToMap.VM_ClosestFeature

            If pp_Feat.VM_MappedFeature IsNot Nothing Then
              ' The position of the closest candidate becomes the selection. Example: with three
              ' candidates and the closest one second, the index is 1 and the case is
              ' MULTIPLE_COORDINATE.
              Dim i_Index As Integer = pp_Feat.VM_FeaturesToMap.IndexOf(pp_Feat.VM_FeaturesToMap.VM_ClosestFeature)
              pp_Feat.IndexSelectedMappedFeature = i_Index
              pp_Feat.IndexInList = pp_Feat.VM_MappedFeature.VM_Feature.IndexInList
              pp_Feat.VM_FeaturesToMap.VM_ClosestFeature.IsUseForMappingAlready = True
              pp_Feat.IsMappedFully = True
              If pp_Feat.VM_FeaturesToMap.Count = 1 Then
                pp_Feat.MappenCase = ENUM_MAPPEN.UNIQUE_COORDINATE
              Else
                pp_Feat.MappenCase = ENUM_MAPPEN.MULTIPLE_COORDINATE
              End If
              pp_Feat.IsMarkedForMapping = True
            End If
          End If
        End If
      Next

      ' gemmapte Features im View updaten
      For Each pp_Feat As ViewModel_FeatureAndOperation In Me.VM_FeaturesInPP
        ' Refreshes the views only after the loop, because later features flag candidates that
        ' earlier features' views also list.
        pp_Feat.VM_FeaturesToMap.CollectionView_AvailableFeaturesForMapping.Refresh()
      Next

      ' err carries the success result, not an error state.
      err = True
    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
    Finally
      ' The Finally restores visibility even when an exception occurred, as long as this call hid
      ' the PCD.
      If i_PCDHidden AndAlso i_VM_PCD IsNot Nothing AndAlso i_VM_PCD.PCD IsNot Nothing Then i_VM_PCD.PCD.Visible = True
    End Try

    Return err

  End Function

  ''' <summary>
  ''' Expects a ViewModel_Workspace as e.Argument and returns quietly otherwise. The matching
  ''' matches the synchronous method, except that it reports progress and does not hide the PCD
  ''' itself.
  ''' </summary>
  Public Sub BwAsync_DoWork_FeaturesMappen(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

    Dim Methode As String = String.Format("{0} - {1}", Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name)

    Try
      Dim i_VM_Workspace As ViewModel_Workspace = TryCast(e.Argument, ViewModel_Workspace)

      If i_VM_Workspace Is Nothing Then
        Return
      End If

      Dim i_VM_CSVFeatures As ViewModel_CSVFeatures = i_VM_Workspace.VM_CSVFeatures

      '' Referenzieren der für die Mappen benötigten CollectionsViews
      Dim VM_FeaturesInPP As ListCollectionView = CType(i_VM_CSVFeatures.VM_Mappen.CollectionView_FeaturesOnlyInPP, ListCollectionView)                    ' gibt nur die verfügbaren Features aus dem PP zurück
      Dim VM_FeaturesMarkedAndMapped As ListCollectionView = CType(i_VM_CSVFeatures.VM_Mappen.CollectionView_MarkedMappedFeatures, ListCollectionView)    '  gibt nur die markierten und gemappten Features zurück

      ' e.Result is set before the loop, and exceptions are caught here, so RunWorkerCompleted
      ' still receives the CSV view model after a failure inside the loop.
      e.Result = i_VM_CSVFeatures

      '' Parameter für den ProgressChanged-Event
      Dim i_StatusBarInfo = New ClsStatusBarInfo
      ' Progress values run from 1 to this count, one step per part-program feature.
      i_StatusBarInfo.PGBMaximum = VM_FeaturesInPP.Count
      i_StatusBarInfo.AnyKindOfObject = i_VM_CSVFeatures

      Dim i_PartProgramIndex As Integer = 0
      Dim tresh As Double = i_VM_CSVFeatures.VM_CSVSettings.Threshold_Mappen    ' Maximalen Abstand zum Suchen der Features aus dem Settings-Objekt holen

      ' ReportProgress throws InvalidOperationException unless the worker was created with
      ' WorkerReportsProgress enabled.
      Me.i_AsyncWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)

      For Each pp_Feat As ViewModel_FeatureAndOperation In VM_FeaturesInPP
        i_PartProgramIndex += 1

        ' The same ClsStatusBarInfo instance is updated and sent on every report.
        i_StatusBarInfo.Message = i_VM_CSVFeatures.Localize.Activity.Activity_MapFeatureFor & " " & pp_Feat.ID & "..."
        ' Progress is reported before the feature is processed, so value n means the n-th feature
        ' is in work.
        Me.i_AsyncWorker.ReportProgress(i_PartProgramIndex, i_StatusBarInfo)

        '' Suche nach Features mit den gleichen Punktnamen wie im PCDMIS
        pp_Feat.VM_FeaturesToMap = Nothing    ' Werte zurücksetzen
        pp_Feat.IsMappedFully = False
        pp_Feat.IsMarkedForMapping = False
        pp_Feat.Image = New BitmapImage(GlobalImageSourceUriClass.remove)
        pp_Feat.MappenCase = ENUM_MAPPEN.UNIQUE_POINTID

        Dim val As String = pp_Feat.ID

        Dim Zahl As String = String.Empty
        ' Same name pattern as the synchronous method: position 6 becomes [A-Z] and an all-digit
        ' tail becomes digit classes.
        If pp_Feat.ID.Length = 12 Then
          Zahl = pp_Feat.ID.Substring(9, 3)
          Dim i_IsZahl As Boolean = True
          For Each kar As Char In Zahl.ToCharArray
            If Char.IsDigit(kar) = False Then i_IsZahl = False
          Next
          If i_IsZahl = True Then Zahl = "[0-9][0-9][0-9]"

          val = pp_Feat.ID.Substring(0, 6) & "[A-Z]" & pp_Feat.ID.Substring(7, 2) & Zahl
          pp_Feat.VM_FeaturesToMap = i_VM_CSVFeatures.VM_Mappen.Find_FeaturesInCSV_ByRegex(pp_Feat, val)
        End If

        If pp_Feat.VM_FeaturesToMap IsNot Nothing Then
          If pp_Feat.VM_FeaturesToMap.Count = 1 AndAlso pp_Feat.VM_FeaturesToMap.VM_ClosestFeature IsNot Nothing Then      '' Es wurde ein Feature gefunden
            pp_Feat.VM_MappedFeature = pp_Feat.VM_FeaturesToMap.VM_ClosestFeature
            pp_Feat.IndexSelectedMappedFeature = 0
            pp_Feat.IndexInList = pp_Feat.VM_MappedFeature.VM_Feature.IndexInList

            pp_Feat.VM_FeaturesToMap.VM_ClosestFeature.IsUseForMappingAlready = True
            pp_Feat.IsMappedFully = True
            pp_Feat.IsMarkedForMapping = True
            pp_Feat.MappenCase = ENUM_MAPPEN.UNIQUE_POINTID
            Continue For
          End If
        End If

        '' Wenn Punktnamen nicht gefunden wurden, suche nach Features mit näherungsweisen Koordinaten
        pp_Feat.VM_FeaturesToMap = i_VM_CSVFeatures.VM_Mappen.Find_FeaturesInCSV_ByThreshold(pp_Feat, tresh)  '' Das Feature mit übereinstimmenden Punktnamen suchen

        If pp_Feat.VM_FeaturesToMap IsNot Nothing Then
          If pp_Feat.VM_FeaturesToMap.Count > 0 Then      '' Wenn der Abstand kleiner als das Threshold ist wird das entsprechende Feature gemappt
            pp_Feat.VM_MappedFeature = pp_Feat.VM_FeaturesToMap.VM_ClosestFeature

            If pp_Feat.VM_MappedFeature IsNot Nothing Then
              Dim i_Index As Integer = pp_Feat.VM_FeaturesToMap.IndexOf(pp_Feat.VM_FeaturesToMap.VM_ClosestFeature)
              pp_Feat.IndexSelectedMappedFeature = i_Index
              pp_Feat.IndexInList = pp_Feat.VM_MappedFeature.VM_Feature.IndexInList
              pp_Feat.VM_FeaturesToMap.VM_ClosestFeature.IsUseForMappingAlready = True
              pp_Feat.IsMappedFully = True
              If pp_Feat.VM_FeaturesToMap.Count = 1 Then
                pp_Feat.MappenCase = ENUM_MAPPEN.UNIQUE_COORDINATE
              Else
                pp_Feat.MappenCase = ENUM_MAPPEN.MULTIPLE_COORDINATE
              End If
              pp_Feat.IsMarkedForMapping = True
            End If
          End If
        End If
      Next

      '' gemmapte Features im View updaten
      For Each pp_Feat As ViewModel_FeatureAndOperation In VM_FeaturesInPP
        ' Same refresh after the loop as the synchronous method, so every view sees all candidate
        ' flags.
        pp_Feat.VM_FeaturesToMap.CollectionView_AvailableFeaturesForMapping.Refresh()
      Next

    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try

  End Sub

  ''' <summary>Die RunWorkerCompleted-Methode nach dem Start des Backgroundworkers </summary>
  Public Sub BwAsync_RunWorkerCompleted_FeaturesMappen(sender As Object, e As RunWorkerCompletedEventArgs)

    ' Handles completion of the background run: it refreshes the candidate views, sets the ready
    ' text and restores the status bar and PCD visibility.
    Dim Methode As String = String.Format("{0} - {1}", Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name)

    Dim i_VM_MainWindow As ViewModel_MainWindow = Nothing
    Dim i_VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect = Nothing

    Try
      Dim i_Date2 As Date = Date.Now
      Dim i_TimeSpan As New TimeSpan(i_Date2.Ticks - Me.i_Date1.Ticks)

      Dim message2 As String = String.Empty
      message2 += Methode & vbCrLf
      message2 += vbCrLf
      ' Pads each part to two digits, so 75 seconds gives "00:01:15"; whole days are not part of
      ' this text.
      message2 += "      " & i_TimeSpan.Hours.ToString.PadLeft(2, "0"c) & ":" & i_TimeSpan.Minutes.ToString.PadLeft(2, "0"c) & ":" & i_TimeSpan.Seconds.ToString.PadLeft(2, "0"c)

      ' On this path, and when the run was cancelled, both view model locals stay Nothing, so the
      ' Finally changes neither the status bar nor the PCD.
      If e.Error IsNot Nothing Then
        CustomMessageBox.Show(e.Error.Message)
        Return
      End If

      If Not e.Cancelled Then
        Dim i_VM_CSVFeatures As ViewModel_CSVFeatures = TryCast(e.Result, ViewModel_CSVFeatures)
        If Not i_VM_CSVFeatures Is Nothing Then
          Dim VM_FeaturesInPP As ListCollectionView = CType(i_VM_CSVFeatures.VM_Mappen.CollectionView_FeaturesOnlyInPP, ListCollectionView)           ' gibt nur die verfügbaren Features aus dem PP zurück
          For Each feat As ViewModel_FeatureAndOperation In VM_FeaturesInPP
            feat.VM_FeaturesToMap.CollectionView_AvailableFeaturesForMapping.Refresh()
          Next
          ' These locals are assigned only on the success path, which lets the Finally hide the
          ' progress elements and make the PCD visible.
          i_VM_PCD = i_VM_CSVFeatures.VM_PCD
          i_VM_MainWindow = i_VM_CSVFeatures.VM_MainWindow
          i_VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = i_VM_CSVFeatures.Localize.Activity.Ready
        End If
      End If


    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
    Finally
      ' Hides the progress bar, progress text and timer and resets the cursor, whether or not the
      ' refresh above threw.
      If Not i_VM_MainWindow Is Nothing Then
        With i_VM_MainWindow
          .VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
          .VM_StatusBar.Progress.Visibility = Visibility.Hidden
          .VM_StatusBar.Timer.Visibility = Visibility.Hidden
          .Cursor = Cursors.Arrow
        End With
      End If
      If Not i_VM_PCD Is Nothing Then
        If Not i_VM_PCD.PCD Is Nothing Then
          i_VM_PCD.PCD.Visible = True
        End If
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Receives the ClsStatusBarInfo and the feature index sent by DoWork and shows them in the main
  ''' window status bar.
  ''' </summary>
  Public Sub BwAsync_ProgressChanged_FeaturesMappen(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)

    Try
      ''Holen der im DoWork-Event festgelegten Werte
      Dim i_StatusBarInfo As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)

      If i_StatusBarInfo IsNot Nothing Then
        Dim i_VM_CSVFeatures As ViewModel_CSVFeatures = TryCast(i_StatusBarInfo.AnyKindOfObject, ViewModel_CSVFeatures)

        If i_VM_CSVFeatures Is Nothing Then
          Return
        End If

        Dim i_VM_MainWindow As ViewModel_MainWindow = i_VM_CSVFeatures.VM_MainWindow
        If i_VM_MainWindow Is Nothing Then Return

        With i_VM_MainWindow
          .VM_StatusBar.ProgressBar.Maximum = i_StatusBarInfo.PGBMaximum
          .VM_StatusBar.Hauptaktivität.Text = i_StatusBarInfo.Message
          ' e.ProgressPercentage holds the feature index, not a percentage. For the fifth of 40
          ' features the text reads "5", the localized Message_Of text, then "40".
          .VM_StatusBar.Progress.Text = e.ProgressPercentage & " " & i_VM_CSVFeatures.Localize.Activity.Message_Of & " " &
                                        i_StatusBarInfo.PGBMaximum.ToString
          .VM_StatusBar.ProgressBar.Value = CStr(e.ProgressPercentage)
        End With
      End If

    Catch ex As Exception
      ' The caption is built only when an error occurs; it shows the class and method name.
      Dim sMethodeName As String = String.Format("{0} - {1}", Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name)
      CustomMessageBox.Show(ex.Message, sMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try
  End Sub


#End Region ' Public Methods

End Class
