' Part of the stand-in for the Windows API Code Pack dialogs: the declarations of the Windows
' shell's common item dialog (shobjidl.h) that CommonFileDialog uses.

Imports System.Runtime.InteropServices

Namespace Microsoft.WindowsAPICodePack.Dialogs

    Friend NotInheritable Class NativeMethods

        Private Sub New()
        End Sub

        Friend Shared ReadOnly CLSID_FileOpenDialog As New Guid("DC1C5A9C-E88A-4dde-A5A1-60F82A20AEF7")
        Friend Shared ReadOnly CLSID_FileSaveDialog As New Guid("C0B4E2F3-BA21-4773-8DBA-335EC946EB8B")

        ''' <summary>
        ''' These FOS_ values are bit flags that are OR-ed together for SetOptions. Only some of the
        ''' shell's FILEOPENDIALOGOPTIONS are declared here; FOS_PICKFOLDERS, for example, has no
        ''' constant, so this stub cannot ask the dialog for folder picking the way the shell's own
        ''' header allows.
        ''' </summary>
        Friend Const FOS_OVERWRITEPROMPT As UInteger = &H2UI
        Friend Const FOS_NOCHANGEDIR As UInteger = &H8UI
        Friend Const FOS_FORCEFILESYSTEM As UInteger = &H40UI
        Friend Const FOS_ALLOWMULTISELECT As UInteger = &H200UI
        Friend Const FOS_PATHMUSTEXIST As UInteger = &H800UI
        Friend Const FOS_FILEMUSTEXIST As UInteger = &H1000UI
        Friend Const FOS_HIDEPINNEDPLACES As UInteger = &H40000UI
        Friend Const SIGDN_FILESYSPATH As UInteger = &H80058000UI
        ''' <summary>HRESULT_FROM_WIN32(ERROR_CANCELLED), returned by Show when the user cancels.</summary>
        Friend Const HRESULT_CANCELLED As Integer = &H800704C7

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Friend Structure COMDLG_FILTERSPEC
            <MarshalAs(UnmanagedType.LPWStr)> Public pszName As String
            <MarshalAs(UnmanagedType.LPWStr)> Public pszSpec As String
        End Structure

        <DllImport("user32.dll")>
        Friend Shared Function GetActiveWindow() As IntPtr
        End Function

        <DllImport("shell32.dll", CharSet:=CharSet.Unicode, PreserveSig:=True)>
        Friend Shared Function SHCreateItemFromParsingName(pszPath As String, pbc As IntPtr, ByRef riid As Guid,
                                                           <MarshalAs(UnmanagedType.Interface)> ByRef ppv As IShellItem) As Integer
        End Function

        <ComImport, Guid("43826D1E-E718-42EE-BC55-A1E261C37BFE"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
        Friend Interface IShellItem
            Sub BindToHandler(pbc As IntPtr, ByRef bhid As Guid, ByRef riid As Guid, ByRef ppv As IntPtr)
            Sub GetParent(ByRef ppsi As IShellItem)
            Sub GetDisplayName(sigdnName As UInteger, <MarshalAs(UnmanagedType.LPWStr)> ByRef ppszName As String)
            Sub GetAttributes(sfgaoMask As UInteger, ByRef psfgaoAttribs As UInteger)
            Sub Compare(psi As IShellItem, hint As UInteger, ByRef piOrder As Integer)
        End Interface

        <ComImport, Guid("B63EA76D-1F85-456F-A19C-48159EFA858B"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
        Friend Interface IShellItemArray
            Sub BindToHandler(pbc As IntPtr, ByRef bhid As Guid, ByRef riid As Guid, ByRef ppvOut As IntPtr)
            Sub GetPropertyStore(flags As Integer, ByRef riid As Guid, ByRef ppv As IntPtr)
            Sub GetPropertyDescriptionList(keyType As IntPtr, ByRef riid As Guid, ByRef ppv As IntPtr)
            Sub GetAttributes(attribFlags As Integer, sfgaoMask As UInteger, ByRef psfgaoAttribs As UInteger)
            Sub GetCount(ByRef pdwNumItems As UInteger)
            Sub GetItemAt(dwIndex As UInteger, ByRef ppsi As IShellItem)
            Sub EnumItems(ByRef ppenumShellItems As IntPtr)
        End Interface

        <ComImport, Guid("42f85136-db7e-439c-85f1-e4075d135fc8"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
        Friend Interface IFileDialog
            <PreserveSig> Function Show(hwndOwner As IntPtr) As Integer
            Sub SetFileTypes(cFileTypes As UInteger, <MarshalAs(UnmanagedType.LPArray)> rgFilterSpec As COMDLG_FILTERSPEC())
            Sub SetFileTypeIndex(iFileType As UInteger)
            Sub GetFileTypeIndex(ByRef piFileType As UInteger)
            Sub Advise(pfde As IFileDialogEvents, ByRef pdwCookie As UInteger)
            Sub Unadvise(dwCookie As UInteger)
            Sub SetOptions(fos As UInteger)
            Sub GetOptions(ByRef pfos As UInteger)
            Sub SetDefaultFolder(psi As IShellItem)
            Sub SetFolder(psi As IShellItem)
            Sub GetFolder(ByRef ppsi As IShellItem)
            Sub GetCurrentSelection(ByRef ppsi As IShellItem)
            Sub SetFileName(<MarshalAs(UnmanagedType.LPWStr)> pszName As String)
            Sub GetFileName(<MarshalAs(UnmanagedType.LPWStr)> ByRef pszName As String)
            Sub SetTitle(<MarshalAs(UnmanagedType.LPWStr)> pszTitle As String)
            Sub SetOkButtonLabel(<MarshalAs(UnmanagedType.LPWStr)> pszText As String)
            Sub SetFileNameLabel(<MarshalAs(UnmanagedType.LPWStr)> pszLabel As String)
            Sub GetResult(ByRef ppsi As IShellItem)
            Sub AddPlace(psi As IShellItem, fdap As Integer)
            Sub SetDefaultExtension(<MarshalAs(UnmanagedType.LPWStr)> pszDefaultExtension As String)
            Sub Close(hr As Integer)
            Sub SetClientGuid(ByRef guid As Guid)
            Sub ClearClientData()
            Sub SetFilter(pFilter As IntPtr)
        End Interface

        ' IFileDialog's methods come first, in the same order, then IFileOpenDialog's own.
        <ComImport, Guid("d57c7288-d4ad-4768-be02-9d969532d960"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
        Friend Interface IFileOpenDialog
            <PreserveSig> Function Show(hwndOwner As IntPtr) As Integer
            Sub SetFileTypes(cFileTypes As UInteger, <MarshalAs(UnmanagedType.LPArray)> rgFilterSpec As COMDLG_FILTERSPEC())
            Sub SetFileTypeIndex(iFileType As UInteger)
            Sub GetFileTypeIndex(ByRef piFileType As UInteger)
            Sub Advise(pfde As IFileDialogEvents, ByRef pdwCookie As UInteger)
            Sub Unadvise(dwCookie As UInteger)
            Sub SetOptions(fos As UInteger)
            Sub GetOptions(ByRef pfos As UInteger)
            Sub SetDefaultFolder(psi As IShellItem)
            Sub SetFolder(psi As IShellItem)
            Sub GetFolder(ByRef ppsi As IShellItem)
            Sub GetCurrentSelection(ByRef ppsi As IShellItem)
            Sub SetFileName(<MarshalAs(UnmanagedType.LPWStr)> pszName As String)
            Sub GetFileName(<MarshalAs(UnmanagedType.LPWStr)> ByRef pszName As String)
            Sub SetTitle(<MarshalAs(UnmanagedType.LPWStr)> pszTitle As String)
            Sub SetOkButtonLabel(<MarshalAs(UnmanagedType.LPWStr)> pszText As String)
            Sub SetFileNameLabel(<MarshalAs(UnmanagedType.LPWStr)> pszLabel As String)
            Sub GetResult(ByRef ppsi As IShellItem)
            Sub AddPlace(psi As IShellItem, fdap As Integer)
            Sub SetDefaultExtension(<MarshalAs(UnmanagedType.LPWStr)> pszDefaultExtension As String)
            Sub Close(hr As Integer)
            Sub SetClientGuid(ByRef guid As Guid)
            Sub ClearClientData()
            Sub SetFilter(pFilter As IntPtr)
            Sub GetResults(ByRef ppenum As IShellItemArray)
            Sub GetSelectedItems(ByRef ppsai As IShellItemArray)
        End Interface

        <ComImport, Guid("973510DB-7D7F-452B-8975-74A85828D354"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
        Friend Interface IFileDialogEvents
            <PreserveSig> Function OnFileOk(pfd As IFileDialog) As Integer
            <PreserveSig> Function OnFolderChanging(pfd As IFileDialog, psiFolder As IShellItem) As Integer
            <PreserveSig> Function OnFolderChange(pfd As IFileDialog) As Integer
            <PreserveSig> Function OnSelectionChange(pfd As IFileDialog) As Integer
            <PreserveSig> Function OnShareViolation(pfd As IFileDialog, psi As IShellItem, ByRef pResponse As Integer) As Integer
            <PreserveSig> Function OnTypeChange(pfd As IFileDialog) As Integer
            <PreserveSig> Function OnOverwrite(pfd As IFileDialog, psi As IShellItem, ByRef pResponse As Integer) As Integer
        End Interface

    End Class

End Namespace
