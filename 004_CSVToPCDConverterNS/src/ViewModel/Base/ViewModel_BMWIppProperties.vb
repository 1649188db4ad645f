Imports System.Globalization
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel

    ''' <summary>
    ''' The values of a feature imported from a BMW IPP file (I++ keys of the import dictionary): type
    ''' and the characteristics 1 to 6, which are the distance axes D, X, Y, Z, DA and DB.
    ''' </summary>
    Public Class ViewModel_BMWIppProperties
        Inherits ViewModelBase_TreeView

        Public Sub New()
        End Sub

        Public Sub New(CSVFeature As ClsCSVFeature, VM_CSVFeature As ViewModel_CSVFeature)
            Me.CSVFeature = CSVFeature
            Me.VM_CSVFeature = VM_CSVFeature
            VM_IsChangeFeature = New ViewModel_IsChangeOnFeature(VM_CSVFeature)
            Type = If(CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.Type"), CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.TYPE"))
            Dim outputSelection As String() = If(CSVFeature.Get_ValueFromDictionaryIfKeyExist("QC.GeoObjectDetail"), String.Empty).Split("/"c)
            Characteristic_1 = New ViewModel_Chacteristic(CSVFeature, "1", outputSelection)
            Characteristic_2 = New ViewModel_Chacteristic(CSVFeature, "2", outputSelection)
            Characteristic_3 = New ViewModel_Chacteristic(CSVFeature, "3", outputSelection)
            Characteristic_4 = New ViewModel_Chacteristic(CSVFeature, "4", outputSelection)
            Characteristic_5 = New ViewModel_Chacteristic(CSVFeature, "5", outputSelection)
            Characteristic_6 = New ViewModel_Chacteristic(CSVFeature, "6", outputSelection)
        End Sub

        Public ReadOnly Property CSVFeature As ClsCSVFeature
        Public ReadOnly Property VM_CSVFeature As ViewModel_CSVFeature

        ''' <summary>Nothing while the feature view is not part of a feature list.</summary>
        Public ReadOnly Property VM_CSVSettings As ViewModel_Settings
            Get
                Return VM_CSVFeature?.VM_CSVFeatures?.VM_CSVSettings
            End Get
        End Property

        Private _VM_IsChangeFeature As ViewModel_IsChangeOnFeature
        Public Property VM_IsChangeFeature As ViewModel_IsChangeOnFeature
            Get
                Return _VM_IsChangeFeature
            End Get
            Set(value As ViewModel_IsChangeOnFeature)
                _VM_IsChangeFeature = value
                OnPropertyChanged(NameOf(VM_IsChangeFeature))
            End Set
        End Property

        Public ReadOnly Property Type As String

        Public ReadOnly Property Characteristic_1 As ViewModel_Chacteristic
        Public ReadOnly Property Characteristic_2 As ViewModel_Chacteristic
        Public ReadOnly Property Characteristic_3 As ViewModel_Chacteristic
        Public ReadOnly Property Characteristic_4 As ViewModel_Chacteristic
        Public ReadOnly Property Characteristic_5 As ViewModel_Chacteristic
        Public ReadOnly Property Characteristic_6 As ViewModel_Chacteristic

        ''' <summary>True when a characteristic carries a tolerance; otherwise the feature is a nominal value only.</summary>
        Public ReadOnly Property IsDefinedWithTolerances As Boolean
            Get
                Return {Characteristic_1, Characteristic_2, Characteristic_3, Characteristic_4, Characteristic_5, Characteristic_6}.Any(
                    Function(c) c IsNot Nothing AndAlso (Not String.IsNullOrEmpty(c.LoTol) OrElse Not String.IsNullOrEmpty(c.UpTol)))
            End Get
        End Property

        ''' <summary>One characteristic: nominal and tolerances from the keys IPE.Characteristic.n and TolCharacteristicn.</summary>
        Public Class ViewModel_Chacteristic

            Public Sub New(CSVFeature As ClsCSVFeature, Number As String, OutputSelection As String())
                Dim nominal As String = CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.Characteristic." & Number)
                Characteristic = CSVFeature.ConvertToFormattedString(nominal, 3)
                Dim value As Double
                If Double.TryParse(nominal, NumberStyles.Float, CultureInfo.InvariantCulture, value) Then dNennwert = value
                LoTol = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic" & Number & ".LowerToleranceValue"), 3)
                UpTol = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic" & Number & ".UpperToleranceValue"), 3)
                IsOutputRequested = OutputSelection.Contains(Number) OrElse Not String.IsNullOrEmpty(LoTol) OrElse Not String.IsNullOrEmpty(UpTol)
            End Sub

            Public ReadOnly Property Characteristic As String
            ''' <summary>The nominal as a number; 0 when the file has none.</summary>
            Public ReadOnly Property dNennwert As Double
            Public ReadOnly Property LoTol As String
            Public ReadOnly Property UpTol As String
            ''' <summary>Named in the output selection (QC.GeoObjectDetail) or toleranced.</summary>
            Public ReadOnly Property IsOutputRequested As Boolean

        End Class

    End Class

End Namespace
