' Shows Windows open and save dialogs from the API Code Pack and returns the chosen paths as
' FileInfo objects. Each picker applies the shared options (title, default extension and name,
' initial folder), adds filters built by BuildFilters, shows the dialog modally and disposes it
' afterwards. Cancelling yields Nothing for a single pick and an empty list for a multiple pick.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports Microsoft.WindowsAPICodePack.Dialogs

Namespace ViewModel.Services

''' <summary>
''' Implementation of <see cref="IFileDialogService"/> based on
''' <c>Microsoft.WindowsAPICodePack.Dialogs</c>.
''' </summary>
Public NotInheritable Class CommonFileDialogService
    Implements IFileDialogService

    Public Function PickOpenFile(options As FileDialogOptions) As FileInfo Implements IFileDialogService.PickOpenFile

        ArgumentNullException.ThrowIfNull(options, "options")

        Using Dialog = New CommonOpenFileDialog()

            ApplyCommonOptions(Dialog, options)
            Dialog.EnsureFileExists = options.EnsureFileExists
            Dialog.ShowPlacesList = True

            ApplyFilters(Dialog, options)

            If Dialog.ShowDialog() = CommonFileDialogResult.Ok Then
                Return New FileInfo(Dialog.FileName)
            End If
        End Using

        Return Nothing

    End Function

    Public Function PickOpenFiles(options As FileDialogOptions) As IReadOnlyList(Of FileInfo) Implements IFileDialogService.PickOpenFiles

        ArgumentNullException.ThrowIfNull(options, "options")

        Using Dialog = New CommonOpenFileDialog()
            ApplyCommonOptions(Dialog, options)
            Dialog.EnsureFileExists = options.EnsureFileExists
            Dialog.ShowPlacesList = True
            ' Multiselect comes from the options; when it is False, a confirmed pick still returns
            ' a one-element list.
            Dialog.Multiselect = options.Multiselect

            ApplyFilters(Dialog, options)

            If Dialog.ShowDialog() = CommonFileDialogResult.Ok Then
                ' Empty paths are skipped, and ToList materializes the list while the dialog is
                ' still alive, before Using disposes it.
                Return Dialog.FileNames _
                    .Where(Function(p) Not String.IsNullOrEmpty(p)) _
                    .Select(Function(p) New FileInfo(p)) _
                    .ToList()
            End If
        End Using

        ' An empty array rather than Nothing lets callers enumerate a cancelled result without a
        ' null check.
        Return Array.Empty(Of FileInfo)()

    End Function

    Public Function PickSaveFile(options As FileDialogOptions) As FileInfo Implements IFileDialogService.PickSaveFile

        ArgumentNullException.ThrowIfNull(options, "options")

        Using Dialog = New CommonSaveFileDialog()

            ApplyCommonOptions(Dialog, options)
            Dialog.ShowPlacesList = True

            ApplyFilters(Dialog, options)

            If Dialog.ShowDialog() = CommonFileDialogResult.Ok Then
                Return New FileInfo(Dialog.FileName)
            End If
        End Using

        Return Nothing

    End Function

    ''' <summary>
    ''' Empty strings and a null folder leave the dialog's own defaults in place.
    ''' </summary>
    Private Shared Sub ApplyCommonOptions(dlg As CommonFileDialog, options As FileDialogOptions)
        If Not String.IsNullOrEmpty(options.Title) Then
            dlg.Title = options.Title
        End If
        If Not String.IsNullOrEmpty(options.DefaultExtension) Then
            dlg.DefaultExtension = options.DefaultExtension
        End If
        If Not String.IsNullOrEmpty(options.DefaultFileName) Then
            dlg.DefaultFileName = options.DefaultFileName
        End If
        If options.InitialDirectory IsNot Nothing Then
            dlg.InitialDirectory = options.InitialDirectory.FullName
        End If
    End Sub

    Private Shared Sub ApplyFilters(dlg As CommonFileDialog, options As FileDialogOptions)


        For Each entry In BuildFilters(options)
            dlg.Filters.Add(New CommonFileDialogFilter(
                entry.DisplayName,
                entry.Pattern))
        Next
    End Sub

    ''' <summary>
    ''' Converts <see cref="FileDialogOptions.LegacyFilter"/> into a list of filter entries.
    ''' </summary>
    Public Shared Function BuildFilters(options As FileDialogOptions) As IReadOnlyList(Of FileDialogFilterEntry)
        ArgumentNullException.ThrowIfNull(options, "options")

        Dim Result = New List(Of FileDialogFilterEntry)()

        ' A non-empty LegacyFilter takes precedence, and FilterPattern and FilterDisplayName are
        ' then ignored.
        If Not String.IsNullOrEmpty(options.LegacyFilter) Then
            Dim Tokens = options.LegacyFilter.Split("|"c)
            ' Tokens are read as name|pattern pairs. For example, "CSV|*.csv|All|*.*" yields (CSV,
            ' *.csv) and (All, *.*). A trailing lone name or an empty pattern is skipped, and an
            ' empty name falls back to the pattern.
            For I As Integer = 0 To Tokens.Length - 1 Step 2
                Dim DisplayName = Tokens(I)
                Dim Pattern = If(I + 1 < Tokens.Length, Tokens(I + 1), Nothing)
                If Not String.IsNullOrEmpty(Pattern) Then
                    Result.Add(New FileDialogFilterEntry(
                        If(String.IsNullOrEmpty(DisplayName), Pattern, DisplayName),
                        Pattern))
                End If
            Next

        ElseIf Not String.IsNullOrEmpty(options.FilterPattern) Then
            ' Only a null FilterDisplayName falls back to the pattern; an empty one is kept as is.
            Result.Add(New FileDialogFilterEntry(
                If(options.FilterDisplayName, options.FilterPattern),
                options.FilterPattern))
        End If

        Return Result
    End Function

End Class

End Namespace
