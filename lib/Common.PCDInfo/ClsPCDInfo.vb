Imports System.Configuration
Imports System.Diagnostics
Imports System.IO
Imports Microsoft.Win32
Imports Common.CommonEnumerations

Namespace Common.PCDInfo

    ''' <summary>
    ''' Facts about the installed CMM host program: its executable, its file version and the settings
    ''' of the current user, plus the licensing settings of the converter.
    ''' </summary>
    Public Class ClsPCDInfo

        ''' <summary>The host last described by its executable (the one the converter connected to); none before that.</summary>
        Public Sub New()
            Me.New(s_LastPcdFullName)
        End Sub

        ''' <param name="_PcdFullName">Full path of the host executable (the host's Application.FullName).</param>
        Public Sub New(_PcdFullName As String)
            PcdFullName = _PcdFullName
            If Not String.IsNullOrEmpty(_PcdFullName) AndAlso File.Exists(_PcdFullName) Then
                PcdFileVersionInfo = FileVersionInfo.GetVersionInfo(_PcdFullName)
                s_LastPcdFullName = _PcdFullName
            End If
        End Sub

        Private Shared s_LastPcdFullName As String = String.Empty

        Public ReadOnly Property PcdFullName As String = String.Empty

        ''' <summary>The file version of the host executable; Nothing when it is not known.</summary>
        Public ReadOnly Property PcdFileVersionInfo As FileVersionInfo

        Public Property Licensing As ClsLizensing

        ''' <summary>The host's file version as text (e.g. "2023.1.0.0"); empty when it is not known.</summary>
        Public Shared Widening Operator CType(_Info As ClsPCDInfo) As String
            Return If(_Info?.PcdFileVersionInfo?.FileVersion, String.Empty)
        End Operator

        ''' <summary>
        ''' The registry key of the current user's settings of this host version:
        ''' Software\&lt;company&gt;\&lt;product&gt;\&lt;major&gt;.&lt;minor&gt;; empty when the version is not known.
        ''' </summary>
        Public ReadOnly Property CurrentUserSettingsKey As String
            Get
                If PcdFileVersionInfo Is Nothing Then Return String.Empty
                Return String.Join("\", "Software", PcdFileVersionInfo.CompanyName, PcdFileVersionInfo.ProductName,
                                   $"{PcdFileVersionInfo.FileMajorPart}.{PcdFileVersionInfo.FileMinorPart}")
            End Get
        End Property

        ''' <summary>A setting of the current user (section = registry sub key, key = value name); empty when it is not set.</summary>
        Public Function GetCurrentUserSetting(_Section As String, _Key As String) As String
            If String.IsNullOrEmpty(CurrentUserSettingsKey) Then Return String.Empty
            Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(CurrentUserSettingsKey & "\" & _Section)
                If k Is Nothing Then Return String.Empty
                Return If(k.GetValue(_Key)?.ToString(), String.Empty)
            End Using
        End Function

        ''' <summary>The path of a special folder of Windows.</summary>
        Public Shared Function GetSpecialFolder(_Folder As ENUM_SPECIAL_FOLDER) As String
            Select Case _Folder
                Case ENUM_SPECIAL_FOLDER.ENUM_CSIDL_COMMON_DOCUMENTS
                    Return Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
            End Select
            Return String.Empty
        End Function

    End Class

    ''' <summary>
    ''' The licensing settings of the converter, read from the appSettings of the App.config:
    ''' "Licensing.LmsLicenseServers" (names of the licence servers, default none) and
    ''' "Licensing.UseHullLicensing" (true/false, default false). They only say where to ask; the
    ''' licence itself is checked elsewhere.
    ''' </summary>
    Public Class ClsLizensing

        Public Const KeyLmsLicenseServers As String = "Licensing.LmsLicenseServers"
        Public Const KeyUseHullLicensing As String = "Licensing.UseHullLicensing"

        Public Sub New(_PCDInfo As ClsPCDInfo)
            PCDInfo = _PCDInfo
            LmsLicenseServers = If(ConfigurationManager.AppSettings(KeyLmsLicenseServers), String.Empty).Trim()
            Dim useHull As Boolean
            UseHullLicensing = Boolean.TryParse(ConfigurationManager.AppSettings(KeyUseHullLicensing), useHull) AndAlso useHull
        End Sub

        Public ReadOnly Property PCDInfo As ClsPCDInfo
        Public ReadOnly Property LmsLicenseServers As String
        Public ReadOnly Property UseHullLicensing As Boolean

    End Class

End Namespace
