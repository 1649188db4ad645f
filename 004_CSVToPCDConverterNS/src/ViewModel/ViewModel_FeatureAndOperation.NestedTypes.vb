' Declares nested types for the feature-and-operation view model: an axis enumeration, three event
' delegate signatures and a feature-type enumeration, with no state or logic.
Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.CompilerServices
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Interfaces.Interface_Datalist
Imports Common.CADAccessLibrary.Model
Imports Common.CADAccessLibrary.ViewModel
Imports Common.Helper.UIBehaviours.ExpanderBehaviors
Imports Common.PCDConnect.ViewModel
Imports Common.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.WpfCustomControlLib
Imports CSVConverter.Common
Imports CSVConverter.Viewmodel.Base
Imports CSVToPCDConverter_NS.ViewModel
Imports GongSolutions.Wpf.DragDrop
Imports Common.PCDINFO
Imports PCDLRN
Imports GongSolutions.Wpf.DragDrop.DragDropKeyStates

Namespace ViewModel
Partial Public Class ViewModel_FeatureAndOperation
    Inherits ViewModelBase_Feature
    Implements GongSolutions.Wpf.DragDrop.IDropTarget
    Implements Common.Helper.UIBehaviours.ExpanderBehaviors.IHasIsExpanded


#Region " Commands "
    ''' <summary>
    ''' The explicit values 0, 1 and 2 let X, Y or Z be cast to a fixed zero-based index, for
    ''' example CInt(Z) = 2.
    ''' </summary>
    Public Enum ENUMALIGN_AXIS
        X = 0
        Y = 1
        Z = 2
    End Enum

#End Region

#Region " Events "

    ''' <summary>
    ''' Each delegate passes the sending view model, strongly typed, with plain EventArgs, so a
    ''' handler gets no extra data and must read what it needs from the sender.
    ''' </summary>
    Public Delegate Sub EventTrackIsAlreadyPresentEventHandler(
 ByVal sender As ViewModel_FeatureAndOperation,
 ByVal e As EventArgs)

    Public Delegate Sub EventPOPointWasAddedEventHandler(
 ByVal sender As ViewModel_FeatureAndOperation,
 ByVal e As EventArgs)

    Public Delegate Sub EventIsSelectedHasChangedEventHandler(
        ByVal sender As ViewModel_FeatureAndOperation,
        ByVal e As EventArgs)
#End Region

#Region " Enums "

    ''' <summary>
    ''' With no explicit values, PO_POINT is 0 and REAL_FEATURE is 1, so an unassigned variable of
    ''' this type defaults to PO_POINT.
    ''' </summary>
    Public Enum ENUM_FEATURE_TYPE
        PO_POINT
        REAL_FEATURE
    End Enum

#End Region

End Class
End Namespace
