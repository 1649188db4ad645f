Imports System.Globalization

Namespace Common.ExportToIGES

    ''' <summary>
    ''' The parameters of the global section of an IGES file (IGES 5.3, section 2.2.4), in their order.
    ''' Texts are written as Hollerith strings (nHtext); empty texts stay empty (the default).
    ''' </summary>
    Public Class ClsIgesHeader
        Public Property ParameterDelimiter As Char = ","c
        Public Property RecordDelimiter As Char = ";"c
        Public Property ProductIdentificationFromSendingSystem As String = String.Empty
        Public Property FileName As String = String.Empty
        Public Property NativeSystemID As String = String.Empty
        Public Property PreprocessorVersion As String = String.Empty
        Public Property NumberOfBinaryBitsForIntegerRepresentation As Integer = 32
        Public Property SinglePrecisionMagnitude As Integer = 38
        Public Property SinglePrecisionSignificance As Integer = 6
        Public Property DoublePrecisionMagnitude As Integer = 308
        Public Property DoublePrecisionSignificance As Integer = 15
        ''' <summary>Empty: the same as the sending system's.</summary>
        Public Property ProductIdentificationForTheReceiver As String = String.Empty
        Public Property ModelSpaceScale As Double = 1.0
        ''' <summary>2 = millimetres.</summary>
        Public Property UnitsFlag As Integer = 2
        Public Property UnitsName As String = "MM"
        Public Property MaximumNumberOfLineWeightGradations As Integer = 1
        Public Property WidthOfMaximumLineWeight As Double = 1.0
        ''' <summary>yyyyMMdd.HHmmss</summary>
        Public Property DateAndTimeOfExchangeFileGeneration As String = String.Empty
        Public Property MinimumUserIntendedResolution As Double = 0.001
        Public Property ApproximateMaximumCoordinateValueOccurringInTheModel As Double
        Public Property NameOfAuthor As String = String.Empty
        Public Property AuthorsOrganization As String = String.Empty
        ''' <summary>11 = IGES 5.3.</summary>
        Public Property VersionFlag As Integer = 11
        Public Property DraftingStandardFlag As Integer = 0
    End Class

    ''' <summary>Writes the global section (G lines) of an IGES file from its header.</summary>
    Public Class clsExportToIges

        Public Property Header As New ClsIgesHeader

        ''' <summary>
        ''' The global section as 80-column lines: the parameters, separated by the parameter delimiter
        ''' and ended by the record delimiter, fill columns 1 to 72 (a parameter is not split unless it is
        ''' longer than a line); column 73 holds "G", columns 74 to 80 the line number from 1.
        ''' </summary>
        Public Function CreateIGESFormattedHeaderLines() As List(Of String)
            Dim inv = CultureInfo.InvariantCulture
            With Header
                Dim params As String() = {
                    H(.ParameterDelimiter.ToString()), H(.RecordDelimiter.ToString()),
                    H(.ProductIdentificationFromSendingSystem), H(.FileName), H(.NativeSystemID), H(.PreprocessorVersion),
                    .NumberOfBinaryBitsForIntegerRepresentation.ToString(inv), .SinglePrecisionMagnitude.ToString(inv),
                    .SinglePrecisionSignificance.ToString(inv), .DoublePrecisionMagnitude.ToString(inv),
                    .DoublePrecisionSignificance.ToString(inv),
                    H(If(String.IsNullOrEmpty(.ProductIdentificationForTheReceiver), .ProductIdentificationFromSendingSystem, .ProductIdentificationForTheReceiver)),
                    R(.ModelSpaceScale), .UnitsFlag.ToString(inv), H(.UnitsName), .MaximumNumberOfLineWeightGradations.ToString(inv),
                    R(.WidthOfMaximumLineWeight), H(.DateAndTimeOfExchangeFileGeneration), R(.MinimumUserIntendedResolution),
                    R(.ApproximateMaximumCoordinateValueOccurringInTheModel), H(.NameOfAuthor), H(.AuthorsOrganization),
                    .VersionFlag.ToString(inv), .DraftingStandardFlag.ToString(inv)}

                Dim lines As New List(Of String)
                Dim current As String = String.Empty
                For n As Integer = 0 To params.Length - 1
                    Dim item As String = params(n) & If(n = params.Length - 1, .RecordDelimiter, .ParameterDelimiter)
                    If current.Length + item.Length > 72 AndAlso current.Length > 0 Then
                        lines.Add(current)
                        current = String.Empty
                    End If
                    current &= item
                    While current.Length > 72
                        lines.Add(current.Substring(0, 72))
                        current = current.Substring(72)
                    End While
                Next
                If current.Length > 0 Then lines.Add(current)
                Return lines.Select(Function(l, i) l.PadRight(72) & "G" & (i + 1).ToString(inv).PadLeft(7)).ToList()
            End With
        End Function

        ''' <summary>A Hollerith string; empty for no text.</summary>
        Private Shared Function H(_Text As String) As String
            If String.IsNullOrEmpty(_Text) Then Return String.Empty
            Return _Text.Length.ToString(CultureInfo.InvariantCulture) & "H" & _Text
        End Function

        ''' <summary>A real number with a decimal point.</summary>
        Private Shared Function R(_Value As Double) As String
            Return _Value.ToString("0.0##########", CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
