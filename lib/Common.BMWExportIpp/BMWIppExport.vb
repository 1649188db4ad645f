Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading
Imports System.Threading.Tasks
Imports Common.BasisKlassen
Imports PCDLRN

Namespace Common.BMWExportIpp

    ''' <summary>
    ''' What a part program for BMW IPP carries: the header (the label BMWIPP_HEADER and the assignments
    ''' BMWIPP_PARTNUMBER and BMWIPP_INSPECTIONCATEGORY) and the IPP CSV file it was made from, kept as a
    ''' comment right behind the label BMWIPP_CSVFILE (first line the file's full name, then its lines).
    ''' The export writes that CSV file again with the actual position and vector of each feature, taken
    ''' from the feature command of the same ID.
    ''' </summary>
    Public Class BMWIppExport

        Public Enum ENUM_ERROR
            NOERROR
            HEADERCOMMENTNOTFOUND
            HEADERCOMMENTLABELNOTFOUND
            HEADERCOMMENTPARTNUMBERNOTFOUND
            HEADERCOMMENTINSPECTIONCATEGORYNOTFOUND
            UNSUPPORTEDFEATURETYPES
            COMMANDNOTFOUNDINTHEPPLIST
            EXCEPTIONTHROWN
        End Enum

        Public Const BMWImbeddedIppCSVFileLabel As String = "BMWIPP_CSVFILE"
        Public Const BMWIppHeaderLabel As String = "BMWIPP_HEADER"
        Public Const BMWIppPartNumberVariable As String = "BMWIPP_PARTNUMBER"
        Public Const BMWIppInspectionCategoryVariable As String = "BMWIPP_INSPECTIONCATEGORY"
        ''' <summary>The feature rows the export can fill with actual values.</summary>
        Public Shared ReadOnly SupportedFeatureTypes As String() = {"PT", "PLN", "CIR", "SLT", "SPH", "CYL"}
        Private Shared ReadOnly RecordTypes As String() = {"VER", "SET", "OPR", "TOL", "TG", "TXT", "MST"}

        Public Property FileName As String
        Public Property PCD As PCDLRN.Application
        Public Property IsProcessHeader As Boolean = True
        ''' <summary>The settings object the caller hands to Init (the program's BMW settings pane), kept as given.</summary>
        Public Property Settings As Object
        Public Property PartNumber As String = String.Empty
        Public Property InspectionCategory As String = String.Empty
        Public ReadOnly Property CSVLinesForExport As New List(Of String)
        Public ReadOnly Property UnsupportedFeatureTypes As New List(Of String)
        Public ReadOnly Property CommandNotPresentInPPList As New List(Of String)

        Public Sub Init(_FileName As String, _PCD As PCDLRN.Application, _IsProcessHeader As Boolean, Optional _Settings As Object = Nothing)
            FileName = _FileName
            PCD = _PCD
            IsProcessHeader = _IsProcessHeader
            Settings = _Settings
        End Sub

        ''' <summary>Reads the header from the program; each missing piece adds its error to <paramref name="_Errors"/>.</summary>
        Public Sub Process_BMWIppHeader(_Cmds As Commands, _Errors As List(Of ENUM_ERROR))
            If _Cmds.Item(BMWIppHeaderLabel) Is Nothing Then _Errors.Add(ENUM_ERROR.HEADERCOMMENTLABELNOTFOUND)
            Dim sPart = AssignedValue(_Cmds, BMWIppPartNumberVariable)
            If sPart Is Nothing Then _Errors.Add(ENUM_ERROR.HEADERCOMMENTPARTNUMBERNOTFOUND) Else PartNumber = sPart
            Dim sCategory = AssignedValue(_Cmds, BMWIppInspectionCategoryVariable)
            If sCategory Is Nothing Then _Errors.Add(ENUM_ERROR.HEADERCOMMENTINSPECTIONCATEGORYNOTFOUND) Else InspectionCategory = sCategory
        End Sub

        ''' <summary>The right side of the first assignment to the variable, without quotes; Nothing when there is none.</summary>
        Public Shared Function AssignedValue(_Cmds As Commands, _Variable As String) As String
            For Each cmd As Command In _Cmds
                If cmd.Type = OBTYPE.OBTYPE_ASSIGNMENT AndAlso String.Equals(cmd.FlowControlCommand.GetLeftSideOfExpression(), _Variable, StringComparison.OrdinalIgnoreCase) Then
                    Return cmd.FlowControlCommand.GetRightSideOfExpression().Trim().Trim("'"c, """"c)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Builds CSVLinesForExport from the active program; the result lists the problems found (NOERROR alone when none).</summary>
        Public Function ExportToBMWIppAsync(_Progress As IProgress(Of ClsStatusBarInfo), _CancellationToken As CancellationToken, Optional _WrappedPPs As Object = Nothing) As Task(Of List(Of ENUM_ERROR))
            Return Task.FromResult(Export(_Progress, _CancellationToken))
        End Function

        Private Function Export(_Progress As IProgress(Of ClsStatusBarInfo), _CancellationToken As CancellationToken) As List(Of ENUM_ERROR)
            Dim errors As New List(Of ENUM_ERROR)
            CSVLinesForExport.Clear() : UnsupportedFeatureTypes.Clear() : CommandNotPresentInPPList.Clear()
            Try
                Dim cmds = PCD.ActivePartProgram.Commands
                If IsProcessHeader Then Process_BMWIppHeader(cmds, errors)
                Dim embedded As New ClsImportBMWIppCSVFileFromComment(PCD.ActivePartProgram)
                If embedded.CSVFileLines Is Nothing Then
                    errors.Add(ENUM_ERROR.HEADERCOMMENTNOTFOUND)
                    Return errors
                End If
                Dim info As ClsStatusBarInfo = If(_Progress Is Nothing, Nothing, New ClsStatusBarInfo(embedded.CSVFileLines.Count))
                For n As Integer = 0 To embedded.CSVFileLines.Count - 1
                    _CancellationToken.ThrowIfCancellationRequested()
                    CSVLinesForExport.Add(ExportLine(embedded.CSVFileLines(n), cmds))
                    info?.ReportProgressAbsoluteInUpdateInterval(_Progress, n + 1, embedded.CSVFileLines.Count)
                Next
                If UnsupportedFeatureTypes.Count > 0 Then errors.Add(ENUM_ERROR.UNSUPPORTEDFEATURETYPES)
                If CommandNotPresentInPPList.Count > 0 Then errors.Add(ENUM_ERROR.COMMANDNOTFOUNDINTHEPPLIST)
            Catch ex As OperationCanceledException
                Throw
            Catch ex As Exception
                Trace.WriteLine($"BMWIppExport - Export: {ex.Message}")
                errors.Add(ENUM_ERROR.EXCEPTIONTHROWN)
            End Try
            If errors.Count = 0 Then errors.Add(ENUM_ERROR.NOERROR)
            Return errors
        End Function

        ''' <summary>A feature row with X..K replaced by the actual values; every other line as it is.</summary>
        Private Function ExportLine(_Line As String, _Cmds As Commands) As String
            Dim f As String() = _Line.Split(","c)
            If f.Length < 8 Then Return _Line
            Dim sType As String = f(0).Trim().ToUpperInvariant()
            If RecordTypes.Contains(sType) Then Return _Line
            Dim sName As String = f(1).Trim()
            If Not SupportedFeatureTypes.Contains(sType) Then
                If Not UnsupportedFeatureTypes.Contains(sType) Then UnsupportedFeatureTypes.Add(sType)
                Return _Line
            End If
            Dim cmd = _Cmds.Item(sName)
            If cmd Is Nothing OrElse Not cmd.IsFeature Then
                CommandNotPresentInPPList.Add(sName)
                Return _Line
            End If
            Dim p As New PointData, v As New PointData
            cmd.FeatureCommand.GetData(p, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_ACTUAL)
            cmd.FeatureCommand.GetData(v, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_ACTUAL)
            Dim inv = CultureInfo.InvariantCulture
            f(2) = p.X.ToString("0.000", inv) : f(3) = p.Y.ToString("0.000", inv) : f(4) = p.Z.ToString("0.000", inv)
            f(5) = v.I.ToString("0.000000", inv) : f(6) = v.J.ToString("0.000000", inv) : f(7) = v.K.ToString("0.000000", inv)
            Return String.Join(",", f)
        End Function

    End Class

    ''' <summary>The IPP CSV file kept in the part program behind the label BMWIPP_CSVFILE (see BMWIppExport).</summary>
    Public Class ClsImportBMWIppCSVFileFromComment

        ''' <summary>Reads the comment behind the label; without label or comment both properties stay Nothing.</summary>
        Public Sub New(_PP As PartProgram)
            Dim lines = ReadCommentBehindLabel(_PP?.Commands, BMWIppExport.BMWImbeddedIppCSVFileLabel)
            If lines Is Nothing OrElse lines.Count = 0 Then Return
            FullFileName = lines(0)
            CSVFileLines = lines.Skip(1).ToList()
        End Sub

        Public ReadOnly Property FullFileName As String
        Public ReadOnly Property CSVFileLines As List(Of String)

        ''' <summary>The lines of the comment right behind the label command; Nothing when either is missing.</summary>
        Public Shared Function ReadCommentBehindLabel(_Cmds As Commands, _Label As String) As List(Of String)
            Dim cmd = _Cmds?.Item(_Label)
            If cmd Is Nothing OrElse Not cmd.Next() OrElse Not cmd.IsComment Then Return Nothing
            Return cmd.CommentCommand.Comment.Split({Environment.NewLine}, StringSplitOptions.None).ToList()
        End Function

    End Class

End Namespace
