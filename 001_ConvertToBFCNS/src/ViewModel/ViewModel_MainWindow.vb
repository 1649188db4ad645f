' A WPF view-model layer for a window that converts CSV features into machine features.
' ViewModel_MainWindow holds the window state and builds the title from the application version,
' the process bitness and the file version of CsvRsh.dll. Its zoom slider rescales one
' ScaleTransform that ViewModel_StatusBar also exposes through a back-reference.
' ViewModel_ICSVFeatures wraps each ICSVFeature and marks it converted when an IMMFeature name
' equals its ID. ViewModel_MMFeatures wraps each IMMFeature and reports progress through a
' BackgroundWorker. Every setter raises PropertyChanged with a literal property name, while
' constructors write backing fields directly, so building an object raises no notifications.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports ConvertToBFC_NS.ViewModel
Imports RshKernel.Feature

Namespace ViewModel
    Public Class ViewModel_MainWindow : Implements INotifyPropertyChanged
        Public Shared ReadOnly Property AssemblyDirectory As String
            Get
                Dim codeBase As String = Assembly.GetExecutingAssembly().CodeBase
                Dim x_UriBuilder As New UriBuilder(codeBase)
                Dim path As String = Uri.UnescapeDataString(x_UriBuilder.Path)
                Dim x_FileInfo As New FileInfo(path)

                Return x_FileInfo.DirectoryName
            End Get
        End Property
        ''' <summary>
        ''' Each setter passes its name as a string literal to OnPropertyChanged, so renaming a
        ''' property also means changing that literal, or bindings to it stop refreshing.
        ''' </summary>
        Public Property Window As Window
            Get
                Return _Window
            End Get
            Set(value As Window)
                _Window = value
                OnPropertyChanged("Window")
            End Set
        End Property
        Protected _Window As Window
        Public Property IMMFeatureList As List(Of IMMFeature)
            Get
                Return _IMMFeatureList
            End Get
            Set(value As List(Of IMMFeature))
                _IMMFeatureList = value
                OnPropertyChanged("IMMFeatureList")
            End Set
        End Property
        Protected _IMMFeatureList As List(Of IMMFeature)
        Public Property ExceptionsList As List(Of String)
            Get
                Return _ExceptionsList
            End Get
            Set(value As List(Of String))
                _ExceptionsList = value
                OnPropertyChanged("ExceptionsList")
            End Set
        End Property
        Protected _ExceptionsList As List(Of String)
        Public Property SupportedFeaturesList As List(Of String)
            Get
                Return _SupportedFeaturesList
            End Get
            Set(value As List(Of String))
                _SupportedFeaturesList = value
                OnPropertyChanged("SupportedFeaturesList")
            End Set
        End Property
        Protected _SupportedFeaturesList As List(Of String)
        Public Property Title As String
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                OnPropertyChanged("Title")
            End Set
        End Property
        Protected _Title As String
        Public Property VM_MMFeatures As ViewModel_MMFeatures
            Get
                Return _VM_MMFeatures
            End Get
            Set(value As ViewModel_MMFeatures)
                _VM_MMFeatures = value
                OnPropertyChanged("VM_MMFeatures")
            End Set
        End Property
        Protected _VM_MMFeatures As ViewModel_MMFeatures

        Public Property VM_StatusBar As ViewModel_StatusBar
            Get
                Return _VM_StatusBar
            End Get
            Set(value As ViewModel_StatusBar)
                _VM_StatusBar = value
                OnPropertyChanged("VM_StatusBar")
            End Set
        End Property
        Protected _VM_StatusBar As ViewModel_StatusBar
        Public Property Cursor As Cursor
            Get
                Return _Cursor
            End Get
            Set(value As Cursor)
                _Cursor = value
                OnPropertyChanged("Cursor")
            End Set
        End Property
        Protected _Cursor As Cursor
        ''' <summary>
        ''' The value is a zoom percentage. It rescales the current ScaleTransform in place on both
        ''' axes, so 150 gives ScaleX = ScaleY = 1.5. ScaleTransform is announced as well because
        ''' the same instance is mutated rather than replaced.
        ''' </summary>
        Public Property SliderValue As Double
            Get
                Return _SliderValue
            End Get
            Set(value As Double)
                _SliderValue = value
                ' _ScaleTransform must not be Nothing here, or this line throws a
                ' NullReferenceException.
                Me.ScaleTransform.ScaleX = value / 100
                Me.ScaleTransform.ScaleY = value / 100
                OnPropertyChanged("SliderValue")
                OnPropertyChanged("ScaleTransform")
            End Set
        End Property
        ''' <summary>
        ''' 100 percent matches the identity scale (1.0) of the freshly created ScaleTransform
        ''' below, so slider and transform agree before the first change.
        ''' </summary>
        Protected _SliderValue As Double = 100
        ''' <summary>
        ''' ViewModel_StatusBar reads this same instance. Replacing it here is announced only on
        ''' this view model, not on the status bar.
        ''' </summary>
        Public Property ScaleTransform As ScaleTransform
            Get
                Return _ScaleTransform
            End Get
            Set(value As ScaleTransform)
                _ScaleTransform = value
                OnPropertyChanged("ScaleTransform")
            End Set
        End Property
        Protected _ScaleTransform As ScaleTransform = New ScaleTransform()

        Public Property SDKVersion As String
            Get
                Return _SDKVersion
            End Get
            Set(value As String)
                _SDKVersion = value
                OnPropertyChanged("SDKVersion")
            End Set
        End Property
        Protected _SDKVersion As String

        Public Property BFCFileName As String
            Get
                Return _BFCFileName
            End Get
            Set(value As String)
                _BFCFileName = value
                OnPropertyChanged("BFCFileName")
            End Set
        End Property
        Protected _BFCFileName As String
        Public Property FI_OutFile As FileInfo
            Get
                Return Me._FI_OutFile
            End Get
            Set(value As FileInfo)
                Me._FI_OutFile = value
                OnPropertyChanged("FI_OutFile")
            End Set
        End Property
        Protected _FI_OutFile As FileInfo
        ''' <summary>
        ''' Every assignment is written to My.Settings and saved at once. The field's initial
        ''' UNBEKANNT never passes through this setter, so it is not persisted.
        ''' </summary>
        Public Property SelectedFirma As ENUM_COMPANIES
            Get
                Return _SelectedFirma
            End Get
            Set(value As ENUM_COMPANIES)
                _SelectedFirma = value
                My.Settings.SelectedFirma = value
                My.Settings.Save()
                OnPropertyChanged("SelectedFirma")
            End Set
        End Property
        Protected _SelectedFirma As ENUM_COMPANIES = ENUM_COMPANIES.UNBEKANNT
        Public Property FeaturesInExecutionOrder As ICSVFeatures
            Get
                Return _FeaturesInExecutionOrder
            End Get
            Set(value As ICSVFeatures)
                _FeaturesInExecutionOrder = value
                OnPropertyChanged("FeaturesInExecutionOrder")
            End Set
        End Property
        ''' <summary>
        ''' Starts as an empty ICSVFeatures, so it is non-null after construction until a caller
        ''' assigns something else.
        ''' </summary>
        Protected _FeaturesInExecutionOrder As ICSVFeatures = New ICSVFeatures()
        Public Property VM_ICSVFeatures As ViewModel_ICSVFeatures
            Get
                Return _VM_ICSVFeatures
            End Get
            Set(value As ViewModel_ICSVFeatures)
                _VM_ICSVFeatures = value
                OnPropertyChanged("VM_ICSVFeatures")
            End Set
        End Property
        ''' <summary>
        ''' Starts as an empty collection from the parameterless constructor. It is filled only when
        ''' a caller assigns a new ViewModel_ICSVFeatures.
        ''' </summary>
        Protected _VM_ICSVFeatures As ViewModel_ICSVFeatures = New ViewModel_ICSVFeatures()


        ''' <summary>
        ''' The steps run in order. The status bar is created first, with a reference to this
        ''' instance. Next comes the base title, then the SDK version is read and appended. If
        ''' CsvRsh.dll cannot be read, control jumps to the Catch block. The title then keeps only
        ''' the application part and ExceptionsList stays Nothing.
        ''' </summary>
        Public Sub New(ByVal _MainWindow As Window)
            Try
                Me._Window = _MainWindow
                Me._VM_StatusBar = New ViewModel_StatusBar(Me)
                Me._Title = Get_WindowTitle()
                Trace.WriteLine("Title: " & Me.Title)
                ' GetVersionInfo throws FileNotFoundException when the DLL is absent from
                ' AssemblyDirectory. That exception lands in the Catch block below.
                Dim x_FileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(AssemblyDirectory & "\" & "CsvRsh.dll")
                ' Only major, minor and build are kept, so file version 2.5.1234.7 becomes
                ' "2.5.1234".
                Me._SDKVersion = x_FileVersionInfo.FileMajorPart & "." & x_FileVersionInfo.FileMinorPart & "." & x_FileVersionInfo.FileBuildPart

                x_FileVersionInfo = Nothing
                Me._Title &= " - SDK Version: " & Me.SDKVersion
                ' Assigned last, so any earlier failure leaves ExceptionsList as Nothing for
                ' callers.
                Me._ExceptionsList = New List(Of String)
            Catch ex As Exception
                ' Flushing before the modal message box pushes trace output written so far,
                ' including the title line, to the listeners.
                Trace.Flush()
                MessageBox.Show(ex.Message, "ViewModel_MainWindow - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
        Public Function Get_WindowTitle(Optional IsApplicationReady As Boolean = False) As String
            Dim WindowTitle As String = String.Empty
            Try
                Dim ApplicationTitle As String = String.Empty
                With My.Application.Info.Version
                    ApplicationTitle = "ConvertToBFC " & .Major.ToString & "." & .Minor.ToString & "." & .Build.ToString & "." & .Revision.ToString
                End With
                If Environment.Is64BitProcess = True Then
                    ApplicationTitle &= " 64"
                Else
                    ApplicationTitle &= " 86"
                End If
                WindowTitle = ApplicationTitle

            Catch ex As Exception
                MessageBox.Show(ex.Message, "ViewModel_MainWindow - Get_WindowTitle()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            Return WindowTitle
        End Function
    End Class
    ''' <summary>
    ''' Wraps one ICSVFeature for display. ID is copied once at construction and does not follow
    ''' later changes to the ICSVFeature property. IsConverted is set by ViewModel_ICSVFeatures
    ''' after matching.
    ''' </summary>
    Public Class ViewModel_ICSVFeature : Implements INotifyPropertyChanged
        Protected _ICSVFeature As ICSVFeature
        Public Property ICSVFeature As ICSVFeature
            Get
                Return _ICSVFeature
            End Get
            Set(value As ICSVFeature)
                _ICSVFeature = value
                OnPropertyChanged("ICSVFeature")
            End Set
        End Property
        Public Property ID As String
            Get
                Return _ID
            End Get
            Set(value As String)
                _ID = value
                OnPropertyChanged("ID")
            End Set
        End Property
        Protected _ID As String
        Public Property IsConverted As Boolean
            Get
                Return _IsConverted
            End Get
            Set(value As Boolean)
                _IsConverted = value
                OnPropertyChanged("IsConverted")
            End Set
        End Property
        Protected _IsConverted As Boolean

        ''' <summary>
        ''' A Nothing argument makes the ID read throw. The exception is caught and shown, and the
        ''' object is left with empty fields.
        ''' </summary>
        Public Sub New(ByVal _FeatureOrOPR As ICSVFeature)
            Try
                Me._ICSVFeature = _FeatureOrOPR
                Me._ID = _ICSVFeature.ID
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ViewModel_StatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class
    Public Class ViewModel_ICSVFeatures : Inherits ObservableCollection(Of ViewModel_ICSVFeature)
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Each CSV feature is wrapped and added before matching, so unmatched features still
        ''' appear with IsConverted False. The inner search is linear, making the whole pass cost
        ''' one comparison per CSV/machine feature pair in the worst case.
        ''' </summary>
        Public Sub New(_IMMFeatureList As List(Of IMMFeature), _ICSVFeatures As ICSVFeatures)
            Try
                For Each x_ICSVFeature As ICSVFeature In _ICSVFeatures
                    Dim x_ICSVFeatureX As ViewModel_ICSVFeature = New ViewModel_ICSVFeature(x_ICSVFeature)
                    Me.Add(x_ICSVFeatureX)
                    For Each x_IMMFeature As RshKernel.Feature.IMMFeature In _IMMFeatureList
                        ' String.Equals compares ordinally and case-sensitively, so "Hole1" does
                        ' not match "hole1". Two Nothing values are equal, so a feature with no ID
                        ' matches a machine feature whose name is Nothing.
                        If String.Equals(x_IMMFeature.GetName(), x_ICSVFeature.ID) = True Then
                            ' Exit For stops at the first matching name. Duplicate names therefore
                            ' change nothing further.
                            x_ICSVFeatureX.IsConverted = True
                            Exit For
                        End If
                    Next
                Next

            Catch ex As Exception
                MessageBox.Show(ex.Message, "ViewModel_StatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                ' This constructor rethrows after showing the message, unlike the other
                ' constructors here. The caller therefore sees the failure and gets no partly
                ' built collection.
                Throw
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Wraps every IMMFeature, in list order, for display.
    ''' </summary>
    Public Class ViewModel_MMFeatures : Inherits ObservableCollection(Of ViewModel_MMFeature)
        Public Sub New(_IMMFeatureList As List(Of IMMFeature), ByRef AsyncWorker As BackgroundWorker)
            Try
                For Each _IMMFeature As IMMFeature In _IMMFeatureList
                    Me.Add(New ViewModel_MMFeature(_IMMFeature))

                    ' Reports a one-based position, so three features report 1, 2, 3, and the last
                    ' report equals the list count. IndexOf returns the first occurrence, so a
                    ' repeated item reports its earlier position. ReportProgress throws
                    ' InvalidOperationException if the worker does not report progress. That
                    ' failure is caught below and leaves only the items added so far.
                    AsyncWorker.ReportProgress(_IMMFeatureList.IndexOf(_IMMFeature) + 1)
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ViewModel_StatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Progress bar state for the status bar. Minimum, Maximum and Value all start at 0, and the
    ''' bar starts hidden.
    ''' </summary>
    Public Class ViewModel_ProgressBar : Implements INotifyPropertyChanged
        Public Property IsIndeterminate As Boolean
            Get
                Return _IsIndeterminate
            End Get
            Set(value As Boolean)
                _IsIndeterminate = value
                OnPropertyChanged("IsIndeterminate")
            End Set
        End Property
        Protected _IsIndeterminate As Boolean
        Public Property Visibility As Visibility
            Get
                Return _Visibility
            End Get
            Set(value As Visibility)
                _Visibility = value
                OnPropertyChanged("Visibility")
            End Set
        End Property
        ''' <summary>
        ''' Nothing for the Visibility enum is its zero member, Visible. The constructor replaces it
        ''' with Hidden.
        ''' </summary>
        Protected _Visibility As Visibility = Nothing
        Public Property Minimum As Double
            Get
                Return _Minimum
            End Get
            Set(value As Double)
                _Minimum = value
                OnPropertyChanged("Minimum")
            End Set
        End Property
        Protected _Minimum As Double
        Public Property Maximum As Double
            Get
                Return _Maximum
            End Get
            Set(value As Double)
                _Maximum = value
                OnPropertyChanged("Maximum")
            End Set
        End Property
        Protected _Maximum As Double
        Public Property Value As Double
            Get
                Return _Value
            End Get
            Set(value As Double)
                _Value = value
                OnPropertyChanged("Value")
            End Set
        End Property
        Protected _Value As Double
        Public Sub New()
            Try
                Me._Visibility = Visibility.Hidden
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ViewModel_StatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    Public Class ViewModel_StatusBar : Implements INotifyPropertyChanged
        ''' <summary>
        ''' Back-reference set in the constructor. ScaleTransform reads through it, so it must be
        ''' non-null before that getter is used.
        ''' </summary>
        Private i_VM_MainWindow As ViewModel_MainWindow
        Public Property Hauptaktivität As ViewModel_TextBox
            Get
                Return _Hauptaktivität
            End Get
            Set(value As ViewModel_TextBox)
                _Hauptaktivität = value
                OnPropertyChanged("Hauptaktivität")
            End Set
        End Property
        Protected _Hauptaktivität As ViewModel_TextBox
        Public Property Timer As ViewModel_TextBox
            Get
                Return _Timer
            End Get
            Set(value As ViewModel_TextBox)
                _Timer = value
                OnPropertyChanged("Timer")
            End Set
        End Property
        Protected _Timer As ViewModel_TextBox
        Public Property Progress As ViewModel_TextBox
            Get
                Return _Progress
            End Get
            Set(value As ViewModel_TextBox)
                _Progress = value
                OnPropertyChanged("Progress")
            End Set
        End Property
        Protected _Progress As ViewModel_TextBox
        Public Property ProgressBar As ViewModel_ProgressBar
            Get
                Return _ProgressBar
            End Get
            Set(value As ViewModel_ProgressBar)
                _ProgressBar = value
                OnPropertyChanged("ProgressBar")
            End Set
        End Property
        Protected _ProgressBar As ViewModel_ProgressBar
        ''' <summary>
        ''' Returns the main view model's current instance on every read, so both views scale
        ''' together. This class raises no notification when the main view model replaces the
        ''' instance.
        ''' </summary>
        Public ReadOnly Property ScaleTransform As ScaleTransform
            Get
                Return Me.i_VM_MainWindow.ScaleTransform
            End Get
        End Property
        ''' <summary>
        ''' The main activity text is made visible, while the timer and progress texts start empty.
        ''' The progress bar is hidden, here as well as in its own constructor.
        ''' </summary>
        Public Sub New(ByRef _ViewModel_MainWindow As ViewModel_MainWindow)
            Try
                Me.i_VM_MainWindow = _ViewModel_MainWindow
                Me._Hauptaktivität = New ViewModel_TextBox()
                Me._Hauptaktivität.Visibility = Visibility.Visible
                Me._Timer = New ViewModel_TextBox()
                Me._Timer.Text = String.Empty
                Me._Progress = New ViewModel_TextBox()
                Me._Progress.Text = String.Empty
                Me._ProgressBar = New ViewModel_ProgressBar()
                Me._ProgressBar.Visibility = Visibility.Hidden
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ViewModel_StatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    ''' <summary>
    ''' Wraps one IMMFeature for display. ID caches GetName once at construction and is not
    ''' refreshed if MMFeature is later replaced.
    ''' </summary>
    Public Class ViewModel_MMFeature : Implements INotifyPropertyChanged
        Protected _MMFeature As IMMFeature
        Public Property MMFeature As IMMFeature
            Get
                Return _MMFeature
            End Get
            Set(value As IMMFeature)
                _MMFeature = value
                OnPropertyChanged("MMFeature")
            End Set
        End Property
        Public Property ID As String
            Get
                Return _ID
            End Get
            Set(value As String)
                _ID = value
                OnPropertyChanged("ID")
            End Set
        End Property
        Protected _ID As String

        Public Sub New(ByVal _IMMFeature As IMMFeature)
            Try
                Me._MMFeature = _IMMFeature
                ' Reads through the MMFeature property just assigned. A Nothing feature throws
                ' here, and the Catch shows the message and leaves ID empty.
                Me._ID = MMFeature.GetName
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ViewModel_StatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
