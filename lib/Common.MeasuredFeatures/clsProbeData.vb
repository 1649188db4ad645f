Imports System.Globalization
Imports Common.Math.WAI
Imports Common.PCDInfo
Imports Common.PCDmis.ProbeData

Namespace Common.MeasuredFeatures.ViewModel.Calculation

    ''' <summary>
    ''' The probe components the measurement host knows, read from its probe data files probe.dat and
    ''' usrprobe.dat (the user's file is read last and wins) in the host's data folder
    ''' (CommonApplicationData\company\product\major.minor). In these files a line that starts in the
    ''' first column names a component, "name type" (e.g. "TESASTAR_M HEAD"); the indented lines below
    ''' it are its lines: "CONNECT type", "JOINT axis from to step", "OFFSET x y z" (where the next
    ''' component sits, seen from where this one is mounted). Lines starting with # are comments.
    ''' The caller walks the probe of the program and fills the Current… dictionaries; FindTipOffsetsNew
    ''' then adds up the offsets of the components walked.
    ''' </summary>
    Public Class clsProbeData

        Public Sub New(_PCDInfo As ClsPCDInfo)
            PCDInfo = _PCDInfo
            Dim vi = _PCDInfo?.PcdFileVersionInfo
            If vi Is Nothing Then Return
            Dim sDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                    If(vi.CompanyName, String.Empty), If(vi.ProductName, String.Empty), $"{vi.FileMajorPart}.{vi.FileMinorPart}")
            For Each sFile In {"probe.dat", "usrprobe.dat"}
                If File.Exists(Path.Combine(sDir, sFile)) Then ReadProbeDataLines(File.ReadAllLines(Path.Combine(sDir, sFile)))
            Next
        End Sub

        Public ReadOnly Property PCDInfo As ClsPCDInfo
        ''' <summary>The lines of each component by its key "name type".</summary>
        Public ReadOnly Property LinesPerItemDictionary As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        ''' <summary>The components of the probe walked by the caller.</summary>
        Public ReadOnly Property CurrentProbeItemsDictionary As New Dictionary(Of String, ProbedatItem)
        ''' <summary>The tips of the probe walked by the caller, by tip number.</summary>
        Public ReadOnly Property CurrentProbeTipsDictionary As New Dictionary(Of Integer, Tip)
        Public Property ProbeHead As ProbeHead
        ''' <summary>Where the sensor sits, seen from the arm; set by FindTipOffsetsNew.</summary>
        Public Property OffsetSensorZuArm As New Vektor3

        ''' <summary>Adds the components of one probe data file; a later component of the same key replaces the earlier.</summary>
        Public Sub ReadProbeDataLines(_Lines As IEnumerable(Of String))
            Dim current As List(Of String) = Nothing
            For Each sLine In _Lines
                If sLine.Trim().Length = 0 OrElse sLine.TrimStart().StartsWith("#") Then Continue For
                If Not Char.IsWhiteSpace(sLine(0)) Then
                    current = New List(Of String)
                    LinesPerItemDictionary(String.Join(" ", ProbedatItemSplit(sLine))) = current
                ElseIf current IsNot Nothing Then
                    current.Add(sLine.Trim())
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds up the OFFSET lines of the components in CurrentProbeItemsDictionary into
        ''' OffsetSensorZuArm. False when no component was walked.
        ''' </summary>
        Public Function FindTipOffsetsNew() As Boolean
            If CurrentProbeItemsDictionary.Count = 0 Then Return False
            Dim sum As New Vektor3
            For Each item In CurrentProbeItemsDictionary.Values
                For Each sLine In item.Lines
                    Dim p = ProbedatItemSplit(sLine)
                    If p.Length >= 4 AndAlso String.Equals(p(0), "OFFSET", StringComparison.OrdinalIgnoreCase) Then
                        sum = sum + New Vektor3(ToDouble(p(1)), ToDouble(p(2)), ToDouble(p(3)))
                    End If
                Next
            Next
            OffsetSensorZuArm = sum
            Return True
        End Function

        Private Shared Function ProbedatItemSplit(_Line As String) As String()
            Return _Line.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        Private Shared Function ToDouble(_Text As String) As Double
            Return Double.Parse(_Text, NumberStyles.Float, CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
