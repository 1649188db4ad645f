' Backs one functional dimension row in a WPF list. It holds the row's descriptive fields, a type
' (Art) that picks a diagram bitmap and shapes the list of measurement points (Messpunkte), and a
' flag saying whether the entry can be written to the PCDLRN part program. The parent
' ViewModel_Funktionsmasse is shared state: it supplies the CSV features presenter used to build
' the PCD command writer, and IsImportFromCSVFile and Localize pass straight through to it.
' Setting Art runs a fixed chain: prune points, choose the bitmap, pad to two points where needed,
' then Verify_IsWritable. The F9 command opens the dialog of the part-program command with this
' entry's ID, then closes it through Win32 window calls.
Option Compare Text

Imports System.ComponentModel
Imports System.Windows
Imports PCDLRN
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.PowerPoint
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.BasisKlassen.RelayCommand
Imports Common.WriteToPCD.ClsWritePCDCommands
Imports Common.MTObservableCollection
Imports Common.SerializableCommentClasses
Imports Common.Math
Imports CSVConverter.Common.CommonEnumerations.ENUM_INS
Imports Common.MeasuredFeaturesViews.ViewModel

Namespace ViewModel
Public Class ViewModel_Funktionsmass
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Used only to build the caption of the message boxes shown when a constructor fails.
    ''' </summary>
    Private Const ConstClassName As String = "ViewModel_Funktionsmass"

    Protected _Command_F9 As RelayCommand
    Protected _Command_Copy As RelayCommand
    Protected _Command_AddMesspunkt As RelayCommand
    ''' <summary>
    ''' The PCDLRN handles are never assigned in this class; they are only handed to InitializePCD.
    ''' OnClickExecute_F9 does nothing while i_Cmds or i_PCD is Nothing.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    Private i_Cmd As PCDLRN.Command


    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    ''' <summary>
    ''' Kept protected and writable because VM_Funktionsmasse can swap the parent later.
    ''' IsImportFromCSVFile and Localize always read from whichever parent is current.
    ''' </summary>
    Protected FunktionsmassePresenter As ViewModel_Funktionsmasse
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands

    ''' <summary>
    ''' Any exception here is shown in a message box and then swallowed, so the object can still be
    ''' created with CSVFeaturesPresenter or WritePCDCommands left as Nothing.
    ''' </summary>
    Public Sub New(ByRef _FunktionsmassePresenter As ViewModel_Funktionsmasse)
        Dim strFunc As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")

        Try
            FunktionsmassePresenter = _FunktionsmassePresenter
            CSVFeaturesPresenter = FunktionsmassePresenter.CSVFeaturesPresenter

            WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)
            WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strFunc, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub


    ''' <summary>
    ''' Same setup as the single-argument constructor, plus it takes the ID from the given feature.
    ''' For some operation types it also sets Art, which runs the full Art setter chain during
    ''' construction.
    ''' </summary>
    Public Sub New(ByRef _FunktionsmassePresenter As ViewModel_Funktionsmasse,
                   _FeaturesAndOperation As ICSVFeature)
        Dim strFunc As String = String.Format("{0} - {1}", ConstClassName, "Sub New(2)")

        Try
            FunktionsmassePresenter = _FunktionsmassePresenter
            CSVFeaturesPresenter = FunktionsmassePresenter.CSVFeaturesPresenter

            WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)
            WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter)

            ID = _FeaturesAndOperation.ID

            ' Select Case True with TypeOf tests the feature's runtime type. Only CSV_OPR features
            ' are inspected further, and any other ICSVFeature leaves Art at UNKNOWN.
            Select Case True
                Case TypeOf (_FeaturesAndOperation) Is CSV_OPR
                    Dim OprFeature = TryCast(_FeaturesAndOperation, CSV_OPR)
                    Select Case OprFeature.OperationType
                        ' Option Compare Text makes this string Select Case ignore case. An
                        ' operation type of "telrilin_dist_pt_2pt" still selects DISTANZ, which
                        ' adds two empty user-selectable points through the Art setter.
                        Case "TELRILIN_DIST_PT_2PT", "TELRILIN_DIST_PT_3PT"
                            Me.Art = ENUM_MERKMALART.DISTANZ
                    End Select
            End Select
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strFunc, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub


    ''' <summary>
    ''' This is a pass-through to the parent. Changing the value through the parent directly raises
    ''' no notification on this row.
    ''' </summary>
    Public Property IsImportFromCSVFile As Boolean
        Get
            Return VM_Funktionsmasse.IsImportFromCSVFile
        End Get
        Set(value As Boolean)
            VM_Funktionsmasse.IsImportFromCSVFile = value
            OnPropertyChanged("IsImportFromCSVFile")
        End Set
    End Property


    Protected _LfdNr As Integer
    Public Property LfdNr() As Integer
        Get
            Return _LfdNr
        End Get
        Set(ByVal value As Integer)
            _LfdNr = value
            OnPropertyChanged("LfdNr")
        End Set
    End Property

    Protected _PosNr As String
    Public Property PosNr() As String
        Get
            Return _PosNr
        End Get
        Set(ByVal value As String)
            _PosNr = value
            OnPropertyChanged("PosNr")
        End Set
    End Property

    Protected _ID As String
    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
            OnPropertyChanged("ID")
        End Set
    End Property

    Protected _FZStrukturKz As String
    Public Property FZStrukturKz() As String
        Get
            Return _FZStrukturKz
        End Get
        Set(ByVal value As String)
            _FZStrukturKz = value
            OnPropertyChanged("FZStrukturKz")
        End Set
    End Property

    Protected _Benennung As String
    Public Property Benennung() As String
        Get
            Return _Benennung
        End Get
        Set(ByVal value As String)
            _Benennung = value
            OnPropertyChanged("Benennung")
        End Set
    End Property

    Protected _Bemerkung As String
    Public Property Bemerkung() As String
        Get
            Return _Bemerkung
        End Get
        Set(ByVal value As String)
            _Bemerkung = value
            OnPropertyChanged("Bemerkung")
        End Set
    End Property

    Protected _Cpk As String
    Public Property Cpk() As String
        Get
            Return _Cpk
        End Get
        Set(ByVal value As String)
            _Cpk = value
            OnPropertyChanged("Cpk")
        End Set
    End Property

    Protected _Image As System.Windows.Media.Imaging.BitmapSource
    ''' <summary>
    ''' Nothing notifies bindings when the Image setter runs. Notifications for Image come only from
    ''' the DimensionBitmap setter.
    ''' </summary>
    Public Property Image() As System.Windows.Media.Imaging.BitmapSource
        Get
            ' The bitmap source is built only on the first read and then kept. A later change of
            ' DimensionBitmap, for example through Art, clears it so that it is built again.
            ' DimensionBitmap is Nothing for types without a picture, and then Image is Nothing.
            If (_Image Is Nothing) AndAlso (DimensionBitmap IsNot Nothing) Then
                'get the bitmap source; the HBitmap of the dimension bitmap is freed again
                _Image = Converter.Converter_ErrorWarningMessageTypeToImage.CreateSourceFromBitmap(DimensionBitmap)
            End If
            Return _Image
        End Get
        Set(ByVal value As System.Windows.Media.Imaging.BitmapSource)
            _Image = value
        End Set
    End Property

    Protected _DimensionBitmap As System.Drawing.Bitmap
    Public Property DimensionBitmap() As System.Drawing.Bitmap
        Get
            Return _DimensionBitmap
        End Get
        Set(ByVal value As System.Drawing.Bitmap)
            ' Clearing the cached _Image and raising Image as well makes a binding re-read the
            ' getter, which then rebuilds the bitmap source from the new bitmap.
            _DimensionBitmap = value
            _Image = Nothing
            OnPropertyChanged("DimensionBitmap")
            OnPropertyChanged("Image")
        End Set
    End Property

    ''' <summary>
    ''' Each row gets its own point list. Replacing it through the setter does not re-run the Art
    ''' padding or Verify_IsWritable.
    ''' </summary>
    Protected _Messpunkte As ViewModel_Messpunkte = New ViewModel_Messpunkte
    Public Property Messpunkte() As ViewModel_Messpunkte
        Get
            Return _Messpunkte
        End Get
        Set(ByVal value As ViewModel_Messpunkte)
            _Messpunkte = value
            OnPropertyChanged("Messpunkte")
        End Set
    End Property

    Protected _ToleranzAusrichtung As New MTObservableCollection(Of ViewModel_Toleranzausrichtung)
    Public Property ToleranzAusrichtung() As MTObservableCollection(Of ViewModel_Toleranzausrichtung)
        Get
            Return _ToleranzAusrichtung
        End Get
        Set(ByVal value As MTObservableCollection(Of ViewModel_Toleranzausrichtung))
            _ToleranzAusrichtung = value
            OnPropertyChanged("ToleranzAusrichtung")
        End Set
    End Property

    ''' <summary>
    ''' UNKNOWN is the starting value, and Verify_IsWritable always reports an UNKNOWN entry as not
    ''' writable.
    ''' </summary>
    Private _Art As ENUM_MERKMALART = ENUM_MERKMALART.UNKNOWN
    Public Property Art As ENUM_MERKMALART
        Get
            Return _Art
        End Get
        Set(value As ENUM_MERKMALART)
            ' The order matters: empty-ID points are pruned before the padding counts points, so a
            ' placeholder that was dropped is replaced by a fresh user-selectable one.
            Try
                _Art = value
                ' This runs for every value, including a repeat of the current one. Setting Art
                ' again can therefore change the points.
                Remove_MesspunkteWithEmptyIDs()
                Select Case value
                    Case ENUM_MERKMALART.TMAX
                        DimensionBitmap = My.Resources.Dimension_Profile
                    Case ENUM_MERKMALART.LAGE
                        DimensionBitmap = My.Resources.Dimension_Location1
                        ' Only LAGE drops user-selectable points. For example, with points [user,
                        ' user, real], the two user points are removed, the count becomes 1, and
                        ' the padding below adds one new user-selectable point.
                        Remove_MesspunkteWhichAreUserSelectable()
                    Case ENUM_MERKMALART.DISTANZ
                        DimensionBitmap = My.Resources.Dimension_Distance1
                    ' The MAX and MIN distance types share the distance diagram, but they are not
                    ' padded to two points below.
                    Case ENUM_MERKMALART.DISTANZMAX, ENUM_MERKMALART.DISTANZMIN
                        DimensionBitmap = My.Resources.Dimension_Distance1
                    Case ENUM_MERKMALART.POSITION
                        DimensionBitmap = My.Resources.Dimension_Position1
                    Case ENUM_MERKMALART.SYMMETRIE
                        DimensionBitmap = My.Resources.Dimension_Symmetry1
                    Case Else
                        DimensionBitmap = Nothing
                End Select

                ' This pads DISTANZ and LAGE up to exactly two points. With 0 points, two
                ' user-selectable points are added; with 1 point, one is added; with 2 or more,
                ' nothing changes.
                Select Case value
                    Case ENUM_MERKMALART.DISTANZ, ENUM_MERKMALART.LAGE
                        Select Case Messpunkte.Count
                            Case 0
                                Dim CSVFeature As New ViewModel_CSVFeature(New ClsCSVFeature) With {.IsSelectableByUser = True}
                                Messpunkte.Add(CSVFeature, Me)
                                Dim CSVFeature1 As New ViewModel_CSVFeature(New ClsCSVFeature) With {.IsSelectableByUser = True}
                                Messpunkte.Add(CSVFeature1, Me)
                            Case 1
                                Dim CSVFeature As New ViewModel_CSVFeature(New ClsCSVFeature) With {.IsSelectableByUser = True}
                                Messpunkte.Add(CSVFeature, Me)
                        End Select
                End Select
                ' Writability is recomputed last so that it sees the final point list. A
                ' non-writable result also clears IsMarkedToWriteIt.
                Verify_IsWritable()

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Property Art()", MessageBoxButton.OK, MessageBoxImage.Warning)
            Finally
                ' This sits in Finally so that the Art notification is raised even when the setter
                ' failed and showed a message box.
                OnPropertyChanged("Art")
            End Try
        End Set
    End Property

    Protected _VM_AttachPPs As New ViewModel_AttachPPs
    Public Property VM_AttachPPs() As ViewModel_AttachPPs
        Get
            Return _VM_AttachPPs
        End Get
        Set(value As ViewModel_AttachPPs)
            _VM_AttachPPs = value
            OnPropertyChanged("VM_AttachPPs")
        End Set
    End Property

    Protected _VM_Distanzen As New ViewModel_DistanzenMinMax
    Public Property VM_Distanzen() As ViewModel_DistanzenMinMax
        Get
            Return _VM_Distanzen
        End Get
        Set(value As ViewModel_DistanzenMinMax)
            _VM_Distanzen = value
            OnPropertyChanged("VM_Distanzen")
        End Set
    End Property

    ''' <summary>
    ''' Replacing the parent changes what IsImportFromCSVFile and Localize return. Only
    ''' VM_Funktionsmasse is notified.
    ''' </summary>
    Public Property VM_Funktionsmasse() As ViewModel_Funktionsmasse
        Get
            Return FunktionsmassePresenter
        End Get
        Set(value As ViewModel_Funktionsmasse)
            FunktionsmassePresenter = value
            OnPropertyChanged("VM_Funktionsmasse")
        End Set
    End Property

    Protected _Slide As Slide
    Public Property Slide As Slide
        Get
            Return _Slide
        End Get

        Set(value As Slide)
            _Slide = value
            OnPropertyChanged("Slide")
        End Set
    End Property

    Protected _IndexShade As Integer
    Public Property IndexShade As Integer
        Get
            Return _IndexShade
        End Get

        Set(value As Integer)
            _IndexShade = value
            OnPropertyChanged("IndexShade")
        End Set
    End Property

    Protected _IsSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get

        Set(value As Boolean)
            _IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
    End Property

    Protected _IsErrorFoundDuringImport As Boolean
    Public Property IsErrorFoundDuringImport As Boolean
        Get
            Return _IsErrorFoundDuringImport
        End Get

        Set(value As Boolean)
            _IsErrorFoundDuringImport = value
            OnPropertyChanged("IsErrorFoundDuringImport")
        End Set
    End Property

    Protected _IsAlreadyPresentInPP As Boolean
    ''' <summary>
    ''' This is read by Verify_IsWritable. Setting it does not re-run the check by itself.
    ''' </summary>
    Public Property IsAlreadyPresentInPP As Boolean
        Get
            Return _IsAlreadyPresentInPP
        End Get

        Set(value As Boolean)
            _IsAlreadyPresentInPP = value
            OnPropertyChanged("IsAlreadyPresentInPP")
        End Set
    End Property

    Protected _IsMarkedToWriteIt As Boolean
    ''' <summary>
    ''' The setter does not check writability. Only Verify_IsWritable forces this back to False when
    ''' the entry cannot be written.
    ''' </summary>
    Public Property IsMarkedToWriteIt As Boolean
        Get
            Return _IsMarkedToWriteIt
        End Get

        Set(value As Boolean)
            _IsMarkedToWriteIt = value
            OnPropertyChanged("IsMarkedToWriteIt")
        End Set
    End Property

    Protected _IsWriteAbleToPP As Boolean
    Public Property IsWriteAbleToPP As Boolean
        Get
            Return _IsWriteAbleToPP
        End Get

        Set(value As Boolean)
            _IsWriteAbleToPP = value
            OnPropertyChanged("IsWriteAbleToPP")
        End Set
    End Property

    ''' <summary>
    ''' This forwards to the parent. The setter raises no PropertyChanged event.
    ''' </summary>
    Public Property Localize As LocalizeCSV
        Get
            Return VM_Funktionsmasse.Localize
        End Get
        Set(value As LocalizeCSV)
            VM_Funktionsmasse.Localize = value
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' The result is also stored in IsWriteAbleToPP. An entry is not writable if it already exists
    ''' in the part program or its Art is UNKNOWN. Otherwise every point must exist in the part
    ''' program or in an attached one. For DISTANZ with one point the count check fails, so the
    ''' result is False. With two points both present it is True.
    ''' </summary>
    Public Function Verify_IsWritable() As Boolean
        Dim returnValue As Boolean = True

        Try
            If IsAlreadyPresentInPP Then
                returnValue = False
            ElseIf Art = ENUM_MERKMALART.UNKNOWN Then
                returnValue = False
            Else
                ' When Messpunkte is empty, the loop body never runs. The result is then True for
                ' any known Art that is not already present.
                For Each item In Messpunkte
                    Select Case Art
                        Case ENUM_MERKMALART.LAGE, ENUM_MERKMALART.DISTANZ
                            ' The count check sits inside the loop, so it only runs when at least
                            ' one point exists.
                            If Messpunkte.Count <> 2 Then
                                returnValue = False
                                Exit For
                            End If
                    End Select


                    If item.IsAlreadyPresentInPP = False AndAlso item.IsPresentInAttachedPP = False Then
                        returnValue = False
                        Exit For
                    End If
                Next
            End If
            ' If an exception is thrown before this line, IsWriteAbleToPP keeps its old value,
            ' while the return value is whatever had been decided so far.
            IsWriteAbleToPP = returnValue
            If Not IsWriteAbleToPP Then
                IsMarkedToWriteIt = False
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Verify_IsWritable()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Walks the desktop's top-level windows in order and looks for visible windows that have child
    ''' windows and whose caption starts with one of the known dialog captions. Each match is passed
    ''' to Click_ButtonsInDialog, and the walk goes on afterwards, so several matching windows can
    ''' each be handled.
    ''' </summary>
    Private Sub Click_ButtonToCloseTheCommandDialog(cmd As PCDLRN.Command)
        Const GW_HWNDNEXT As Integer = 2
        Const GW_CHILD As Integer = 5
        Const GWL_STYLE As Integer = -16
        Const WS_VISIBLE As Integer = &H10000000

        Try
            'get the handle for the dialog
            Dim lhWndTopLevelParent As IntPtr = NativeMethods.GetDesktopWindow()
            lhWndTopLevelParent = NativeMethods.GetWindow(lhWndTopLevelParent, GW_CHILD)

            Dim express As PCDLRN.IVariable = CType(cmd.SolveExpression("GETSETTING(""LangStr(26113)"")"), PCDLRN.IVariable)
            Dim varline As String() = express.StringValue.Split(New String() {vbCrLf}, StringSplitOptions.None)

            'iterate through all the windows under the desktop
            'while looking for your dialog
            Do While Not (lhWndTopLevelParent.ToInt32() = 0)

                'check to see if this is a level two window
                Dim hWndNext As IntPtr = NativeMethods.GetWindow(lhWndTopLevelParent, GW_CHILD)
                If Not (hWndNext.ToInt32() = 0) Then
                    'get the window style
                    Dim Style As Integer = NativeMethods.GetWindowLong(lhWndTopLevelParent, GWL_STYLE)
                    If ((Style And WS_VISIBLE) = WS_VISIBLE) Then
                        'get the window text and compare to the caption
                        Dim windowtext As String = New String(CChar(" "), 255)
                        NativeMethods.GetWindowText(lhWndTopLevelParent, windowtext, 255)
                        windowtext = windowtext.Trim()
                        If windowtext.Length > 0 Then
                            ' After trimming, the last character is dropped before the caption is
                            ' compared. The prefix tests therefore see the caption without it.
                            windowtext = windowtext.Substring(0, windowtext.Length - 1)

                            'get the window class name
                            Dim classname As String = New String(CChar(" "), 255)
                            NativeMethods.GetClassName(lhWndTopLevelParent, classname, 255)
                            classname = classname.Trim()
                            If classname.Length > 0 Then
                                classname = classname.Substring(0, classname.Length - 1)

                                'once you've got your dialog then call the buttons
                                If windowtext.StartsWith("Construct") OrElse windowtext.StartsWith("Abhängig") OrElse windowtext.StartsWith("Benutzerdefiniert") Then
                                    'click on the buttons in the dialog
                                    Click_ButtonsInDialog(CInt(lhWndTopLevelParent))
                                End If
                            End If
                        End If
                    End If
                End If

                'get the next window on this level
                lhWndTopLevelParent = NativeMethods.GetWindow(lhWndTopLevelParent, GW_HWNDNEXT)
            Loop
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Click_ButtonToCloseTheCommandDialog()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Scans the dialog's direct child windows for the first visible button whose upper-cased text
    ''' is CLOSE, ABBRECHEN, SCHLIEßEN or OK. It then sends a left-button down and up to that button
    ''' to simulate a click.
    ''' </summary>
    Private Sub Click_ButtonsInDialog(lhWndParent As Integer)
        Const GW_HWNDNEXT As Integer = 2
        Const GW_CHILD As Integer = 5
        Const GWL_STYLE As Integer = -16
        Const WS_VISIBLE As Integer = &H10000000
        Const WM_LBUTTONDOWN As Integer = &H201
        Const WM_LBUTTONUP As Integer = &H202

        Try
            'iterate through the level two windows looking for buttons
            Dim hWndChild As IntPtr = NativeMethods.GetWindow(CType(lhWndParent, IntPtr), GW_CHILD)
            Do While hWndChild.ToInt32() <> 0

                'see if this window is visible
                Dim Style As Integer = NativeMethods.GetWindowLong(hWndChild, GWL_STYLE)
                If ((Style And WS_VISIBLE) = WS_VISIBLE) Then
                    'get the window class
                    Dim classname As String = New String(CChar(" "), 255)
                    NativeMethods.GetClassName(hWndChild, classname, 255)

                    ' The class name is matched by substring after lower-casing, so any class
                    ' containing "button" counts. Its trimmed value is not used afterwards.
                    If classname.ToLower().IndexOf("button") <> -1 Then
                        classname = classname.Trim()
                        classname = classname.Substring(0, classname.Length - 1)

                        'get the window text
                        Dim buttontext As String = New String(CChar(" "), 255)
                        NativeMethods.GetWindowText(hWndChild, buttontext, 255)
                        buttontext = buttontext.Trim()
                        If buttontext.Length > 0 Then
                            buttontext = buttontext.Substring(0, buttontext.Length - 1)
                        End If

                        'look for the button that closes the dialog
                        Dim UpperButtonText = buttontext.ToUpper()
                        If ((String.Equals(UpperButtonText, "CLOSE") OrElse
                           String.Equals(UpperButtonText, "ABBRECHEN")) OrElse
                           String.Equals(UpperButtonText, "SCHLIEßEN")) OrElse String.Equals(UpperButtonText, "OK") Then
                            ' Leaving the loop here keeps hWndChild on the matching button for the
                            ' SendMessage calls below. If no button matches, the loop ends with a
                            ' zero handle and the messages go to that handle.
                            Exit Do
                        End If
                    End If
                End If

                'get the next window
                hWndChild = NativeMethods.GetWindow(hWndChild, GW_HWNDNEXT)
            Loop
            ' A wParam of 1 on the down message marks the left button as pressed, and the up
            ' message releases it with 0.
            NativeMethods.SendMessage(hWndChild, WM_LBUTTONDOWN, 1, 0)
            NativeMethods.SendMessage(hWndChild, WM_LBUTTONUP, 0, 0)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Click_ButtonsInDialog()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the points with a Nothing or empty ID and removes them only after the loop, because
    ''' removing items while enumerating would break the For Each. The last point is never checked.
    ''' For example, with IDs "", "A", "" only the first point is removed.
    ''' </summary>
    Private Sub Remove_MesspunkteWithEmptyIDs()
        Try
            Dim lstWithEmptyID As New List(Of ViewModel_CSVFeature)
            For Each item In Messpunkte
                If Messpunkte.IndexOf(item) = Messpunkte.Count - 1 Then
                    Exit For
                End If

                If String.IsNullOrEmpty(item.ID) Then lstWithEmptyID.Add(item)
            Next
            For Each item In lstWithEmptyID
                Messpunkte.Remove(item)
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Remove_MesspunkteWithEmptyIDs", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private Sub Remove_MesspunkteWhichAreUserSelectable()
        Try
            Dim lstUserSelectable As New List(Of ViewModel_CSVFeature)
            For Each item In Messpunkte
                ' As with the empty-ID pruning, the last point is skipped, so at least one point
                ' survives when the list is not empty.
                If Messpunkte.IndexOf(item) = Messpunkte.Count - 1 Then
                    Exit For
                End If

                If item.IsSelectableByUser Then lstUserSelectable.Add(item)
            Next
            For Each item In lstUserSelectable
                Messpunkte.Remove(item)
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Remove_MesspunkteWhichAreUserSelectable", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#Region "Commands"
    ''' <summary>
    ''' The command is created on first read and reused afterwards. CanExecute always returns True,
    ''' so availability is decided inside OnClickExecute_F9.
    ''' </summary>
    Public ReadOnly Property Command_F9 As RelayCommand
        Get

            If _Command_F9 Is Nothing Then
                _Command_F9 = New RelayCommand(AddressOf OnClickExecute_F9, Function() True)
            End If

            Return _Command_F9
        End Get
    End Property

    Private Sub OnClickExecute_F9()
        Try
            If i_Cmds Is Nothing OrElse i_PCD Is Nothing Then
                Return
            End If

            ' The command is looked up by this row's ID. If no command is returned, nothing
            ' happens and no dialog is opened.
            Dim cmds As PCDLRN.Commands = i_Pp.Commands
            Dim cmd As PCDLRN.Command = cmds.Item(ID)
            If cmd IsNot Nothing Then
                ' The PCD application is activated and the insertion point is moved after the
                ' command before its dialog opens. Afterwards, the dialog window is searched for
                ' among the desktop's windows and closed.
                i_PCD.SetActive()
                cmds.InsertionPointAfter(cmd)
                cmd.Dialog()
                Click_ButtonToCloseTheCommandDialog(cmd)
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Command_F9 - OnClickExecute_F9()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public ReadOnly Property Command_Copy As RelayCommand
        Get
            If _Command_Copy Is Nothing Then
                _Command_Copy = New RelayCommand(Sub()
                                                 End Sub, Function() True)
            End If

            Return _Command_Copy
        End Get
    End Property


    Protected _Command_AssignMesspunktFromPP As RelayCommand
    Public ReadOnly Property Command_AssignMesspunktFromPP As RelayCommand
        Get
            If _Command_AssignMesspunktFromPP Is Nothing Then
                _Command_AssignMesspunktFromPP = New RelayCommand(Sub()
                                                                      Try
                                                                          Dim myWindow_PCDCommands As New Window_PCDCommands
                                                                          myWindow_PCDCommands.ShowDialog()
                                                                          Dim _ReturnValue As Boolean = myWindow_PCDCommands.DialogResult.GetValueOrDefault()
                                                                      Catch ex As Exception
                                                                          CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Command_AssignMesspunktFromPP()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                      End Try
                                                                  End Sub, Function() True)
            End If

            Return _Command_AssignMesspunktFromPP
        End Get
    End Property


    Public ReadOnly Property Command_AddMesspunkt As RelayCommand
        Get
            If _Command_AddMesspunkt Is Nothing Then
                _Command_AddMesspunkt = New RelayCommand(AddressOf OnClickExecute_AddMesspunkt, Function() True)
            End If

            Return _Command_AddMesspunkt
        End Get
    End Property

    ''' <summary>
    ''' The new point is not marked user-selectable and has an empty ID. Writability is not
    ''' recomputed here, so IsWriteAbleToPP keeps its value until Art is set or Verify_IsWritable is
    ''' called.
    ''' </summary>
    Private Sub OnClickExecute_AddMesspunkt()
        Try
            Dim CSVFeature As New ViewModel_CSVFeature(New ClsCSVFeature)
            Messpunkte.Add(CSVFeature)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Command_AddMesspunkt()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
#End Region

End Class
End Namespace
