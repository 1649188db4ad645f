Imports System.Globalization
Imports Common.ExportDCA3Plus
Imports Common.ExportToIGES
Imports Common.IXVIVANExportIpp
Imports PCDLRN

Public Class ExportTests

    ''' <summary>
    ''' Builds an auto vector feature. theo holds X, Y, Z, I, J, K and act holds X, Y, Z. Only the
    ''' centroid is given an actual value, and the vector is not. The command is returned so that
    ''' the caller can read its unique ID for the map table.
    ''' </summary>
    Private Shared Function AddFeature(cmds As Commands, id As String, theo As Double(), act As Double()) As Command
        Dim cmd = cmds.Add(OBTYPE.eFeatAutoVector, True)
        cmd.ID = id
        cmd.FeatureCommand.PutData(New PointData With {.X = theo(0), .Y = theo(1), .Z = theo(2)}, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
        cmd.FeatureCommand.PutData(New PointData With {.I = theo(3), .J = theo(4), .K = theo(5)}, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO)
        cmd.FeatureCommand.PutData(New PointData With {.X = act(0), .Y = act(1), .Z = act(2)}, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_ACTUAL)
        Return cmd
    End Function

    <Fact>
    Public Sub DCA3Plus_OneLinePerMappedFeatureWithTheDeviationAlongTheVector()
        Dim app As New Application()
        Dim cmds = app.PartPrograms.Add("P.PRG").Commands
        ' P1 points along +Z and its actual Z is 3.25 against a nominal of 3. The deviation along
        ' the vector is therefore 3.25 - 3 = 0.25, which gives the ";0.250" ending expected below.
        Dim p1 = AddFeature(cmds, "P1", {1, 2, 3, 0, 0, 1}, {1, 2, 3.25})
        ' A comment sits between features. The export still yields one line per mapped feature, so
        ' commands that are not features add no line.
        cmds.Add(OBTYPE.OBTYPE_COMMENT, True)
        ' P2 points along +X and its actual X is -0.5, so the deviation is -0.5. Its Y and Z
        ' offsets of 7 lie across the vector and do not show in the expected ending.
        Dim p2 = AddFeature(cmds, "P2", {0, 0, 0, 1, 0, 0}, {-0.5, 7, 7})
        AddFeature(cmds, "P3", {0, 0, 0, 0, 0, 1}, {0, 0, 1})
        ' The IPE map table maps P1 and P2; P3 and the element E3 are not mapped.
        Dim items As New List(Of ClsIPEMappenItem)
        For Each mapped In {("E1", p1), ("E2", p2)}
            Dim hi, lo As Integer
            ' GetUniqueID fills both halves through its ByRef arguments. The map item stores them
            ' so that the export can find the command from the table.
            mapped.Item2.GetUniqueID(hi, lo)
            items.Add(New ClsIPEMappenItem("uuid-" & mapped.Item1, mapped.Item1) With {.PCDUidHi = hi, .PCDUidLo = lo})
        Next
        ' E3 has no uid, and P3 has no item. The expected count of 3 lines is therefore the header
        ' plus the lines for P1 and P2.
        items.Add(New ClsIPEMappenItem("uuid-E3", "E3"))
        ' The map table is read from the comment that follows the label with this ID, so the label
        ' must be added first.
        cmds.Add(OBTYPE.LABEL, True).ID = ClsInspectionFiles.Const_IPEUIDTable_Comment
        cmds.Add(OBTYPE.OBTYPE_COMMENT, True).CommentCommand.Comment = XmlHelper.ToPCDComment(New ClsIPEMappenItems(items))

        Dim export As New ClsExportDCA3Plus("out.txt", app)
        Assert.Equal(New ClsExportDCA3Plus.ENUM_ERROR() {ClsExportDCA3Plus.ENUM_ERROR.NOERROR}, export.Export(True, Nothing, Nothing).ToArray())
        Assert.Equal(3, export.CSVLinesForExport.Count)
        Assert.Equal(ClsExportDCA3Plus.HeaderLine, export.CSVLinesForExport(0))
        ' Compares the first ten fields. These are the name, the nominal X, Y, Z with three
        ' decimals, the vector with six decimals and the actual X, Y, Z with three decimals.
        Assert.Equal("P1;1.000;2.000;3.000;0.000000;0.000000;1.000000;1.000;2.000;3.250", String.Join(";", export.CSVLinesForExport(1).Split(";"c).Take(10)))
        Assert.EndsWith(";0.250", export.CSVLinesForExport(1))
        Assert.EndsWith(";-0.500", export.CSVLinesForExport(2))

        ' A new Application with no part program added gives NOPARTPROGRAM as its only error.
        Assert.Equal(New ClsExportDCA3Plus.ENUM_ERROR() {ClsExportDCA3Plus.ENUM_ERROR.NOPARTPROGRAM}, New ClsExportDCA3Plus("out.txt", New Application()).Export(False, Nothing, Nothing).ToArray())
    End Sub

    <Fact>
    Public Sub IXVIVAN_HeaderAndFileAreReadFromTheCommentsBehindTheirLabels()
        Dim cmds = New Application().PartPrograms.Add("P.PRG").Commands
        ' Each pair adds a label and then its comment. In the file comment, the first LF-separated
        ' line is the file name and the remaining lines are the CSV lines, as the asserts below
        ' expect.
        For Each item In {(ClsImportIXVIVANIppCSVFileFromComment.IXVIVANIppHeaderLabel, "PART=4711"), (ClsImportIXVIVANIppCSVFileFromComment.IXVIVANImbeddedIppCSVFileLabel, "C:\ipp\part.csv" & vbLf & "PT,P1,1,2,3,0,0,1")}
            cmds.Add(OBTYPE.LABEL, True).ID = item.Item1
            cmds.Add(OBTYPE.OBTYPE_COMMENT, True).CommentCommand.Comment = item.Item2
        Next

        ' cmds.Parent is the part program that holds the labels.
        Dim both As New ClsImportIXVIVANIppCSVFileFromComment(cmds.Parent, ClsImportIXVIVANIppCSVFileFromComment.ENUM_READ_WHAT.Both, Nothing)
        Assert.Equal({"PART=4711"}, both.HeaderLines)
        Assert.Equal("C:\ipp\part.csv", both.FullFileName)
        Assert.Equal({"PT,P1,1,2,3,0,0,1"}, both.CSVFileLines)

        ' When only the header is read, CSVFileLines stays Nothing.
        Dim header As New ClsImportIXVIVANIppCSVFileFromComment(cmds.Parent, ClsImportIXVIVANIppCSVFileFromComment.ENUM_READ_WHAT.Header, Nothing)
        Assert.Null(header.CSVFileLines)
        ' A program without either label gives Nothing for HeaderLines.
        Assert.Null(New ClsImportIXVIVANIppCSVFileFromComment(New Application().PartPrograms.Add("E.PRG"), ClsImportIXVIVANIppCSVFileFromComment.ENUM_READ_WHAT.Both, Nothing).HeaderLines)
    End Sub

    <Fact>
    Public Sub IGES_GlobalSectionIsReadBack()
        Dim iges As New clsExportToIges
        iges.Header.NameOfAuthor = "Anna, Schmidt"
        ' A file name longer than 70 characters cannot fit in one 72-column line. This makes the
        ' global section span several lines, with a Hollerith string broken across them.
        iges.Header.FileName = "C:\tmp\" & New String("x"c, 70) & ".igs"
        iges.Header.DateAndTimeOfExchangeFileGeneration = "20260101.120000"
        iges.Header.ApproximateMaximumCoordinateValueOccurringInTheModel = 1234.99

        ' Each line has 72 data columns and then the section letter G with a sequence number
        ' right-aligned in 7 columns. For the first line that is "G      1".
        Dim lines = iges.CreateIGESFormattedHeaderLines()
        For n As Integer = 0 To lines.Count - 1
            Assert.Equal(80, lines(n).Length)
            Assert.Equal("G" & (n + 1).ToString().PadLeft(7), lines(n).Substring(72))
        Next
        ' Joining the first 72 columns of every line restores the continuous parameter stream that
        ' the reader parses.
        Dim params = ReadGlobalSection(String.Concat(lines.Select(Function(l) l.Substring(0, 72))))
        ' There are 24 parameters. Indexes 0 and 1 are the two delimiters, 3 is the file name, 14
        ' is the unit, 17 is the generation time, 19 is the maximum coordinate and 20 is the
        ' author.
        Assert.Equal(24, params.Count)
        Assert.Equal({",", ";"}, params.Take(2))
        Assert.Equal(iges.Header.FileName, params(3))
        Assert.Equal("MM", params(14))
        Assert.Equal("20260101.120000", params(17))
        ' The value is written with "." as the decimal mark, so it is parsed with the invariant
        ' culture.
        Assert.Equal(1234.99, Double.Parse(params(19), CultureInfo.InvariantCulture))
        Assert.Equal("Anna, Schmidt", params(20))
    End Sub

    ''' <summary>The parameters of an IGES global section: Hollerith strings (nH…) and plain values.</summary>
    Private Shared Function ReadGlobalSection(s As String) As List(Of String)
        ' Parses one parameter per pass until the delimiter just consumed is ";". For
        ' "1H,,1H;,4HPART;" it returns ",", ";" and "PART".
        Dim result As New List(Of String)
        Dim pos As Integer = 0
        Do
            ' Skips blank padding before a value. The padding can come from the joined line ends.
            While s(pos) = " "c
                pos += 1
            End While
            ' A Hollerith prefix "nH" says that exactly n characters follow verbatim. This is how
            ' a value can contain "," or ";" without ending early.
            Dim m = Text.RegularExpressions.Regex.Match(s.Substring(pos), "^(\d+)H")
            Dim value As String
            If m.Success Then
                value = s.Substring(pos + m.Length, CInt(m.Groups(1).Value))
                ' After a Hollerith value, pos stands on the delimiter that follows it.
                pos += m.Length + value.Length
            Else
                ' A plain value runs up to the next "," or ";", and pos is left on that delimiter.
                Dim e = s.IndexOfAny({","c, ";"c}, pos)
                value = s.Substring(pos, e - pos)
                pos = e
            End If
            result.Add(value)
            ' Steps past the delimiter. The loop condition then reads it back through pos - 1 to
            ' detect the closing ";".
            pos += 1
        Loop While s(pos - 1) <> ";"c
        Return result
    End Function

End Class
