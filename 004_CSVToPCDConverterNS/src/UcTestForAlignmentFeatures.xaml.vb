Imports System.Windows.Controls

''' <summary>
''' Code-behind holds only the designer constructor.
''' </summary>
Public Class UcTestForAlignmentFeatures
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub
End Class
