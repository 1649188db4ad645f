Imports System.ComponentModel
Imports System.IO

Namespace Common.SerializableCommentClasses.IPP_DMS

    ''' <summary>
    ''' The inspection files a part program was made from (CSV files, an I++ DMS plan with its
    ''' product structure, ...), names and contents, as they are stored in the program's
    ''' inspection-files comment (see XmlHelper).
    ''' </summary>
    Public Class ClsInspectionFiles

        ''' <summary>ID of the command that marks the comment holding the inspection files.</summary>
        Public Const Const_InspectionFiles_Comment As String = "INSPECTION_FILES"
        ''' <summary>ID of the group that holds the inspection-files comments.</summary>
        Public Const Const_InspectionFiles_Group As String = "INSPECTION_FILES_GROUP"
        ''' <summary>ID of the command that marks the comment holding the IPE-to-command table.</summary>
        Public Const Const_IPEUIDTable_Comment As String = "IPE_UID_TABLE"

        ''' <summary>
        ''' The types the inspection-files comment writer stores (ClsAccessTheInspectionFilesCommentCommand: IPPDMS for
        ''' I++ DMS plans, CSV_BMW, CSV_Renishaw or CSV_DEA by company, Unknown otherwise). The names after them are the
        ''' readers' names for the same types and share their values; the stored XML keeps the first name of a value.
        ''' </summary>
        Public Enum ENUM_INPECTIONFILES_TYPE As Integer
            Unknown
            CSV_DEA
            CSV_BMW
            CSV_Renishaw
            IPPDMS
            ' CSV files of no company (the mapping pane's import), which the writer stores as Unknown and reads back as CSV.
            CSV = Unknown
            ' BMW IPP CSV files: the BMW IPP export pane, the mapping import of CSV files and the BMW IPP export's gate.
            BMW_IPP = CSV_BMW
            CSV_From_IPPDMS = CSV_BMW
            BMWIppMeasuredFeatures = CSV_BMW
            ' The I++ DMS plan (IPEs, product structure; its CSV-features-only import stores it the same way): the IPP-DMS
            ' export, the DMS calculation split and the DCA3+ export of the IPE map table.
            IPP_DMS = IPPDMS
            IppDmsCSVFeaturesOnly = IPPDMS
            DMS = IPPDMS
            Embedded = IPPDMS
            ESF_VIEW = IPPDMS
        End Enum

        Public Property InspectionFilesType As ENUM_INPECTIONFILES_TYPE = ENUM_INPECTIONFILES_TYPE.Unknown
        Public Property InspectionFileList As New List(Of ClsInspectionFile)

        Public Sub New()
        End Sub

        ''' <summary>Reads the named files; each keeps its full name and its lines.</summary>
        Public Sub New(_InspectionFilesType As ENUM_INPECTIONFILES_TYPE, _FileNames As List(Of String))
            InspectionFilesType = _InspectionFilesType
            For Each fileName In _FileNames
                InspectionFileList.Add(New ClsInspectionFile(fileName))
            Next
        End Sub

        ''' <summary>The full names of the files, in the stored order.</summary>
        <XmlIgnore>
        Public ReadOnly Property InspectionFileNameList As List(Of String)
            Get
                Return InspectionFileList.Select(Function(f) f.InspectionFileInfo?.FullFileName).ToList
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property NumberOfInspectionFiles As Integer
            Get
                Return InspectionFileList.Count
            End Get
        End Property
    End Class

    ''' <summary>One inspection file: where it came from and its lines.</summary>
    Public Class ClsInspectionFile

        Public Enum ENUM_FILETYP As Integer
            UNKNOWN
            CSV
            IPP_DMS_PLAN
            FROM_IPP_DMS_PRODUCT_STRUCTURE_XML_FILE
        End Enum

        Public Property InspectionFileInfo As ClsInspectionFileInfo
        Public Property Content As New List(Of String)

        Public Sub New()
        End Sub

        Public Sub New(_FileName As String)
            Dim fi As New FileInfo(_FileName)
            InspectionFileInfo = New ClsInspectionFileInfo With {.FileName = fi.Name, .FullFileName = fi.FullName}
            Content = File.ReadAllLines(fi.FullName).ToList
        End Sub

        ''' <summary>The kind of file, told by the end of its name (…inspection_plan.xml, …product_structure.xml, .csv).</summary>
        <XmlIgnore>
        Public ReadOnly Property GetFileTyp As ENUM_FILETYP
            Get
                Dim name = If(InspectionFileInfo?.FileName, String.Empty)
                If name.EndsWith("inspection_plan.xml", StringComparison.OrdinalIgnoreCase) Then Return ENUM_FILETYP.IPP_DMS_PLAN
                If name.EndsWith("product_structure.xml", StringComparison.OrdinalIgnoreCase) Then Return ENUM_FILETYP.FROM_IPP_DMS_PRODUCT_STRUCTURE_XML_FILE
                If name.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then Return ENUM_FILETYP.CSV
                Return ENUM_FILETYP.UNKNOWN
            End Get
        End Property
    End Class

    Public Class ClsInspectionFileInfo
        Public Property FileName As String
        Public Property FullFileName As String
    End Class

    ''' <summary>
    ''' Assigns an inspection plan element (uuid and name) to a command of the part program (its
    ''' unique ID Hi/Lo; -1 while unassigned).
    ''' </summary>
    Public Class ClsIPEMappenItem
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private _IPESystemID As String
        Private _IPEName As String
        Private _PCDUidHi As Integer = -1
        Private _PCDUidLo As Integer = -1

        Public Sub New()
        End Sub

        Public Sub New(_IPESystemID As String, _IPEName As String)
            Me._IPESystemID = _IPESystemID
            Me._IPEName = _IPEName
        End Sub

        Public Sub New(_MappenItem As ClsIPEMappenItem)
            Me.New(_MappenItem.IPESystemID, _MappenItem.IPEName)
            _PCDUidHi = _MappenItem.PCDUidHi
            _PCDUidLo = _MappenItem.PCDUidLo
        End Sub

        Public Property IPESystemID As String
            Get
                Return _IPESystemID
            End Get
            Set(value As String)
                _IPESystemID = value
                OnPropertyChanged(NameOf(IPESystemID))
            End Set
        End Property

        Public Property IPEName As String
            Get
                Return _IPEName
            End Get
            Set(value As String)
                _IPEName = value
                OnPropertyChanged(NameOf(IPEName))
                OnPropertyChanged(NameOf(ID))
            End Set
        End Property

        ''' <summary>The ID of the feature the element stands for: its name.</summary>
        <XmlIgnore>
        Public ReadOnly Property ID As String
            Get
                Return _IPEName
            End Get
        End Property

        Public Property PCDUidHi As Integer
            Get
                Return _PCDUidHi
            End Get
            Set(value As Integer)
                _PCDUidHi = value
                OnPropertyChanged(NameOf(PCDUidHi))
            End Set
        End Property

        Public Property PCDUidLo As Integer
            Get
                Return _PCDUidLo
            End Get
            Set(value As Integer)
                _PCDUidLo = value
                OnPropertyChanged(NameOf(PCDUidLo))
            End Set
        End Property

        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>The table of all element-to-command assignments, stored in its own comment.</summary>
    Public Class ClsIPEMappenItems

        Public Property IPEMappedItemList As New List(Of ClsIPEMappenItem)

        Public Sub New()
        End Sub

        Public Sub New(_IPEMappedItemList As List(Of ClsIPEMappenItem))
            IPEMappedItemList = _IPEMappedItemList
        End Sub

        ''' <summary>Reads the table from the text of its comment command.</summary>
        Public Shared Function ReadFromComment(_CommentText As String) As ClsIPEMappenItems
            Return XmlHelper.FromXml(Of ClsIPEMappenItems)(_CommentText)
        End Function
    End Class

End Namespace
