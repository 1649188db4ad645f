Imports System.Runtime.CompilerServices

''' <summary>
''' The files call a few members that newer .NET has and .NET Framework 4.8 lacks:
''' String.Split(Char/String, StringSplitOptions), String.Contains(String, StringComparison) and
''' Dictionary.TryAdd. This module in the root namespace, where the program's own code looks the
''' names up, adds them with the same meaning.
''' </summary>
Friend Module FrameworkPolyfills

    ''' <summary>Splits at each occurrence of the separator.</summary>
    <Extension()>
    Public Function Split(text As String, separator As Char, options As StringSplitOptions) As String()
        Return text.Split(New Char() {separator}, options)
    End Function

    ''' <summary>Splits at each occurrence of the whole separator string.</summary>
    <Extension()>
    Public Function Split(text As String, separator As String, options As StringSplitOptions) As String()
        Return text.Split(New String() {separator}, options)
    End Function

    ''' <summary>True when value occurs in the text under the comparison given.</summary>
    <Extension()>
    Public Function Contains(text As String, value As String, comparisonType As StringComparison) As Boolean
        Return text.IndexOf(value, comparisonType) >= 0
    End Function

    ''' <summary>Adds the entry unless the key is present; True when it was added.</summary>
    <Extension()>
    Public Function TryAdd(Of TKey, TValue)(dictionary As Dictionary(Of TKey, TValue), key As TKey, value As TValue) As Boolean
        If dictionary.ContainsKey(key) Then Return False
        dictionary.Add(key, value)
        Return True
    End Function

End Module
