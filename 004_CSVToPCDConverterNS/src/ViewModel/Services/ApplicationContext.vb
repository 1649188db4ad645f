' Holds the application's startup directory and its workspace view model in one context object,
' and keeps a single shared instance of that context in a module so other code can reach it
' without passing it around. The directory is fixed when the context is built, while the workspace
' view can be assigned later. Code that reads Current must run after SetCurrent has been called,
' because until then Current returns Nothing.
Imports System.Reflection

Namespace ViewModel.Services

    ''' <summary>
    ''' The directory comes in through the constructor and never changes, whereas WorkspaceView is
    ''' an auto-property that stays Nothing until a caller assigns it, so readers of WorkspaceView
    ''' must allow for that.
    ''' </summary>
    Public NotInheritable Class ApplicationContext
        Implements IApplicationContext

        REM =============================================================================================
        Private ReadOnly _applicationDirectory As IO.DirectoryInfo

        REM =============================================================================================
        Public Sub New(applicationDirectory As IO.DirectoryInfo)
            ' Rejects a Nothing directory up front, so ApplicationDirectory can never return
            ' Nothing once an instance exists.
            ArgumentNullException.ThrowIfNull(applicationDirectory, NameOf(applicationDirectory))
            _applicationDirectory = applicationDirectory
        End Sub

        REM =============================================================================================
        Public ReadOnly Property ApplicationDirectory As IO.DirectoryInfo Implements IApplicationContext.ApplicationDirectory
            Get
                ' Returns the same DirectoryInfo instance given to the constructor on each call.
                Return _applicationDirectory
            End Get
        End Property

        REM =============================================================================================
        Public Property WorkspaceView As ViewModel_Workspace Implements IApplicationContext.WorkspaceView

    End Class

    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================
    REM =============================================================================================

    Public Module ApplicationContextAccessor

        REM =============================================================================================
        Private s_current As IApplicationContext

        REM =============================================================================================
        Public ReadOnly Property Current As IApplicationContext
            Get
                ' Shared by the whole process; it stays Nothing until SetCurrent runs, so callers
                ' that read it too early get Nothing rather than an exception.
                Return s_current
            End Get
        End Property

        REM =============================================================================================
        Public Sub SetCurrent(context As IApplicationContext)
            ' Replaces any earlier context without a check, so the last call wins; passing Nothing
            ' clears it and Current returns Nothing again.
            s_current = context

        End Sub

    End Module

End Namespace
