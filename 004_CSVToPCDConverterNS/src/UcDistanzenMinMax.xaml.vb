' Code-behind with an empty class body, adding no state, handlers or members.
Imports System.Windows.Controls

Public Class UcDistanzenMinMax
End Class
