Imports System.Diagnostics
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CSVConverter.DataAccessFromXMLFile
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services

''' <summary>
''' The start of the program: services, log, language, settings and workspace, then the main window
''' with the ViewModel_Workspace as its DataContext.
''' </summary>
Partial Public Class Application
    Inherits System.Windows.Application

    Private Const ConstClassName As String = "Application"

    Protected Overrides Sub OnStartup(e As StartupEventArgs)
        MyBase.OnStartup(e)
        Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "OnStartup")
        Try
            ' The view models take their services from their constructors on.
            ServiceConfiguration.RegisterDefaultServices()

            ' The log of this run: every trace line goes to the file at once. The workspace closes
            ' the listener when the window closes; the LogfileWriter opens the file from the menu.
            Dim DILogfile As New DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                                            Common.BasisKlassen.MyApplication.Info.CompanyName,
                                                            Common.BasisKlassen.MyApplication.Info.ProductName))
            If Not DILogfile.Exists Then DILogfile.Create()
            Dim sLogfile As String = Path.Combine(DILogfile.FullName, "Logfile.txt")
            ' FileMode.Create truncates the log of the previous run.
            Dim TraceListener As New TextWriterTraceListener(New FileStream(sLogfile, FileMode.Create))
            Trace.Listeners.Add(TraceListener)
            Trace.AutoFlush = True
            Dim LogfileWriter As New Common.BasisKlassen.LogfileWriter(sLogfile)
            Trace.WriteLine(String.Format("{0} {1}", sMessageHeader, Date.Now))

            ' Settings of the import, in the language chosen there.
            Dim CSVSettings As oCSVSettings = New XMLSettingsReader().GetSettings
            ChangeCulture(CSVSettings.SelectedCulture)
            Dim Localize As New LocalizeCSV
            Me.Resources("AppLocalize") = Localize

            Dim Workspace As AvalonWorkspace = CType(New XMLWorkspaceReader().GetSettings, AvalonWorkspace)

            Dim WorkspaceView As New ViewModel_Workspace(Workspace, CSVSettings, TraceListener, Localize, LogfileWriter)
            ApplicationContextAccessor.SetCurrent(
                New ApplicationContext(New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)) With {.WorkspaceView = WorkspaceView})

            Bootstrap.BindingDiagnostics.Enable(DILogfile)

            Me.MainWindow = New Avalon_Window With {.DataContext = WorkspaceView}
            Me.MainWindow.Show()
        Catch ex As Exception
            ' Without its workspace the program cannot run: the reason is shown and it ends.
            CustomMessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Error)
            Me.Shutdown()
        End Try
    End Sub

    ''' <summary>
    ''' Switches the language of the texts (resources and localized bindings) and of the UI thread.
    ''' The formatting culture stays en-US as the workspace sets it.
    ''' </summary>
    Public Shared Sub ChangeCulture(ByVal _CultureInfo As CultureInfo)
        Thread.CurrentThread.CurrentUICulture = _CultureInfo
        CultureInfo.DefaultThreadCurrentUICulture = _CultureInfo
        CSVToPCDConverter_NS.CSVToPCDConverter.Localization.ResxLocalization.Instance.ChangeCulture(_CultureInfo)
    End Sub

    ''' <summary>Shows the binding errors collected since the start (F12 in the main window).</summary>
    Public Shared Sub ShowDetailedBindingErrors()
        Bootstrap.BindingDiagnostics.ShowDetailedErrors()
    End Sub

End Class
