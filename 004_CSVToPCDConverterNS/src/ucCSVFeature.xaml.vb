' Interaktionslogik für ucCSVFeature.xaml
Partial Public Class UcCSVFeature
    Inherits System.Windows.Controls.UserControl


End Class
