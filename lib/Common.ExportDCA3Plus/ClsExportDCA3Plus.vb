Imports System.ComponentModel
Imports System.Globalization
Imports Common.BasisKlassen
Imports PCDLRN

Namespace Common.ExportDCA3Plus

    ''' <summary>
    ''' Builds the lines of a DCA3+ measurement file from the features of the active part program that
    ''' its IPE map table comment maps to an inspection plan element: one line per feature with its ID,
    ''' nominal and actual position and vector, and the deviation of the actual from the nominal
    ''' position along the nominal vector. Fields are separated by ';', numbers
    ''' are written with a decimal point. The caller writes the lines to FileName.
    ''' </summary>
    Public Class ClsExportDCA3Plus

        Public Enum ENUM_ERROR
            NOERROR
            NOPARTPROGRAM
            NOFEATURES
            CANCELLED
            EXCEPTIONTHROWN
        End Enum

        Public Const HeaderLine As String = "ID;X;Y;Z;I;J;K;X_ACT;Y_ACT;Z_ACT;I_ACT;J_ACT;K_ACT;DEV"

        Public Sub New(_FileName As String, _PCD As PCDLRN.Application)
            FileName = _FileName
            PCD = _PCD
        End Sub

        Public ReadOnly Property FileName As String
        Public ReadOnly Property PCD As PCDLRN.Application
        Public ReadOnly Property CSVLinesForExport As New List(Of String)

        ''' <summary>
        ''' Fills CSVLinesForExport. <paramref name="_IsWithHeaderLine"/> puts the column names first. Progress
        ''' goes to <paramref name="_Sender"/> when it is a BackgroundWorker that reports progress; a pending
        ''' cancellation stops the export and sets e.Cancel. Returns the problems found (NOERROR alone when none).
        ''' </summary>
        Public Function Export(_IsWithHeaderLine As Boolean, _Sender As Object, _E As DoWorkEventArgs) As List(Of ENUM_ERROR)
            Dim errors As New List(Of ENUM_ERROR)
            CSVLinesForExport.Clear()
            Try
                Dim pp = PCD?.ActivePartProgram
                If pp Is Nothing Then
                    errors.Add(ENUM_ERROR.NOPARTPROGRAM)
                    Return errors
                End If
                Dim worker = TryCast(_Sender, BackgroundWorker)
                Dim cmds = pp.Commands
                Dim mapped = MappedItems(cmds)
                If _IsWithHeaderLine Then CSVLinesForExport.Add(HeaderLine)
                Dim info As ClsStatusBarInfo = If(worker IsNot Nothing AndAlso worker.WorkerReportsProgress, New ClsStatusBarInfo(mapped.Count), Nothing)
                Dim nFeatures As Integer = 0
                For n As Integer = 1 To mapped.Count
                    If worker IsNot Nothing AndAlso worker.CancellationPending Then
                        If _E IsNot Nothing Then _E.Cancel = True
                        errors.Add(ENUM_ERROR.CANCELLED)
                        Return errors
                    End If
                    Dim cmd = cmds.FindByUniqueID(mapped(n - 1).PCDUidHi, mapped(n - 1).PCDUidLo)
                    If cmd IsNot Nothing AndAlso cmd.IsFeature AndAlso Not String.IsNullOrEmpty(cmd.ID) Then
                        CSVLinesForExport.Add(FeatureLine(cmd))
                        nFeatures += 1
                    End If
                    info?.ReportProgressAbsoluteInUpdateInterval(worker, n, mapped.Count)
                Next
                If nFeatures = 0 Then errors.Add(ENUM_ERROR.NOFEATURES)
            Catch ex As Exception
                Trace.WriteLine($"ClsExportDCA3Plus - Export: {ex.Message}")
                errors.Add(ENUM_ERROR.EXCEPTIONTHROWN)
            End Try
            If errors.Count = 0 Then errors.Add(ENUM_ERROR.NOERROR)
            Return errors
        End Function

        ''' <summary>
        ''' The items of the IPE map table (the comment behind the command named
        ''' ClsInspectionFiles.Const_IPEUIDTable_Comment) that are mapped to a command; none without the table.
        ''' </summary>
        Private Shared Function MappedItems(_Cmds As Commands) As List(Of ClsIPEMappenItem)
            Dim cmd = _Cmds.Item(ClsInspectionFiles.Const_IPEUIDTable_Comment)
            If cmd Is Nothing OrElse Not cmd.Next() OrElse Not cmd.IsComment Then Return New List(Of ClsIPEMappenItem)
            Return ClsIPEMappenItems.ReadFromComment(cmd.CommentCommand.Comment).IPEMappedItemList.Where(Function(x) x.PCDUidHi <> -1).ToList()
        End Function

        Private Shared Function FeatureLine(_Cmd As Command) As String
            Dim inv = CultureInfo.InvariantCulture
            Dim nomP As New PointData, nomV As New PointData, actP As New PointData, actV As New PointData
            With _Cmd.FeatureCommand
                .GetData(nomP, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
                .GetData(nomV, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO)
                .GetData(actP, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_ACTUAL)
                .GetData(actV, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_ACTUAL)
            End With
            Dim dev As Double = (actP.X - nomP.X) * nomV.I + (actP.Y - nomP.Y) * nomV.J + (actP.Z - nomP.Z) * nomV.K
            Dim c = Function(d As Double) d.ToString("0.000", inv)
            Dim v = Function(d As Double) d.ToString("0.000000", inv)
            Return String.Join(";", {_Cmd.ID, c(nomP.X), c(nomP.Y), c(nomP.Z), v(nomV.I), v(nomV.J), v(nomV.K),
                                     c(actP.X), c(actP.Y), c(actP.Z), v(actV.I), v(actV.J), v(actV.K), c(dev)})
        End Function

    End Class

End Namespace
