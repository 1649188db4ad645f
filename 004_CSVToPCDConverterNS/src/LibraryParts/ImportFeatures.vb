Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS
Imports CSVToPCDConverter_NS.ViewModel

''' <summary>Shows features read from another file format the way a CSV import shows its features.</summary>
Friend Module ImportedFeatures

    ''' <summary>
    ''' Appends the features to the presenter's feature lists (a feature of a name already there takes
    ''' its place in FeaturesDictionary) and builds the feature panes again.
    ''' </summary>
    Friend Async Function ShowImportedFeaturesAsync(CSVFeaturesPresenter As ViewModel_CSVFeatures, Features As IEnumerable(Of ICSVFeature)) As Task
        Dim CSVFeatures As ClsCSVFeatures = CSVFeaturesPresenter.CSVFeatures
        For Each feature In Features
            Dim CSVFeature = TryCast(feature, ClsCSVFeature)
            If CSVFeature IsNot Nothing Then CSVFeatures.FeaturesDictionary(CSVFeature.CSVFeatureName) = CSVFeature
            CSVFeatures.AllCSVFeaturesAndOperations.Add(feature)
            CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.Add(feature)
        Next
        CSVFeaturesPresenter.Operation = ENUM_OPERATION.SelectCSVDIALOGIPPFile
        Await CSVFeaturesPresenter.ImportCSV.CreatePresentersAsync()
    End Function

    ''' <summary>
    ''' Reads the files on a background worker with Read, then shows the features on the UI thread.
    ''' A failure is shown and nothing is added.
    ''' </summary>
    Friend Sub ImportOnBackgroundWorker(CSVFeaturesPresenter As ViewModel_CSVFeatures, FileNames As String(), Read As Func(Of String, IEnumerable(Of ICSVFeature)), Caption As String)
        Dim worker As New BackgroundWorker
        AddHandler worker.DoWork, Sub(sender, e) e.Result = FileNames.SelectMany(Read).ToList()
        AddHandler worker.RunWorkerCompleted,
            Async Sub(sender, e)
                If e.Error IsNot Nothing Then
                    CustomMessageBox.Show(e.Error.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
                    Return
                End If
                Await ShowImportedFeaturesAsync(CSVFeaturesPresenter, CType(e.Result, List(Of ICSVFeature)))
            End Sub
        worker.RunWorkerAsync()
    End Sub

End Module

Namespace Global.Common.Presentation.ViewModel

    ''' <summary>
    ''' Imports the points of .xyz files as CSV features. The files are those ClsExportToXYZFiles writes:
    ''' a header line ("XYZIJK METRIC"), then one record "name X Y Z I J K" per line.
    ''' </summary>
    Public Class ClsImportXYZ

        Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

        Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
            CSVFeaturesPresenter = _CSVFeaturesPresenter
        End Sub

        ''' <summary>Imports into the given presenter, or into this importer's one when Nothing is given.</summary>
        Public Sub Sub_ImportXYZ_FromBackGroundWorker(_CSVFeaturesPresenter As ViewModel_CSVFeatures, FileNames As String())
            Dim presenter As ViewModel_CSVFeatures = If(_CSVFeaturesPresenter, CSVFeaturesPresenter)
            Dim settings As oCSVSettings = presenter.CSVFeatures.CSVSettings
            ImportOnBackgroundWorker(presenter, FileNames,
                                     Function(fileName) ReadXYZFile(fileName, settings), NameOf(Sub_ImportXYZ_FromBackGroundWorker))
        End Sub

        ''' <summary>
        ''' One feature per record, with the file's coordinate texts; the vector only when the record has
        ''' one. Lines with fewer than four fields (the header, empty lines) are skipped.
        ''' </summary>
        Public Shared Function ReadXYZFile(FileName As String, CSVSettings As oCSVSettings) As List(Of ICSVFeature)
            Dim features As New List(Of ICSVFeature)
            For Each line In File.ReadLines(FileName)
                Dim fields = line.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If fields.Length < 4 Then Continue For
                Dim feature As New ClsCSVFeature With {.CSVFeatureName = fields(0), .X = fields(1), .Y = fields(2), .Z = fields(3), .CSVSettings = CSVSettings}
                If fields.Length >= 7 Then
                    feature.I = fields(4)
                    feature.J = fields(5)
                    feature.K = fields(6)
                End If
                features.Add(feature)
            Next
            Return features
        End Function

    End Class

End Namespace

Namespace Global.Common.ACS

    ''' <summary>Imports the features of BFC files through the BFC reader of ConvertToBFC.</summary>
    Public Class ClsImportBFC

        Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

        Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
            CSVFeaturesPresenter = _CSVFeaturesPresenter
        End Sub

        Public Sub ImportBFC_FromBackGroundWorker(FileNames As String())
            ImportOnBackgroundWorker(CSVFeaturesPresenter, FileNames, AddressOf ReadBFCFile, NameOf(ImportBFC_FromBackGroundWorker))
        End Sub

        ''' <summary>The file's features; none when it cannot be loaded (the reader has shown why).</summary>
        Private Shared Function ReadBFCFile(FileName As String) As IEnumerable(Of ICSVFeature)
            Dim kernelFeatures = ConvertToBFC_NS.ConvertToSDK.LoadBFCFile(FileName)
            If kernelFeatures Is Nothing Then Return New List(Of ICSVFeature)
            Return New ConvertToBFC_NS.ConvertToSDK().ConvertBFCToCSVFeatures(kernelFeatures, FileName).Cast(Of ICSVFeature)().ToList()
        End Function

    End Class

End Namespace

Namespace Global.Common.WpfCustomControlLib

    ''' <summary>The header of a CSV file, as the part program keeps it in TELRILIN_CSVFILEHEADER_ assignments.</summary>
    Public Class ViewModel_CSVFileHeader

        Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
            CSVFeaturesPresenter = _CSVFeaturesPresenter
        End Sub

        Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures

        Public Property MAP As String = String.Empty
        Public Property MODEL As String = String.Empty
        Public Property USER As String = String.Empty
        Public Property NAME As String = String.Empty
        Public Property DATUM As String = String.Empty
        Public Property SNR As String = String.Empty
        Public Property DZNR As String = String.Empty
        Public Property Project As String = String.Empty
        Public Property VariantID As String = String.Empty
        Public Property Maturity As String = String.Empty
        Public Property Inspectionplan As String = String.Empty
        Public Property Category As String = String.Empty
        Public Property Version As String = String.Empty

    End Class

End Namespace
