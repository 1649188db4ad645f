Imports System.IO
Imports System.Threading.Tasks
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WriteToPCD.WriteFeaturesToPP

Namespace ViewModel

    ''' <summary>
    ''' Base of the feature rows (ViewModel_CSVFeature, ViewModel_FeatureAndOperation, ViewModel_CSV_OPR):
    ''' the status of the feature in the part program, which the rows override where they keep it
    ''' elsewhere, and the change flags of the measuring strategy parameters.
    ''' </summary>
    Public Class ViewModelBase_Feature
        Inherits ViewModelBase_TreeView

        Private m_ID As String
        Private m_UidPCDCmd As ClsUID
        Private m_FileInfoPP As FileInfo
        Private m_IndexInPP As Integer?
        Private m_IsMarkedForWriteIt As Boolean
        Private m_IsAlreadyPresentInPP As Boolean
        Private m_IsAlreadyPresentPartially As Boolean
        Private m_IsVectorPointAlreadyPresentInPP As Boolean
        Private m_IsFeatureCouldNotBeWritten As Boolean
        Private ReadOnly m_ParameterChanges As New Dictionary(Of String, Boolean)

        Protected Sub New()
        End Sub

        Protected Sub New(parent As ViewModelBase_TreeView, lazyLoadChildren As Boolean)
            MyBase.New(parent, lazyLoadChildren)
        End Sub

        Public Overridable Property ID As String
            Get
                Return m_ID
            End Get
            Set(value As String)
                m_ID = value
                OnPropertyChanged(NameOf(ID))
            End Set
        End Property

        ''' <summary>The model behind the row; Nothing in the base.</summary>
        Public Overridable ReadOnly Property FeatureOrOperation As ICSVFeature
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>Identifies the row's command in the part program.</summary>
        Public Overridable Property UidPCDCmd As ClsUID
            Get
                Return m_UidPCDCmd
            End Get
            Set(value As ClsUID)
                m_UidPCDCmd = value
                OnPropertyChanged(NameOf(UidPCDCmd))
            End Set
        End Property

        Public Overridable Property FileInfoPP As FileInfo
            Get
                Return m_FileInfoPP
            End Get
            Set(value As FileInfo)
                m_FileInfoPP = value
                OnPropertyChanged(NameOf(FileInfoPP))
            End Set
        End Property

        Public Overridable Property IndexInPP As Integer?
            Get
                Return m_IndexInPP
            End Get
            Set(value As Integer?)
                m_IndexInPP = value
                OnPropertyChanged(NameOf(IndexInPP))
            End Set
        End Property

        Public Overridable Property IsMarkedForWriteIt As Boolean
            Get
                Return m_IsMarkedForWriteIt
            End Get
            Set(value As Boolean)
                m_IsMarkedForWriteIt = value
                OnPropertyChanged(NameOf(IsMarkedForWriteIt))
            End Set
        End Property

        Public Overridable Property IsAlreadyPresentInPP As Boolean
            Get
                Return m_IsAlreadyPresentInPP
            End Get
            Set(value As Boolean)
                m_IsAlreadyPresentInPP = value
                OnPropertyChanged(NameOf(IsAlreadyPresentInPP))
            End Set
        End Property

        Public Overridable Property IsAlreadyPresentPartially As Boolean
            Get
                Return m_IsAlreadyPresentPartially
            End Get
            Set(value As Boolean)
                m_IsAlreadyPresentPartially = value
                OnPropertyChanged(NameOf(IsAlreadyPresentPartially))
            End Set
        End Property

        Public Overridable Property IsVectorPointAlreadyPresentInPP As Boolean
            Get
                Return m_IsVectorPointAlreadyPresentInPP
            End Get
            Set(value As Boolean)
                m_IsVectorPointAlreadyPresentInPP = value
                OnPropertyChanged(NameOf(IsVectorPointAlreadyPresentInPP))
            End Set
        End Property

        Public Overridable Property IsFeatureCouldNotBeWritten As Boolean
            Get
                Return m_IsFeatureCouldNotBeWritten
            End Get
            Set(value As Boolean)
                m_IsFeatureCouldNotBeWritten = value
                OnPropertyChanged(NameOf(IsFeatureCouldNotBeWritten))
            End Set
        End Property

        ' Row states for the filtered views of the execution order list.

        ''' <summary>Marked for writing.</summary>
        Public ReadOnly Property IsMarked As Boolean
            Get
                Return IsMarkedForWriteIt
            End Get
        End Property

        ''' <summary>Present in the part program as PO vector point.</summary>
        Public ReadOnly Property IsPOFeature As Boolean
            Get
                Return IsVectorPointAlreadyPresentInPP
            End Get
        End Property

        ''' <summary>Present in the part program as measurement feature.</summary>
        Public ReadOnly Property IsMeasurementFeatureAlreadyPresentInPP As Boolean
            Get
                Return IsAlreadyPresentInPP
            End Get
        End Property

        Public ReadOnly Property HasFeatureOrVectorPointCommandsInPP As Boolean
            Get
                Return IsAlreadyPresentInPP OrElse IsVectorPointAlreadyPresentInPP
            End Get
        End Property

        ''' <summary>
        ''' Change flag of a measuring strategy parameter, by parameter name (e.g.
        ''' "TELRILIN_OFFSET_PROBING_PT"); False for a name never set. The empty name reads True when
        ''' any parameter is flagged.
        ''' </summary>
        Default Public Property Item(paramName As String) As Boolean
            Get
                If String.IsNullOrEmpty(paramName) Then Return m_ParameterChanges.ContainsValue(True)
                Dim flag As Boolean
                Return m_ParameterChanges.TryGetValue(paramName, flag) AndAlso flag
            End Get
            Set(value As Boolean)
                m_ParameterChanges(If(paramName, String.Empty)) = value
                OnPropertyChanged("Item[]")
            End Set
        End Property

        ''' <summary>
        ''' Puts an alignment (the command holding the matrix) behind the row's command in the part
        ''' program, named WKS_ and the row's ID, unless one of that name is there already. Without a
        ''' command of the row in the part program nothing is written.
        ''' </summary>
        Public Async Function AlignFeaturesAsync(FeatureAndOprView As ViewModel_FeatureAndOperation) As Task
            Dim cmd As PCDLRN.Command = FeatureAndOprView?.UidPCDCmd?.FindCommandAndPositionCursorBehindIt()
            If cmd Is Nothing Then Return
            Dim alignmentName As String = "WKS_" & FeatureAndOprView.ID
            Await Task.Run(Sub() ClsWriteFeaturesToPP.Schreibe_WKS_IfNotYetPresent(cmd, alignmentName))
        End Function

    End Class

End Namespace
