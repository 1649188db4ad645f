''' <summary>
''' Lengths of the parts of a dimension element's measuring-strategy ID that ClsVerifyFunktionsmasse reads
''' through FindByID_VMCSVFeature. The part that ties the key data to the target function is read from the
''' start of the ID and not compared further, so it takes no characters.
''' </summary>
Public Module ConstMaßElementMessstrategie
    Public Const SchlüsseldatenZuZielfunktion As Integer = 0
End Module
