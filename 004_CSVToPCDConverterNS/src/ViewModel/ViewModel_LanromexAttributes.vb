' Builds a view model for each CSV feature that exposes the Lanromex point number and up to five
' tolerance slots for display. The constructor checks the feature's settings, then picks slots by
' the single-letter DirectionOfCheck. It pairs each slot's K-field lookup with an entry of
' AxisLevelAttributesPerFeature, chosen by position. Each slot is a
' ViewModel_LanromexAttributesPerAxis that only holds the K-field object and a level string.
' Option Compare Text makes the Select Case on the direction letter case-insensitive, so "x" is
' handled like "X".
Option Compare Text

Imports System.Windows
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib


Namespace ViewModel
    ''' <summary>
    ''' Per-feature view model for the Lanromex tolerance display. TolItem_1 to TolItem_3 follow the
    ''' X, Y and Z fields. TolItem_4 holds a single non-axis value (RT, D, W, L or N). Slots that do
    ''' not apply to the direction of check stay Nothing.
    ''' </summary>
    Public Class ViewModel_LanromexAttributes
        ''' <summary>
        ''' Prefix of the message box caption built in the constructor, giving
        ''' "ViewModel_LanromexAttributes Sub New()".
        ''' </summary>
        Private Const ConstClassName As String = "ViewModel_LanromexAttributes"
        ''' <summary>
        ''' Snapshot of the feature's Lanromex attributes taken in the constructor; it is not
        ''' refreshed when CSVFeature is later replaced through its setter.
        ''' </summary>
        Private _LanromexIDAttributes As ClsLanromexIDAttributes
        Protected _CSVFeature As ClsCSVFeature
        ''' <summary>
        ''' TolItemX: the X in the name is the same like the Polarisation value; 
        '''           depend of the Bewegungsrichtung of the AProbe from an opr  
        ''' </summary>
        Protected _TolItem_1 As ViewModel_LanromexAttributesPerAxis
        ''' <summary>
        ''' Same pattern as _TolItem_1; the slot stays Nothing unless the constructor's direction
        ''' case creates it.
        ''' </summary>
        Protected _TolItem_2 As ViewModel_LanromexAttributesPerAxis
        Protected _TolItem_3 As ViewModel_LanromexAttributesPerAxis
        Protected _TolItem_4 As ViewModel_LanromexAttributesPerAxis
        ''' <summary>
        ''' Not assigned by the constructor; only the TolItem_5 setter fills it.
        ''' </summary>
        Protected _TolItem_5 As ViewModel_LanromexAttributesPerAxis
        ''' <summary>
        ''' Returns the constructor's snapshot, so it stays Nothing for features without settings or
        ''' of another company, while PunktNumber reads through CSVFeature directly.
        ''' </summary>
        Public ReadOnly Property LanromexIDAttributes As ClsLanromexIDAttributes
            Get
                Return Me._LanromexIDAttributes
            End Get
        End Property
        ''' <summary>
        ''' Fills only the slots that match DirectionOfCheck. Every early exit leaves all slots
        ''' Nothing. A feature without settings or of another company also leaves
        ''' LanromexIDAttributes Nothing.
        ''' </summary>
        Public Sub New(ByRef CurCSVFeature As ClsCSVFeature)
            Dim MethodeName As String = ConstClassName & " Sub New()"

            ' Must come before the Try because the CSVFeature property used below reads this
            ' field, and the Catch needs it for the feature name in its message.
            Me._CSVFeature = CurCSVFeature

            Try
                ' OrElse short-circuits, so Firma is only read when settings exist.
                If CSVFeature.CSVSettings Is Nothing OrElse CSVFeature.CSVSettings.Firma <> ENUM_COMPANIES.LANROMEX Then
                    Exit Sub
                End If


                Me._LanromexIDAttributes = CSVFeature.LanromexIDAttributes

                ' Features whose name contains "_01" keep their Lanromex attributes but get no
                ' tolerance slots; String.Contains is an ordinal, case-sensitive match and is not
                ' affected by Option Compare Text.
                If CurCSVFeature.CSVFeatureName.Contains("_01") = True Then
                    Exit Sub
                End If

                Dim axis As String = _CSVFeature.DirectionOfCheck            ''' damit kann über die Achse, mittels der Polarization im KFields, die CSVSpalte in der alles steht abgerufen werden

                ' The level list is used by position in the order of the slots filled: for "P",
                ' entry 0 goes to the X slot and entry 1 to the Y slot. "F" maps entries 0 and 1
                ' to Y and Z, "S" maps them to X and Z, and "A" maps entries 0 to 2 to X, Y and Z.
                ' A letter with no matching Case leaves every slot Nothing.
                Select Case axis
                    Case "X"
                        ' For the single-axis letters the slot is created only when the level list
                        ' has at least one entry, so an empty or missing list leaves all slots
                        ' Nothing, unlike the multi-axis cases below.
                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            ' With the RT rule active, the value goes to slot 4 through the
                            ' K-field assigned to axis RT instead of to the axis slot, and it
                            ' still takes level entry 0.
                            If CSVFeature.IsNewRTRuleForPointLabelActive = True Then
                                _TolItem_4 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAssignedToAxis("RT"))
                                _TolItem_4.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                            Else
                                _TolItem_1 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("X"))
                                _TolItem_1.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                            End If
                        End If

                    Case "Y"
                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            If CSVFeature.IsNewRTRuleForPointLabelActive = True Then
                                _TolItem_4 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAssignedToAxis("RT"))
                                _TolItem_4.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                            Else
                                _TolItem_2 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("Y"))
                                _TolItem_2.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                            End If
                        End If

                    Case "Z"
                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            If CSVFeature.IsNewRTRuleForPointLabelActive = True Then
                                _TolItem_4 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAssignedToAxis("RT"))
                                _TolItem_4.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                            Else
                                _TolItem_3 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("Z"))
                                _TolItem_3.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                            End If
                        End If

                    Case "P"
                        ' Slots are created before the level check, so with a short list they
                        ' exist with Level Nothing; a list of one entry for "P" sets
                        ' TolItem_1.Level and leaves TolItem_2.Level Nothing.
                        _TolItem_1 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("X"))
                        _TolItem_2 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("Y"))

                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            _TolItem_1.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                        End If
                        ' Count > 1 guards index 1; each index is checked on its own, so a shorter
                        ' list fills only the leading slots.
                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 1 Then
                            _TolItem_2.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(1)
                        End If

                    Case "F"
                        _TolItem_2 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("Y"))
                        _TolItem_3 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("Z"))

                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            _TolItem_2.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                        End If
                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 1 Then
                            _TolItem_3.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(1)
                        End If

                    Case "S"
                        _TolItem_1 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("X"))
                        _TolItem_3 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("Z"))

                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            _TolItem_1.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                        End If
                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 1 Then
                            _TolItem_3.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(1)
                        End If

                    Case "A"
                        _TolItem_1 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("X"))
                        _TolItem_2 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("Y"))
                        _TolItem_3 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("Z"))

                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            _TolItem_1.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                        End If
                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 1 Then
                            _TolItem_2.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(1)
                        End If
                        ' Index 2 needs three entries; with only two, TolItem_3 exists but keeps
                        ' Level Nothing.
                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 2 Then
                            _TolItem_3.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(2)
                        End If

                    Case "V" ''' Formtolleranz, z.B für Gerade oder Ebene
                        ' Unlike the RT-rule branch of the X, Y and Z cases, this looks the
                        ' K-field up by axis letter "RT".
                        _TolItem_4 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("RT"))

                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            _TolItem_4.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                        End If

                    Case "D" ''' Durchmesser 
                        ' D, W, L and N follow the same pattern as V: slot 4 gets the K-field of
                        ' that letter, and level entry 0 when the list has one.
                        _TolItem_4 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("D"))

                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            _TolItem_4.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                        End If

                    Case "W" ''' Weite
                        _TolItem_4 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("W"))

                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            _TolItem_4.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                        End If

                    Case "L" ''' Länge
                        _TolItem_4 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("L"))

                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            _TolItem_4.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                        End If

                    Case "N" ''' Winkligkeit
                        _TolItem_4 = New ViewModel_LanromexAttributesPerAxis(_CSVFeature.LanromexIDAttributes.KFieldsPerFeature.FindByAxisLetter("N"))

                        If CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature.Count > 0 Then
                            _TolItem_4.Level = CurCSVFeature.LanromexIDAttributes.AxisLevelAttributesPerFeature(0)
                        End If

                End Select

            Catch ex As Exception
                ' Any exception from the lookups is shown as a warning with the feature name after
                ' a blank line. Slots assigned before the failure keep their values and the rest
                ' stay Nothing.
                CustomMessageBox.Show(ex.Message & ControlChars.NewLine & ControlChars.NewLine & _CSVFeature.CSVFeatureName,
                            MethodeName,
                            MessageBoxButton.OK,
                            MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Hidden from property-grid style views, so only the display properties appear there.
        ''' </summary>
        <ComponentModel.BrowsableAttribute(False)>
        Public Property CSVFeature As ClsCSVFeature
            Get
                Return _CSVFeature
            End Get
            Set(value As ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property
        ''' <summary>
        ''' Joins number and letter without a separator, so "12" and "A" give "12A"; it reads
        ''' through CSVFeature each time and throws if the feature's LanromexIDAttributes is
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property PunktNumber() As String
            Get
                Return CSVFeature.LanromexIDAttributes.FeatureNumber & CSVFeature.LanromexIDAttributes.FeatureSequenceLetter
            End Get
        End Property

        Public ReadOnly Property FeatureNumber() As String
            Get
                Return CSVFeature.LanromexIDAttributes.FeatureNumber
            End Get
        End Property

        Public ReadOnly Property FeatureSequenceLetter() As String
            Get
                Return CSVFeature.LanromexIDAttributes.FeatureSequenceLetter
            End Get
        End Property

        ''' <summary>
        ''' The setters let callers replace a slot after construction; the constructor's slot
        ''' selection and level assignment are not run again.
        ''' </summary>
        Public Property TolItem_1() As ViewModel_LanromexAttributesPerAxis
            Get
                Return _TolItem_1
            End Get
            Set(value As ViewModel_LanromexAttributesPerAxis)
                _TolItem_1 = value
            End Set
        End Property

        Public Property TolItem_2() As ViewModel_LanromexAttributesPerAxis
            Get
                Return _TolItem_2
            End Get
            Set(value As ViewModel_LanromexAttributesPerAxis)
                _TolItem_2 = value
            End Set
        End Property

        Public Property TolItem_3() As ViewModel_LanromexAttributesPerAxis
            Get
                Return _TolItem_3
            End Get
            Set(value As ViewModel_LanromexAttributesPerAxis)
                _TolItem_3 = value
            End Set
        End Property
        Public Property TolItem_4() As ViewModel_LanromexAttributesPerAxis
            Get
                Return _TolItem_4
            End Get
            Set(value As ViewModel_LanromexAttributesPerAxis)
                _TolItem_4 = value
            End Set
        End Property
        ''' <summary>
        ''' Hidden from property views in the same way as CSVFeature.
        ''' </summary>
        <ComponentModel.BrowsableAttribute(False)>
        Public Property TolItem_5() As ViewModel_LanromexAttributesPerAxis
            Get
                Return _TolItem_5
            End Get
            Set(value As ViewModel_LanromexAttributesPerAxis)
                _TolItem_5 = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Pairs one K-field lookup result with a level string; the parent constructor creates it and
    ''' sets Level afterwards, so Level is Nothing until then.
    ''' </summary>
    Public Class ViewModel_LanromexAttributesPerAxis
        Protected _KFieldsPerAxis As ClsKFieldsPerAxis
        Private _Level As String

        Sub New(ByRef CurKFieldsPerAxis As ClsKFieldsPerAxis)
            Try
                ' Stores whatever the lookup returned, including Nothing, without checking it.
                Me._KFieldsPerAxis = CurKFieldsPerAxis
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_LanromexAttributesPerAxis - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Property KFieldsPerAxis() As ClsKFieldsPerAxis
            Get
                Return _KFieldsPerAxis
            End Get
            Set(value As ClsKFieldsPerAxis)
                _KFieldsPerAxis = value
            End Set
        End Property

        ''' <summary>
        ''' Plain text taken by position from AxisLevelAttributesPerFeature in the parent
        ''' constructor.
        ''' </summary>
        Public Property Level() As String
            Get
                Return _Level
            End Get
            Set(value As String)
                _Level = value
            End Set
        End Property
    End Class
End Namespace
