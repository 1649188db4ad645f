''' <summary>
''' The file pickers show the paths of InspectionFileOneView and InspectionFileTwoView; below them a
''' UcInspectionFileToCompare lists the features of each file.
''' </summary>
Public Class UcCompareTwoIppFormattedInspectionFiles

End Class
