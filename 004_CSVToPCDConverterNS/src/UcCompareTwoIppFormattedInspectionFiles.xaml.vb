''' <summary>
''' Both file pickers bind straight to InspectionFile_A and InspectionFile_B.
''' </summary>
Public Class UcCompareTwoIppFormattedInspectionFiles

End Class
