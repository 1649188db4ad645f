Imports System.ComponentModel
Imports Common.BasisKlassen
Imports PCDLRN

Namespace Common.IXVIVANExportIpp

    ''' <summary>
    ''' The IXVIVAN IPP file kept in a part program: its header as the comment right behind the label
    ''' IXVIVANIPP_HEADER, and the CSV file as the comment right behind the label IXVIVANIPP_CSVFILE (first
    ''' line the file's full name, then its lines). What is not there stays Nothing.
    ''' </summary>
    Public Class ClsImportIXVIVANIppCSVFileFromComment

        Public Enum ENUM_READ_WHAT
            Header
            CSVFile
            Both
        End Enum

        Public Const IXVIVANIppHeaderLabel As String = "IXVIVANIPP_HEADER"
        Public Const IXVIVANImbeddedIppCSVFileLabel As String = "IXVIVANIPP_CSVFILE"

        ''' <param name="_Worker">Gets the progress (0, 50, 100) when it reports progress; may be Nothing.</param>
        Public Sub New(_PP As PartProgram, _ReadWhat As ENUM_READ_WHAT, _Worker As BackgroundWorker)
            Dim cmds = _PP?.Commands
            Report(_Worker, 0)
            If _ReadWhat <> ENUM_READ_WHAT.CSVFile Then HeaderLines = ReadCommentBehindLabel(cmds, IXVIVANIppHeaderLabel)
            Report(_Worker, 50)
            If _ReadWhat <> ENUM_READ_WHAT.Header Then
                Dim lines = ReadCommentBehindLabel(cmds, IXVIVANImbeddedIppCSVFileLabel)
                If lines IsNot Nothing AndAlso lines.Count > 0 Then
                    FullFileName = lines(0)
                    CSVFileLines = lines.Skip(1).ToList()
                End If
            End If
            Report(_Worker, 100)
        End Sub

        Public ReadOnly Property HeaderLines As List(Of String)
        Public ReadOnly Property FullFileName As String
        Public ReadOnly Property CSVFileLines As List(Of String)

        Private Shared Sub Report(_Worker As BackgroundWorker, _Percent As Integer)
            If _Worker IsNot Nothing AndAlso _Worker.WorkerReportsProgress Then _Worker.ReportProgress(_Percent)
        End Sub

        ''' <summary>The lines of the comment right behind the label command; Nothing when either is missing.</summary>
        Public Shared Function ReadCommentBehindLabel(_Cmds As Commands, _Label As String) As List(Of String)
            Dim cmd = _Cmds?.Item(_Label)
            If cmd Is Nothing OrElse Not cmd.Next() OrElse Not cmd.IsComment Then Return Nothing
            Return cmd.CommentCommand.Comment.Split({Environment.NewLine}, StringSplitOptions.None).ToList()
        End Function

    End Class

End Namespace
