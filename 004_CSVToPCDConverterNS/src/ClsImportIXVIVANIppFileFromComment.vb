' Runs a part-program import on a background worker while a 100 ms UI timer scans the top-level
' windows and clicks the confirming button of dialogs titled "PC-DMIS" or containing "XYZ", so
' those dialogs get answered without user input. Sub_ImportIXVIVANIppFileFromComment collects the
' view models and the PC-DMIS application object, starts the timer, hides the application, starts
' the worker and pumps UI events until the worker stops. The worker builds the CSV-from-comment
' import object for the active part program and passes itself along for progress reports, which
' update the status bar. The completion handler stops the timer and restores the application
' window, the cursor and the status bar.
Imports System.ComponentModel
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.IXVIVANExportIpp

Public Class ClsImportIXVIVANIppFileFromComment
    Private i_cmd As PCDLRN.Command
    Private i_Date1 As DateTime
    Private i_FileNamesXYZ() As String
    Private i_FI_XYZ As System.IO.FileInfo
    Private i_VM_Workspace As ViewModel.ViewModel_Workspace
    Private i_VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures
    Private i_VM_MainWindow As ViewModel.ViewModel_MainWindow
    Private i_VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    Private _DispatcherTimer As ViewModel.Services.IUITimerHandle
    Private i_AsyncWorker As BackgroundWorker

    ''' <summary>
    ''' Only stores the workspace. The import method assigns it again from its own argument, so that
    ''' argument is what the import uses.
    ''' </summary>
    Public Sub New(ByVal _workSpacePresenter As ViewModel.ViewModel_Workspace)
        Try
            i_VM_Workspace = _workSpacePresenter

        Catch ex As Exception

        End Try
    End Sub

    Public Sub Sub_ImportIXVIVANIppFileFromComment(ByRef _ViewModel_AvalonWorkspace As ViewModel.ViewModel_Workspace)
        Try
            i_VM_Workspace = _ViewModel_AvalonWorkspace
            i_VM_CSVFeatures = i_VM_Workspace.VM_CSVFeatures
            i_VM_MainWindow = i_VM_CSVFeatures.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
            i_PCD = i_VM_Workspace.VM_PCD.PCD
            ' A new worker is created on each call, so the IsBusy check below always takes the
            ' RunWorkerAsync branch.
            i_AsyncWorker = New BackgroundWorker

            ' The timer starts before the worker so that dialogs raised during the import are
            ' answered while the import runs.
            Start_DispatcherTimer()

            AddHandler i_AsyncWorker.ProgressChanged, AddressOf bwAsync_ProgressChanged
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf bwAsync_RunWorkerCompleted
            AddHandler i_AsyncWorker.DoWork, AddressOf bwAsync_DoWork

            i_AsyncWorker.WorkerReportsProgress = True

            ' The bar stays indeterminate until a progress report carries a ClsStatusBarInfo whose
            ' HasAllDefined is set.
            i_VM_StatusBar.ProgressBar.IsIndeterminate = True
            i_VM_StatusBar.ProgressBar.Maximum = 100
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible
            i_VM_StatusBar.Hauptaktivität.Text = i_VM_CSVFeatures.Localize.Activity.Activity_ImportBWMIppFileFromComment
            ViewModel.Services.PresenterServices.SetCursorBusy(i_VM_MainWindow)
            ' The application window stays hidden while the import runs. The Finally block of the
            ' completion handler makes it visible again.
            i_PCD.Visible = False
            i_Date1 = DateTime.Now

            If i_AsyncWorker.IsBusy Then
                i_AsyncWorker.CancelAsync()
            Else
                i_AsyncWorker.RunWorkerAsync()

            End If

            ' While this loop waits, PumpEvents keeps timer ticks and worker callbacks running on
            ' the UI side.
            While i_AsyncWorker.IsBusy

                ViewModel.Services.PresenterServices.PumpEvents()

            End While

        Catch ex As Exception
            ' The timer is stopped here only if no worker is running. A running worker's
            ' completion handler stops it in its Finally block instead.
            If _DispatcherTimer IsNot Nothing AndAlso (i_AsyncWorker Is Nothing OrElse Not i_AsyncWorker.IsBusy) Then
                _DispatcherTimer.IsEnabled = False
            End If
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Sub_ImportIXVIVANIppFileFromComment()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


    End Sub

    Private Sub bwAsync_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Try
            ' Runs on the worker thread and takes the active part program at that moment.
            ' Exceptions are passed on, so RunWorkerCompleted receives them in e.Error and
            ' reports them on the UI thread.
            i_VM_Workspace.IXVIVANImportCVSFileFromComment = New ClsImportIXVIVANIppCSVFileFromComment(i_VM_Workspace.VM_PCD.PCD.ActivePartProgram, ClsImportIXVIVANIppCSVFileFromComment.ENUM_READ_WHAT.Both, i_AsyncWorker)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub bwAsync_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim tempStr As String = String.Empty
        Try
            If (e.Error IsNot Nothing) Then
                Common.WpfCustomControlLib.CustomMessageBox.Show(e.Error.Message)
            ElseIf e.Cancelled Then
            Else
                ' The elapsed time is formatted as zero-padded hh:mm:ss. For example, 3725 seconds
                ' gives "01:02:05".
                Dim i_Date2 As DateTime = DateTime.Now
                Dim tenthr As TimeSpan = New TimeSpan(i_Date2.Ticks - i_Date1.Ticks)
                Dim strTime As String = "Time for importing the IXVIVANIpp file from comment:"

                tempStr += strTime + vbCrLf
                tempStr += vbCrLf
                tempStr += "      " + tenthr.Hours.ToString.PadLeft(2, CChar("0")) + ":" + tenthr.Minutes.ToString.PadLeft(2, CChar("0")) + ":" + tenthr.Seconds.ToString.PadLeft(2, CChar("0"))

            End If

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "BwAsync_RunWorkerCompleted", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' This runs after success, error or cancellation and undoes each UI change made before
            ' the worker started: the timer, the hidden application, the busy cursor, the progress
            ' bar and both status texts.
            If _DispatcherTimer IsNot Nothing Then
                _DispatcherTimer.IsEnabled = False
            End If
            i_PCD.Visible = True

            ViewModel.Services.PresenterServices.SetCursorDefault(i_VM_MainWindow)
            i_VM_MainWindow.VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
            i_VM_StatusBar.Progress.Text = String.Empty
            i_VM_StatusBar.Hauptaktivität.Text = String.Empty

        End Try
    End Sub

    Private Sub bwAsync_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            ' UserState is optional. Without a ClsStatusBarInfo, only the percentage value and its
            ' text are updated.
            Dim zw As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)
            With Me.i_VM_StatusBar.ProgressBar
                .Value = e.ProgressPercentage
                .Visibility = Visibility.Visible
                If zw IsNot Nothing Then
                    Me.i_VM_StatusBar.Hauptaktivität.Text = zw.Message
                    ' Value and Maximum come from the same report, so the bar's fill is the
                    ' percentage measured against this maximum.
                    Me.i_VM_StatusBar.ProgressBar.Maximum = zw.PGBMaximum
                    If zw.HasAllDefined Then
                        Me.i_VM_StatusBar.ProgressBar.IsIndeterminate = False
                    End If
                End If
            End With
            ' The status text shows the raw number converted to a string, with no percent sign.
            Me.i_VM_StatusBar.Progress.Text = e.ProgressPercentage

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "BwAsync_ProgressChanged", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub Start_DispatcherTimer()

        ' Ticks every 100 ms through PresenterServices. The handle is kept so the import method
        ' and the completion handler can disable the timer.
        _DispatcherTimer = ViewModel.Services.PresenterServices.CreateTimer(New TimeSpan(0, 0, 0, 0, 100), AddressOf dispatcherTimer_Tick)
        _DispatcherTimer.IsEnabled = True

    End Sub

    Private Sub dispatcherTimer_Tick()

        Try
            Click_ButtonToCloseTheXYZImportDialogs()

            ' Asks WPF to re-evaluate the CanExecute state of commands on each tick while the
            ' import runs.
            System.Windows.Input.CommandManager.InvalidateRequerySuggested()

        Catch ex As Exception

        End Try

    End Sub
    Private Sub Click_ButtonToCloseTheXYZImportDialogs()
        Dim pCommandWindowHandle As IntPtr = IntPtr.Zero
        Try
            ' GW_CHILD of the desktop gives the first top-level window. GW_HWNDNEXT at the end of
            ' each pass moves to the next sibling, and a zero handle ends the walk.
            pCommandWindowHandle = NativeMethods.GetDesktopWindow
            pCommandWindowHandle = NativeMethods.GetWindow(pCommandWindowHandle, NativeMethods.GetWindowConstants.GW_CHILD)
            While pCommandWindowHandle.ToInt32 <> 0
                Dim pWindowHandle As IntPtr = NativeMethods.GetWindow(pCommandWindowHandle, NativeMethods.GetWindowConstants.GW_CHILD)

                ' Only windows with at least one child are examined, since the button to click is
                ' searched for among their children.
                If pWindowHandle.ToInt32 <> 0 Then

                    ' Masks the style value from GWL_STYLE with WS_VISIBLE, so hidden windows are
                    ' skipped.
                    If (NativeMethods.GetWindowLong(pCommandWindowHandle, NativeMethods.GWL_STYLE) And NativeMethods.WS_VISIBLE) = NativeMethods.WS_VISIBLE Then
                        ' A 255-space buffer receives the title. After trimming the padding, the
                        ' last character is removed, and a title left empty skips the window.
                        Dim strWindowText As String = New String(CType(" ", Char), 255)
                        NativeMethods.GetWindowText(pCommandWindowHandle, strWindowText, 255)
                        strWindowText = strWindowText.Trim
                        If strWindowText.Length > 0 Then
                            strWindowText = strWindowText.Substring(0, strWindowText.Length - 1)
                            Dim strClassName As String = New String(CType(" ", Char), 255)
                            NativeMethods.GetClassName(pCommandWindowHandle, strClassName, 255)
                            strClassName = strClassName.Trim
                            If strClassName.Length > 0 Then
                                strClassName = strClassName.Substring(0, strClassName.Length - 1)
                                System.Diagnostics.Trace.WriteLine(strClassName)
                                ' The match is case-sensitive: the title must equal "PC-DMIS"
                                ' exactly or contain "XYZ".
                                If String.Equals(strWindowText, "PC-DMIS") OrElse strWindowText.Contains("XYZ") Then
                                    Click_ButtonsInDialog(pCommandWindowHandle)

                                End If
                            End If
                        End If
                    End If
                End If
                pCommandWindowHandle = NativeMethods.GetWindow(pCommandWindowHandle, NativeMethods.GetWindowConstants.GW_HWNDNEXT)
            End While

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Click_ButtonToCloseTheCommandDialog()", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
    End Sub

    ''' <summary>
    ''' Walks the children of the given dialog and stops at the first visible control whose class
    ''' name contains "button" and whose text is a confirming label. The press and release are then
    ''' sent to the handle the walk stopped at.
    ''' </summary>
    Private Sub Click_ButtonsInDialog(ByVal lhWndParent As Int32)
        Dim pCommandWindowHandle As IntPtr
        Try
            pCommandWindowHandle = NativeMethods.GetWindow(lhWndParent, NativeMethods.GetWindowConstants.GW_CHILD)
            While pCommandWindowHandle.ToInt32 <> 0
                If (NativeMethods.GetWindowLong(pCommandWindowHandle, NativeMethods.GWL_STYLE) And NativeMethods.WS_VISIBLE) = NativeMethods.WS_VISIBLE Then
                    Dim strClassName As String = New String(CType(" ", Char), 255)
                    NativeMethods.GetClassName(pCommandWindowHandle, strClassName, 255)
                    ' The class name is compared in lower case, so any class containing "Button"
                    ' in any casing qualifies.
                    If strClassName.ToLower.IndexOf("button") <> -1 Then
                        strClassName = strClassName.Trim
                        strClassName = strClassName.Substring(0, strClassName.Length - 1)
                        Dim strWindowText As String = New String(CType(" ", Char), 255)
                        NativeMethods.GetWindowText(pCommandWindowHandle, strWindowText, 255)
                        strWindowText = strWindowText.Trim
                        If strWindowText.Length > 0 Then
                            strWindowText = strWindowText.Substring(0, strWindowText.Length - 1)
                        End If
                        ' The text is compared after ToUpper, so "&Yes", "&Ja" and "Ok" also
                        ' match. The '&' is the mnemonic marker kept in the raw control text.
                        If (String.Equals(strWindowText.ToUpper, "&YES") OrElse String.Equals(strWindowText.ToUpper, "&JA")) OrElse String.Equals(strWindowText.ToUpper, "OK") Then
                            Exit While
                        End If
                    End If
                End If
                pCommandWindowHandle = NativeMethods.GetWindow(pCommandWindowHandle, NativeMethods.GetWindowConstants.GW_HWNDNEXT)
            End While
            ' WM_LBUTTONDOWN with wParam 1 marks the left button as held, and WM_LBUTTONUP follows
            ' with 0. The pair acts as a click sent straight to the control without moving the
            ' mouse.
            Dim zz As Int32 = NativeMethods.SendMessage(pCommandWindowHandle, NativeMethods.WM_LBUTTONDOWN, 1, 0)
            zz = NativeMethods.SendMessage(pCommandWindowHandle, NativeMethods.WM_LBUTTONUP, 0, 0)  '514
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmass - Click_ButtonsInDialog()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Holds the user32 declarations for the window scan and the clicks. The private constructor
    ''' keeps the class from being instantiated.
    ''' </summary>
    Friend NotInheritable Class NativeMethods
        Private Sub New()
        End Sub

        ''' <summary>
        ''' GWL_STYLE is the index GetWindowLong uses to return the window style, and WS_VISIBLE is
        ''' the bit tested in it. The WM_ values are mouse messages sent with SendMessage.
        ''' </summary>
        Public Const GWL_STYLE As Int32 = (-16)
        Public Const WS_VISIBLE As Int32 = &H10000000
        Public Const WM_MOUSEMOVE As Int32 = &H200
        Public Const WM_LBUTTONDOWN As Int32 = &H201
        Public Const WM_LBUTTONUP As Int32 = &H202

        ''' <summary>
        ''' Relation codes for GetWindow. GW_CHILD returns the first child in Z order, and
        ''' GW_HWNDNEXT returns the next sibling below a window.
        ''' </summary>
        Enum GetWindowConstants As Integer
            GW_HWNDFIRST = 0
            GW_HWNDLAST = 1
            GW_HWNDNEXT = 2
            GW_HWNDPREV = 3
            GW_OWNER = 4
            GW_CHILD = 5
        End Enum
        Public Declare Function FindWindow Lib "user32.dll" Alias "FindWindow" (ByVal ClassName As String, ByVal WindowTitle As String) As IntPtr
        Public Declare Function FindWindowEx Lib "user32.dll" Alias "FindWindowEx" (
            ByVal hwndParent As IntPtr,
            ByVal hwndChildAfter As IntPtr,
            ByVal ClassName As String,
            ByVal WindowTitle As String
            ) As IntPtr
        Public Declare Function GetClassName Lib "user32.dll" Alias "GetClassName" (
                ByVal hwnd As IntPtr, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
        Public Declare Function GetDesktopWindow Lib "user32.dll" Alias "GetDesktopWindow" () As IntPtr
        Public Declare Function GetWindow Lib "user32.dll" Alias "GetWindow" (ByVal hwnd As IntPtr, ByVal wCmd As Integer) As IntPtr
        Public Declare Function GetWindowLong Lib "user32.dll" Alias "GetWindowLong" (
            ByVal hwnd As IntPtr, ByVal nIndex As Integer) As Integer
        Public Declare Function GetWindowText Lib "user32.dll" Alias "GetWindowText" (
            ByVal hWnd As IntPtr, ByVal currentText As String, ByVal maxTextLength As Integer) As Integer
        Public Declare Function SetWindowText Lib "user32.dll" Alias "SetWindowText" (ByVal hWnd As IntPtr, ByVal newText As String) As Integer
        Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        <System.Runtime.InteropServices.DllImport("User32.dll")> Public Shared Sub mouse_event(ByVal dwFlags As mouse_event_Flags, ByVal dx As Int32, ByVal dy As Int32, ByVal cButtons As Int32, ByVal dwExtraInfo As Int32)
        End Sub
        <System.Runtime.InteropServices.DllImport("User32.dll")> _
                Public Shared Function GetWindowRect(ByVal hwnd As IntPtr, ByRef lpRect As RECT) As Int32
        End Function
        Public Structure RECT
            '''<field>
            ''' The X coordinate of the upper-left corner.
            '''</field>
            Public Left As Int32
            '''<field>
            ''' The Y coordinate of the upper-left corner.
            '''</field>
            Public Top As Int32
            '''<field>
            ''' The X coordinate of the lower-right corner.
            '''</field>
            Public Right As Int32
            '''<field>
            ''' The Y coordinate of the lower-right corner.
            '''</field>
            Public Bottom As Int32
        End Structure

        ''' <summary>
        ''' Flag bits for mouse_event that can be combined with Or. MOUSEEVENTF_ABSOLUTE makes dx
        ''' and dy absolute coordinates instead of relative moves.
        ''' </summary>
        Public Enum mouse_event_Flags
            MOUSEEVENTF_LEFTDOWN = &H2
            MOUSEEVENTF_LEFTUP = &H4
            MOUSEEVENTF_MIDDLEDOWN = &H20
            MOUSEEVENTF_MIDDLEUP = &H40
            MOUSEEVENTF_MOVE = &H1
            MOUSEEVENTF_ABSOLUTE = &H8000
            MOUSEEVENTF_RIGHTDOWN = &H8
            MOUSEEVENTF_RIGHTUP = &H10
        End Enum

    End Class

End Class
