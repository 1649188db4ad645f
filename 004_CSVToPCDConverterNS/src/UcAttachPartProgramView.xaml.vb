''' <summary>
''' The wrapped part programs of a ClsAttachPartProgramPresenter; all layout is in the XAML.
''' </summary>
Public Class UcAttachPartProgramView

End Class
