' Extends a mapping item with its state in the PCDLRN part program. The constructor copies the
' base item and marks the stored high/low unique ID as valid when neither half is -1. When a
' command list is given, it also looks up the command with that ID and records whether it exists
' and its ID text. Every property raises a change notification for binding.
Option Explicit On
Option Strict On

Imports System.Windows
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.WpfCustomControlLib

Namespace ViewModel
Public Class ClsMappedIPEItem
    Inherits ClsIPEMappenItem
    Private Const ConstClassName As String = "ClsInspectionPlanMappen"


    Public Sub New(ByVal _MappenItem As ClsIPEMappenItem, ByVal _cmds As PCDLRN.Commands)
        MyBase.New(_MappenItem)
        Try
            ' A -1 in either half means no ID is assigned; Hi=5 with Lo=-1 stays invalid.
            If _MappenItem.PCDUidHi <> -1 AndAlso _MappenItem.PCDUidLo <> -1 Then
                IsValidUidAssigned = True
            End If


            If Not IsNothing(_cmds) Then
                ' The lookup runs even for an invalid ID. An item counts as present only when a
                ' command is found and its ID is non-empty, and that ID becomes NamePCDFeature.
                Dim Command As PCDLRN.Command = _cmds.FindByUniqueID(_MappenItem.PCDUidHi, _MappenItem.PCDUidLo)
                If Not IsNothing(Command) AndAlso Not String.IsNullOrEmpty(Command.ID) Then
                    IsAlreadyPresentInPP = True
                    NamePCDFeature = Command.ID
                End If
            End If
        Catch ex As Exception
            Dim ProcedureName As String = String.Format("{0} - Sub New()", ConstClassName)
            CustomMessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private _IsValidUidAssigned As Boolean
    Public Property IsValidUidAssigned() As Boolean
        Get
            Return _IsValidUidAssigned
        End Get
        Set
            _IsValidUidAssigned = Value
            OnPropertyChanged("IsValidUidAssigned")
        End Set
    End Property


    Private _IsAlreadyPresentInPP As Boolean
    Public Property IsAlreadyPresentInPP() As Boolean
        Get
            Return _IsAlreadyPresentInPP
        End Get
        Set
            _IsAlreadyPresentInPP = Value
            OnPropertyChanged("IsAlreadyPresentInPP")
        End Set
    End Property

    Private _NamePCDFeature As String
    Public Property NamePCDFeature() As String
        Get
            Return _NamePCDFeature
        End Get
        Set
            _NamePCDFeature = Value
            OnPropertyChanged("NamePCDFeature")
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides the base SystemID only when the object is accessed as ClsMappedIPEItem;
    ''' through a base-class reference the base member is used instead of IPESystemID.
    ''' </summary>
    Public Shadows Property SystemID() As String
        Get
            Return IPESystemID
        End Get
        Set
            IPESystemID = Value
            Me.OnPropertyChanged("SystemID")
        End Set
    End Property


End Class
End Namespace
