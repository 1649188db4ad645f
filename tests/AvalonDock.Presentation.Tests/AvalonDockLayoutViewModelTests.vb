Imports AvalonDock.Presentation.AvalonDock.ViewModel
Imports AvalonDock.Presentation.Interfaces
Imports AvalonDock.Presentation.Messages
Imports CommunityToolkit.Mvvm.Messaging

Public Class AvalonDockLayoutViewModelTests

    ''' <summary>
    ''' Minimal parent for the view model; the test expects the layout file path to be built from
    ''' DirAppData, so the folder passed in decides where the file is looked for.
    ''' </summary>
    Private Class LayoutParent
        Implements ILayoutViewModelParent
        Public Sub New(folder As String)
            DirAppData = folder
        End Sub
        Public ReadOnly Property DirAppData As String Implements ILayoutViewModelParent.DirAppData
        Public Property IsBusy As Boolean Implements ILayoutViewModelParent.IsBusy
        Public ReadOnly Property LayoutContextKey As String = String.Empty Implements ILayoutViewModelParent.LayoutContextKey
    End Class

    ''' <summary>The view (ClsMessageListener) answers the messages; here a recipient stands in for it.</summary>
    <Fact>
    Public Sub SavedLayoutIsHandedBackOnLoad_WithoutFileTheDefaultLayoutStays()
        ' A fresh random folder means no layout file exists at the first load and no earlier run
        ' can leak in; the Finally block deletes it.
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim layout As New AvalonDockLayoutViewModel(New LayoutParent(folder))
        Dim view As New Object
        Dim loaded As LayoutLoadMessage = Nothing
        Dim reset As LayoutResetMessage = Nothing
        ' The plain object stands in for the view; answering GetXmlLayoutStringMessage supplies
        ' the XML that a save writes out.
        WeakReferenceMessenger.Default.Register(Of GetXmlLayoutStringMessage)(view, Sub(r, m) m.LayoutXmlString = "<LayoutRoot />")
        WeakReferenceMessenger.Default.Register(Of LayoutLoadMessage)(view, Sub(r, m) loaded = m)
        WeakReferenceMessenger.Default.Register(Of LayoutResetMessage)(view, Sub(r, m) reset = m)
        Try
            ' With no saved file, loading sends only a LayoutResetMessage naming the expected file
            ' path and no LayoutLoadMessage.
            layout.Command_LoadWorkspaceLayoutFromString.Execute(Nothing)
            Assert.Null(loaded)
            Assert.Equal(Path.Combine(folder, AvalonDockLayoutViewModel.ConstLayoutFileName), reset.LayoutFileName)

            ' The save asks the recipient for the XML, so the next load hands back exactly that
            ' string and the same file name as the reset.
            layout.Command_SaveWorkspaceLayoutToString.Execute(Nothing)
            layout.Command_LoadWorkspaceLayoutFromString.Execute(Nothing)
            Assert.Equal("<LayoutRoot />", loaded.LayoutXmlString)
            Assert.Equal(reset.LayoutFileName, loaded.LayoutFileName)
        Finally
            ' The default messenger is shared by the whole process, so the handlers are
            ' unregistered to keep them out of other tests.
            WeakReferenceMessenger.Default.UnregisterAll(view)
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
