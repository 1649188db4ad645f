Imports System.Collections.ObjectModel

Namespace Common.ACS

    ''' <summary>
    ''' The event list of an ACS import run: entries with their level and, on request, date and time;
    ''' each entry can also go to the trace.
    ''' </summary>
    Public Class ClsCallbackModule

        Public Enum ENUMEVENTLOGLEVEL
            INFO
            WARNING
            [ERROR]
        End Enum

        Public ReadOnly Property EventList As New ObservableCollection(Of String)

        ''' <summary>
        ''' Adds "[date] [time] LEVEL: text" to the event list when <paramref name="_IsToEventList"/>,
        ''' and writes it to the trace when <paramref name="_IsToTrace"/>. <paramref name="_IsNewestFirst"/>
        ''' puts the entry on top of the list instead of below.
        ''' </summary>
        Public Sub CBWriteEventListEntry(_IsToEventList As Boolean, _Level As ENUMEVENTLOGLEVEL, _IsWithDate As Boolean, _IsWithTime As Boolean,
                                         _IsToTrace As Boolean, _IsNewestFirst As Boolean, _Text As String)
            Dim sEntry As String = String.Empty
            If _IsWithDate Then sEntry &= DateTime.Now.ToString("yyyy-MM-dd ")
            If _IsWithTime Then sEntry &= DateTime.Now.ToString("HH:mm:ss ")
            sEntry &= $"{_Level}: {_Text}"
            If _IsToEventList Then
                If _IsNewestFirst Then EventList.Insert(0, sEntry) Else EventList.Add(sEntry)
            End If
            If _IsToTrace Then Trace.WriteLine(sEntry)
        End Sub

    End Class

    ''' <summary>
    ''' The kinds of measurement an import is for; roundness measurements have their own analysis
    ''' program (ClsPPExchange.CBMW_LRN_Datei_Rauheit).
    ''' </summary>
    Public Enum TypesOfMess
        StandardMeasurement
        RoundnessMeasurement
    End Enum

    ''' <summary>File names of the part-program exchange folder.</summary>
    Public NotInheritable Class ClsPPExchange
        ''' <summary>The analysis program of BMW measurements.</summary>
        Public Const CBMW_LRN_Datei As String = "BMW_Analyse.lrn"
        ''' <summary>The analysis program of BMW roundness (Rauheit) measurements.</summary>
        Public Const CBMW_LRN_Datei_Rauheit As String = "BMW_Analyse_Rauheit.lrn"
        ''' <summary>The general program the BMW analysis programs are copied from.</summary>
        Public Const Cgeneral_LRN_Datei As String = "General.lrn"
    End Class

End Namespace
