''' <summary>
''' Empty code-behind for a XAML view that defines no behaviour.
''' </summary>
Public Class ucInspectionPlanMappen

End Class
