Imports System.Runtime.InteropServices

Namespace Common.Helper.CustomOpenFileDialog

    ''' <summary>
    ''' Keeps the files of a multi-selection in the order the user picked them. The open dialog reports the
    ''' whole selection in its own order after every change; MakeOrder keeps the files already known in their
    ''' order, drops those no longer selected and appends the new ones.
    ''' </summary>
    Public Class OrderedFileList
        Private ReadOnly _Files As New List(Of String)

        Public Sub MakeOrder(_CurrentSelection As List(Of String))
            Dim selection As New HashSet(Of String)(_CurrentSelection, StringComparer.OrdinalIgnoreCase)
            _Files.RemoveAll(Function(f) Not selection.Contains(f))
            For Each f In _CurrentSelection
                If Not _Files.Contains(f, StringComparer.OrdinalIgnoreCase) Then _Files.Add(f)
            Next
        End Sub

        Public ReadOnly Property OrderedFileNames As String()
            Get
                Return _Files.ToArray()
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Join(Environment.NewLine, _Files)
        End Function
    End Class

    ''' <summary>SIGDN: which form of an item's name IShellItem.GetDisplayName gives.</summary>
    Public Enum ShellItemDesignNameOptions As UInteger
        SIGDN_NORMALDISPLAY = 0UI
        SIGDN_FILESYSPATH = &H80058000UI
    End Enum

    ''' <summary>Shell interface IShellItem (only GetDisplayName is called; the other slots keep the vtable order).</summary>
    <ComImport, Guid("43826D1E-E718-42EE-BC55-A1E261C37BFE"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IShellItem
        Sub BindToHandler(pbc As IntPtr, ByRef bhid As Guid, ByRef riid As Guid, ByRef ppv As IntPtr)
        Sub GetParent(ByRef ppsi As IShellItem)
        Sub GetDisplayName(sigdnName As ShellItemDesignNameOptions, ByRef ppszName As IntPtr)
        Sub GetAttributes(sfgaoMask As UInteger, ByRef psfgaoAttribs As UInteger)
        Sub Compare(psi As IShellItem, hint As UInteger, ByRef piOrder As Integer)
    End Interface

    ''' <summary>Shell interface IShellItemArray.</summary>
    <ComImport, Guid("B63EA76D-1F85-456F-A19C-48159EFA858B"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IShellItemArray
        Sub BindToHandler(pbc As IntPtr, ByRef bhid As Guid, ByRef riid As Guid, ByRef ppvOut As IntPtr)
        Sub GetPropertyStore(flags As Integer, ByRef riid As Guid, ByRef ppv As IntPtr)
        Sub GetPropertyDescriptionList(keyType As IntPtr, ByRef riid As Guid, ByRef ppv As IntPtr)
        Sub GetAttributes(dwAttribFlags As Integer, sfgaoMask As UInteger, ByRef psfgaoAttribs As UInteger)
        Sub GetCount(ByRef pdwNumItems As UInteger)
        Sub GetItemAt(dwIndex As UInteger, ByRef ppsi As IShellItem)
        Sub EnumItems(ByRef ppenumShellItems As IntPtr)
    End Interface

    ''' <summary>Shell interface IFileOpenDialog (with IModalWindow and IFileDialog before it in the vtable).</summary>
    <ComImport, Guid("D57C7288-D4AD-4768-BE02-9D969532D960"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IFileOpenDlg
        <PreserveSig> Function Show(parent As IntPtr) As Integer
        Sub SetFileTypes(cFileTypes As UInteger, rgFilterSpec As IntPtr)
        Sub SetFileTypeIndex(iFileType As UInteger)
        Sub GetFileTypeIndex(ByRef piFileType As UInteger)
        Sub Advise(pfde As IntPtr, ByRef pdwCookie As UInteger)
        Sub Unadvise(dwCookie As UInteger)
        Sub SetOptions(fos As UInteger)
        Sub GetOptions(ByRef pfos As UInteger)
        Sub SetDefaultFolder(psi As IShellItem)
        Sub SetFolder(psi As IShellItem)
        Sub GetFolder(ByRef ppsi As IShellItem)
        Sub GetCurrentSelection(ByRef ppsi As IShellItem)
        Sub SetFileName(<MarshalAs(UnmanagedType.LPWStr)> pszName As String)
        Sub GetFileName(ByRef pszName As IntPtr)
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

End Namespace
