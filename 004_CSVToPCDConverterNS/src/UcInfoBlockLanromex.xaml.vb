''' <summary>
''' This class is bound to UcInfoBlockLanromex.xaml through x:Class, so both names must change together.
''' </summary>
Public Class UcInfoBlockLanromex
End Class
