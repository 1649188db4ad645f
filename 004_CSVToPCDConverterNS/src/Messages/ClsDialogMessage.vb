' Defines message objects that carry references between parts of the converter's user interface,
' one class per kind of request: refreshing a grid, sending keys through a command wrapper,
' posting status text, switching cursor or language, or opening a task dialog. Each constructor
' only copies its arguments into read/write properties, so the class type names the request and
' the properties hold what a handler needs to act on it. Most task-dialog messages pair a worker
' object with the CSV features view model, so the handler reaches both the data and the presenter.
' No class checks its arguments, so Nothing is stored as given.
Imports System.Windows
Imports System.Windows.Input
Imports Common.CADAccessLibrary
Imports Common.WpfCustomControlLib

Namespace Messages
    ''' <summary>
    ''' Holds a single reference to the CSV features view model, so whoever handles this request
    ''' works on that exact instance.
    ''' </summary>
    Public Class OpenRecentFilesDialogMRU
        ''' <summary>
        ''' Unlike most classes here there is no Try block, so the argument is simply stored,
        ''' Nothing included, and nothing is reported.
        ''' </summary>
        Public Sub New(_CSVFeaturesViewModel As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

            Me.CSVFeaturesViewModel = _CSVFeaturesViewModel
        End Sub

        ''' <summary>
        ''' A plain reference: the getter returns the same object the sender passed, not a copy.
        ''' </summary>
        Private _CSVFeaturesViewModel As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesViewModel() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesViewModel
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesViewModel = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Has no members at all. The message type itself is the whole signal, so every instance is
    ''' interchangeable and carries nothing beyond the request it names.
    ''' </summary>
    Public Class RefreshPropertyGridMessage

    End Class

    ''' <summary>
    ''' Pairs a key string with a command wrapper. The string is stored verbatim, with no parsing
    ''' and no check that it is non-empty, so reading the key syntax is left to whoever consumes the
    ''' message.
    ''' </summary>
    Public Class SendKeys
        Public Sub New(_Keys As String, _WCmd As Common.PCDWrapper.ClsCommandWrapper)
            ' Guards only two field stores. If either throws, a warning box appears instead of the
            ' exception reaching the caller, and the object is still returned. Because the stores
            ' run in order, a failure on Keys leaves WCmd as Nothing.
            Try
                Me.Keys = _Keys
                Me.WCmd = _WCmd
            Catch ex As Exception
                ' The caption is a literal naming this class and its constructor, so the user can
                ' tell which message failed. OK is the only button, so construction simply
                ' continues once the box is closed.
                CustomMessageBox.Show(ex.Message, "SendKeys - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _Keys As String
        Public Property Keys() As String
            Get
                Return _Keys
            End Get
            Set(value As String)
                _Keys = value
            End Set
        End Property

        ''' <summary>
        ''' Kept as a reference to the caller's wrapper. Anything a handler does through WCmd acts
        ''' on that same wrapper object.
        ''' </summary>
        Private _WCmd As Common.PCDWrapper.ClsCommandWrapper
        Public Property WCmd() As Common.PCDWrapper.ClsCommandWrapper
            Get
                Return _WCmd
            End Get
            Set(value As Common.PCDWrapper.ClsCommandWrapper)
                _WCmd = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Carries one line of status text. The string is passed through unchanged, so an empty or
    ''' Nothing message reaches the handler as is, and the handler decides what to show.
    ''' </summary>
    Public Class SentStatusbarMessage
        Public Sub New(_Message As String)
            ' Same report-and-continue pattern as SendKeys: a failure shows a warning and leaves
            ' Message unset rather than stopping the caller.
            Try
                Me.Message = _Message
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "UpdateStatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _Message As String
        Public Property Message() As String
            Get
                Return _Message
            End Get
            Set(value As String)
                _Message = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Carries a WPF Cursor object. The reference is stored rather than copied, so a shared value
    ''' such as one of System.Windows.Input.Cursors arrives at the handler as that same instance.
    ''' </summary>
    Public Class SwitchCursor
        ''' <summary>
        ''' Used only to build the caption for the constructor's error box, which for this class
        ''' reads "SwitchCursor - Sub New()".
        ''' </summary>
        Private Const ConstClassName As String = "SwitchCursor"
        Public Sub New(_Cursor As System.Windows.Input.Cursor)
            ' The caption is built before the Try block, so it is already available if the
            ' assignment fails.
            Dim strModulName As String = String.Format("{0} - Sub New()", ConstClassName)
            Try
                Me.Cursor = _Cursor
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _Cursor As System.Windows.Input.Cursor
        Public Property Cursor() As System.Windows.Input.Cursor
            Get
                Return _Cursor
            End Get
            Set(value As System.Windows.Input.Cursor)
                _Cursor = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The culture name is converted when the message is built, so the sender sees any failure.
    ''' There is no Try here: an unknown name raises CultureNotFoundException and Nothing raises
    ''' ArgumentNullException, and both propagate to the caller. For example, "de-DE" yields the
    ''' German (Germany) culture, which the handler receives ready to apply.
    ''' </summary>
    Public Class SwitchLanguageMessage
        Public Sub New(_CultureString As String)
            Me.CultureInfo = New System.Globalization.CultureInfo(_CultureString)
        End Sub

        ''' <summary>
        ''' Auto-implemented and writable. It starts as the culture built in the constructor, but a
        ''' handler could replace it afterward.
        ''' </summary>
        Public Property CultureInfo As Globalization.CultureInfo

    End Class
    ''' <summary>
    ''' Carries one status string under the property name NewStatue. It has no error handling; the
    ''' constructor only assigns an auto-property, so the value is stored without checks.
    ''' </summary>
    Public Class DialogMessage
        Public Sub New(ByVal _Status As String)
            Me.NewStatue = _Status
        End Sub

        ''' <summary>
        ''' Auto-implemented, so the compiler supplies the backing field. An unset value reads as
        ''' Nothing.
        ''' </summary>
        Public Property NewStatue As String
    End Class

    ''' <summary>
    ''' Same shape and behaviour as SwitchLanguageMessage, including the exception for unknown
    ''' culture names. It is a separate type, though, so code that matches messages by type treats
    ''' the two as different requests.
    ''' </summary>
    Public Class SwitchLanguageMessageNeu
        Public Sub New(_CultureString As String)
            Me.CultureInfo = New System.Globalization.CultureInfo(_CultureString)
        End Sub

        Public Property CultureInfo As Globalization.CultureInfo

    End Class

    ''' <summary>
    ''' Bundles an export object with the CSV features view model so that a single handler receives
    ''' both. The two are independent references, and either may be Nothing because neither is
    ''' checked.
    ''' </summary>
    Public Class OpenBMWIppDMSFileOrFolderTaskDialog
        Private Const ConstClassName As String = "OpenBMWIppDMSFileOrFolderTaskDialog"
        Public Sub New(_ExportToBMWIppDMS As ClsExportToBMWIppDMS, _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenBMWIppFileOrFolderTaskDialog")
            ' Assignment order matters only on failure. If the first store throws, the second
            ' never runs, so CSVFeaturesPresenter stays Nothing while a warning is shown.
            Try
                Me.ExportToBMWIppDMS = _ExportToBMWIppDMS
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' A plain backing field: reading the property returns exactly the export object the sender
        ''' supplied.
        ''' </summary>
        Private _ExportToBMWIppDMS As ClsExportToBMWIppDMS
        Public Property ExportToBMWIppDMS() As ClsExportToBMWIppDMS
            Get
                Return _ExportToBMWIppDMS
            End Get
            Set(value As ClsExportToBMWIppDMS)
                _ExportToBMWIppDMS = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same export-dialog layout as the class above, but it carries a different export type. Being
    ''' a distinct class, matching by type keeps the two requests apart.
    ''' </summary>
    Public Class OpenBMWIppFileOrFolderTaskDialog
        Public Sub New(_ExportToBMWIpp As ClsExportToBMWIpp, _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenBMWIppFileOrFolderTaskDialog")
            ' If the first store throws, the view model is never assigned, and the object is
            ' returned with CSVFeaturesPresenter still Nothing after the warning.
            Try
                Me.ExportToBMWIpp = _ExportToBMWIpp
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        Private _ExportToBMWIpp As ClsExportToBMWIpp
        Public Property ExportToBMWIpp() As ClsExportToBMWIpp
            Get
                Return _ExportToBMWIpp
            End Get
            Set(value As ClsExportToBMWIpp)
                _ExportToBMWIpp = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A further export-dialog message, holding its own export object type alongside the CSV
    ''' features view model.
    ''' </summary>
    Public Class OpenDCA3PlusFileOrFolderTaskDialog
        Public Sub New(_ExportToDCA3Plus As ClsExportToDCA3Plus, _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenDCA3PlusFileOrFolderTaskDialog")
            ' Same guarded pair of stores as the other export messages. A failure is shown to the
            ' user, not rethrown.
            Try
                Me.ExportToDCA3Plus = _ExportToDCA3Plus
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        Private _ExportToDCA3Plus As ClsExportToDCA3Plus
        Public Property ExportToDCA3Plus() As ClsExportToDCA3Plus
            Get
                Return _ExportToDCA3Plus
            End Get
            Set(value As ClsExportToDCA3Plus)
                _ExportToDCA3Plus = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Several OpenDelegate classes below share this layout: a ClsWritePCDCommands instance plus
    ''' the CSV features view model. Only the class itself distinguishes one request from another.
    ''' </summary>
    Public Class OpenDelegateCircularRMEASTaskDialog
        Public Sub New(ByVal _WritePCDCommands As ClsWritePCDCommands,
                       ByVal _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

            ' The caption literal matches the class name, so the error box title identifies this
            ' message type.
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenDelegateCircularRMEASTaskDialog")
            Try
                Me.WritePCDCommands = _WritePCDCommands
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Holds the caller's command writer by reference, so a handler works on the same instance
        ''' that produced the request.
        ''' </summary>
        Private _WritePCDCommands As ClsWritePCDCommands
        Public Property WritePCDCommands() As ClsWritePCDCommands
            Get
                Return _WritePCDCommands
            End Get
            Set(ByVal value As ClsWritePCDCommands)
                _WritePCDCommands = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same two-reference layout as the class above. Only the type tells a receiver which situation
    ''' it signals.
    ''' </summary>
    Public Class OpenDelegateInsertionPointForDimensionIsAboveFeatureTaskDialog
        Public Sub New(ByVal _WritePCDCommands As ClsWritePCDCommands,
                       ByVal _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

            ' The caption literal equals the class name; the box title is the only place the name
            ' appears at run time.
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenDelegateInsertionPointForDimensionIsAboveFeatureTaskDialog")
            Try
                Me.WritePCDCommands = _WritePCDCommands
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _WritePCDCommands As ClsWritePCDCommands
        Public Property WritePCDCommands() As ClsWritePCDCommands
            Get
                Return _WritePCDCommands
            End Get
            Set(ByVal value As ClsWritePCDCommands)
                _WritePCDCommands = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Another command-writer plus view-model pair, identical in behaviour to its neighbours apart
    ''' from its type.
    ''' </summary>
    Public Class OpenDelegateOpenRMEASTaskDialog
        Public Sub New(ByVal _WritePCDCommands As ClsWritePCDCommands,
                       ByVal _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

            ' Built before the Try block, so the caption exists even if an assignment throws.
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenDelegateOpenRMEASTaskDialog")
            Try
                Me.WritePCDCommands = _WritePCDCommands
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _WritePCDCommands As ClsWritePCDCommands
        Public Property WritePCDCommands() As ClsWritePCDCommands
            Get
                Return _WritePCDCommands
            End Get
            Set(ByVal value As ClsWritePCDCommands)
                _WritePCDCommands = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Carries the same two references. Nothing here checks that any feature is actually missing;
    ''' the class only transports what it is given.
    ''' </summary>
    Public Class OpenDelegateRMEASFeatureMissingTaskDialog
        Public Sub New(ByVal _WritePCDCommands As ClsWritePCDCommands,
                       ByVal _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

            ' The literal caption names this class, so a failure report can be traced to this
            ' message.
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenDelegateRMEASFeatureMissingTaskDialog")
            Try
                Me.WritePCDCommands = _WritePCDCommands
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _WritePCDCommands As ClsWritePCDCommands
        Public Property WritePCDCommands() As ClsWritePCDCommands
            Get
                Return _WritePCDCommands
            End Get
            Set(ByVal value As ClsWritePCDCommands)
                _WritePCDCommands = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same layout again. The type alone marks which dialog request this is.
    ''' </summary>
    Public Class OpenDelegateUnsupportedBKFeaturesTaskDialog
        Public Sub New(ByVal _WritePCDCommands As ClsWritePCDCommands,
                       ByVal _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

            ' The caption is formatted once per construction and used only if the Try block fails.
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenDelegateUnsupportedBKFeaturesTaskDialog")
            Try
                Me.WritePCDCommands = _WritePCDCommands
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _WritePCDCommands As ClsWritePCDCommands
        Public Property WritePCDCommands() As ClsWritePCDCommands
            Get
                Return _WritePCDCommands
            End Get
            Set(ByVal value As ClsWritePCDCommands)
                _WritePCDCommands = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Differs from its neighbours: instead of a command writer it carries the view model for
    ''' features and operations in execution order, alongside the CSV features view model, so a
    ''' handler gets both presenters.
    ''' </summary>
    Public Class OpenDelegateUnsupportedFeaturesForFlipOperationTaskDialog
        Public Sub New(ByVal _FeaturesAndOperationsPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder,
                       ByVal _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenDelegateUnsupportedFeaturesForFlipOperationTaskDialog")
            ' If the first store throws, the CSV features view model is never set, so the object
            ' reaches the handler with only part of its data.
            Try
                Me.FeaturesAndOperationsPresenter = _FeaturesAndOperationsPresenter
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' A reference to the execution-order view model, returned unchanged by the property
        ''' getter.
        ''' </summary>
        Private _FeaturesAndOperationsPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder
        Public Property FeaturesAndOperationsPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder
            Get
                Return _FeaturesAndOperationsPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder)
                _FeaturesAndOperationsPresenter = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Command writer plus CSV features view model, with the same guarded constructor as the other
    ''' OpenDelegate messages.
    ''' </summary>
    Public Class OpenDelegateUnsupportedLaserFeaturesTaskDialog
        Public Sub New(ByVal _WritePCDCommands As ClsWritePCDCommands,
                       ByVal _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

            ' The caption literal equals the class name, so it changes only if the literal is
            ' edited too.
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenDelegateUnsupportedLaserFeaturesTaskDialog")
            Try
                Me.WritePCDCommands = _WritePCDCommands
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _WritePCDCommands As ClsWritePCDCommands
        Public Property WritePCDCommands() As ClsWritePCDCommands
            Get
                Return _WritePCDCommands
            End Get
            Set(ByVal value As ClsWritePCDCommands)
                _WritePCDCommands = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same layout and behaviour as the neighbouring OpenDelegate messages. The type is what
    ''' distinguishes it.
    ''' </summary>
    Public Class OpenDelegateUnsupportedStandardPartsFoundTaskDialog
        Public Sub New(ByVal _WritePCDCommands As ClsWritePCDCommands,
                       ByVal _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

            ' Formatted outside the Try block so the error box always has a title.
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenDelegateUnsupportedStandardPartsFoundTaskDialog")
            Try
                Me.WritePCDCommands = _WritePCDCommands
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _WritePCDCommands As ClsWritePCDCommands
        Public Property WritePCDCommands() As ClsWritePCDCommands
            Get
                Return _WritePCDCommands
            End Get
            Set(ByVal value As ClsWritePCDCommands)
                _WritePCDCommands = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Another command-writer message. Its constructor stores both references and reports, rather
    ''' than rethrows, any failure.
    ''' </summary>
    Public Class OpenDelegateUnsupportedTaktileSpaghettiCodedFeaturesTaskDialog
        Public Sub New(ByVal _WritePCDCommands As ClsWritePCDCommands,
                       ByVal _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

            ' The caption literal repeats the class name for the warning box title.
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenDelegateUnsupportedTaktileSpaghettiCodedFeaturesTaskDialog")
            Try
                Me.WritePCDCommands = _WritePCDCommands
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _WritePCDCommands As ClsWritePCDCommands
        Public Property WritePCDCommands() As ClsWritePCDCommands
            Get
                Return _WritePCDCommands
            End Get
            Set(ByVal value As ClsWritePCDCommands)
                _WritePCDCommands = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pairs a ClsCommandWasAdded object with the CSV features view model. The class holds no logic
    ''' to decide whether a feature already exists; it only transports the two objects handed to it.
    ''' </summary>
    Public Class OpenFeatureExistsAlreadyTaskDialog
        Public Sub New(ByVal _CommandWasAdded As ClsCommandWasAdded,
                       ByVal _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

            ' As in the other dialog messages, the caption is ready before the guarded assignments
            ' run.
            Dim strModulName As String = String.Format("{0} - Sub New()", "OpenFeatureExistsAlreadyTaskDialog")
            Try
                Me.CommandWasAdded = _CommandWasAdded
                Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' The setter takes a reference type ByVal, so the property holds the same object the
        ''' sender has, and changes made through it are visible to the sender.
        ''' </summary>
        Private _CommandWasAdded As ClsCommandWasAdded
        Public Property CommandWasAdded() As ClsCommandWasAdded
            Get
                Return _CommandWasAdded
            End Get
            Set(ByVal value As ClsCommandWasAdded)
                _CommandWasAdded = value
            End Set
        End Property

        ''' <summary>
        ''' Mirrors the view-model field found in every dialog message here. An unset value reads as
        ''' Nothing.
        ''' </summary>
        Private _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
        Public Property CSVFeaturesPresenter() As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property
    End Class
End Namespace
