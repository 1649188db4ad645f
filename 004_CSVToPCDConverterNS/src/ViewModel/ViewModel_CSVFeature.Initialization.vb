' Holds the part of the CSV feature view model that connects its change flags to the wrapped
' ClsCSVFeature and to nested attribute objects, and that prepares, checks and adjusts the feature
' for display. InitializeView has to run first: it stores the feature, picks the preview image and
' seeds PropertyStates with False for each tracked flag. SetPropertyState compares later writes
' against those seeded values, copies the changed flag onto _CSVFeature, raises PropertyChanged
' and marks the whole feature changed when a flag turns on. The Skip and RMEAS-ID properties set
' IsChangeFeature in the same one-way manner. Option Compare Text makes every string "=" and
' Select Case in this part case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports CSVConverter.Common
Imports CSVConverter.Viewmodel.Base
Imports Common.BasisKlassen.Extensions
Imports Common.ProcessINSFile
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.WpfCustomControlLib.SearchBox

Namespace ViewModel

    Partial Public Class ViewModel_CSVFeature
        Inherits ViewModelBase_Feature
        Implements ISearchableFeature
        Implements IViewModel_CSVFeature
        Implements IViewModel_FeatureProperties
        Implements Common.BasisKlassen.Interfaces.Interface_AlignmentStatus


#Region "Public Properties"

        ''' <summary>
        ''' Reads all reasons stored on K2434 joined with CRLF, so after setting "a" and then "b"
        ''' the getter returns "a" CRLF "b". The setter appends instead of replacing, and only a
        ''' Nothing or empty value clears the list. PropertyChanged is raised even when the chain is
        ''' incomplete and nothing was stored.
        ''' </summary>
        Public Property IsChangeOn_K2434_TolItem_4_Reason As String
            Get
                ' Both this feature's own TolItem_4 and the whole VM_LanromexAttributes chain down to
                ' K2434 must exist. Otherwise the reason reads as empty and the setter stores
                ' nothing.
                If Me.TolItem_4 IsNot Nothing AndAlso Me.VM_LanromexAttributes IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_4.KFieldsPerAxis IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2434 IsNot Nothing Then
                    Return String.Join(vbCrLf, Me.VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2434.IsChangeReason)
                Else
                    Return String.Empty
                End If
            End Get
            Set(value As String)
                If Me.TolItem_4 IsNot Nothing AndAlso Me.VM_LanromexAttributes IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_4.KFieldsPerAxis IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2434 IsNot Nothing Then
                    If String.IsNullOrEmpty(value) Then
                        Me.VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2434.IsChangeReason.Clear()
                    Else
                        Me.VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2434.IsChangeReason.Add(value)
                    End If
                End If
                MyBase.OnPropertyChanged("IsChangeOn_K2434_TolItem_4_Reason")
            End Set
        End Property

        ''' <summary>
        ''' Passes straight through to the K2434 change flag of the attributes' TolItem_5. It reads
        ''' False whenever any link in the chain is Nothing, and in that case a write is dropped
        ''' silently but still notifies.
        ''' </summary>
        Public Property IsChangeOn_K2434_TolItem_5 As Boolean
            Get
                If Me.TolItem_5 IsNot Nothing AndAlso Me.VM_LanromexAttributes IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2434 IsNot Nothing Then
                    Return Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2434.IsChangeDetected
                Else
                    Return False
                End If
            End Get
            Set(value As Boolean)
                If Me.TolItem_5 IsNot Nothing AndAlso Me.VM_LanromexAttributes IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2434 IsNot Nothing Then
                    Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2434.IsChangeDetected = value
                End If
                MyBase.OnPropertyChanged("IsChangeOn_K2434_TolItem_5")
            End Set
        End Property

        ''' <summary>
        ''' Same append-or-clear handling as the TolItem_4 reason, applied to the TolItem_5 chain.
        ''' Each non-empty write adds one more line to the joined text.
        ''' </summary>
        Public Property IsChangeOn_K2434_TolItem_5_Reason As String
            Get
                If Me.TolItem_5 IsNot Nothing AndAlso Me.VM_LanromexAttributes IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2434 IsNot Nothing Then
                    Return String.Join(vbCrLf, Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2434.IsChangeReason)
                Else
                    Return String.Empty
                End If
            End Get
            Set(value As String)
                If Me.TolItem_5 IsNot Nothing AndAlso Me.VM_LanromexAttributes IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis IsNot Nothing AndAlso Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2434 IsNot Nothing Then
                    If String.IsNullOrEmpty(value) Then
                        Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2434.IsChangeReason.Clear()
                    Else
                        Me.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2434.IsChangeReason.Add(value)
                    End If
                End If
                MyBase.OnPropertyChanged("IsChangeOn_K2434_TolItem_5_Reason")
            End Set
        End Property

        ''' <summary>
        ''' The getter ignores sRolename and returns one aggregate field that is shared by all role
        ''' names. The setter stores the value, routes it to the MST flag of the matching role, and
        ''' then recomputes the aggregate.
        ''' </summary>
        Public Property IsChangeOn_MSTParamValue(sRolename As String) As Boolean
            Get
                Return Me._IsChangeOn_MSTParamValue
            End Get
            Set(value As Boolean)
                Me._IsChangeOn_MSTParamValue = value
                ' With no MST object, only the aggregate field changes. A role name that matches
                ' none of the cases changes no MST flag, and because Option Compare Text is in
                ' effect, a name that differs only in case still matches.
                If Me._CSVFeature.MST IsNot Nothing Then
                    Select Case sRolename
                        Case "TELRILIN_DIST_PLANE_PT" : Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_PLANE_PT = value
                        Case "TELRILIN_OFFSET_PROBING_PT" : Me._CSVFeature.MST.IsChangeOn_TELRILIN_OFFSET_PROBING_PT = value
                        Case "TELRILIN_MEASURE_REF" : Me._CSVFeature.MST.IsChangeOn_TELRILIN_MEASURE_REF = value
                        Case "TELRILIN_DIST_PRE_PROBING_PT1" : Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_PRE_PROBING_PT1 = value
                        Case "TELRILIN_DIST_PRE_PROBING_PT2" : Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_PRE_PROBING_PT2 = value
                        Case "TELRILIN_DIST_FORM_PT1" : Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_FORM_PT1 = value
                        Case "TELRILIN_DIST_FORM_PT2" : Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_FORM_PT2 = value
                        Case "TELRILIN_DIST_FORM_PT_BK" : Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_FORM_PT_BK = value
                        Case "TELRILIN_DIST_PRE_PROBING_PT_BK" : Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_PRE_PROBING_PT_BK = value
                        Case "TELRILIN_STANDARDPART" : Me._CSVFeature.MST.IsChangeOn_TELRILIN_STANDARDPART = value
                    End Select
                End If

                If Me._CSVFeature.MST IsNot Nothing Then
                    ' The aggregate is forced back to True while any of the ten MST flags is still
                    ' set. For example, if PLANE_PT is True and OFFSET_PROBING_PT is then set to
                    ' False, the field still reads True. It can only become False once every flag
                    ' is clear.
                    If Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_PLANE_PT OrElse
                       Me._CSVFeature.MST.IsChangeOn_TELRILIN_OFFSET_PROBING_PT OrElse
                       Me._CSVFeature.MST.IsChangeOn_TELRILIN_MEASURE_REF OrElse
                       Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_PRE_PROBING_PT1 OrElse
                       Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_PRE_PROBING_PT2 OrElse
                       Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_FORM_PT1 OrElse
                       Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_FORM_PT_BK OrElse
                       Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_PRE_PROBING_PT_BK OrElse
                       Me._CSVFeature.MST.IsChangeOn_TELRILIN_DIST_FORM_PT2 OrElse
                       Me._CSVFeature.MST.IsChangeOn_TELRILIN_STANDARDPART Then
                        Me._IsChangeOn_MSTParamValue = True
                    End If
                End If
                MyBase.OnPropertyChanged("IsChangeOn_MSTParamValue")
            End Set
        End Property

        ''' <summary>
        ''' Turning Skip on also marks the whole feature as changed. Turning it off leaves
        ''' IsChangeFeature as it was, so the feature-level mark is never cleared here.
        ''' </summary>
        Public Property IsChangeOn_Skip As Boolean
            Get
                Return Me._CSVFeature.IsChangeOn_Skip
            End Get
            Set(value As Boolean)
                If value Then
                    Me.IsChangeFeature = value
                End If
                Me._CSVFeature.IsChangeOn_Skip = value
                MyBase.OnPropertyChanged("IsChangeOn_Skip")
            End Set
        End Property

        ''' <summary>
        ''' Uses the same one-way rule as IsChangeOn_Skip: True raises IsChangeFeature, and False
        ''' only clears the flag on the wrapped feature.
        ''' </summary>
        Public Property IsChangeOn_InternalRMEASFeatureID As Boolean
            Get
                Return Me._CSVFeature.IsChangeOn_InternalRMEASFeatureID
            End Get
            Set(value As Boolean)
                If value Then
                    Me.IsChangeFeature = value
                End If
                Me._CSVFeature.IsChangeOn_InternalRMEASFeatureID = value
                MyBase.OnPropertyChanged("IsChangeOn_InternalRMEASFeatureID")
            End Set
        End Property

        ''' <summary>
        ''' Keeps the change case only on this view model, not on _CSVFeature, and notifies bindings
        ''' on every write, even when the value is unchanged.
        ''' </summary>
        Public Property ChangeCase As ENUM_CHANGE_CASE
            Get
                Return Me._ChangeCase
            End Get
            Set(value As ENUM_CHANGE_CASE)
                Me._ChangeCase = value
                MyBase.OnPropertyChanged("ChangeCase")
            End Set
        End Property

        ''' <summary>
        ''' Reads the type straight from the wrapped feature, so it is only valid after
        ''' InitializeView has assigned CSVFeature. ToString depends on it.
        ''' </summary>
        Public ReadOnly Property FeatureType As String Implements IViewModel_CSVFeature.FeatureType
            Get
                Return CSVFeature.CSVFeatureType
            End Get
        End Property

        Public ReadOnly Property IsCADUpdateSupported As Boolean Implements IViewModel_CSVFeature.IsCADUpdateSupported
            Get
                ' Because of Option Compare Text, "aa" or "Aa" in VWMP also enables the CAD
                ' update. Every other value disables it.
                Return If(CSVFeature.VWMP = "AA", True, False)
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' Produces "ID, FeatureType", formatted with the current culture.
            Return String.Format(CultureInfo.CurrentCulture, "{0}, {1}", Me.ID, Me.FeatureType)
        End Function

#End Region

#Region "Public Methods"

#Region "INITIALIZATION Methods"
        ''' <summary>
        ''' Returns True only when the image setup and every seed entry succeed. Any exception is
        ''' shown as a warning and yields False, but the feature and image that were already
        ''' assigned stay in place.
        ''' </summary>
        Public Function InitializeView(_CSVFeature As ProcessINSFile.ClsCSVFeature) As Boolean

            Dim bReturn As Boolean = False
            Try
                Me.CSVFeature = _CSVFeature
                ' A bitmap URI on the feature takes priority over the type picture. If neither is
                ' present, ImageSource keeps whatever it held before.
                If Me.CSVFeature.PCDFeatureBitmapSourceUri IsNot Nothing Then
                    Me.ImageSource = New BitmapImage(Me.CSVFeature.PCDFeatureBitmapSourceUri)

                ElseIf Me.PCDFeatureTypePicture IsNot Nothing Then

                    Dim BMP As System.Drawing.Bitmap = Me.PCDFeatureTypePicture
                    ' The whole bitmap is copied at its original size, and its GDI handle is freed.
                    Me.ImageSource = Converter.Converter_ErrorWarningMessageTypeToImage.CreateSourceFromBitmap(BMP)
                End If

                ' These False seeds are the baseline that SetPropertyState compares against. A
                ' seeded flag written as False therefore counts as no change and raises nothing.
                ' IsChangeOn_Thick is not seeded, so its first call always counts as a change,
                ' even with False.
                PropertyStates.Add("IsChangeOn_X", False)
                PropertyStates.Add("IsChangeOn_Y", False)
                PropertyStates.Add("IsChangeOn_Z", False)
                PropertyStates.Add("IsChangeOn_I", False)
                PropertyStates.Add("IsChangeOn_J", False)
                PropertyStates.Add("IsChangeOn_K", False)
                PropertyStates.Add("IsChangeOn_I1", False)
                PropertyStates.Add("IsChangeOn_J1", False)
                PropertyStates.Add("IsChangeOn_K1", False)
                PropertyStates.Add("IsChangeOn_I2", False)
                PropertyStates.Add("IsChangeOn_J2", False)
                PropertyStates.Add("IsChangeOn_K2", False)
                PropertyStates.Add("IsChangeOn_UpTolItem_1", False)
                PropertyStates.Add("IsChangeOn_UpTolItem_2", False)
                PropertyStates.Add("IsChangeOn_UpTolItem_3", False)
                PropertyStates.Add("IsChangeOn_UpTolItem_4", False)
                PropertyStates.Add("IsChangeOn_UpTolItem_5", False)
                PropertyStates.Add("IsChangeOn_LoTolItem_1", False)
                PropertyStates.Add("IsChangeOn_LoTolItem_2", False)
                PropertyStates.Add("IsChangeOn_LoTolItem_3", False)
                PropertyStates.Add("IsChangeOn_LoTolItem_4", False)
                PropertyStates.Add("IsChangeOn_LoTolItem_5", False)
                PropertyStates.Add("IsChangeOn_Normteil", False)
                PropertyStates.Add("IsChangeOn_DimensionID", False)
                PropertyStates.Add("IsChangeOn_ReferencedPlane", False)
                PropertyStates.Add("IsChangeOn_ID", False)
                PropertyStates.Add("IsChangeOn_T1", False)
                PropertyStates.Add("IsChangeOn_T2", False)
                PropertyStates.Add("IsChangeOn_T3", False)
                bReturn = True

            Catch ex As Exception
                Dim Message As String
                Dim sMSG As String = String.Format("{0} - {1}", ConstClassName, "UpdateViewWithFeatureStatusInPartProgram")
                Message = ex.Message & Environment.NewLine & Environment.NewLine & Me.ID
                Common.WpfCustomControlLib.CustomMessageBox.Show(Message, sMSG, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturn

        End Function


        ''' <summary>
        ''' Records one named change flag, mirrors it onto the same-named flag of _CSVFeature and
        ''' notifies bindings. Names are matched case-insensitively by Select Case under Option
        ''' Compare Text.
        ''' </summary>
        Public Sub SetPropertyState(propertyName As String, value As Boolean)
            Dim ConstProcName As String = String.Format("{0} - {1}", ConstClassName, "SetPropertyState")
            Try
                ' Re-entrancy guard: while one call is updating, any nested call made through a
                ' PropertyChanged handler returns at once. The flag is reset on both the normal
                ' path and the exception path, so an error cannot leave later calls blocked.
                If isInternalChange Then Exit Sub
                isInternalChange = True ' Flag gesetzt

                Dim currentValue As Boolean
                ' The method acts only when the name is unknown or the value really differs. For
                ' example, with X seeded False, writing False does nothing. Writing True stores
                ' it, sets _CSVFeature.IsChangeOn_X, notifies and marks the feature changed. A
                ' later False stores and notifies, but IsChangeFeature stays True.
                If Not PropertyStates.TryGetValue(propertyName, currentValue) OrElse currentValue <> value Then
                    PropertyStates(propertyName) = value

                    Select Case propertyName

                        Case "IsChangeOn_X" : Me._CSVFeature.IsChangeOn_X = value
                        Case "IsChangeOn_Y" : Me._CSVFeature.IsChangeOn_Y = value
                        Case "IsChangeOn_Z" : Me._CSVFeature.IsChangeOn_Z = value

                        Case "IsChangeOn_I" : Me._CSVFeature.IsChangeOn_I = value
                        Case "IsChangeOn_J" : Me._CSVFeature.IsChangeOn_J = value
                        Case "IsChangeOn_K" : Me._CSVFeature.IsChangeOn_K = value

                        Case "IsChangeOn_I1" : Me._CSVFeature.IsChangeOn_I1 = value
                        Case "IsChangeOn_J1" : Me._CSVFeature.IsChangeOn_J1 = value
                        Case "IsChangeOn_K1" : Me._CSVFeature.IsChangeOn_K1 = value

                        Case "IsChangeOn_I2" : Me._CSVFeature.IsChangeOn_I2 = value
                        Case "IsChangeOn_J2" : Me._CSVFeature.IsChangeOn_J2 = value
                        Case "IsChangeOn_K2" : Me._CSVFeature.IsChangeOn_K2 = value

                        Case "IsChangeOn_UpTolItem_1" : Me._CSVFeature.IsChangeOn_UpTolItem_1 = value
                        Case "IsChangeOn_UpTolItem_2" : Me._CSVFeature.IsChangeOn_UpTolItem_2 = value
                        Case "IsChangeOn_UpTolItem_3" : Me._CSVFeature.IsChangeOn_UpTolItem_3 = value
                        Case "IsChangeOn_UpTolItem_4" : Me._CSVFeature.IsChangeOn_UpTolItem_4 = value
                        Case "IsChangeOn_UpTolItem_5" : Me._CSVFeature.IsChangeOn_UpTolItem_5 = value
                        Case "IsChangeOn_LoTolItem_1" : Me._CSVFeature.IsChangeOn_LoTolItem_1 = value
                        Case "IsChangeOn_LoTolItem_2" : Me._CSVFeature.IsChangeOn_LoTolItem_2 = value
                        Case "IsChangeOn_LoTolItem_3" : Me._CSVFeature.IsChangeOn_LoTolItem_3 = value
                        Case "IsChangeOn_LoTolItem_4" : Me._CSVFeature.IsChangeOn_LoTolItem_4 = value
                        Case "IsChangeOn_LoTolItem_5" : Me._CSVFeature.IsChangeOn_LoTolItem_5 = value
                        Case "IsChangeOn_Normteil" : Me._CSVFeature.IsChangeOn_Normteil = value

                        Case "IsChangeOn_DimensionID" : Me._CSVFeature.IsChangeOn_DimensionID = value
                        Case "IsChangeOn_ReferencedPlane" : Me._CSVFeature.IsChangeOn_ReferencedPlane = value
                        Case "IsChangeOn_ID" : Me._CSVFeature.IsChangeOn_ID = value
                        Case "IsChangeOn_T1" : Me._CSVFeature.IsChangeOn_T1 = value
                        Case "IsChangeOn_T2" : Me._CSVFeature.IsChangeOn_T2 = value
                        Case "IsChangeOn_T3" : Me._CSVFeature.IsChangeOn_T3 = value
                        Case "IsChangeOn_Thick" : Me._CSVFeature.IsChangeOn_Thick = value

                        ' An unhandled name is still recorded in PropertyStates and still raises
                        ' PropertyChanged after the warning is shown; only the feature flag is not
                        ' written.
                        Case Else
                            Common.WpfCustomControlLib.CustomMessageBox.Show($"Property '{propertyName}' is not handled in SetPropertyState.", ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
                    End Select

                    MyBase.OnPropertyChanged(propertyName)

                    ' Only a flag turning on marks the feature as changed. Clearing a flag never
                    ' resets IsChangeFeature.
                    If value Then
                        Me.IsChangeFeature = True
                    End If
                End If

                isInternalChange = False
            Catch ex As Exception
                isInternalChange = False
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message & System.Environment.NewLine & System.Environment.NewLine & Me.ID, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region

#Region "PP.INS Methods"
        ''' <summary>
        ''' Looks up this feature's command in the part program by ID and, when one is found, marks
        ''' the feature as already present. The flag is only ever set to True here, never reset. A
        ''' Nothing command collection returns False without a message.
        ''' </summary>
        Public Function UpdateViewWithFeatureStatusInPartProgram(Cmds As PCDLRN.Commands) As Boolean Implements IViewModel_CSVFeature.UpdateViewWithFeatureStatusInPartProgram
            Dim bReturn As Boolean = False
            Dim sMSG As String = String.Empty
            Try

                If Cmds Is Nothing Then
                    Return False
                End If

                Dim Command As PCDLRN.Command = CType(Cmds.Item(Me.ID), PCDLRN.Command)
                If Command IsNot Nothing Then
                    Me.IsAlreadyPresentInPP = True
                End If


                ' The attribute sub-view is refreshed from the same command collection only when
                ' it exists. A failure there is reported by the same catch and makes the method
                ' return False.
                If NorralorAttributesView IsNot Nothing Then
                    NorralorAttributesView.UpdateView(Cmds)
                End If

                bReturn = True
            Catch ex As Exception

                sMSG = String.Format("{0} - {1}", ConstClassName, "UpdateViewWithFeatureStatusInPartProgram")
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message & System.Environment.NewLine & System.Environment.NewLine & Me.ID, sMSG, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return bReturn

        End Function
#End Region

#Region "Layer Methods"
        ''' <summary>
        ''' Moves the feature to the partner layer of its pair and records which side it was on. For
        ''' example, if IsEvenNumber is True for layer 4, the layer becomes 5 and IsSymmetrical
        ''' becomes True. Otherwise a layer of 5 becomes 4 and IsSymmetrical becomes False.
        ''' </summary>
        Public Function UpdateLayerInViewModel() As Boolean Implements IViewModel_CSVFeature.UpdateLayerInViewModel
            Dim bReturn As Boolean = False
            Const ConstProcName As String = "ViewModel_CSVFeature() - UpdateLayerInViewModel()"
            Try
                ' CInt throws on a non-numeric layer string. The catch below then shows the
                ' message with the feature name, and the method returns False with Layer
                ' unchanged.
                Dim iLayer As Integer = CInt(Me.Layer)
                If IsEvenNumber(iLayer) = True Then
                    Me.IsSymmetrical = True
                    Me.Layer = CStr(iLayer + 1)
                Else
                    Me.IsSymmetrical = False
                    Me.Layer = CStr(iLayer - 1)
                End If

                ' Layer is notified explicitly after the new value is assigned. IsSymmetrical is
                ' set before Layer, so it already matches when bindings refresh the layer.
                MyBase.OnPropertyChanged("Layer")
                bReturn = True


            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName & Me.CSVFeatureName,
                                             MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturn


        End Function
#End Region

#Region "CSV Methods"
        Public Function Write_ToCSVFile(SW As StreamWriter) As Boolean Implements IViewModel_CSVFeature.Write_ToCSVFile
            Dim bReturn As Boolean = False
            Const ConstProcName As String = "ViewModel_CSVFeature() - Write_ToCSVFile()"
            Try
                bReturn = True
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstProcName & Me.CSVFeatureName,
                             MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return bReturn
        End Function
#End Region

#End Region

    End Class

End Namespace
