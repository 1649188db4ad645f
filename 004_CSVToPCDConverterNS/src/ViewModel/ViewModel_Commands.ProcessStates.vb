Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports CommunityToolkit.Mvvm.Input
Imports Common.BasisKlassen
Imports Common.CommonEnumerations.CONSTANTS_BMWDataExtract
Imports Common.CommonEnumerations.CONSTANTS_GUI_Texts
Imports Common.CommonEnumerations.ENUM_ALIGNMENT
Imports Common.CommonEnumerations.ENUM_ANALYZE_PCDMISCODE
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_DIA_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_DISTANCEMINMAX_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_PLANE_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_POINTS_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_POINTS_DISTANCEMIC_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_POSORI_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_AXIS_NAME
Imports Common.CommonEnumerations.ENUM_BMWExport
Imports Common.CommonEnumerations.ENUM_CADCoordinateSystem_Klasse
Imports Common.CommonEnumerations.ENUM_DEVIATION_SIGN
Imports Common.CommonEnumerations.ENUM_GEO_INTERSECTION
Imports Common.CommonEnumerations.ENUM_INDIVIDUAL_TOOL_ORIENTATION
Imports Common.CommonEnumerations.ENUM_LIMITVALUE
Imports Common.CommonEnumerations.ENUM_NOMINALVALUE
Imports Common.CommonEnumerations.ENUM_OPERATION
Imports Common.CommonEnumerations.ENUM_PCDMIS_DECLARE
Imports Common.CommonEnumerations.ENUM_PCDMIS_CD
Imports Common.CommonEnumerations.ENUM_SystemUnit
Imports Common.CommonEnumerations.ENUM_TRAFO_MODE
Imports Common.CommonEnumerations.PCDLrnMode
Imports Common.CommonEnumerations.PCDMIS_VERSION
Imports Common.Converters
Imports Common.Helper
Imports Common.LambdaExprBuilderHelper
Imports Common.PCDConnections
Imports Common.PCDInfo.REFPNT
Imports Common.PCDWrapper_NS
Imports Common.WpfCustomControlLib
Imports CSVConverter.ViewModel.ViewModelLocator

Namespace ViewModel

    Partial Public Class ViewModel_Commands

        ''' <summary>
        ''' Nested in the class, so code outside it refers to this enum as
        ''' ViewModel_Commands.ENUM_PROCESS; its underlying type is Integer and the members count up
        ''' from 0 in declaration order, so reordering them changes any stored or compared number.
        ''' </summary>
        Public Enum ENUM_PROCESS
            ''' <summary>
            ''' Value 0, which is also what an ENUM_PROCESS field or variable holds before
            ''' assignment, so a state never set reads as ACCESSIBLE.
            ''' </summary>
            ACCESSIBLE
            ''' <summary>
            ''' Value 1.
            ''' </summary>
            NOTPRESENT
            ''' <summary>
            ''' Value 2; a member added after this one gets 3 and leaves the existing values
            ''' unchanged.
            ''' </summary>
            NOTACCESSIBLE
        End Enum

    End Class

End Namespace
