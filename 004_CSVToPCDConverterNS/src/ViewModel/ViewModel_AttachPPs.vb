' Builds an observable collection of ViewModel_AttachPP items, one per PCD part program, each
' wrapping a ProcessINSFile.AttachPP created from that program. One constructor takes the programs
' from ClsMessprogrammView entries, and the other walks a PCDLRN.PartPrograms collection. Both
' keep the part-program collection in PPs, which AttachActivePPPresenter later uses to reach the
' application's active program. FileNames and the two Find functions read the items' FileName
' values. The Find functions resolve each name against the programs PCD has open before looking up
' a command by ID.
Imports System.ComponentModel
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Common.PCDConnect.ViewModel
Imports PCDLRN
Imports IppDMSServiceLibrary
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib

Namespace ViewModel
  ''' <summary>
  ''' ViewModel_AttachPPs enthält eine Anzahl von ViewModel_AttachPP
  ''' </summary>
  Public Class ViewModel_AttachPPs
    Inherits Common.MTObservableCollection.MTObservableCollection(Of ViewModel_AttachPP)

#Region "Fields"
    Private Const ConstClassName As String = "ViewModel_AttachPPs"

    ''' <summary>
    ''' Set only by the ClsMessprogrammView constructor and Nothing otherwise.
    ''' </summary>
    Private ReadOnly MessprogrammeView As ObservableCollection(Of ClsMessprogrammView)
    ''' <summary>
    ''' Holds the constructor argument. In the view-list constructor it comes from each program's
    ''' Parent, so the last entry's value is kept. It stays Nothing for the parameterless
    ''' constructor or an empty list, and AttachActivePPPresenter then returns Nothing.
    ''' </summary>
    Private ReadOnly PPs As PCDLRN.PartPrograms
#End Region

#Region "shadowed Properties"
    Private _Dictionary_MessprogrammeAttached As Dictionary(Of String, System.IO.FileInfo)
    Public Property Dictionary_MessprogrammeAttached() As Dictionary(Of String, System.IO.FileInfo)
      Get
        Return _Dictionary_MessprogrammeAttached
      End Get
      Set
        _Dictionary_MessprogrammeAttached = Value
      End Set
    End Property
#End Region

#Region "Constructers and intializer"
    ''' <summary>
    ''' Leaves the collection empty and both fields Nothing.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal _MessprogrammeView As ObservableCollection(Of ClsMessprogrammView))
      Dim sMethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Sub New()")

      Try
        MessprogrammeView = _MessprogrammeView
        For Each _MessprogrammView In MessprogrammeView
          PPs = _MessprogrammView.Messprogramm.Parent
          Dim AttachPP As New ProcessINSFile.AttachPP(_MessprogrammView.Messprogramm)
          Dim item As New ViewModel_AttachPP(AttachPP)
          Me.Add(item)
        Next _MessprogrammView

      Catch ex As Exception
        ' Items added before a failure stay in the collection, and later entries are not added.
        CustomMessageBox.Show(ex.Message, sMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
      End Try
    End Sub
    Public Sub New(ByVal _PPs As PCDLRN.PartPrograms)
      Dim sMethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Sub New()")

      Try
        PPs = _PPs
        ' Indexes the part programs from 1 to Count, so an empty PartPrograms adds no items.
        For Index As Integer = 1 To _PPs.Count
          Dim PP As PCDLRN.PartProgram
          PP = _PPs.Item(Index)
          Dim AttachPP As New ProcessINSFile.AttachPP(PP)
          Dim item As New ViewModel_AttachPP(AttachPP)
          Me.Add(item)
        Next Index
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, sMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
      End Try

    End Sub
#End Region

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ViewModel_AttachPP)
      MyBase.InsertItem(index, item)

    End Sub
    ''' <summary>
    ''' Returns the FileName of every item in collection order, duplicates included; an empty
    ''' collection gives an empty array.
    ''' </summary>
    Public ReadOnly Property FileNames() As String()
      Get
        Dim vFileNames As New List(Of String)
        For Each VM_AttachPP As ViewModel_AttachPP In Me
          vFileNames.Add(VM_AttachPP.FileName)
        Next VM_AttachPP
        Return vFileNames.ToArray
      End Get
    End Property
    Public ReadOnly Property AttachActivePPPresenter() As ViewModel_AttachPP
      Get
        If PPs IsNot Nothing Then
          ' String.Equals(String, String) compares ordinally and case-sensitively. With no match
          ' the result is Nothing, while two items with the same file name make SingleOrDefault
          ' throw.
          Return Me.Where(Function(x) (String.Equals(x.FileName, PPs.Application.ActivePartProgram.FullName))).SingleOrDefault()
        Else
          Return Nothing
        End If
      End Get
    End Property
    ''' <summary>
    ''' Searches in collection order and returns the first command with sID, setting
    ''' ViewModel_AttachPP to its owner. An attached file that PCD no longer has open is skipped.
    ''' On no match or an error, both results are Nothing and errors are only shown.
    ''' </summary>
    Public Function Find_CmdByID_InAllAttachedPPs(sID As String, PCD As PCDLRN.Application, ByRef ViewModel_AttachPP As ViewModel_AttachPP) As PCDLRN.Command
      Dim item As PCDLRN.Command = Nothing
      ViewModel_AttachPP = Nothing
      Try
        For Each AttachPP As ViewModel_AttachPP In Me
          ' Resolves the program by file name through the PCD argument's PartPrograms rather than
          ' through the stored PPs field.
          Dim PP As PCDLRN.PartProgram = PCD.PartPrograms.Item(AttachPP.FileName)
          If PP Is Nothing Then
            Continue For
          End If
          item = PP.Commands.Item(sID)
          If item IsNot Nothing Then
            ViewModel_AttachPP = AttachPP
            Exit For
          End If
        Next AttachPP
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, "ViewModel_AttachPPs - Find_CmdByID_InAllAttachedPPs()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
      End Try
      Return item
    End Function
    ''' <summary>
    ''' Same search as Find_CmdByID_InAllAttachedPPs: the first match in collection order wins, and
    ''' a file not open in PCD is skipped.
    ''' </summary>
    Public Function Find_CmdByID_InAttachedPP(sID As String, PCD As PCDLRN.Application, ByRef ViewModel_AttachPP As ViewModel_AttachPP) As PCDLRN.Command
      ' Apart from the message caption, the body is the same as Find_CmdByID_InAllAttachedPPs, so
      ' both return the same results for the same arguments.
      Dim item As PCDLRN.Command = Nothing
      ViewModel_AttachPP = Nothing
      Try
        For Each AttachPP As ViewModel_AttachPP In Me
          Dim PP As PCDLRN.PartProgram = PCD.PartPrograms.Item(AttachPP.FileName)
          If PP Is Nothing Then
            Continue For
          End If
          item = PP.Commands.Item(sID)
          If item IsNot Nothing Then
            ViewModel_AttachPP = AttachPP
            Exit For
          End If
        Next AttachPP
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, "ViewModel_AttachPPs - Find_CmdByID_InAttachedPP()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
      End Try
      Return item
    End Function
  End Class
End Namespace
