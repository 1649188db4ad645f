Imports System.ComponentModel
Imports System.Globalization
Imports Common.BasisKlassen.Messages

Namespace Common.ProcessINSFile.ProcessINSFile

    Partial Public Class ClsCSVFeatures

        ''' <summary>
        ''' Gives the lines of the CSV file sCSVFile together with the left features of its right
        ''' ones, for a file of both sides (the caller writes it as *_LR). A right feature is a
        ''' feature row whose name has the side letter R (see Get_MirroredFeatureID); its left
        ''' feature is the same row with the name of the left side and Y, J, J1 and J2 negated,
        ''' put right behind it (the rows count of its SET grows by one). Returns
        '''   Sucessfull_With_LeftFeatures   LeftFeatures holds every line of the file and the left features
        '''   Sucessfull                     nothing to add: the file holds no right feature, or already
        '''                                  a feature of a left name (LeftFeatures stays as it was)
        '''   Failed                         the worker was cancelled (e.Cancel is set)
        ''' Worker and e may be Nothing.
        ''' </summary>
        Public Function CreateFile_WithAlsoTheLeftCSVFeatures(sCSVFile As String, LeftFeatures As List(Of String),
                                                              _AsyncWorker As BackgroundWorker, _e As DoWorkEventArgs) As ENUM_IMPORT_ERRORS
            ' Without a byte order mark the file is read in the system's code page, as Einlesen does.
            Dim Lines As String() = File.ReadAllLines(sCSVFile, System.Text.Encoding.Default)
            Dim Names As New HashSet(Of String)
            Dim Mirrored As New Dictionary(Of Integer, String)
            For iLine As Integer = 0 To Lines.Length - 1
                Dim F As String() = Lines(iLine).Split(","c)
                If Not IsFeatureRow(F) Then Continue For
                Dim sName As String = F(COL.Name).Trim()
                Names.Add(sName)
                If IsRightName(sName) Then Mirrored(iLine) = Get_MirroredFeatureID(sName)
            Next
            If Mirrored.Count = 0 OrElse Mirrored.Values.Any(Function(n) Names.Contains(n)) Then Return ENUM_IMPORT_ERRORS.Sucessfull

            Dim Result As New List(Of String)
            Dim iSetLine As Integer = -1
            Dim iAddedToSet As Integer = 0
            For iLine As Integer = 0 To Lines.Length - 1
                If IsWorkerCancelled(_AsyncWorker, _e) Then Return ENUM_IMPORT_ERRORS.Failed
                Dim F As String() = Lines(iLine).Split(","c)
                If String.Equals(F(0).Trim(), "SET", StringComparison.OrdinalIgnoreCase) Then
                    AddToSetCount(Result, iSetLine, iAddedToSet)
                    iSetLine = Result.Count : iAddedToSet = 0
                End If
                Result.Add(Lines(iLine))
                Dim sMirroredName As String = Nothing
                If Mirrored.TryGetValue(iLine, sMirroredName) Then
                    F(COL.Name) = sMirroredName
                    For Each Column In {COL.Y, COL.J, COL.J1, COL.J2}
                        If Column < F.Length Then F(Column) = Negated(F(Column))
                    Next
                    Result.Add(String.Join(",", F))
                    iAddedToSet += 1
                End If
                ReportToWorker(_AsyncWorker, 0, (iLine + 1) * 100 \ Lines.Length, $"Mirroring {sCSVFile}")
            Next
            AddToSetCount(Result, iSetLine, iAddedToSet)
            LeftFeatures.AddRange(Result)
            Return ENUM_IMPORT_ERRORS.Sucessfull_With_LeftFeatures
        End Function

        Private Shared Function IsFeatureRow(F As String()) As Boolean
            Return F.Length > COL.K AndAlso FeatureTypes.Contains(F(COL.Type).Trim().ToUpperInvariant())
        End Function

        ''' <summary>The last part of the name that is a side letter (the one Get_MirroredFeatureID swaps) is R.</summary>
        Private Shared Function IsRightName(sName As String) As Boolean
            Return sName.Split("_"c).LastOrDefault(Function(p) p = "L" OrElse p = "R") = "R"
        End Function

        ''' <summary>Adds iAdded to the rows count of the SET line at iSetLine (when there is one and the count is a number).</summary>
        Private Shared Sub AddToSetCount(Result As List(Of String), iSetLine As Integer, iAdded As Integer)
            If iSetLine < 0 OrElse iAdded = 0 Then Return
            Dim F As String() = Result(iSetLine).Split(","c)
            Dim iRows As Integer
            If F.Length > 2 AndAlso Integer.TryParse(F(2).Trim(), iRows) Then
                F(2) = (iRows + iAdded).ToString(CultureInfo.InvariantCulture)
                Result(iSetLine) = String.Join(",", F)
            End If
        End Sub

        ''' <summary>The number with the other sign, as text; empty fields and zero stay as they are.</summary>
        Private Shared Function Negated(sValue As String) As String
            Dim s As String = sValue.Trim()
            Dim d As Double
            If s.Length = 0 OrElse Not Double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, d) OrElse d = 0 Then Return sValue
            If s.StartsWith("-", StringComparison.Ordinal) Then Return s.Substring(1)
            If s.StartsWith("+", StringComparison.Ordinal) Then Return "-" & s.Substring(1)
            Return "-" & s
        End Function

    End Class

    ''' <summary>The result of reading a BMW CSV file.</summary>
    Public Class ClsEinlesenBMWCSV
        ''' <summary>The features and operations whose ID the file holds more than once.</summary>
        Public Property DuplicateFeaturesList As New List(Of ICSVFeature)
    End Class

End Namespace
