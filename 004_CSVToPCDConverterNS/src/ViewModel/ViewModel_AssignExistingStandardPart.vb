' Provides a dialog view model for picking one of the standard parts already held in a
' ViewModel_StandardParts list. The parameterized constructor takes that list and takes the
' CSV-features view model and the workspace from it. From these it sets the localized title and
' the logo icon. The OK command is enabled only while the list has a SelectedItem. OK and Cancel
' each set the hosting ParentWindow's DialogResult and then broadcast a CloseWindowMessage
' carrying that window, so ParentWindow must be assigned before either button has any effect. The
' pane properties let the same object also be hosted as an AvalonDock pane.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports CommunityToolkit.Mvvm.Messaging
Imports Common
Imports Common.BasisKlassen.RelayCommand
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile

#End Region

Namespace ViewModel

    Public Class ViewModel_AssignExistingStandardPart
        Inherits Common.Presentation.ViewModel.ViewModelBaseCommon
        Implements AvalonDock.Presentation.ViewModel.IAvalonPane

#Region "Properties (without OnPropertyChanged)"
        ''' <summary>
        ''' The standard-parts list this dialog chooses from. It must be set before Command_ButtonOk
        ''' is queried, because the command's CanExecute reads SelectedItem from it. Only the
        ''' parameterized constructor sets it.
        ''' </summary>
        Public Property VM_BenötigteNormteile As ViewModel_StandardParts
        ''' <summary>
        ''' Fenester in dem das Usercontrol angzeigt wird, um irgendwelche Informationen zu übergeben
        ''' </summary>
        ''' <remarks></remarks>
        Public Property ParentWindow As Windows.Window
        ''' <summary>
        ''' Taken from VM_BenötigteNormteile in the constructor and used there for the localized
        ''' title text.
        ''' </summary>
        Public Property VM_CSVFeatures As ViewModel_CSVFeatures
        ''' <summary>
        ''' Copied from the list's VM_AvalonWorkspace at construction.
        ''' </summary>
        Public Property VM_Workspace As CSVToPCDConverter_NS.ViewModel.ViewModel_Workspace

#End Region

        ''' <summary>
        ''' Backing list for Files. Items added here show up through the read-only wrapper, because
        ''' ReadOnlyObservableCollection wraps the collection instead of copying it.
        ''' </summary>
        Public _files As New ObservableCollection(Of ViewModel_AssignExistingStandardPart)
        ''' <summary>
        ''' Created on the first read of Files and reused after that, so every caller sees the same
        ''' wrapper instance.
        ''' </summary>
        Private _readonyFiles As ReadOnlyObservableCollection(Of ViewModel_AssignExistingStandardPart) = Nothing
#Region "Constructor"
        ''' <summary>
        ''' Parameterless form: it sets only the default title. VM_BenötigteNormteile,
        ''' VM_CSVFeatures and VM_Workspace stay Nothing.
        ''' </summary>
        Public Sub New()
            Title = "Prüfplan"
        End Sub


        ''' <summary>
        ''' Any exception, such as one raised when the list or its VM_CSVFeatures is Nothing, is
        ''' shown as a warning box instead of propagating. In that case the object is left only
        ''' partly initialized. ByRef has no visible effect, because the parameter is never
        ''' reassigned.
        ''' </summary>
        Public Sub New(ByRef _benötigteNormteileView As CSVToPCDConverter_NS.ViewModel.ViewModel_StandardParts)
            ' Caption for the warning box, so the user can tell which constructor failed.
            Dim sndrName = $"{NameOf(ViewModel_AssignExistingStandardPart)} - {"Sub New()"}"

            Try
                VM_BenötigteNormteile = _benötigteNormteileView

                VM_CSVFeatures = _benötigteNormteileView.VM_CSVFeatures
                VM_Workspace = _benötigteNormteileView.VM_AvalonWorkspace

                ' Replaces the default title with localized text, which requires VM_CSVFeatures
                ' and its Localize object to be non-null at this point.
                Title = VM_CSVFeatures.Localize.Text.VorhandeneNormteile

                ' The pane icon is loaded from the application's embedded resources through a WPF
                ' pack URI.
                Dim ImageSource As New Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Inkscape/Logo.png"))
                IconSource = ImageSource

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, sndrName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub ' New(ByRef _benötigteNormteileView As CSVToPCDConverter_NS.ViewModel.ViewModel_StandardParts)

#End Region

#Region "Public Properties (with OnPropertyChanged) (SimpleView)"
        ''' <summary>
        ''' Exposes _files to bindings without allowing them to add or remove entries.
        ''' </summary>
        Public ReadOnly Property Files As ReadOnlyObservableCollection(Of ViewModel_AssignExistingStandardPart)
            Get
                If _readonyFiles Is Nothing Then

                    _readonyFiles = New ReadOnlyObservableCollection(Of ViewModel_AssignExistingStandardPart)(_files)
                End If

                Return _readonyFiles
            End Get
        End Property


#Region "RelayCommand"

        Protected _Command_ButtonOk As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_ButtonOk As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_ButtonOk Is Nothing Then

                    ' The command is created lazily on the first read and cached, so bindings keep
                    ' one instance. The execute lambda ignores its command parameter.
                    _Command_ButtonOk = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(a)
                                                                                              Execute_Command_ButtonOk()
                                                                                          End Sub,
                                                                                          Function(parameter As Object) As Boolean
                                                                                              ' OK is allowed only when the user has selected a
                                                                                              ' standard part in the list.
                                                                                              If Not Me.VM_BenötigteNormteile.SelectedItem Is Nothing Then
                                                                                                  Return True
                                                                                              Else
                                                                                                  Return False
                                                                                              End If
                                                                                          End Function)
                End If

                Return _Command_ButtonOk
            End Get
        End Property

        Protected _Command_ButtonCancel As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_ButtonCancel As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_ButtonCancel Is Nothing Then

                    ' Cancel is always executable.
                    _Command_ButtonCancel = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(a)
                                                                                                  Execute_Command_ButtonCancel()
                                                                                              End Sub,
                                                                                              Function() As Boolean
                                                                                                  Return True
                                                                                              End Function)
                End If

                Return _Command_ButtonCancel
            End Get
        End Property


#End Region ' RelayCommand

#End Region

#Region "Functions (57 LOC)"

        ''' <summary>
        ''' Closes the <see cref="ParentWindow"/> and sends <see cref="CloseWindowMessage"/>.
        ''' </summary>
        Private Sub Execute_Command_ButtonOk()
            Dim sndrName = $"{NameOf(ViewModel_StandardParts)} - {NameOf(Command_ButtonOk)}"

            Try
                ' Without a ParentWindow the click does nothing: no dialog result is set and no
                ' message is sent.
                If Not ParentWindow Is Nothing Then

                    ' In WPF, setting DialogResult on a window opened with ShowDialog closes it
                    ' and returns True to the caller. On a window not shown as a dialog it throws,
                    ' and the catch below turns that into a warning box.
                    ParentWindow.DialogResult = True

                    ' CloseWindow-Message send
                    Dim cWinMsg As New CSVToPCDConverter_NS.Messages.CloseWindowMessage(ParentWindow)
                    ' Every recipient registered for CloseWindowMessage on the default
                    ' weak-reference messenger receives the window. Because the references are
                    ' weak, registered recipients can still be garbage-collected.
                    CommunityToolkit.Mvvm.Messaging.WeakReferenceMessenger.Default.Send(Of CSVToPCDConverter_NS.Messages.CloseWindowMessage)(cWinMsg)

                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, sndrName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub 'Execute_Command_ButtonOk


        ''' <summary>
        ''' Closes the <see cref="ParentWindow"/> and sends <see cref="CloseWindowMessage"/>.
        ''' </summary>
        Private Sub Execute_Command_ButtonCancel()
            Dim sndrName = $"{NameOf(ViewModel_StandardParts)} - {NameOf(Command_ButtonCancel)}"

            Try
                If Not ParentWindow Is Nothing Then

                    ' False tells the ShowDialog caller that the choice was cancelled, and the
                    ' window closes just as it does for OK.
                    ParentWindow.DialogResult = False

                    ' CloseWindow-Message senden
                    Dim cWinMsg As New CSVToPCDConverter_NS.Messages.CloseWindowMessage(ParentWindow)
                    CommunityToolkit.Mvvm.Messaging.WeakReferenceMessenger.Default.Send(Of CSVToPCDConverter_NS.Messages.CloseWindowMessage)(cWinMsg)

                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, sndrName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub 'Execute_Command_ButtonCancel

#End Region ' Functions (57 LOC)

#Region "IPaneViewModel"
        Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId
        ''' <summary>
        ''' Set by the parameterized constructor to the logo image.
        ''' </summary>
        Public Property IconSource As ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource

        ''' <summary>
        ''' Backed by _IsPaneSelected, which is also used as the name in the change notification.
        ''' </summary>
        Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
            Set(value As Boolean)
                _IsPaneSelected = value
                Me.OnPropertyChanged("IsPaneSelected")
            End Set
            Get
                Return Me._IsPaneSelected
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets whether this pane isactive
        ''' </summary>
        Public Overloads Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(ByVal value As Boolean)
                _IsActive = value
                OnPropertyChanged("IsActive")
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the Titel of this panel
        ''' </summary>
        Public Overloads Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                _Title = value
                OnPropertyChanged("Title")
            End Set
        End Property

        Public Overloads Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(ByVal value As Boolean)
                _CanClose = value
                OnPropertyChanged("CanClose")
            End Set
        End Property


        Public Overloads Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(ByVal value As Boolean)
                _IsVisible = value
                OnPropertyChanged("IsVisible")
            End Set
        End Property


        Protected _IsPaneSelected As Boolean
        Protected _IsActive As Boolean
        ''' <summary>
        ''' Default title, used until the parameterized constructor replaces it with the localized
        ''' text.
        ''' </summary>
        Protected _Title As String = "Prüfplan"
        ''' <summary>
        ''' By default the pane cannot be closed by the docking host.
        ''' </summary>
        Protected _CanClose As Boolean = False
        ''' <summary>
        ''' Starts hidden.
        ''' </summary>
        Protected _IsVisible As Boolean = False

#End Region

    End Class ' ViewModel_AssignExistingStandardPart : Common.Presentation.ViewModel.ViewModelBaseCommon

End Namespace
