' Exposes WPF members of the My namespace when _MyType is not "Empty": the running Application,
' the Computer, User and Log objects, and My.Windows, which hands out default instances of the
' project's window classes. The service objects and the single MyWindows container come from
' ThreadSafeObjectProvider fields, which build their object on the first GetInstance call. Every
' window property getter passes its backing field through Create__Instance__, which constructs the
' window only while that field is Nothing and otherwise returns the cached object. Assigning
' Nothing to a window property clears the field, so the next read builds a fresh window. A
' per-thread table of window types under construction stops a window's constructor from reading
' its own My.Windows property.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects. (MyExtensibility)
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' These providers are read only through GetInstance in the properties below, so the
        ''' Computer, User, Log and MyWindows objects are created on first use rather than when the
        ''' module loads, and the provider keeps its object per thread.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)

        ''' <summary>
        ''' Returns the Windows Presentation Foundation application object.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Application
            Get
                ' Casts the object WPF reports as the current application to the project's own
                ' Application class. If Application.Current is Nothing, the result is Nothing. If
                ' the current application is of some other type, the cast throws
                ' InvalidCastException.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                ' Served by s_Computer, so repeated reads on one thread return the same Computer
                ' object instead of building a new one each time.
                Return s_Computer.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Returns information for the current Web user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                ' Comes from s_User in the same way as Computer, so callers on one thread share a
                ' single User object.
                Return s_User.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Returns the application log object.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                ' Comes from s_Log, so all logging through My.Log on a thread goes to one Log
                ' object and its configured listeners.
                Return s_Log.GetInstance()
            End Get
        End Property

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' All window fields live on this one MyWindows object, so they persist between
                ' reads of My.Windows. A window fetched twice is the same object until its
                ' property is set to Nothing.
                Return s_Windows.GetInstance()
            End Get
        End Property

        ' Defines properties for windows.
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' Returns the cached window when there is one, and builds a new T only when the field
            ''' passed in is Nothing. The caller stores the result back into its field, which is how
            ''' the cache fills. For example, the first read of Avalon_Window finds m_Avalon_Window
            ''' empty, records Avalon_Window as under construction, runs its constructor, and the
            ''' getter then stores the new window.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                ' A non-Nothing instance skips construction entirely and falls through to the
                ' final Return unchanged.
                If instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' This re-entry check matters because the getter assigns its field only
                        ' after the constructor returns. If Avalon_Window's constructor reads
                        ' My.Windows.Avalon_Window, the field is still Nothing, so this function
                        ' is entered again with the type already in the table. Without the throw,
                        ' that would recurse without end.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' The table is created only when the first construction on this thread
                        ' begins. Nested constructions of different window types share it, so
                        ' reading Window_PCDCommands from Avalon_Window's constructor adds a
                        ' second key.
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    ' Only the key matters; the stored value is Nothing. Adding the same type
                    ' twice cannot happen here because the check above throws first.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        ' The New constraint on T is what allows this parameterless construction.
                        ' If the constructor throws, the exception reaches the caller and the
                        ' field stays Nothing.
                        Return New T()
                    Finally
                        ' Running in Finally removes the type even when the constructor throws.
                        ' Otherwise a failed attempt would leave the key behind, and every later
                        ' read would wrongly report re-entry.
                        s_WindowBeingCreated.Remove(GetType(T))
                        If s_WindowBeingCreated.Count = 0 Then
                            ' Once the outermost construction finishes and the count is zero, the
                            ' table is dropped, so the next construction starts again from the
                            ' lazy creation above.
                            s_WindowBeingCreated = Nothing
                        End If
                    End Try
                End If
                Return instance
            End Function

            ''' <summary>
            ''' ThreadStatic gives each thread its own table. If two threads construct the same
            ''' window type, neither sees the other's key or triggers the re-entry error.
            ''' </summary>
            <Global.System.ThreadStatic()> _
            Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
            ''' <summary>
            ''' This override and the ones below simply forward to the base implementation. The
            ''' EditorBrowsable Never attribute keeps them out of IntelliSense, so completion on
            ''' My.Windows lists mainly the window properties.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' Only sets the caller's variable to Nothing; it neither closes nor disposes the
            ''' window. Because instance is ByRef, the backing field passed in by a setter is what
            ''' becomes Nothing, so the next get constructs a new window.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            ''' <summary>
            ''' The constructor is hidden from the editor. The module's Windows property obtains the
            ''' instance through s_Windows rather than through code calling New directly.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Reading this property always yields a window: the cached m_Avalon_Window, or a new
            ''' Avalon_Window built by Create__Instance__ and stored before it is returned. Every
            ''' window property below follows this same pattern with its own field.
            ''' </summary>
            Public Property Avalon_Window() As Avalon_Window
                Get
                    m_Avalon_Window = Create__Instance__(m_Avalon_Window)
                    Return m_Avalon_Window
                End Get
                Set(ByVal value As Avalon_Window)
                    ' Assigning the instance that is already cached is ignored, and any other
                    ' non-Nothing value throws ArgumentException. Only Nothing reaches
                    ' Dispose__Instance__, which empties the cache for the next read.
                    If value IsNot m_Avalon_Window Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Avalon_Window)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Holds the cached Avalon_Window; Nothing means the next read of the property
            ''' constructs one. The field is Public but hidden from the editor, and the property is
            ''' the intended way in.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Avalon_Window As Avalon_Window
            ''' <summary>
            ''' Same lazy pattern: Window_AvalonEdit_CSV is created on first read and then reused
            ''' until the property is set to Nothing.
            ''' </summary>
            Public Property Window_AvalonEdit_CSV() As Window_AvalonEdit_CSV
                Get
                    m_Window_AvalonEdit_CSV = Create__Instance__(m_Window_AvalonEdit_CSV)
                    Return m_Window_AvalonEdit_CSV
                End Get
                Set(ByVal value As Window_AvalonEdit_CSV)
                    If value IsNot m_Window_AvalonEdit_CSV Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_AvalonEdit_CSV)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_AvalonEdit_CSV As Window_AvalonEdit_CSV
            ''' <summary>
            ''' Each window type has its own field, so clearing this property leaves the other
            ''' cached windows in place.
            ''' </summary>
            Public Property Window_FeaturesCouldNotBeWritten() As Window_FeaturesCouldNotBeWritten
                Get
                    m_Window_FeaturesCouldNotBeWritten = Create__Instance__(m_Window_FeaturesCouldNotBeWritten)
                    Return m_Window_FeaturesCouldNotBeWritten
                End Get
                Set(ByVal value As Window_FeaturesCouldNotBeWritten)
                    If value IsNot m_Window_FeaturesCouldNotBeWritten Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_FeaturesCouldNotBeWritten)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_FeaturesCouldNotBeWritten As Window_FeaturesCouldNotBeWritten
            ''' <summary>
            ''' A constructor that reads this same property throws InvalidOperationException from
            ''' Create__Instance__. A constructor may still read the properties of other window
            ''' types.
            ''' </summary>
            Public Property Window_IncompleteMSTCommands() As Window_IncompleteMSTCommands
                Get
                    m_Window_IncompleteMSTCommands = Create__Instance__(m_Window_IncompleteMSTCommands)
                    Return m_Window_IncompleteMSTCommands
                End Get
                Set(ByVal value As Window_IncompleteMSTCommands)
                    If value IsNot m_Window_IncompleteMSTCommands Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_IncompleteMSTCommands)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_IncompleteMSTCommands As Window_IncompleteMSTCommands
            Public Property Window_IncompleteOPRCommands() As Window_IncompleteOPRCommands
                Get
                    m_Window_IncompleteOPRCommands = Create__Instance__(m_Window_IncompleteOPRCommands)
                    Return m_Window_IncompleteOPRCommands
                End Get
                Set(ByVal value As Window_IncompleteOPRCommands)
                    If value IsNot m_Window_IncompleteOPRCommands Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_IncompleteOPRCommands)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_IncompleteOPRCommands As Window_IncompleteOPRCommands
            ''' <summary>
            ''' Setting this property to a window other than the cached one, including a newly
            ''' constructed Window_LicenseIsMissing, throws ArgumentException. Only Nothing or the
            ''' current instance is accepted.
            ''' </summary>
            Public Property Window_LicenseIsMissing() As Window_LicenseIsMissing
                Get
                    m_Window_LicenseIsMissing = Create__Instance__(m_Window_LicenseIsMissing)
                    Return m_Window_LicenseIsMissing
                End Get
                Set(ByVal value As Window_LicenseIsMissing)
                    If value IsNot m_Window_LicenseIsMissing Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_LicenseIsMissing)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_LicenseIsMissing As Window_LicenseIsMissing
            Public Property Window_MissingReferenceFeatures() As Window_MissingReferenceFeatures
                Get
                    m_Window_MissingReferenceFeatures = Create__Instance__(m_Window_MissingReferenceFeatures)
                    Return m_Window_MissingReferenceFeatures
                End Get
                Set(ByVal value As Window_MissingReferenceFeatures)
                    If value IsNot m_Window_MissingReferenceFeatures Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_MissingReferenceFeatures)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_MissingReferenceFeatures As Window_MissingReferenceFeatures
            Public Property Window_MissingReferenceFeaturesInOPRCommands() As Window_MissingReferenceFeaturesInOPRCommands
                Get
                    m_Window_MissingReferenceFeaturesInOPRCommands = Create__Instance__(m_Window_MissingReferenceFeaturesInOPRCommands)
                    Return m_Window_MissingReferenceFeaturesInOPRCommands
                End Get
                Set(ByVal value As Window_MissingReferenceFeaturesInOPRCommands)
                    If value IsNot m_Window_MissingReferenceFeaturesInOPRCommands Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_MissingReferenceFeaturesInOPRCommands)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_MissingReferenceFeaturesInOPRCommands As Window_MissingReferenceFeaturesInOPRCommands
            ''' <summary>
            ''' If this window's constructor throws, m_Window_OperationWasCancelledDialog stays
            ''' Nothing, and the next read attempts construction again.
            ''' </summary>
            Public Property Window_OperationWasCancelledDialog() As Window_OperationWasCancelledDialog
                Get
                    m_Window_OperationWasCancelledDialog = Create__Instance__(m_Window_OperationWasCancelledDialog)
                    Return m_Window_OperationWasCancelledDialog
                End Get
                Set(ByVal value As Window_OperationWasCancelledDialog)
                    If value IsNot m_Window_OperationWasCancelledDialog Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_OperationWasCancelledDialog)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_OperationWasCancelledDialog As Window_OperationWasCancelledDialog
            ''' <summary>
            ''' Window_PCDCommands is created on first read and reused until the property is set to
            ''' Nothing, as with the properties above.
            ''' </summary>
            Public Property Window_PCDCommands() As Window_PCDCommands
                Get
                    m_Window_PCDCommands = Create__Instance__(m_Window_PCDCommands)
                    Return m_Window_PCDCommands
                End Get
                Set(ByVal value As Window_PCDCommands)
                    If value IsNot m_Window_PCDCommands Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_PCDCommands)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_PCDCommands As Window_PCDCommands
            Public Property Window_ProgressEinlesenPP() As Window_ProgressEinlesenPP
                Get
                    m_Window_ProgressEinlesenPP = Create__Instance__(m_Window_ProgressEinlesenPP)
                    Return m_Window_ProgressEinlesenPP
                End Get
                Set(ByVal value As Window_ProgressEinlesenPP)
                    If value IsNot m_Window_ProgressEinlesenPP Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_ProgressEinlesenPP)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_ProgressEinlesenPP As Window_ProgressEinlesenPP
            ''' <summary>
            ''' After this property is set to Nothing, the next read builds a new
            ''' Window_SelectMeasurementRoutine. Other code that kept a reference to the old window
            ''' still holds that old object.
            ''' </summary>
            Public Property Window_SelectMeasurementRoutine() As Window_SelectMeasurementRoutine
                Get
                    m_Window_SelectMeasurementRoutine = Create__Instance__(m_Window_SelectMeasurementRoutine)
                    Return m_Window_SelectMeasurementRoutine
                End Get
                Set(ByVal value As Window_SelectMeasurementRoutine)
                    If value IsNot m_Window_SelectMeasurementRoutine Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_SelectMeasurementRoutine)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_SelectMeasurementRoutine As Window_SelectMeasurementRoutine
            Public Property Window_TestFunktionsMasse() As Window_TestFunktionsMasse
                Get
                    m_Window_TestFunktionsMasse = Create__Instance__(m_Window_TestFunktionsMasse)
                    Return m_Window_TestFunktionsMasse
                End Get
                Set(ByVal value As Window_TestFunktionsMasse)
                    If value IsNot m_Window_TestFunktionsMasse Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_TestFunktionsMasse)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_TestFunktionsMasse As Window_TestFunktionsMasse
            ''' <summary>
            ''' This is the last window property and follows the same create, cache and
            ''' clear-with-Nothing rules as the others.
            ''' </summary>
            Public Property Window_TestUserControlDistanzen() As Window_TestUserControlDistanzen
                Get
                    m_Window_TestUserControlDistanzen = Create__Instance__(m_Window_TestUserControlDistanzen)
                    Return m_Window_TestUserControlDistanzen
                End Get
                Set(ByVal value As Window_TestUserControlDistanzen)
                    If value IsNot m_Window_TestUserControlDistanzen Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Dispose__Instance__(m_Window_TestUserControlDistanzen)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_Window_TestUserControlDistanzen As Window_TestUserControlDistanzen

        End Class

    End Module

End Namespace

#End If
