' Checks module licenses in two ways: it runs an external license reader program and reads its
' exit code, and it loads WaiLicensing.dll from this assembly's folder by reflection and calls its
' shared members by name. LoadAssembly caches the loaded assembly in an instance field, and
' GetWaiLicensingType and GetWaiLicensingoptionType cache the types found in it. Most public
' methods then call the library's Init, then ModuleIsLicensed, GetOptions or GetOptionTypeName.
' ModuleIsLicensedOnLMS, ModuleIsLicensedOnDongle and the two ModuleReadAll methods load the DLL
' again on each call instead of using the cache. Most methods log with Trace, catch exceptions,
' show a WPF message box and return False or Nothing.
Imports System.IO
Imports System.Windows
Imports Microsoft.Win32.SafeHandles
Imports System.Reflection.Assembly
Imports System.Reflection

<Serializable()> Public Class QuavoRioHelper

    Private Const MaxPath As Integer = 260 '.NET framework max path length.

#Region "Members"
    ''' <summary>
    ''' Per-instance reflection cache. LoadAssembly sets the assembly field only when
    ''' WaiLicensing.dll exists. The two type fields are filled on their first successful lookup, so
    ''' later calls skip both the file check and the type search.
    ''' </summary>
    Private _waiLicensingAss As Assembly = Nothing
    Private _waiLicensingType As Type = Nothing
    Private _waiLicensingOptionType As Type = Nothing
#End Region


#Region "Constructor"

    Private Shared _default As QuavoRioHelper = Nothing
    ''' <summary>
    ''' Creates one shared instance on first access and returns that same instance afterwards, so
    ''' callers that use Default also share its cached assembly and types.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As QuavoRioHelper
        Get
            If _default Is Nothing Then
                _default = New QuavoRioHelper()
            End If
            Return _default
        End Get
    End Property

#End Region


#Region "Functions"

    ''' <summary>
    ''' Shared method that needs no instance state. It runs the license reader executable once per
    ''' source, in the chosen order, and returns True as soon as one run exits with code 1. The
    ''' ByRef flag for each source that was queried is set to True or False. A source that is never
    ''' reached keeps whatever value the caller passed in.
    ''' </summary>
    Public Shared Function GetLicenseFromModuleNumber( _
        ByVal _moduleNumber As Integer,
        ByVal _serverName As String,
        ByVal _licenseReaderApp As String,
        ByRef _outIsLicenseOnLMS As Nullable(Of Boolean),
        ByRef _outIsLicenseOnDongle As Nullable(Of Boolean),
        ByVal _enumReadOrder As ENUM_READ_LICENSE) As Boolean

        Dim lRet = False

        Dim lTitle As String = String.Format("{0} - {1}()", "QuavoRioHelper", "GetLicenseFromModuleNumber")

        Try

            Trace.WriteLine(lTitle)

            ' The first command-line argument is the path of the running executable, and the
            ' reader app is looked up in that executable's folder.
            Dim lInoutException As String = Environment.GetCommandLineArgs()(0)
            Dim lInfoException As New System.IO.FileInfo(lInoutException)
            If Not lInfoException.Exists Then
                Trace.WriteLine(String.Format("Current application not found: {0}", lInfoException.FullName))
                Return False
            End If

            ' _licenseReaderApp is joined to the directory with a backslash, so it must be a file
            ' name or a relative path, for example "Reader.exe".
            Dim lInfoInoutApp As New System.IO.FileInfo(lInfoException.DirectoryName & "\" & _licenseReaderApp)
            If Not lInfoInoutApp.Exists Then
                Trace.WriteLine(String.Format("License reader app not found: {0}", lInfoInoutApp.FullName))
                Return False
            End If

            Trace.WriteLine(String.Format("License reader application found: {0}", lInfoInoutApp.FullName))

            ' One Process object and one ProcessStartInfo are reused for both runs. Only the
            ' Arguments string changes between runs.
            Dim lProcess As New Process()
            Dim lProcessStartInfo = New ProcessStartInfo() With {.FileName = lInfoInoutApp.FullName}

            ' LMS is queried first unless DONGLE is requested. Any other enum value also gives the
            ' LMS-then-DONGLE order.
            Dim lOrder As ENUM_READ_LICENSE() = {ENUM_READ_LICENSE.LMS, ENUM_READ_LICENSE.DONGLE}
            If _enumReadOrder = ENUM_READ_LICENSE.DONGLE Then
                lOrder = {ENUM_READ_LICENSE.DONGLE, ENUM_READ_LICENSE.LMS}
            End If

            For Each key In lOrder.ToList()
                lProcess.StartInfo = lProcessStartInfo

                ' Example: module 12, key LMS and server "srv1" produce "MODULE=12 ORDER=LMS
                ' SERVERNAME=srv1". The enum is formatted by its member name.
                lProcessStartInfo.Arguments = String.Format("MODULE={0} ORDER={1} SERVERNAME={2}", _moduleNumber, key, _serverName)
                lProcess.Start()
                ' Waits at most 60000 ms. If the reader is still running after that, reading
                ' ExitCode throws InvalidOperationException, and the catch below shows it and
                ' returns False.
                lProcess.WaitForExit(60000)

                Trace.WriteLine(String.Format("Arguments: {0}", lProcessStartInfo.Arguments))

                Select Case key
                    Case ENUM_READ_LICENSE.LMS
                        ' The flag is set to False before the exit code is checked, so a queried
                        ' source always ends as True or False, never Nothing.
                        _outIsLicenseOnLMS = False
                        If lProcess.ExitCode = 1 Then
                            _outIsLicenseOnLMS = True
                            Trace.WriteLine(String.Format("IsLicenseOnLMS: {0}", _outIsLicenseOnLMS))
                            Return True
                        End If
                        Trace.WriteLine(String.Format("IsLicenseOnLMS: {0}", _outIsLicenseOnLMS))

                    Case ENUM_READ_LICENSE.DONGLE
                        _outIsLicenseOnDongle = False
                        If lProcess.ExitCode = 1 Then
                            _outIsLicenseOnDongle = True
                            Trace.WriteLine(String.Format("IsLicenseOnDongle: {0}", _outIsLicenseOnDongle))
                            Return True
                        End If
                        Trace.WriteLine(String.Format("IsLicenseOnDongle: {0}", _outIsLicenseOnDongle))

                End Select
            Next

            ' This is reached only when both runs exit with a code other than 1. Both out flags
            ' are then False.
            Return lRet

        Catch ex As Exception
            ' Any failure, such as a reader that cannot be started, is shown to the user, and the
            ' method falls through to return False.
            MessageBox.Show(ex.Message, lTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return lRet
    End Function

    ''' <summary>
    ''' Returns the cached WaiLicensing.LicenseOption type and loads the assembly on first use.
    ''' GetOptions needs this type to build a list the library can fill.
    ''' </summary>
    Private Function GetWaiLicensingoptionType() As Type

        Dim lReturn As Type = Nothing
        Dim ltitle As String = String.Format("{0} - {1}", "QuavoRioHelper", "GetWaiLicensingoptionType")

        Try
            Trace.WriteLine("WaiLicensingHelper - GetWaiLicensingoptionType()")
            ' If the type was found before, neither the assembly nor the type is looked up again.
            If _waiLicensingOptionType Is Nothing Then
                If Not LoadAssembly() Then Return Nothing

                If _waiLicensingAss IsNot Nothing Then

                    Trace.WriteLine("WaiLicensingHelper - GetWaiLicensingoptionType() _waiLicensingAss IsNot Nothing")

                    ' Assembly.GetType returns Nothing when the name is not found. The field then
                    ' stays Nothing, so the next call searches again.
                    _waiLicensingOptionType = _waiLicensingAss.GetType("WaiLicensing.LicenseOption")

                    If _waiLicensingOptionType Is Nothing Then
                        Trace.WriteLine("WaiLicensingHelper - GetWaiLicensingoptionType() _waiLicensingOptionType Is Nothing")
                    End If

                End If
            End If

            lReturn = _waiLicensingOptionType

        Catch ex As Exception
            MessageBox.Show(ex.Message, ltitle, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return lReturn

    End Function
    ''' <summary>
    ''' Returns the cached WaiLicensing.WaiLicense type, which every reflected call on the library
    ''' goes through, and loads the assembly first if needed.
    ''' </summary>
    Private Function GetWaiLicensingType() As Type

        Dim lReturn As Type = Nothing

        Try
            Trace.WriteLine(String.Format("{0} - {1}", "QuavoRioHelper", "GetWaiLicensingType"))
            If _waiLicensingType Is Nothing Then
                If Not LoadAssembly() Then
                    Trace.WriteLine(String.Format("{0} - {1} LoadAssembly is False", "QuavoRioHelper", "GetWaiLicensingType"))
                    Return Nothing

                End If


                ' LoadAssembly can return True without loading anything when the DLL is missing.
                ' In that case, or when the type is not found, the next two lines throw. The catch
                ' then shows a message and returns Nothing, and the field is left unset.
                _waiLicensingType = _waiLicensingAss.GetType("WaiLicensing.WaiLicense")
                Trace.WriteLine(String.Format("{0} - {1} {2}: {3}", "QuavoRioHelper", "GetWaiLicensingType", "_waiLicensingType", _waiLicensingType.ToString))
            End If

            lReturn = _waiLicensingType

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetWaiLicensingType", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return lReturn

    End Function

    ''' <summary>
    ''' Loads WaiLicensing.dll once per instance from the folder of the assembly that holds this
    ''' code. It returns False only when this assembly has no file location or when loading throws.
    ''' </summary>
    Private Function LoadAssembly() As Boolean

        Dim lAssemblyFullname As String = String.Empty
        Dim lReturn As Boolean = False

        Dim lExecutingAssemblyLocation As String = String.Empty

        Try
            If _waiLicensingAss Is Nothing Then

                Trace.WriteLine(String.Format("{0} - {1}", "QuavoRioHelper", "LoadAssembly"))
                Trace.WriteLine(String.Format("{0} - {1} _waiLicensingAss Is Nothing", "QuavoRioHelper", "LoadAssembly"))

                Dim lAssemblyLocation As String = GetAssembly(Me.GetType()).Location
                Trace.WriteLine(String.Format("{0} - {1} AssemblyLocation: {2}", "QuavoRioHelper", "LoadAssembly", lAssemblyLocation))

                ' Location is an empty string for an assembly loaded from bytes rather than from a
                ' file. No folder can be derived in that case.
                If String.IsNullOrEmpty(lAssemblyLocation) Then Return False

                lExecutingAssemblyLocation = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
                Trace.WriteLine(String.Format("{0} - {1} {2}: {3}", "QuavoRioHelper", "LoadAssembly", "ExecutingAssemblyLocation", lExecutingAssemblyLocation))

                ' Example: if the executing assembly's folder is D:\App, this gives
                ' D:\App\WaiLicensing.dll.
                lAssemblyFullname = lExecutingAssemblyLocation & "\WaiLicensing.dll"

                If System.IO.File.Exists(lAssemblyFullname) Then
                    Trace.WriteLine(String.Format("{0} - {1} AssemblyFullname: {2}", "QuavoRioHelper", "LoadAssembly", lAssemblyFullname))
                    ' LoadFile is a shared Assembly method, so calling it through this assembly's
                    ' instance loads the file by absolute path.
                    _waiLicensingAss = GetAssembly(Me.GetType()).LoadFile(lAssemblyFullname)

                    Dim lMyAssemblyVersion As Version = _waiLicensingAss.GetName().Version
                    Trace.WriteLine(String.Format("{0} - {1} AssemblyVersion: {2}", "QuavoRioHelper", "LoadAssembly", lMyAssemblyVersion))

                End If

                Trace.WriteLine(String.Format("{0} - {1} All done", "QuavoRioHelper", "LoadAssembly"))

            End If

            ' True here means no exception occurred. It holds even when the DLL was absent, in
            ' which case _waiLicensingAss is still Nothing.
            lReturn = True

        Catch ex As Exception

            Trace.WriteLine(String.Format("{0} - {1} Exception: {2}", "QuavoRioHelper", "LoadAssembly", ex.Message))

            MessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & lAssemblyFullname,
                            "WaiLicensingHelper - LoadAssembly()", MessageBoxButton.OK, MessageBoxImage.Exclamation)

        End Try

        Return lReturn

    End Function
    ''' <summary>
    ''' Same folder and file lookup as LoadAssembly, but it uses LoadFrom, caches nothing and
    ''' returns the assembly itself. It returns Nothing when the location is empty, when the file is
    ''' absent or when loading throws.
    ''' </summary>
    Private Function LoadAssemblyNeu() As Assembly

        Dim lAssemblyFullname As String = String.Empty
        Dim lReturn As Assembly = Nothing

        Dim lExecutingAssemblyLocation As String = String.Empty

        Try

            Trace.WriteLine(String.Format("{0} - {1}", "QuavoRioHelper", "LoadAssembly"))
            Trace.WriteLine(String.Format("{0} - {1} _waiLicensingAss Is Nothing", "QuavoRioHelper", "LoadAssemblyNeu"))

            Dim lAssemblyLocation As String = GetAssembly(Me.GetType()).Location
            Trace.WriteLine(String.Format("{0} - {1} AssemblyLocation: {2}", "QuavoRioHelper", "LoadAssemblyNeu", lAssemblyLocation))

            If String.IsNullOrEmpty(lAssemblyLocation) Then Return Nothing

            lExecutingAssemblyLocation = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Trace.WriteLine(String.Format("{0} - {1} {2}: {3}", "QuavoRioHelper", "LoadAssemblyNeu", "ExecutingAssemblyLocation", lExecutingAssemblyLocation))

            lAssemblyFullname = lExecutingAssemblyLocation & "\WaiLicensing.dll"

            If System.IO.File.Exists(lAssemblyFullname) Then
                Trace.WriteLine(String.Format("{0} - {1} AssemblyFullname: {2}", "QuavoRioHelper", "LoadAssemblyNeu", lAssemblyFullname))
                lReturn = Assembly.LoadFrom(lAssemblyFullname)

                Dim lMyAssemblyVersion As Version = lReturn.GetName().Version
                Trace.WriteLine(String.Format("{0} - {1} AssemblyVersion: {2}", "QuavoRioHelper", "LoadAssemblyNeu", lMyAssemblyVersion))
            End If

            Trace.WriteLine(String.Format("{0} - {1} All done", "QuavoRioHelper", "LoadAssemblyNeu"))


        Catch ex As Exception

            Trace.WriteLine(String.Format("{0} - {1} Exception: {2}", "QuavoRioHelper", "LoadAssemblyNeu", ex.Message))

            MessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & lAssemblyFullname,
                            "WaiLicensingHelper - LoadAssembly()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        ' Callers use this result directly. A Nothing result makes their next GetType call throw
        ' into their own catch.
        Return lReturn

    End Function


    ''' <summary>
    ''' Try to init waiLicensing
    ''' </summary>
    Public Sub InitHasp()

        ' Calls the library's shared Init with False and Nothing. Per the existing comments, False
        ' means the servers are not asked. Any failure is only traced or shown, and nothing is
        ' returned.
        Try
            Trace.WriteLine(String.Format("{0} - {1}", "QuavoRioHelper", "InitHasp"))
            If Not LoadAssembly() Then

                Trace.WriteLine(String.Format("{0} - {1} LoadAssembly() is False", "QuavoRioHelper", "InitHasp"))
                Return
            End If

            Dim lWaiLicensingType As Type = GetWaiLicensingType()
            If lWaiLicensingType Is Nothing Then

                Trace.WriteLine(String.Format("{0} - {1} WaiLicensingType Is Nothing", "QuavoRioHelper", "InitHasp"))
                Return

            End If
            'Check to se if any dongle is present
            Dim args(1) As Object
            args(0) = False  'True = ask each server if the module is licensed at server

            Trace.WriteLine(String.Format("{0} - {1} args(0) = {2}", "QuavoRioHelper", "InitHasp", args(0)))

            ' The target is Nothing, so Init is invoked as a shared member. args has two slots,
            ' and the second is left Nothing here.
            lWaiLicensingType.InvokeMember( _
                    "Init", System.Reflection.BindingFlags.InvokeMethod, _
                    Nothing, Nothing, args)

            Trace.WriteLine(String.Format("{0} - {1} All done", "QuavoRioHelper", "InitHasp"))

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Init", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Try to init waiLicensing
    ''' </summary>
    Public Sub InitLMS(ByVal serverNames As String)

        ' Same as InitHasp, except that Init gets True and the caller's server names string, which
        ' is passed through unchanged.
        Dim strTitle As String = String.Format("{0} - {1}", "QuavoRioHelper", "InitLMS")
        Try
            Trace.WriteLine(strTitle)

            If Not LoadAssembly() Then Return

            Dim lWaiLicensingType As Type = GetWaiLicensingType()
            If lWaiLicensingType Is Nothing Then Return

            Trace.WriteLine(String.Format("{0} - {1} WaiLicensingType.Assembly.CodeBase = {2}", "QuavoRioHelper", "InitLMS", lWaiLicensingType.Assembly.CodeBase))

            'Check to se if any dongle is present
            Dim args(1) As Object
            args(0) = True  'True = ask each server if the module is licensed at server
            args(1) = serverNames
            Trace.WriteLine(String.Format("{0} - {1} args(0) = {2}", "QuavoRioHelper", "InitLMS", args(0)))
            Trace.WriteLine(String.Format("{0} - {1} args(1) = {2}", "QuavoRioHelper", "InitLMS", args(1)))

            ' Init receives (True, serverNames). Nothing here splits or checks the server string.
            lWaiLicensingType.InvokeMember( _
                    "Init", System.Reflection.BindingFlags.InvokeMethod, _
                    Nothing, Nothing, args)

            Trace.WriteLine(String.Format("{0} - {1} All done", "QuavoRioHelper", "InitLMS"))

        Catch ex As Exception
            MessageBox.Show(ex.Message, strTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Check if module is lisenced.
    ''' </summary>
    Public Function ModuleIsLicensed( _
        ByVal intModuleNumber As Integer,
        ByVal moduleParam As Integer) As Boolean

        ' Asks the cached library type whether a module is licensed. It does not call Init itself,
        ' unlike ModuleIsLicensedOnLMS and ModuleIsLicensedOnDongle. Any failure gives False.
        Try
            If Not LoadAssembly() Then Return False

            Dim lWaiLicensingType As Type = GetWaiLicensingType()
            If lWaiLicensingType Is Nothing Then Return False

            ' GetMethod by name alone throws AmbiguousMatchException if the type has overloads of
            ' that name. The catch then turns this into False.
            Dim method As MethodInfo = lWaiLicensingType.GetMethod("ModuleIsLicensed")
            If Not method Is Nothing Then

                ' ModuleIsLicensed is invoked as shared with (module number, parameter), and its
                ' result is converted with CBool.
                Dim retVal As Boolean = CBool(method.Invoke(Nothing, New Object() {intModuleNumber, moduleParam}))

                Trace.WriteLine(String.Format("{0} - {1} ModuleIsLicensed({2}) = {3}", "QuavoRioHelper", "ModuleIsLicensed", intModuleNumber, retVal))

                Return retVal

            End If

            Return False

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ModuleIsLicensed", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Self-contained check: it loads the DLL by path, calls Init(True, serverNames), then calls
    ''' ModuleIsLicensed. It does not use or fill the instance cache.
    ''' </summary>
    Public Function ModuleIsLicensedOnLMS( _
        ByVal _ModuleNumber As ENUM_MODULE_NUMBER,
        ByVal moduleParam As Integer,
        ByVal serverNames As String) As Boolean

        Dim lTitle As String = String.Format("{0} - {1}", "QuavoRioHelper", "ModuleIsLicensedOnLMS")

        ' Assigning to the function name sets the return value. Early Return False exits and
        ' exceptions therefore still yield False.
        ModuleIsLicensedOnLMS = False
        Try
            Dim lExecutingAssemblyLocation As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Trace.WriteLine(String.Format("{0} {1}: {2}", lTitle, "ExecutingAssemblyLocation", lExecutingAssemblyLocation))

            ' Assembly.LoadFile throws when the file is missing rather than returning Nothing, so
            ' that case ends in the catch.
            Dim lAssembly = System.Reflection.Assembly.LoadFile( _
                    lExecutingAssemblyLocation + "\WaiLicensing.dll")

            If lAssembly Is Nothing Then Return False

            Dim lWaiLicensingType As Type = lAssembly.GetType("WaiLicensing.WaiLicense")

            If lWaiLicensingType Is Nothing Then Return False

            Dim args(1) As Object

            ''If the app is on line with dongle attached
            ''then the dongle have the prio 
            ''with false on connected app prio is both dongle and LMS
            ''otherwise only once for dongle or as fallback LMS! 
            args(0) = True  'True = ask each server if the module is licensed at server
            args(1) = serverNames

            Trace.WriteLine(String.Format("{0} args(0) = {1}", lTitle, args(0)))
            Trace.WriteLine(String.Format("{0} args(1) = {1}", lTitle, args(1)))

            lWaiLicensingType.InvokeMember(
                    "Init", System.Reflection.BindingFlags.InvokeMethod,
                    Nothing, Nothing, args)

            Trace.WriteLine(String.Format("{0} Init done", lTitle))

            'check the license and show the result
            Dim method As MethodInfo = lWaiLicensingType.GetMethod("ModuleIsLicensed")
            If Not method Is Nothing Then
                ' The enum module number is passed boxed as the enum type. The library's parameter
                ' must accept that for the call to bind.
                Dim isLicensed As Boolean = CBool(method.Invoke(Nothing, New Object() {_ModuleNumber, moduleParam}))
                Trace.WriteLine(String.Format("{0} {1} ({2}) = {3}", lTitle, "IsLicensed", _ModuleNumber, isLicensed))
                ModuleIsLicensedOnLMS = isLicensed
            End If

            ' Forces a full collection, waits for pending finalizers, then collects again so
            ' objects freed by those finalizers are also reclaimed before returning.
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            System.GC.Collect()

            Trace.WriteLine(String.Format("{0} All done", lTitle))

        Catch ex As Exception
            MessageBox.Show(ex.Message, lTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Same sequence as ModuleIsLicensedOnLMS, but Init gets False and Nothing, so no server names
    ''' are passed.
    ''' </summary>
    Public Function ModuleIsLicensedOnDongle( _
        ByVal _ModuleNumber As ENUM_MODULE_NUMBER,
        ByVal moduleParam As Integer) As Boolean

        Dim lTitle As String = String.Format("{0} - {1}", "QuavoRioHelper", "ModuleIsLicensedOnDongle")
        ModuleIsLicensedOnDongle = False
        Try
            Dim lExecutingAssemblyLocation As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Trace.WriteLine(String.Format("{0} {1} = {2}", lTitle, "ExecutingAssemblyLocation", lExecutingAssemblyLocation))

            Dim lAssembly = System.Reflection.Assembly.LoadFile( _
                    lExecutingAssemblyLocation + "\WaiLicensing.dll")

            If lAssembly Is Nothing Then Return False

            Dim lWaiLicensingType As Type = lAssembly.GetType("WaiLicensing.WaiLicense")

            If lWaiLicensingType Is Nothing Then Return False

            Dim args(1) As Object

            ''If the app is online with dongle attached
            ''then the dongle has the prio 
            ''with false on connected app prio is both dongle and LMS
            ''otherwise only once for dongle or as fallback LMS!
            args(0) = False
            ' The second Init argument is Nothing, matching InitHasp.
            args(1) = Nothing

            Trace.WriteLine(String.Format("{0} args(0) = {1}", lTitle, args(0)))
            Trace.WriteLine(String.Format("{0} args(1) = {1}", lTitle, args(1)))

            'Initialise the class (it reads the license key code and configures it self 
            'depending on the licensekey code)
            Dim dummyresult = lWaiLicensingType.InvokeMember( _
                    "Init", System.Reflection.BindingFlags.InvokeMethod, _
                    Nothing, Nothing, args)

            Trace.WriteLine(String.Format("{0} Init done", lTitle))

            'if there is no dongle or if it is turned off
            'and lms is on and working, it will check that and returns
            'true if the module is licensed 
            Dim method As MethodInfo = lWaiLicensingType.GetMethod("ModuleIsLicensed")
            If Not method Is Nothing Then

                Dim isLicensed As Boolean = CBool(method.Invoke(Nothing, New Object() {_ModuleNumber, moduleParam}))
                Trace.WriteLine(String.Format("{0} {1}({2}) = {3}", lTitle, "ModuleIsLicensedOnDongle", _ModuleNumber, isLicensed))
                ModuleIsLicensedOnDongle = isLicensed

            End If

            ' Drops the local reference before the forced collections. The loaded assembly itself
            ' stays loaded in the application domain.
            lAssembly = Nothing
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            System.GC.Collect()

            Trace.WriteLine(String.Format("{0} All done", lTitle))

        Catch ex As Exception
            MessageBox.Show(ex.Message, lTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Loads the DLL afresh, calls Init(False, Nothing), traces the HaspIsOk result, then queries
    ''' ModuleIsLicensed for module numbers 0 through 200 with the given parameter. intModuleNumber
    ''' is not read. Any failure returns Nothing.
    ''' </summary>
    Public Function ModuleReadAllMethodsFromDongle(ByVal intModuleNumber As Integer, moduleParam As Integer) As Dictionary(Of Integer, Boolean)
        Dim lRet As Dictionary(Of Integer, Boolean) = Nothing

        Try

            ' If LoadAssemblyNeu returns Nothing, the GetType call throws, and the method shows
            ' the error and returns Nothing.
            Dim lAss As Assembly = LoadAssemblyNeu()
            Dim lWaiLicensingType As Type = lAss.GetType("WaiLicensing.WaiLicense")

            Dim lLicMethods As MethodInfo() = lWaiLicensingType.GetMethods()

            'Check to se if any dongle is present
            Dim args(1) As Object
            args(0) = False  'True = ask each server if the module is licensed at server
            args(1) = Nothing

            Trace.WriteLine(String.Format("{0} - {1} args(0) = {2}", "QuavoRioHelper", "ModuleIsLicensedOnDongle", args(0)))
            Trace.WriteLine(String.Format("{0} - {1} args(1) = {2}", "QuavoRioHelper", "ModuleIsLicensedOnDongle", args(1)))


            Dim dummyresult = lWaiLicensingType.InvokeMember( _
                    "Init", System.Reflection.BindingFlags.InvokeMethod, _
                    Nothing, Nothing, args)

            Trace.WriteLine(String.Format("{0} - {1} All done", "QuavoRioHelper", "ModuleIsLicensedOnDongle"))


            ' HaspIsOk is invoked as shared with no arguments, and its result is kept as Object.
            Dim INVmi As MethodInfo = lWaiLicensingType.GetMethod("HaspIsOk")
            Dim lMiInvoke = INVmi.Invoke(Nothing, Nothing)
            Trace.WriteLine(String.Format("{0} - {1} MethodInfoHaspIsOk = {2}", "QuavoRioHelper", "ModuleIsLicensedOnDongle", INVmi.ToString()))

            ' The Object result is compared late-bound. IsDonglePresent is True only for a result
            ' equal to 0, and it is used only for the trace.
            Dim IsDonglePresent = IIf(lMiInvoke = 0, True, False)
            Trace.WriteLine(String.Format("{0} - {1} IsDonglePresent = {2}", "QuavoRioHelper", "ModuleIsLicensedOnDongle", IsDonglePresent))


            Dim method As MethodInfo = lWaiLicensingType.GetMethod("ModuleIsLicensed")

            Dim LicensedModulesList As Dictionary(Of Integer, Boolean) = New Dictionary(Of Integer, Boolean)
            ' The bounds are inclusive, so the dictionary gets 201 entries with keys 0 to 200. A
            ' throw on any module discards the whole partial result.
            For i As Integer = 0 To 200
                Dim isLicensed As Boolean = CBool(method.Invoke(Nothing, New Object() {i, moduleParam}))
                LicensedModulesList.Add(i, isLicensed)
            Next
            lRet = LicensedModulesList

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ModuleReadAllMethodsFromDongle", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return lRet
    End Function

    ''' <summary>
    ''' Returns every public method of WaiLicense, after calling Init(True, "") and tracing the
    ''' HaspIsOk result. The method list is captured before Init runs, so a later failure still
    ''' returns it. intModuleNumber and moduleParam are not read.
    ''' </summary>
    Public Function ModuleReadAllMethodsFromLMS(ByVal intModuleNumber As Integer, moduleParam As Integer) As MethodInfo()

        Dim lRet As MethodInfo() = Nothing
        Try

            Dim lAss As Assembly = LoadAssemblyNeu()
            Dim lWaiLicensingType As Type = lAss.GetType("WaiLicensing.WaiLicense")

            lRet = lWaiLicensingType.GetMethods()

            'Check to se if any dongle is present
            Dim args(1) As Object
            args(0) = True  'True = ask each server if the module is licensed at server
            ' An empty string is passed as the server names, not Nothing as in the dongle
            ' variants.
            args(1) = ""

            Trace.WriteLine(String.Format("{0} - {1} args(0) = {2}", "QuavoRioHelper", "ModuleReadAllMethodsFromLMS", args(0)))
            Trace.WriteLine(String.Format("{0} - {1} args(1) = {2}", "QuavoRioHelper", "ModuleReadAllMethodsFromLMS", args(1)))

            Dim dummyresult = lWaiLicensingType.InvokeMember( _
                    "Init", System.Reflection.BindingFlags.InvokeMethod, _
                    Nothing, Nothing, args)

            Trace.WriteLine(String.Format("{0} - {1} All done", "QuavoRioHelper", "ModuleReadAllMethodsFromLMS"))

            Dim INVmi As MethodInfo = lWaiLicensingType.GetMethod("HaspIsOk")
            Dim lMiInvoke = INVmi.Invoke(Nothing, Nothing)
            Trace.WriteLine(String.Format("{0} - {1} MethodInfoHaspIsOk = {2}", "QuavoRioHelper", "ModuleReadAllMethodsFromLMS", INVmi.ToString()))

            Dim IsDonglePresent = IIf(lMiInvoke = 0, True, False)
            Trace.WriteLine(String.Format("{0} - {1} IsDonglePresent = {2}", "QuavoRioHelper", "ModuleReadAllMethodsFromLMS", IsDonglePresent))

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ModuleReadAllMethodsFromLMS", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return lRet
    End Function

    ''' <summary>
    ''' Fills lo with wrapped license options for a product and option type. The library's
    ''' GetOptions receives a typed list created by reflection. lo is cleared and refilled only when
    ''' that call returns True, and otherwise keeps its contents.
    ''' </summary>
    Public Function GetOptions(pt As Product, ot As OptionType, ByRef lo As List(Of LicenseOptionHelper)) As Boolean
        Try
            If Not LoadAssembly() Then Return False

            Dim lWaiLicensingType As Type = GetWaiLicensingType()
            If lWaiLicensingType Is Nothing Then Return False

            Dim lWaiLicensingOptionType As Type = GetWaiLicensingoptionType()
            If lWaiLicensingOptionType Is Nothing Then Return False

            Dim method As MethodInfo = lWaiLicensingType.GetMethod("GetOptions")
            If Not method Is Nothing Then
                ' First we create a list of license options using reflection. 
                ' Since we don't know the type, we can't explicitely declare the
                ' list, thats why we use the Activator to create a generic object list, 
                ' using the arguments we have.
                Dim argType As Type = lWaiLicensingOptionType
                ' Builds List(Of LicenseOption) at run time from the reflected option type. The
                ' library method needs a list of its own element type, which cannot be named at
                ' compile time here.
                Dim listType As Type = GetType(List(Of )).MakeGenericType(argType)
                Dim ie As IList = TryCast(Activator.CreateInstance(listType), IList)
                ' The list is passed by reference as an object, so items the library adds to it
                ' are visible through ie afterwards.
                Dim result As Boolean = CBool(method.Invoke(Nothing, New Object() {pt, ot, ie}))
                If result Then
                    ' Existing entries are removed only after a successful call. Each new entry
                    ' wraps one library option object.
                    lo.Clear()
                    For Each item As Object In ie
                        lo.Add(New LicenseOptionHelper(item))
                    Next
                    Return True
                End If
            End If
            Return False

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetOptions", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the library's name for an option type, or Nothing when loading fails. If the method
    ''' is not found, Invoke on Nothing throws, and the catch shows the error and also returns
    ''' Nothing.
    ''' </summary>
    Public Function GetOptionTypeName(ot As OptionType) As String
        Try
            If Not LoadAssembly() Then Return Nothing
            Dim lWaiLicensingType As Type = GetWaiLicensingType()
            If lWaiLicensingType Is Nothing Then Return Nothing

            Dim method As MethodInfo = lWaiLicensingType.GetMethod("GetOptionTypeName")
            ' DirectCast requires the reflected result to be a String or Nothing. Any other type
            ' throws into the catch.
            Return DirectCast(method.Invoke(Nothing, New Object() {ot}), String)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetOptionTypeName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return Nothing
        End Try
    End Function

#End Region

End Class
