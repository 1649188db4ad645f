Imports System.Globalization
Imports Common.CommonEnumerations
Imports Common.Math.WAI

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' The settings of the import and of the writing of features, kept in an XML file
    ''' (XMLSerialize writes it, XMLSettingsReader reads it). A property that is not in the file
    ''' keeps the default given here.
    ''' Settings that hold one of the program's own enumerations (car side, group filter of the ESF
    ''' export, mode of showing IPP features) are kept as their number.
    ''' </summary>
    Public Class oCSVSettings

#Region "Enumerations"
        Public Enum ENUM_BEREICH
            Presswerk
            Produktion
            BEREICH_2D
            BEREICH_3D
        End Enum

        Public Enum ENUM_EINSZWEIDREI
            EINS = 1
            ZWEI = 2
            DREI = 3
        End Enum

        ''' <summary>When the fixture is adjusted: always, or after a yes/no question.</summary>
        Public Enum ENUM_FIXTURING_CASE
            Immer
            JaNein
        End Enum

        Public Enum ENUM_IMPORT_FILEFORMAT
            eCSV
            eSDRC
        End Enum

        ''' <summary>Where new commands go into the program.</summary>
        Public Enum ENUM_INSERTATMODE
            AtEnd
            fromCursor
            CurrentPoint
            AfterPPLabel
            EndOfActualTimeProgram
        End Enum

        Public Enum ENUM_JANEIN
            NEIN
            JA
        End Enum

        Public Enum ENUM_KOORDINATENSYSTEM
            Arm
        End Enum

        ''' <summary>Depth of the search path of a hole: from the standard or user defined (BenutzerDefinierteLochSuchlauftiefe).</summary>
        Public Enum ENUM_LOCHSUCHLAUFTIEFE
            Standard
            BenutzerDefiniert
            BenutzerDefinierteLochsuchlauftiefe = BenutzerDefiniert
        End Enum

        ''' <summary>Which dimensions are output.</summary>
        Public Enum ENUM_OUTPUT
            BOTH = 3
            NONE = 4
        End Enum

        Public Enum ENUM_POINTTYP
            VectorPoint
        End Enum

        Public Enum ENUM_SUCHLAUF
            Standard
        End Enum

        ''' <summary>How secondary RPS points (Neben-RPS) are written.</summary>
        Public Enum SCHREIBE_NEBENRPS
            WRITE_ALL
            WRITE_NEBENRPS_ONLY
        End Enum
#End Region

#Region "Company and language"
        Public Property Firma As ENUM_COMPANIES = ENUM_COMPANIES.Generic

        ''' <summary>True for the TELRILIN companies.</summary>
        Public ReadOnly Property IsTELRILIN As Boolean
            Get
                Select Case Firma
                    Case ENUM_COMPANIES.TELRILIN, ENUM_COMPANIES.TELRILIN_BRA, ENUM_COMPANIES.TELRILIN_MEX, ENUM_COMPANIES.TELRILIN_PTA
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>Two-letter language code of the user interface; empty for the language of the system.</summary>
        Public Property SelectedLanguage As String = String.Empty

        ''' <summary>The culture of SelectedLanguage, or the culture of the system's user interface when it is empty or unknown.</summary>
        Public ReadOnly Property SelectedCulture As CultureInfo
            Get
                If Not String.IsNullOrEmpty(SelectedLanguage) Then
                    Try
                        Return New CultureInfo(SelectedLanguage)
                    Catch ex As CultureNotFoundException
                    End Try
                End If
                Return CultureInfo.CurrentUICulture
            End Get
        End Property
#End Region

#Region "Writing into the program"
        Public Property InsertAtMode As ENUM_INSERTATMODE = ENUM_INSERTATMODE.AtEnd
        Public Property InsertAtLabel As String = String.Empty
        Public Property DimensionWriteAtMode As ENUM_INSERTATMODE = ENUM_INSERTATMODE.AtEnd
        Public Property DimensionsInsertAtLabel As String = String.Empty
        Public Property CreateDimensions As Boolean = True
        Public Property IsWriteGroups As Boolean
        Public Property IsWriteCSVGroup As Boolean
        Public Property IsWriteLabels As Boolean = True
        Public Property IsWriteStructurLabels As Boolean
        Public Property IsWriteTip As Boolean
        Public Property IsWritePCDAutoFeatureIfSupported As Boolean
        Public Property IsVWNormSchritteSchreiben As Boolean
        Public Property IsSchreibenFromEventSelected As Boolean
        Public Property IsXYZOutputUnconditioned As Boolean
        Public Property IsAssignArmEnvironmentDuringImport As Boolean
        Public Property IsAskedForFixtureAdjustmentDuringMainAlignmentLoop As Boolean
        Public Property AdjustFixturingCase As ENUM_FIXTURING_CASE = ENUM_FIXTURING_CASE.Immer
        Public Property NebenPRSTyp As SCHREIBE_NEBENRPS = SCHREIBE_NEBENRPS.WRITE_ALL
        Public Property OuputCase As ENUM_OUTPUT = ENUM_OUTPUT.BOTH
        Public Property PointType As ENUM_POINTTYP = ENUM_POINTTYP.VectorPoint
        Public Property Suchlauf1 As ENUM_SUCHLAUF = ENUM_SUCHLAUF.Standard
        Public Property LochSuchlauftiefeModus As ENUM_LOCHSUCHLAUFTIEFE = ENUM_LOCHSUCHLAUFTIEFE.Standard
        Public Property BenutzerDefinierteLochSuchlauftiefe As Double
        Public Property LangesLochAusrichten As ENUM_JANEIN = ENUM_JANEIN.NEIN
        Public Property IsFullScreenComment As ENUM_JANEIN = ENUM_JANEIN.NEIN
        Public Property Koordinatensystem As ENUM_KOORDINATENSYSTEM = ENUM_KOORDINATENSYSTEM.Arm
        Public Property Bereich As ENUM_BEREICH = ENUM_BEREICH.Presswerk
        Public Property InkrementB As Double
        Public Property MultiplikantInkrementB As ENUM_EINSZWEIDREI = ENUM_EINSZWEIDREI.EINS
        Public Property ResolutionBAxis As Double
        Public Property CopID As String = String.Empty
        Public Property DimensionTolerance As Double
        Public Property DimensionAxisForSurfaceVector As String = String.Empty
        Public Property OffsetArmPoint_T1A0B0 As New Point
        Public Property OffsetArmPoint_T2A0B0 As New Point
        Public Property OffsetArmPoint_T3A0B0 As New Point
        Public Property OffsetTaster_T1A0B0 As New Point
        Public Property OffsetTaster_T2A0B0 As New Point
        Public Property OffsetTaster_T3A0B0 As New Point
#End Region

#Region "Comparison with the program"
        ''' <summary>Thresholds of a change, as the user typed them (numbers of the machine's culture).</summary>
        Public Property Threshold_XYZ As String = CStr(0.01)
        Public Property Threshold_IJK As String = CStr(0.001)
        Public Property Threshold_TOL As String = CStr(0.01)
        Public Property Threshold_VAR As String = CStr(0.01)
        Public Property Threshold_Mappen As Double = 1
        Public Property IsChangemanagerSupportEnabledFor_Alignments As Boolean
        Public Property IsChangemanagerSupportEnabledFor_Comments As Boolean
        Public Property NumberOfHitsForUpdateFromCAD As Integer = 1
        Public Property MaxSearchLength As Double = 10
        Public Property MaxDistanceESFToCAD As Double = 1
#End Region

#Region "Files"
        ''' <summary>Text appended to the names of the XML data files (set from the command line, not kept in the file).</summary>
        <Xml.Serialization.XmlIgnore>
        Public Property XMLPostFix As String = String.Empty
        Public Property IPDFileName As String = String.Empty
        Public Property ProbeFileName As String = String.Empty
        Public Property SelectedProbeFile As String = String.Empty
        Public Property DefaultStandardPartFileName As String = String.Empty
        Public Property LastUserSelectedStandardpartFile As String = String.Empty
        Public Property IsStandardpartFromToolkitFolder As Boolean
        Public Property LastSelectedBMWIppDMSExportFile As String = String.Empty
        Public Property LastSelectedFileForExportToDCA3Plus As String = String.Empty
        Public Property LastFileFormatForCoreViewExport As String = String.Empty
        Public Property LetzteStatusCMDatei As String = String.Empty
        Public Property ImportedCSVFileList As New List(Of String)
        Public Property ImportedIppDMSFileList As New List(Of String)
        Public Property ImportedFileFormat As ENUM_IMPORT_FILEFORMAT = ENUM_IMPORT_FILEFORMAT.eCSV
        Public Property IsLastImportIPPDms As Boolean
        Public Property IsAutoLoadCSV As Boolean
        Public Property IsAutoLoadMR As Boolean
        Public Property IsRemoveMPCommentDuringCSVExport As Boolean
#End Region

#Region "View"
        Public Property IsPCDVisible As Boolean = True
        Public Property IsAttachedPPVisible As Boolean
        Public Property IsCenterlineVisible As Boolean
        Public Property IsShowMissingFeatures As Boolean
        Public Property IsShowXYZCoordColumn As Boolean
        Public Property IsZeigeRMEASDialog As Boolean
        Public Property IsSearchOnCommentsEnabled As Boolean
        Public Property SearchWithLike As String = String.Empty
        Public Property IsBitOnLayerFilterEnabled As Boolean
        Public Property IsBitOnLayerFilterSelected As Boolean
        Public Property IsAnimatedSwitchBitOnLayerFilterEnabled As Boolean
        Public Property OpenESFDialog As Boolean
        Public Property SelectedAnchorable As Integer = -1
        Public Property SelectedCarside As Integer
        Public Property SelectedGroupFilterExportESF As Integer
        Public Property ShowIppFeatureMode As Integer
        Public Property ModuleReadOrder As Integer
        Public Property IsMultiThreadingEnabled As Boolean
        Public Property NumberOfThreads As Integer = Environment.ProcessorCount
        Public Property IntervalTimer_PCD As Integer = 1000
        Public Property IntervalTimer_PP As Integer = 1000
#End Region

        ''' <summary>Writes the settings to the XML file, replacing it.</summary>
        Public Sub XMLSerialize(sFileName As String)
            XmlFile.Save(Me, sFileName)
        End Sub

    End Class

End Namespace

Namespace CSVConverter.DataAccessFromXMLFile

    ''' <summary>
    ''' Reads the import settings from DefaultCSVSettings.xml in the user's roaming application
    ''' data folder, below the company and product name of the running program (the file the
    ''' settings view writes). A missing, empty or unreadable file gives the default settings.
    ''' </summary>
    Public Class XMLSettingsReader

        Public Const SettingsFileName As String = "DefaultCSVSettings.xml"

        ''' <summary>The settings file; the constructor sets the file of the running program.</summary>
        Public Property FilePath As String

        Public Sub New()
            FilePath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                       System.Windows.Forms.Application.CompanyName, System.Windows.Forms.Application.ProductName, SettingsFileName)
        End Sub

        Public Function GetSettings() As Global.Common.ProcessINSFile.ProcessINSFile.oCSVSettings
            Dim Settings = Global.Common.ProcessINSFile.XmlFile.Load(Of Global.Common.ProcessINSFile.ProcessINSFile.oCSVSettings)(FilePath)
            If Settings Is Nothing Then
                Trace.WriteLine($"XMLSettingsReader - default settings, {FilePath} is missing or unreadable")
                Return New Global.Common.ProcessINSFile.ProcessINSFile.oCSVSettings
            End If
            Return Settings
        End Function

    End Class

End Namespace
