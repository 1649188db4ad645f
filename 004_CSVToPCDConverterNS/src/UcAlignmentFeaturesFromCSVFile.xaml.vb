''' <summary>
''' Code-behind class with an empty body; it adds no members.
''' </summary>
Class UcAlignmentFeaturesFromCSVFile

End Class
