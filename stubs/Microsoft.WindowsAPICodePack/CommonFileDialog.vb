' Stand-in for the file dialogs of the Windows API Code Pack (Microsoft.WindowsAPICodePack.Dialogs),
' which no registry here serves. CommonOpenFileDialog and CommonSaveFileDialog show the standard
' Windows open and save dialogs (the shell's IFileOpenDialog / IFileSaveDialog, the ones the WPF
' and WinForms dialogs also show) with title, start folder, default name and extension, filters
' and the usual checks. The open dialog raises SelectionChanged while the user selects; its shell
' dialog object stays in the non-public field nativeDialog for handlers that read the selection
' from it.

Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices

Namespace Microsoft.WindowsAPICodePack.Dialogs

    Public Enum CommonFileDialogResult
        None = 0
        Ok = 1
        Cancel = 2
    End Enum

    ''' <summary>A file type of the dialog: a display name and a list of extensions ("csv", "*.txt", "*.a;*.b").</summary>
    Public Class CommonFileDialogFilter

        Public Sub New(rawDisplayName As String, extensionList As String)
            DisplayName = rawDisplayName
            Extensions = New ReadOnlyCollection(Of String)(
                (If(extensionList, String.Empty)).Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries).
                Select(Function(x) x.Trim()).
                Where(Function(x) x.Length > 0).
                Select(Function(x) If(x.StartsWith("*", StringComparison.Ordinal), x, "*." & x.TrimStart("."c))).ToList())
        End Sub

        ''' <summary>
        ''' DisplayName is passed to the dialog exactly as given; the Code Pack's filter by default
        ''' adds its extension list to the shown name, as in "Text Files (*.txt)", unless
        ''' ShowExtensions is turned off.
        ''' </summary>
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Extensions As ReadOnlyCollection(Of String)

        Friend ReadOnly Property Spec As String
            Get
                Return If(Extensions.Count = 0, "*.*", String.Join(";", Extensions))
            End Get
        End Property

    End Class

    Public NotInheritable Class CommonFileDialogStandardFilters

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property TextFiles As CommonFileDialogFilter
            Get
                Return New CommonFileDialogFilter("Text Files", "*.txt")
            End Get
        End Property

    End Class

    Public MustInherit Class CommonFileDialog
        Implements IDisposable

        ' The shell dialog of the current or last ShowDialog.
        Private nativeDialog As NativeMethods.IFileDialog
        Private ReadOnly _fileNames As New List(Of String)

        Public Property Title As String
        Public Property InitialDirectory As String
        Public Property DefaultFileName As String
        ''' <summary>Extension added to a typed name without one (with or without the dot).</summary>
        Public Property DefaultExtension As String
        Public Property EnsurePathExists As Boolean
        Public Property EnsureFileExists As Boolean
        ''' <summary>Keeps the process's current folder unchanged.</summary>
        Public Property RestoreDirectory As Boolean
        Public Property ShowPlacesList As Boolean = True
        Public ReadOnly Property Filters As New Collection(Of CommonFileDialogFilter)

        ''' <summary>Raised while the dialog is open, each time the selected files change.</summary>
        Public Event SelectionChanged As EventHandler

        ''' <summary>The chosen file (the first of several).</summary>
        Public ReadOnly Property FileName As String
            Get
                If _fileNames.Count = 0 Then Throw New InvalidOperationException("No file was chosen.")
                Return _fileNames(0)
            End Get
        End Property

        Friend ReadOnly Property FileNamesCore As List(Of String)
            Get
                Return _fileNames
            End Get
        End Property

        Friend MustOverride Function CreateNativeDialog() As NativeMethods.IFileDialog
        Friend MustOverride Function ExtraOptions() As UInteger
        Friend MustOverride Sub ReadResults(dialog As NativeMethods.IFileDialog)

        Public Function ShowDialog() As CommonFileDialogResult
            _fileNames.Clear()
            ReleaseNative()
            nativeDialog = CreateNativeDialog()
            Dim dlg = nativeDialog

            Dim options As UInteger
            dlg.GetOptions(options)
            options = options Or NativeMethods.FOS_FORCEFILESYSTEM Or ExtraOptions()
            If EnsurePathExists Then options = options Or NativeMethods.FOS_PATHMUSTEXIST
            If EnsureFileExists Then options = options Or NativeMethods.FOS_FILEMUSTEXIST
            If RestoreDirectory Then options = options Or NativeMethods.FOS_NOCHANGEDIR
            If Not ShowPlacesList Then options = options Or NativeMethods.FOS_HIDEPINNEDPLACES
            dlg.SetOptions(options)

            If Not String.IsNullOrEmpty(Title) Then dlg.SetTitle(Title)
            If Filters.Count > 0 Then
                Dim specs = Filters.Select(Function(f) New NativeMethods.COMDLG_FILTERSPEC With {.pszName = f.DisplayName, .pszSpec = f.Spec}).ToArray()
                dlg.SetFileTypes(CUInt(specs.Length), specs)
                dlg.SetFileTypeIndex(1)
            End If
            If Not String.IsNullOrEmpty(DefaultExtension) Then dlg.SetDefaultExtension(DefaultExtension.TrimStart("."c))
            If Not String.IsNullOrEmpty(DefaultFileName) Then dlg.SetFileName(DefaultFileName)
            If Not String.IsNullOrEmpty(InitialDirectory) AndAlso IO.Directory.Exists(InitialDirectory) Then
                Dim folder As NativeMethods.IShellItem = Nothing
                Dim iid = GetType(NativeMethods.IShellItem).GUID
                If NativeMethods.SHCreateItemFromParsingName(InitialDirectory, IntPtr.Zero, iid, folder) = 0 AndAlso folder IsNot Nothing Then
                    dlg.SetFolder(folder)
                End If
            End If

            Dim events As New DialogEvents(Me)
            Dim cookie As UInteger
            dlg.Advise(events, cookie)
            Dim hr As Integer
            Try
                hr = dlg.Show(NativeMethods.GetActiveWindow())
            Finally
                dlg.Unadvise(cookie)
            End Try
            If hr = NativeMethods.HRESULT_CANCELLED Then Return CommonFileDialogResult.Cancel
            Marshal.ThrowExceptionForHR(hr)
            ReadResults(dlg)
            Return If(_fileNames.Count > 0, CommonFileDialogResult.Ok, CommonFileDialogResult.Cancel)
        End Function

        Friend Sub OnSelectionChange()
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        Friend Shared Function PathOf(item As NativeMethods.IShellItem) As String
            Dim path As String = Nothing
            item.GetDisplayName(NativeMethods.SIGDN_FILESYSPATH, path)
            Return path
        End Function

        Private Sub ReleaseNative()
            If nativeDialog IsNot Nothing Then
                Marshal.FinalReleaseComObject(nativeDialog)
                nativeDialog = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ReleaseNative()
            GC.SuppressFinalize(Me)
        End Sub

        ' Receives the shell dialog's notifications; only the selection change is passed on.
        Private NotInheritable Class DialogEvents
            Implements NativeMethods.IFileDialogEvents

            Private ReadOnly _owner As CommonFileDialog

            Friend Sub New(owner As CommonFileDialog)
                _owner = owner
            End Sub

            ''' <summary>
            ''' The stub always lets the dialog close on OK and never stops a folder change; the
            ''' Code Pack raises its cancellable FileOk and FolderChanging events here, and this
            ''' stub has no such events.
            ''' </summary>
            Public Function OnFileOk(pfd As NativeMethods.IFileDialog) As Integer Implements NativeMethods.IFileDialogEvents.OnFileOk
                Return 0
            End Function

            Public Function OnFolderChanging(pfd As NativeMethods.IFileDialog, psiFolder As NativeMethods.IShellItem) As Integer Implements NativeMethods.IFileDialogEvents.OnFolderChanging
                Return 0
            End Function

            Public Function OnFolderChange(pfd As NativeMethods.IFileDialog) As Integer Implements NativeMethods.IFileDialogEvents.OnFolderChange
                Return 0
            End Function

            Public Function OnSelectionChange(pfd As NativeMethods.IFileDialog) As Integer Implements NativeMethods.IFileDialogEvents.OnSelectionChange
                _owner.OnSelectionChange()
                Return 0
            End Function

            Public Function OnShareViolation(pfd As NativeMethods.IFileDialog, psi As NativeMethods.IShellItem, ByRef pResponse As Integer) As Integer Implements NativeMethods.IFileDialogEvents.OnShareViolation
                pResponse = 0
                Return 0
            End Function

            Public Function OnTypeChange(pfd As NativeMethods.IFileDialog) As Integer Implements NativeMethods.IFileDialogEvents.OnTypeChange
                Return 0
            End Function

            Public Function OnOverwrite(pfd As NativeMethods.IFileDialog, psi As NativeMethods.IShellItem, ByRef pResponse As Integer) As Integer Implements NativeMethods.IFileDialogEvents.OnOverwrite
                pResponse = 0
                Return 0
            End Function

        End Class

    End Class

    Public Class CommonOpenFileDialog
        Inherits CommonFileDialog

        Public Property Multiselect As Boolean

        ''' <summary>All chosen files.</summary>
        Public ReadOnly Property FileNames As IEnumerable(Of String)
            Get
                ' This gives an empty list when nothing was chosen or the dialog was cancelled,
                ' while the Code Pack's FileNames throws InvalidOperationException then, as
                ' FileName does here.
                Return FileNamesCore.AsReadOnly()
            End Get
        End Property

        Friend Overrides Function CreateNativeDialog() As NativeMethods.IFileDialog
            Return DirectCast(Activator.CreateInstance(Type.GetTypeFromCLSID(NativeMethods.CLSID_FileOpenDialog)), NativeMethods.IFileDialog)
        End Function

        Friend Overrides Function ExtraOptions() As UInteger
            Return If(Multiselect, NativeMethods.FOS_ALLOWMULTISELECT, 0UI)
        End Function

        Friend Overrides Sub ReadResults(dialog As NativeMethods.IFileDialog)
            Dim items As NativeMethods.IShellItemArray = Nothing
            DirectCast(dialog, NativeMethods.IFileOpenDialog).GetResults(items)
            Dim count As UInteger
            items.GetCount(count)
            For i = 0 To CInt(count) - 1
                Dim item As NativeMethods.IShellItem = Nothing
                items.GetItemAt(CUInt(i), item)
                FileNamesCore.Add(PathOf(item))
            Next
        End Sub

    End Class

    Public Class CommonSaveFileDialog
        Inherits CommonFileDialog

        Friend Overrides Function CreateNativeDialog() As NativeMethods.IFileDialog
            Return DirectCast(Activator.CreateInstance(Type.GetTypeFromCLSID(NativeMethods.CLSID_FileSaveDialog)), NativeMethods.IFileDialog)
        End Function

        Friend Overrides Function ExtraOptions() As UInteger
            ' The overwrite prompt is always on here; the Code Pack's save dialog has an
            ' OverwritePrompt property, true by default, that can turn it off.
            Return NativeMethods.FOS_OVERWRITEPROMPT
        End Function

        Friend Overrides Sub ReadResults(dialog As NativeMethods.IFileDialog)
            Dim item As NativeMethods.IShellItem = Nothing
            dialog.GetResult(item)
            FileNamesCore.Add(PathOf(item))
        End Sub

    End Class

End Namespace
