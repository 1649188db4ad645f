' Finds, on construction, the first CSV feature in a list whose CSVFeatureName equals a given name
' and stores it in Found; Option Compare Text makes that comparison ignore case, so "Hole1"
' matches "HOLE1".
Option Compare Text

Imports CSVConverter.DataAccessFromXMLFile.CSV.DataClasses
Imports Common.CADAccessLibrary.CADModel
Imports Common.PCDInfo
Imports CsvHelper.Configuration.Attributes
Imports System.Collections.Concurrent
Imports Common.MeasuredFeatures.View
Imports CsvHelper
Imports Common.PCDWrapper
Imports Common.CommonEnumerations.SerializableMeasurementListXmlFile
Imports CsvHelper.TypeConversion
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Common.CommonEnumerations
Imports Common.CsvWriterTaskInfo
Imports Common.Progress
Imports Common.WriteToPCD
Imports Common.CommonEnumerations.PCDMisVersion
Imports Common.LambdaExpressionBuilder
Imports Common.WrappedFunctions
Imports Common.BasisKlassen

Namespace ViewModel

Public Class Finder_ViewModel_CSVFeature

    ''' <summary>
    ''' Stays Nothing when the list is empty or no name matches.
    ''' </summary>
    Public Found As ViewModel_CSVFeature

    Private ReadOnly mToFind As String
    Public Sub New(lst As List(Of ViewModel_CSVFeature), tofind As String)

        ' Set before the search, because Find reads it for each element.
        mToFind = tofind
        ' List.Find stops at the first match, so with duplicate names only the earliest is
        ' returned.
        Found = lst.Find(AddressOf Find)
    End Sub

    Private Function Find(LocCSV As ViewModel_CSVFeature) As Boolean

        Return LocCSV.CSVFeatureName = mToFind
    End Function

End Class

End Namespace
