Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib

Namespace ViewModel
    ''' <summary>
    ''' Wraps one CSV feature in one presenter per displayed value: position, three direction
    ''' vectors, per-axis dimension and tolerance rows, and characteristic tolerances. It can reset
    ''' and query the presenters' change tracking.
    ''' </summary>
    Public Class CSVFeatureStatusView
        Inherits ViewModel_Base

#Region "Protected Member"
        ''' <summary>
        ''' Position and direction presenters start as Nothing and exist only once the constructor
        ''' reaches them. After a failed construction, the later ones stay Nothing.
        ''' </summary>
        Protected _XView As ClsIppPropertyPresenter
        Protected _YView As ClsIppPropertyPresenter
        Protected _ZView As ClsIppPropertyPresenter
        Protected _IView As ClsIppPropertyPresenter
        Protected _JView As ClsIppPropertyPresenter
        Protected _KView As ClsIppPropertyPresenter
        Protected _I1View As ClsIppPropertyPresenter
        Protected _J1View As ClsIppPropertyPresenter
        Protected _K1View As ClsIppPropertyPresenter
        Protected _I2View As ClsIppPropertyPresenter
        Protected _J2View As ClsIppPropertyPresenter
        Protected _K2View As ClsIppPropertyPresenter

        ''' <summary>
        ''' Dimension and tolerance presenters start as empty presenters. An absent tolerance
        ''' therefore still has an object to bind to and to reset.
        ''' </summary>
        Protected _DimXView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _DimYView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _DimZView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _TolXUpperView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _TolXLowerView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _TolYUpperView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _TolYLowerView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _TolZUpperView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _TolZLowerView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()

        Protected _Tol1UpperView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _Tol1LowerView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _Tol2UpperView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _Tol2LowerView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _Tol3UpperView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _Tol3LowerView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _Tol4UpperView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _Tol4LowerView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _Tol5UpperView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()
        Protected _Tol5LowerView As ClsIppPropertyPresenter = New ClsIppPropertyPresenter()


#End Region

#Region "Constructors"

        ''' <summary>
        ''' The constructor runs in a fixed order: position and direction presenters, then dimension
        ''' presenters, then collapsing the dimension rows, then the axis and characteristic
        ''' tolerances from the feature's dictionary. If _CSVFeature is Nothing, reading X already
        ''' throws, so the catch shows the warning and every position and direction presenter stays
        ''' Nothing.
        ''' </summary>
        Public Sub New(_CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature)
            ' A single Try covers the whole body. A failure in, say, the Y tolerance lookup keeps
            ' the X results already assigned and leaves Z and characteristics 1 to 4 at their
            ' defaults.
            Try

                ' Read as a composite format, "{0,10:F3}" means three decimals right-aligned in
                ' ten characters, e.g. 12.5 becomes "    12.500".
                _XView = New ClsIppPropertyPresenter(_CSVFeature.X, "{0,10:F3}")
                ' Position and direction presenters are written to the backing fields, not the
                ' properties, so no PropertyChanged is raised for them. The tolerance presenters
                ' further down go through their setters.
                _YView = New ClsIppPropertyPresenter(_CSVFeature.Y, "{0,10:F3}")
                ' ZView completes the position triple that IsChangeFeature checks first, before
                ' any direction component.
                _ZView = New ClsIppPropertyPresenter(_CSVFeature.Z, "{0,10:F3}")

                ' Direction components get seven decimals in the same width. 0.7071068 fills nine
                ' characters, and -0.7071068 fills all ten.
                _IView = New ClsIppPropertyPresenter(_CSVFeature.I, "{0,10:F7}")
                ' I, J and K form the first triple. Each component gets its own presenter, so
                ' change tracking and resetting happen per component, not per vector.
                _JView = New ClsIppPropertyPresenter(_CSVFeature.J, "{0,10:F7}")
                _KView = New ClsIppPropertyPresenter(_CSVFeature.K, "{0,10:F7}")

                ' The I1, J1 and K1 triple uses the same seven-decimal format as I, J and K and is
                ' queried as its own group in IsChangeFeature.
                _I1View = New ClsIppPropertyPresenter(_CSVFeature.I1, "{0,10:F7}")
                _J1View = New ClsIppPropertyPresenter(_CSVFeature.J1, "{0,10:F7}")
                _K1View = New ClsIppPropertyPresenter(_CSVFeature.K1, "{0,10:F7}")

                ' The I2, J2 and K2 triple is the last group checked in IsChangeFeature. A change
                ' found in an earlier group means these presenters are not queried at all.
                _I2View = New ClsIppPropertyPresenter(_CSVFeature.I2, "{0,10:F7}")
                _J2View = New ClsIppPropertyPresenter(_CSVFeature.J2, "{0,10:F7}")
                _K2View = New ClsIppPropertyPresenter(_CSVFeature.K2, "{0,10:F7}")

                'Tolerances 
                _DimXView = New ClsIppPropertyPresenter(_CSVFeature.X, "{0,10:F3}")
                ' The dimension rows reuse the feature's X/Y/Z values and replace the empty
                ' presenters from the field initializers.
                _DimYView = New ClsIppPropertyPresenter(_CSVFeature.Y, "{0,10:F3}")
                ' DimXView, DimYView and DimZView are separate presenter objects from XView, YView
                ' and ZView even though they wrap the same feature values. Each has its own
                ' PropertyVisibility and is reset on its own in ResetChangeStatus. The collapse
                ' below must come after these replacements, because visibility set on the replaced
                ' field defaults would no longer be bound.
                _DimZView = New ClsIppPropertyPresenter(_CSVFeature.Z, "{0,10:F3}")

                ' TG takes precedence: TOL is examined only when TG is Nothing, and each nested
                ' check guards the member it reads against Nothing.
                If Not _CSVFeature.TG Is Nothing Then
                    If Not _CSVFeature.TG.TolItems Is Nothing Then
                        Dim TolCharacteristic1 = _CSVFeature.TG.TolItems.FindByType("10")
                    End If
                ElseIf Not _CSVFeature.TOL Is Nothing Then


                    If Not _CSVFeature.TOL.Name Is Nothing Then
                        Dim TolCharacteristic1 = _CSVFeature.TOL
                    End If

                End If

                ' All three dimension rows are collapsed first. Each is made visible below only
                ' when its axis carries at least one tolerance bound.
                DimXView.PropertyVisibility = Windows.Visibility.Collapsed
                ' DimYView and DimZView are collapsed on the presenters just created, so a later
                ' tolerance check can only switch them to Visible and never back.
                DimYView.PropertyVisibility = Windows.Visibility.Collapsed
                DimZView.PropertyVisibility = Windows.Visibility.Collapsed

                ' Dictionary keys take the form prefix.field. The lookup result is only tested
                ' with String.IsNullOrEmpty, so a result of Nothing and one of "" both count as no
                ' bound.
                Dim PosXLowerToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolAxisPosX.LowerToleranceValue")
                ' The upper bound is read even when the lower one is already known to be present,
                ' because both strings are handed to the presenters below.
                Dim PosXUpperToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolAxisPosX.UpperToleranceValue")

                ' An axis counts as toleranced when either bound is non-empty. With only one bound
                ' given, both presenters are still replaced, and the other one receives the empty
                ' or Nothing string.
                If Not String.IsNullOrEmpty(PosXLowerToleranceString) Or Not String.IsNullOrEmpty(PosXUpperToleranceString) Then
                    ' Only the dimension row's visibility changes here. The two tolerance
                    ' presenters carry no visibility setting of their own. For example, lower
                    ' "-0.05" with an empty upper makes DimXView visible, TolXLowerView wraps
                    ' "-0.05" and TolXUpperView wraps "".
                    DimXView.PropertyVisibility = Windows.Visibility.Visible
                    ' Assigning through the property raises PropertyChanged for the replaced
                    ' presenter. Without a tolerance, the empty default presenters stay in place.
                    TolXLowerView = New ClsIppPropertyPresenter(PosXLowerToleranceString, "{0,10:F3}")
                    ' The lower bound is assigned before the upper one, so a listener sees
                    ' TolXLowerView change first and then TolXUpperView. That gives two
                    ' notifications per toleranced axis.
                    TolXUpperView = New ClsIppPropertyPresenter(PosXUpperToleranceString, "{0,10:F3}")
                End If


                ' The Y axis repeats the X pattern with the TolAxisPosY keys. No axis depends on
                ' another, so any subset of X, Y and Z can end up visible.
                Dim PosYLowerToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolAxisPosY.LowerToleranceValue")
                ' If neither Y key yields text, DimYView stays collapsed and both Y tolerance
                ' presenters remain the empty field defaults.
                Dim PosYUpperToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolAxisPosY.UpperToleranceValue")


                ' Or, unlike OrElse, evaluates both IsNullOrEmpty calls. The outcome matches
                ' OrElse because IsNullOrEmpty accepts Nothing and changes no state.
                If Not String.IsNullOrEmpty(PosYLowerToleranceString) Or Not String.IsNullOrEmpty(PosYUpperToleranceString) Then
                    ' DimYView refers to the presenter built from _CSVFeature.Y above, not to a
                    ' field default.
                    DimYView.PropertyVisibility = Windows.Visibility.Visible
                    TolYLowerView = New ClsIppPropertyPresenter(PosYLowerToleranceString, "{0,10:F3}")
                    ' Assigning through TolYUpperView raises PropertyChanged("TolYUpperView").
                    ' That event name is what a binding must match.
                    TolYUpperView = New ClsIppPropertyPresenter(PosYUpperToleranceString, "{0,10:F3}")
                End If


                ' The Z axis uses the TolAxisPosZ keys. As with X and Y, a Z tolerance makes only
                ' DimZView visible.
                Dim PosZLowerToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolAxisPosZ.LowerToleranceValue")
                Dim PosZUpperToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolAxisPosZ.UpperToleranceValue")


                ' Example: lower "" and upper "0.1" pass this test because the upper string is
                ' non-empty. DimZView becomes visible and TolZLowerView receives the empty string.
                If Not String.IsNullOrEmpty(PosZLowerToleranceString) Or Not String.IsNullOrEmpty(PosZUpperToleranceString) Then
                    DimZView.PropertyVisibility = Windows.Visibility.Visible
                    TolZLowerView = New ClsIppPropertyPresenter(PosZLowerToleranceString, "{0,10:F3}")
                    ' This is the last visibility switch in the constructor. The characteristic
                    ' tolerances that follow never affect any row's PropertyVisibility.
                    TolZUpperView = New ClsIppPropertyPresenter(PosZUpperToleranceString, "{0,10:F3}")
                End If

                ' Characteristic tolerances follow the same either-bound rule but switch no
                ' visibility. Only characteristics 1 to 4 are read here, so Tol5 keeps its empty
                ' default presenters.
                Dim Tol1LowerToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.LowerToleranceValue")
                ' The key prefix TolCharacteristic1 differs from the TolAxisPos prefixes, but the
                ' field suffixes LowerToleranceValue and UpperToleranceValue are the same.
                Dim Tol1UpperToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.UpperToleranceValue")

                ' With neither characteristic 1 bound present, Tol1LowerView and Tol1UpperView
                ' keep their empty defaults, which ResetChangeStatus can still reset.
                If Not String.IsNullOrEmpty(Tol1LowerToleranceString) Or Not String.IsNullOrEmpty(Tol1UpperToleranceString) Then
                    Tol1LowerView = New ClsIppPropertyPresenter(Tol1LowerToleranceString, "{0,10:F3}")
                    ' The Tol1 presenters are replaced as a pair, as the axis presenters are.
                    ' Neither keeps its field default once either bound is present.
                    Tol1UpperView = New ClsIppPropertyPresenter(Tol1UpperToleranceString, "{0,10:F3}")

                End If

                ' Characteristic 2 is independent of characteristic 1. A feature can fill Tol2
                ' while Tol1 stays at its defaults.
                Dim Tol2LowerToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic2.LowerToleranceValue")
                Dim Tol2UpperToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic2.UpperToleranceValue")
                ' Same either-bound test as the other rows: one non-empty string is enough to
                ' replace both Tol2 presenters.
                If Not String.IsNullOrEmpty(Tol2LowerToleranceString) Or Not String.IsNullOrEmpty(Tol2UpperToleranceString) Then
                    Tol2LowerView = New ClsIppPropertyPresenter(Tol2LowerToleranceString, "{0,10:F3}")
                    Tol2UpperView = New ClsIppPropertyPresenter(Tol2UpperToleranceString, "{0,10:F3}")
                End If

                ' Characteristic 3 is read by the same key pattern with the number 3 in the
                ' prefix.
                Dim Tol3LowerToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic3.LowerToleranceValue")
                Dim Tol3UpperToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic3.UpperToleranceValue")
                If Not String.IsNullOrEmpty(Tol3LowerToleranceString) Or Not String.IsNullOrEmpty(Tol3UpperToleranceString) Then
                    Tol3LowerView = New ClsIppPropertyPresenter(Tol3LowerToleranceString, "{0,10:F3}")
                    ' Tol3UpperView raises its own PropertyChanged after Tol3LowerView, keeping
                    ' the lower-then-upper order used throughout.
                    Tol3UpperView = New ClsIppPropertyPresenter(Tol3UpperToleranceString, "{0,10:F3}")
                End If

                ' Characteristic 4 is the last dictionary lookup. After it, the constructor has no
                ' further steps that could throw.
                Dim Tol4LowerToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic4.LowerToleranceValue")
                Dim Tol4UpperToleranceString = _CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic4.UpperToleranceValue")
                If Not String.IsNullOrEmpty(Tol4LowerToleranceString) Or Not String.IsNullOrEmpty(Tol4UpperToleranceString) Then
                    Tol4LowerView = New ClsIppPropertyPresenter(Tol4LowerToleranceString, "{0,10:F3}")
                    ' Once this assignment runs, the whole Try body has completed, so no warning
                    ' is shown for this feature.
                    Tol4UpperView = New ClsIppPropertyPresenter(Tol4UpperToleranceString, "{0,10:F3}")
                End If

            Catch ex As Exception
                ' Any exception skips the remaining steps, and the object is still constructed.
                ' Presenters not yet reached stay Nothing (position and direction) or keep their
                ' empty defaults (dimension and tolerance).
                CustomMessageBox.Show(ex.Message, "CSVFeatureStatusView - Sub New()", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
            End Try
        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' Every property here follows the same pattern. The setter stores the value without
        ''' comparing it to the old one and raises PropertyChanged with the property name as a
        ''' literal string, so renaming a property means changing that string too. A setter also
        ''' accepts Nothing, which makes later ResetChangeStatus or IsChangeFeature calls throw into
        ''' their catch blocks.
        ''' </summary>
        Public Property XView() As ClsIppPropertyPresenter
            Get
                Return _XView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _XView = value
                OnPropertyChanged("XView")
            End Set
        End Property
        ''' <summary>
        ''' YView is assigned only through its field in the constructor, so this setter runs only
        ''' when outside code replaces the presenter.
        ''' </summary>
        Public Property YView() As ClsIppPropertyPresenter
            Get
                Return _YView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _YView = value
                OnPropertyChanged("YView")
            End Set
        End Property
        Public Property ZView() As ClsIppPropertyPresenter
            Get
                Return _ZView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _ZView = value
                OnPropertyChanged("ZView")
            End Set
        End Property
        ''' <summary>
        ''' IView heads the first direction group that IsChangeFeature queries after the position
        ''' group.
        ''' </summary>
        Public Property IView() As ClsIppPropertyPresenter
            Get
                Return _IView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _IView = value
                OnPropertyChanged("IView")
            End Set
        End Property
        Public Property JView() As ClsIppPropertyPresenter
            Get
                Return _JView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _JView = value
                OnPropertyChanged("JView")
            End Set
        End Property
        Public Property KView() As ClsIppPropertyPresenter
            Get
                Return _KView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _KView = value
                OnPropertyChanged("KView")
            End Set
        End Property

        ''' <summary>
        ''' I1View belongs to the second direction triple, checked as a separate group in
        ''' IsChangeFeature.
        ''' </summary>
        Public Property I1View() As ClsIppPropertyPresenter
            Get
                Return _I1View
            End Get
            Set(value As ClsIppPropertyPresenter)
                _I1View = value
                OnPropertyChanged("I1View")
            End Set
        End Property
        Public Property J1View() As ClsIppPropertyPresenter
            Get
                Return _J1View
            End Get
            Set(value As ClsIppPropertyPresenter)
                _J1View = value
                OnPropertyChanged("J1View")
            End Set
        End Property
        Public Property K1View() As ClsIppPropertyPresenter
            Get
                Return _K1View
            End Get
            Set(value As ClsIppPropertyPresenter)
                _K1View = value
                OnPropertyChanged("K1View")
            End Set
        End Property

        ''' <summary>
        ''' I2View belongs to the last triple queried by IsChangeFeature.
        ''' </summary>
        Public Property I2View() As ClsIppPropertyPresenter
            Get
                Return _I2View
            End Get
            Set(value As ClsIppPropertyPresenter)
                _I2View = value
                OnPropertyChanged("I2View")
            End Set
        End Property
        Public Property J2View() As ClsIppPropertyPresenter
            Get
                Return _J2View
            End Get
            Set(value As ClsIppPropertyPresenter)
                _J2View = value
                OnPropertyChanged("J2View")
            End Set
        End Property
        Public Property K2View() As ClsIppPropertyPresenter
            Get
                Return _K2View
            End Get
            Set(value As ClsIppPropertyPresenter)
                _K2View = value
                OnPropertyChanged("K2View")
            End Set
        End Property

        ''' <summary>
        ''' Replacing DimXView through this setter does not carry over the visibility the
        ''' constructor set on the old presenter. The new presenter shows with whatever
        ''' PropertyVisibility it has.
        ''' </summary>
        Public Property DimXView() As ClsIppPropertyPresenter
            Get
                Return _DimXView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _DimXView = value
                OnPropertyChanged("DimXView")
            End Set
        End Property
        Public Property DimYView() As ClsIppPropertyPresenter
            Get
                Return _DimYView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _DimYView = value
                OnPropertyChanged("DimYView")
            End Set
        End Property
        Public Property DimZView() As ClsIppPropertyPresenter
            Get
                Return _DimZView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _DimZView = value
                OnPropertyChanged("DimZView")
            End Set
        End Property

        ''' <summary>
        ''' The upper property is declared before the lower one, while the constructor and
        ''' ResetChangeStatus always handle the lower presenter first.
        ''' </summary>
        Public Property TolXUpperView() As ClsIppPropertyPresenter
            Get
                Return _TolXUpperView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _TolXUpperView = value
                OnPropertyChanged("TolXUpperView")
            End Set
        End Property
        Public Property TolXLowerView() As ClsIppPropertyPresenter
            Get
                Return _TolXLowerView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _TolXLowerView = value
                OnPropertyChanged("TolXLowerView")
            End Set
        End Property

        Public Property TolYUpperView() As ClsIppPropertyPresenter
            Get
                Return _TolYUpperView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _TolYUpperView = value
                OnPropertyChanged("TolYUpperView")
            End Set
        End Property
        Public Property TolYLowerView() As ClsIppPropertyPresenter
            Get
                Return _TolYLowerView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _TolYLowerView = value
                OnPropertyChanged("TolYLowerView")
            End Set
        End Property

        Public Property TolZUpperView() As ClsIppPropertyPresenter
            Get
                Return _TolZUpperView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _TolZUpperView = value
                OnPropertyChanged("TolZUpperView")
            End Set
        End Property
        Public Property TolZLowerView() As ClsIppPropertyPresenter
            Get
                Return _TolZLowerView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _TolZLowerView = value
                OnPropertyChanged("TolZLowerView")
            End Set
        End Property

        ''' <summary>
        ''' Tol1UpperView through Tol5LowerView hold characteristic tolerances rather than axis
        ''' tolerances. None of them has a matching dimension row or visibility switch.
        ''' </summary>
        Public Property Tol1UpperView() As ClsIppPropertyPresenter
            Get
                Return _Tol1UpperView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _Tol1UpperView = value
                OnPropertyChanged("Tol1UpperView")
            End Set
        End Property
        Public Property Tol1LowerView() As ClsIppPropertyPresenter
            Get
                Return _Tol1LowerView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _Tol1LowerView = value
                OnPropertyChanged("Tol1LowerView")
            End Set
        End Property

        Public Property Tol2UpperView() As ClsIppPropertyPresenter
            Get
                Return _Tol2UpperView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _Tol2UpperView = value
                OnPropertyChanged("Tol2UpperView")
            End Set
        End Property
        Public Property Tol2LowerView() As ClsIppPropertyPresenter
            Get
                Return _Tol2LowerView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _Tol2LowerView = value
                OnPropertyChanged("Tol2LowerView")
            End Set
        End Property

        Public Property Tol3UpperView() As ClsIppPropertyPresenter
            Get
                Return _Tol3UpperView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _Tol3UpperView = value
                OnPropertyChanged("Tol3UpperView")
            End Set
        End Property
        Public Property Tol3LowerView() As ClsIppPropertyPresenter
            Get
                Return _Tol3LowerView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _Tol3LowerView = value
                OnPropertyChanged("Tol3LowerView")
            End Set
        End Property

        Public Property Tol4UpperView() As ClsIppPropertyPresenter
            Get
                Return _Tol4UpperView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _Tol4UpperView = value
                OnPropertyChanged("Tol4UpperView")
            End Set
        End Property
        Public Property Tol4LowerView() As ClsIppPropertyPresenter
            Get
                Return _Tol4LowerView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _Tol4LowerView = value
                OnPropertyChanged("Tol4LowerView")
            End Set
        End Property

        ''' <summary>
        ''' The constructor never assigns Tol5UpperView or Tol5LowerView, so only this setter and
        ''' the Tol5LowerView setter can replace their empty default presenters.
        ''' </summary>
        Public Property Tol5UpperView() As ClsIppPropertyPresenter
            Get
                Return _Tol5UpperView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _Tol5UpperView = value
                OnPropertyChanged("Tol5UpperView")
            End Set
        End Property
        Public Property Tol5LowerView() As ClsIppPropertyPresenter
            Get
                Return _Tol5LowerView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _Tol5LowerView = value
                OnPropertyChanged("Tol5LowerView")
            End Set
        End Property


#End Region


#Region "Public Function"

        ''' <summary>
        ''' Returns True only when every listed reset completes. The first exception skips the rest,
        ''' shows a warning and returns False. A Nothing position or direction presenter left by a
        ''' failed constructor is one such case.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean
            ' ret starts as False, so the catch path returns False without assigning it.
            Dim ret As Boolean = False
            Try

                ' XView is reset first. If it is Nothing after a failed constructor, the exception
                ' occurs before any presenter has been reset.
                XView.ResetChangeStatus()
                YView.ResetChangeStatus()
                ZView.ResetChangeStatus()

                ' Resets run in declaration order. A failure part way leaves the earlier
                ' presenters reset and the later ones untouched, and the False result does not say
                ' which.
                IView.ResetChangeStatus()
                JView.ResetChangeStatus()
                KView.ResetChangeStatus()

                I1View.ResetChangeStatus()
                J1View.ResetChangeStatus()
                K1View.ResetChangeStatus()

                I2View.ResetChangeStatus()
                J2View.ResetChangeStatus()
                K2View.ResetChangeStatus()

                ' Dimension and tolerance presenters are never Nothing unless a caller assigns
                ' Nothing through a setter. Each holds either its field default or a replacement,
                ' so these calls do not fail for an absent tolerance.
                DimXView.ResetChangeStatus()
                DimYView.ResetChangeStatus()
                DimZView.ResetChangeStatus()

                ' Each axis resets lower before upper, the same order the constructor uses when
                ' assigning them.
                TolXLowerView.ResetChangeStatus()
                TolXUpperView.ResetChangeStatus()
                TolYLowerView.ResetChangeStatus()
                TolYUpperView.ResetChangeStatus()
                TolZLowerView.ResetChangeStatus()
                TolZUpperView.ResetChangeStatus()

                ' Tol5 is reset even though the constructor never fills it, because it always
                ' holds at least its empty default.
                Tol1LowerView.ResetChangeStatus()
                Tol1UpperView.ResetChangeStatus()
                Tol2LowerView.ResetChangeStatus()
                Tol2UpperView.ResetChangeStatus()
                Tol3LowerView.ResetChangeStatus()
                Tol3UpperView.ResetChangeStatus()
                Tol4LowerView.ResetChangeStatus()
                Tol4UpperView.ResetChangeStatus()
                Tol5LowerView.ResetChangeStatus()
                Tol5UpperView.ResetChangeStatus()

                ' This is reached only after all thirty resets complete, so True means the whole
                ' set was reset.
                ret = True
            Catch ex As Exception
                ' The caption names the method, which tells this warning apart from the
                ' constructor's and IsChangeFeature's warnings.
                CustomMessageBox.Show(ex.Message, "CSVFeatureStatusView - ResetChangeStatus()", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Returns True as soon as any position or direction presenter reports a change. Dimension
        ''' and tolerance presenters are not queried.
        ''' </summary>
        Public Function IsChangeFeature() As Boolean
            ' A False result can mean either that no queried presenter reports a change or that an
            ' exception occurred.
            Dim ret As Boolean = False
            Try
                ''Sollte reichen, da immer alle Properties in einem Form sichtbar gemacht werden.
                If XView.IsChangeFeature() = True OrElse YView.IsChangeFeature() = True OrElse ZView.IsChangeFeature() = True Then
                    ' Example: XView unchanged and YView changed. OrElse skips ZView, Exit Try
                    ' skips every direction group, and the method returns True.
                    ret = True
                    ' Exit Try skips the remaining groups once a change is found, and ret is
                    ' already True.
                    Exit Try
                End If
                ' Because of the early exits, a Nothing direction presenter is only reached, and
                ' only throws, when every position presenter reports no change.
                If IView.IsChangeFeature() = True OrElse JView.IsChangeFeature() = True OrElse KView.IsChangeFeature() = True Then
                    ret = True
                    Exit Try
                End If
                ' The I1 group is queried only when the position group and the I, J, K group all
                ' report no change.
                If I1View.IsChangeFeature() = True OrElse J1View.IsChangeFeature() = True OrElse K1View.IsChangeFeature() = True Then
                    ret = True
                    Exit Try
                End If
                ' This is the last group. If it also reports no change, control falls out of the
                ' Try with ret still False.
                If I2View.IsChangeFeature() = True OrElse J2View.IsChangeFeature() = True OrElse K2View.IsChangeFeature() = True Then
                    ret = True
                    Exit Try
                End If
            Catch ex As Exception
                ' An exception, such as a Nothing presenter, shows a warning and returns False,
                ' which reads the same as "unchanged".
                CustomMessageBox.Show(ex.Message, "CSVFeatureStatusView - IsChangeFeature()", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
            End Try
            ' The dimension and tolerance presenters play no part in this result. A change tracked
            ' only there still returns False.
            Return ret
        End Function

#End Region


    End Class

    ''' <summary>
    ''' Supplies the two area choices for a SimplePropertyGrid drop-down. Each choice pairs the enum
    ''' value with its localized label, in array order.
    ''' </summary>
    Public Class EnumBereich
        Implements SimplePropertyGrid.IItemsSource

        ''' <summary>
        ''' GetValues builds a new two-element array on each call. The grid receives the enum values
        ''' paired with their labels in the order Presswerk, then Produktion.
        ''' </summary>
        Public Function GetValues() As IEnumerable(Of SimplePropertyGrid.ItemDescriptor) Implements SimplePropertyGrid.IItemsSource.GetValues
            Try
                ' Labels are fetched on every call rather than cached.
                Dim str1 = Services.EnumerationSourcesLocalization.GetString("ENUM_BEREICH_PRESSWERK")
                ' Neither label is checked for Nothing. Whatever the localization service returns
                ' is passed to the descriptor as is.
                Dim str2 = Services.EnumerationSourcesLocalization.GetString("ENUM_BEREICH_PRODUKTION")

                Return New SimplePropertyGrid.ItemDescriptor() {
                        New SimplePropertyGrid.ItemDescriptor(oCSVSettings.ENUM_BEREICH.Presswerk, str1),
                        New SimplePropertyGrid.ItemDescriptor(oCSVSettings.ENUM_BEREICH.Produktion, str2)}

            Catch exc As Exception
                ' On failure the grid gets an empty list instead of an exception, and the warning
                ' has no caption.
                CustomMessageBox.Show(exc.Message, "", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
                ' Array.Empty returns a shared zero-length array, so the grid gets an enumerable
                ' with no items rather than Nothing.
                Return Array.Empty(Of SimplePropertyGrid.ItemDescriptor)()
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Supplies the fixturing choices Immer and JaNein, each with its localized label.
    ''' </summary>
    Public Class EnumFixturingCase
        Implements SimplePropertyGrid.IItemsSource

        ''' <summary>
        ''' Labels are looked up on every call, so they follow the localization state at the moment
        ''' the grid asks for its items.
        ''' </summary>
        Public Function GetValues() As IEnumerable(Of SimplePropertyGrid.ItemDescriptor) Implements SimplePropertyGrid.IItemsSource.GetValues
            Try
                ' Unlike EnumJaNeinCase, no ToUpper is applied here. A Nothing label is therefore
                ' passed on instead of causing an exception in this method.
                Dim valueAlways = Services.EnumerationSourcesLocalization.GetString("ENUM_FIXTURING_CASE_ALWAYS")
                Dim valueYesNo = Services.EnumerationSourcesLocalization.GetString("ENUM_FIXTURING_CASE_YES_NO")
                ' Immer comes first and JaNein second, which is the order the drop-down lists
                ' them.
                Return New SimplePropertyGrid.ItemDescriptor() {
                        New SimplePropertyGrid.ItemDescriptor(oCSVSettings.ENUM_FIXTURING_CASE.Immer, valueAlways),
                        New SimplePropertyGrid.ItemDescriptor(oCSVSettings.ENUM_FIXTURING_CASE.JaNein, valueYesNo)
                    }
            Catch exc As Exception
                CustomMessageBox.Show(exc.Message, "", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
                ' Failure yields an empty item list, as in EnumBereich, after a warning with an
                ' empty caption.
                Return Array.Empty(Of SimplePropertyGrid.ItemDescriptor)()
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Supplies the Ja and nein choices of oCSVSettings.ENUM_JANEIN, each paired with its localized
    ''' label converted to upper case.
    ''' </summary>
    Public Class EnumJaNeinCase
        Implements SimplePropertyGrid.IItemsSource

        ''' <summary>
        ''' Despite their names, valueAlways holds the Ja label and valueYesNo holds the Nein label.
        ''' </summary>
        Public Function GetValues() As IEnumerable(Of SimplePropertyGrid.ItemDescriptor) Implements SimplePropertyGrid.IItemsSource.GetValues
            Try
                ' ToUpper uses the current culture. If a lookup returns Nothing, ToUpper throws
                ' and the drop-down gets an empty list after the warning.
                Dim valueAlways = Services.EnumerationSourcesLocalization.GetString("ENUM_JANEIN_JA").ToUpper()
                ' Both labels are upper-cased in the current culture, so the displayed text can
                ' differ from the localization entry in letter case only.
                Dim valueYesNo = Services.EnumerationSourcesLocalization.GetString("ENUM_JANEIN_NEIN").ToUpper()
                ' Ja is listed before nein, and each descriptor pairs the enum member with the
                ' upper-cased label read above it.
                Return New SimplePropertyGrid.ItemDescriptor() {
                        New SimplePropertyGrid.ItemDescriptor(oCSVSettings.ENUM_JANEIN.Ja, valueAlways),
                        New SimplePropertyGrid.ItemDescriptor(oCSVSettings.ENUM_JANEIN.nein, valueYesNo)
                    }
            Catch exc As Exception
                CustomMessageBox.Show(exc.Message, "", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
                ' An exception from either lookup or from ToUpper leads here, so the drop-down
                ' shows no choices rather than only one.
                Return Array.Empty(Of SimplePropertyGrid.ItemDescriptor)()
            End Try
        End Function
    End Class

End Namespace
