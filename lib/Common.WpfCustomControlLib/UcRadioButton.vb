''' <summary>
''' The radio button of the program's views; looks like a RadioButton unless a style dresses it.
''' </summary>
Public Class UcRadioButton
    Inherits RadioButton
End Class
