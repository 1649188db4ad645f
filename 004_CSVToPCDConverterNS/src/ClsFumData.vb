' Turns one list of strings into a row object with sixteen text columns and an attached CSV_OPR.
' The constructor copies indices 0 to 15 in order. A list with fewer than sixteen entries throws
' at the first missing index, and the warning box shows the message. The columns from that index
' on, and Opr, then stay Nothing.
Imports System.ComponentModel
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib

Public Class ClsFumData

    Public Sub New(ByVal _KeyWordEntryItem As List(Of String))
        Dim methodeName = $"{NameOf(ClsFumData)} - Sub New()"

        Try
            Me.Column0 = _KeyWordEntryItem(0)
            Me.Column1 = _KeyWordEntryItem(1)
            Me.Column2 = _KeyWordEntryItem(2)
            Me.Column3 = _KeyWordEntryItem(3)
            Me.Column4 = _KeyWordEntryItem(4)
            Me.Column5 = _KeyWordEntryItem(5)
            Me.Column6 = _KeyWordEntryItem(6)
            Me.Column7 = _KeyWordEntryItem(7)
            Me.Column8 = _KeyWordEntryItem(8)
            Me.Column9 = _KeyWordEntryItem(9)
            Me.Column10 = _KeyWordEntryItem(10)
            Me.Column11 = _KeyWordEntryItem(11)
            Me.Column12 = _KeyWordEntryItem(12)
            Me.Column13 = _KeyWordEntryItem(13)
            Me.Column14 = _KeyWordEntryItem(14)
            Me.Column15 = _KeyWordEntryItem(15)

            ' Opr is created only after all sixteen columns are copied, so any earlier failure
            ' leaves it Nothing.
            Me.Opr = CreateOpr()

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Only Column0 carries a display name, which views that read DisplayNameAttribute use as its
    ''' header.
    ''' </summary>
    <DisplayName("Schlüsselwort")>
    Public Property Column0 As String
    Public Property Column1 As String
    Public Property Column2 As String
    Public Property Column3 As String
    Public Property Column4 As String
    Public Property Column5 As String
    Public Property Column6 As String
    Public Property Column7 As String
    Public Property Column8 As String
    Public Property Column9 As String
    Public Property Column10 As String
    Public Property Column11 As String
    Public Property Column12 As String
    Public Property Column13 As String
    Public Property Column14 As String
    Public Property Column15 As String

    Public Property Opr As CSV_OPR

    ' #####################################################################################################################################
    '
    ' private methodes
    '
    Private Function CreateOpr() As CSV_OPR
        Dim methodeName = $"{NameOf(ClsFumData)} - {NameOf(CreateOpr)}"

        ' A new default CSV_OPR; no column value is passed into it.
        Dim csvOpr As New CSV_OPR()

        Return csvOpr
    End Function

End Class
