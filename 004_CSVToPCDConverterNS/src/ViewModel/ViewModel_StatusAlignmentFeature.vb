' Holds the alignment state of one feature: which of the X, Y and Z axes it is used for, which
' axes it may be used for, and the single-axis Ausrichtfunktion derived from those flags. Each
' constructor fills a different set of links, and only the links that are present take part: the
' first sets the feature view models, the second sets the CSV-feature-in-alignment view and the
' axis usability, and the third sets only the feature-and-operation-in-alignment view. Setting an
' IsAln_* flag does four things in order. It forwards the value to the parent status view, asks
' the alignment command to revalidate, recomputes Ausrichtfunktion through UpdateView and then
' notifies bindings. Setting Ausrichtfunktion in turn sets the matching flag here and on the
' linked feature, with a guard that stops the loop. GetPCDAxisType turns the flags into a PCDLRN
' axis type.
Imports System.ComponentModel
Imports System.Windows
Imports CommonCADAccessLibrary
Imports CSVConverter_Common
Imports Common.BasisKlassen.Interfaces
Imports Common.WpfCustomControlLib
Imports PCDLRN

Namespace ViewModel

    Public Class ViewModel_StatusAlignmentFeature
        Implements INotifyPropertyChanged
        Implements Interface_AlignmentStatus


        ''' <summary>
        ''' Set only when the first constructor receives a ViewModel_FeatureAndOperation. Otherwise
        ''' it stays Nothing, and IsSelectedToCreateAnAlignment then updates only its own field.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected i_VM_FeatureAndOPR As ViewModel_FeatureAndOperation
        ''' <summary>
        ''' Set only when the first constructor receives a ViewModel_CSVFeature. While it is
        ''' Nothing, the Ausrichtfunktion setter mirrors nothing and the IsAln_X setter skips its
        ''' push to the feature's status view.
        ''' </summary>
        Protected CSVFeatureView As ViewModel_CSVFeature
        Private _CSVFeatureInAlignmentView As ClsCSVFeatureInAlignmentView
        Private _FeatureAndOprInAlignmentView As ClsFeatureAndOprInAlignmentView
        Private _IViewModel_CSVFeature As IViewModel_CSVFeature
        Private _AlignmentFeaturesView As ViewModel_AlignmentFeatures
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelectedToCreateAnAlignment As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _ReferencedFeatureID As String
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsWrittenToPPAsPOVektorpunkt As Boolean
        ''' <summary>
        ''' Starts at ENUM_NONE and is rewritten by UpdateView after every IsAln_* change, so it is
        ''' ENUM_NONE whenever no axis or more than one axis is flagged.
        ''' </summary>
        Private _Ausrichtfunktion As ENUM_AUSRICHTFUNKTION = ENUM_AUSRICHTFUNKTION.ENUM_NONE
        ''' <summary>
        ''' The usability flags start False, and this class only ever raises them, in
        ''' AssignUsabilityForAlignmentForCSVFeatureInAlignmentView.
        ''' </summary>
        Private _IsUseableForAln_X As Boolean = False
        Private _IsUseableForAln_Y As Boolean = False
        Private _IsUseableForAln_Z As Boolean = False

        ''' <summary>
        ''' Backing fields for the axes this feature is actually used for. More than one may be
        ''' True, which UpdateView maps to ENUM_NONE.
        ''' </summary>
        Private _IsAln_X As Boolean
        Private _IsAln_Y As Boolean
        Private _IsAln_Z As Boolean
        ''' <summary>
        ''' Errors are shown in a message box rather than thrown, so a failure still yields an
        ''' object whose links stay Nothing.
        ''' </summary>
        Public Sub New(ByVal _IViewModel_CSVFeature As IViewModel_CSVFeature,
                       ByVal _AlignmentFeaturesView As ViewModel_AlignmentFeatures)

            Dim METHODINFO As String
            METHODINFO = String.Format("{0} - {1}", "ViewModel_StatusAlignmentFeature", "Sub New(1)")

            Try
                CreateInstance(_IViewModel_CSVFeature, _AlignmentFeaturesView)
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, METHODINFO, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Only this constructor sets CSVFeatureInAlignmentView and the usability flags. The two
        ''' parent-navigation properties below therefore return Nothing for objects built by the
        ''' other constructors, unless the property is assigned later.
        ''' </summary>
        Public Sub New(_CSVFeatureInAlignmentView As ClsCSVFeatureInAlignmentView)
            Dim METHODINFO As String
            METHODINFO = String.Format("{0} - {1}", "ViewModel_StatusAlignmentFeature", "Sub New(2)")

            Try
                Me.CSVFeatureInAlignmentView = _CSVFeatureInAlignmentView
                ' Must run after the property is assigned, because it reads
                ' CSVFeatureInAlignmentView and its FeatureAndOprInAlignmentView.
                AssignUsabilityForAlignmentForCSVFeatureInAlignmentView()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, METHODINFO, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        Public Sub New(ByVal _FeatureAndOprInAlignmentView As ClsFeatureAndOprInAlignmentView)
            Dim METHODINFO As String
            METHODINFO = String.Format("{0} - {1}", "ViewModel_StatusAlignmentFeature", "Sub New(3)")

            Try
                FeatureAndOprInAlignmentView = _FeatureAndOprInAlignmentView
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, METHODINFO, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        Public Property CSVFeatureInAlignmentView As ClsCSVFeatureInAlignmentView
            Set(value As ClsCSVFeatureInAlignmentView)
                _CSVFeatureInAlignmentView = value
            End Set
            Get
                Return _CSVFeatureInAlignmentView
            End Get
        End Property

        Public Property FeatureAndOprInAlignmentView As ClsFeatureAndOprInAlignmentView
            Set(value As ClsFeatureAndOprInAlignmentView)
                _FeatureAndOprInAlignmentView = value
            End Set
            Get
                Return _FeatureAndOprInAlignmentView
            End Get
        End Property

        Public Property IViewModel_CSVFeature As IViewModel_CSVFeature
            Set(value As IViewModel_CSVFeature)
                _IViewModel_CSVFeature = value
            End Set
            Get
                Return _IViewModel_CSVFeature
            End Get
        End Property


        ''' <summary>
        ''' Walks from CSVFeatureInAlignmentView to its FeatureAndOprInAlignmentView and returns
        ''' that object's status view, which is where the IsAln_* setters forward their value.
        ''' Returns Nothing if either link is missing.
        ''' </summary>
        Public ReadOnly Property AlignmentStatusViewParentFeatureAndOpr As ViewModel_StatusAlignmentFeature
            Get

                If Not CSVFeatureInAlignmentView Is Nothing AndAlso Not CSVFeatureInAlignmentView.FeatureAndOprInAlignmentView Is Nothing Then
                    Return CSVFeatureInAlignmentView.FeatureAndOprInAlignmentView.StatusAlignmentFeatureView
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Uses the same navigation as above and returns the alignment command presenter whose
        ''' VerifyIfAlignmentIsValid is called after each axis flag change.
        ''' </summary>
        Public ReadOnly Property AlGCommandView As ClsALGCommandPresenter
            Get

                If Not CSVFeatureInAlignmentView Is Nothing AndAlso Not CSVFeatureInAlignmentView.FeatureAndOprInAlignmentView Is Nothing Then
                    Return CSVFeatureInAlignmentView.FeatureAndOprInAlignmentView.ALGCommandView
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Property AlignmentFeaturesView As ViewModel_AlignmentFeatures
            Get
                Return _AlignmentFeaturesView
            End Get
            Set(value As ViewModel_AlignmentFeatures)
                _AlignmentFeaturesView = value
                OnPropertyChanged("AlignmentFeaturesView")
            End Set
        End Property


        Public Property IsSelectedToCreateAnAlignment As Boolean
            Get
                Return _IsSelectedToCreateAnAlignment
            End Get
            Set(value As Boolean)
                _IsSelectedToCreateAnAlignment = value
                ' Mirrors the selection onto the feature item, marking it as chosen for an
                ' alignment or Einstellpunkt. Skipped when no ViewModel_FeatureAndOperation was
                ' passed in.
                If i_VM_FeatureAndOPR IsNot Nothing Then
                    i_VM_FeatureAndOPR.ICSVFeatureItem.IsSelectedAsAlignmentOrEinstellpunkt = value
                End If
                OnPropertyChanged("IsSelectedToCreateAnAlignment")
            End Set
        End Property


        Public Property ReferencedFeatureID As String
            Get
                Return _ReferencedFeatureID
            End Get
            Set(value As String)
                _ReferencedFeatureID = value
                OnPropertyChanged("ReferencedFeatureID")
            End Set
        End Property

        Public Property IsWrittenToPPAsPOVektorpunkt As Boolean
            Get
                Return _IsWrittenToPPAsPOVektorpunkt
            End Get
            Set(value As Boolean)
                _IsWrittenToPPAsPOVektorpunkt = value
                OnPropertyChanged("IsWrittenToPPAsPOVektorpunkt")
            End Set
        End Property


        Public Property Ausrichtfunktion As ENUM_AUSRICHTFUNKTION
            Get
                Return _Ausrichtfunktion
            End Get
            Set(value As ENUM_AUSRICHTFUNKTION)
                _Ausrichtfunktion = value


                ' Mirroring happens only when a CSV feature view is linked, and only for the three
                ' single-axis values. ENUM_NONE clears no flag, either here or on the feature.
                If Not CSVFeatureView Is Nothing Then
                    Select Case value
                        Case ENUM_AUSRICHTFUNKTION.ENUM_FX
                            If Not CSVFeatureView.FeatureAndOprViewInAlignment Is Nothing Then CSVFeatureView.FeatureAndOprViewInAlignment.IsAln_X = True
                            ' The guard keeps this line from re-entering the IsAln_X setter. When
                            ' UpdateView picks ENUM_FX, IsAln_X is already True, so the chain
                            ' IsAln_X, UpdateView, Ausrichtfunktion stops here.
                            If Not IsAln_X Then IsAln_X = True
                        Case ENUM_AUSRICHTFUNKTION.ENUM_FY
                            If Not CSVFeatureView.FeatureAndOprViewInAlignment Is Nothing Then CSVFeatureView.FeatureAndOprViewInAlignment.IsAln_Y = True
                            If Not IsAln_Y Then IsAln_Y = True
                        Case ENUM_AUSRICHTFUNKTION.ENUM_FZ
                            If Not CSVFeatureView.FeatureAndOprViewInAlignment Is Nothing Then CSVFeatureView.FeatureAndOprViewInAlignment.IsAln_Z = True
                            If Not IsAln_Z Then IsAln_Z = True
                    End Select
                End If
                OnPropertyChanged("Ausrichtfunktion")
            End Set
        End Property

        ''' <summary>
        ''' Raises no PropertyChanged, so bindings are not told when this value changes.
        ''' </summary>
        Public Property IsUseableForAln_X As Boolean
            Set(value As Boolean)
                _IsUseableForAln_X = value
            End Set
            Get
                Return _IsUseableForAln_X
            End Get
        End Property

        Public Property IsUseableForAln_Y As Boolean
            Set(value As Boolean)
                _IsUseableForAln_Y = value
            End Set
            Get
                Return _IsUseableForAln_Y
            End Get
        End Property

        Public Property IsUseableForAln_Z As Boolean
            Set(value As Boolean)
                _IsUseableForAln_Z = value
            End Set
            Get
                Return _IsUseableForAln_Z
            End Get
        End Property

        Public Property IsAln_X As Boolean Implements Interface_AlignmentStatus.IsAln_X
            Get
                Return _IsAln_X
            End Get
            Set(value As Boolean)
                ' The field is stored first, so everything called below that reads IsAln_X sees
                ' the new value, and PropertyChanged fires last, after Ausrichtfunktion has been
                ' recomputed.
                _IsAln_X = value

                ' Only the X flag is also pushed to the CSV feature's own status view. The Y and Z
                ' setters forward only to the parent status view.
                If Not CSVFeatureView Is Nothing Then
                    If Not CSVFeatureView.StatusAlignmentFeatureView Is Nothing Then CSVFeatureView.StatusAlignmentFeatureView.IsAln_X = value
                End If

                If Not AlignmentStatusViewParentFeatureAndOpr Is Nothing Then
                    AlignmentStatusViewParentFeatureAndOpr.IsAln_X = value
                End If

                If Not AlGCommandView Is Nothing Then
                    AlGCommandView.VerifyIfAlignmentIsValid()
                End If

                ' Example: with Y already True, setting X to True makes UpdateView choose
                ' ENUM_NONE. Clearing Y afterwards switches it to ENUM_FX.
                UpdateView()
                OnPropertyChanged("IsAln_X")
            End Set
        End Property

        Public Property IsAln_Y As Boolean Implements Interface_AlignmentStatus.IsAln_Y
            Get
                Return _IsAln_Y
            End Get
            Set(value As Boolean)
                ' Follows the same sequence as IsAln_X, without the push to the CSV feature's
                ' status view.
                _IsAln_Y = value
                If Not AlignmentStatusViewParentFeatureAndOpr Is Nothing Then
                    AlignmentStatusViewParentFeatureAndOpr.IsAln_Y = value
                End If
                If Not AlGCommandView Is Nothing Then
                    AlGCommandView.VerifyIfAlignmentIsValid()
                End If

                UpdateView()


                OnPropertyChanged("IsAln_Y")
            End Set
        End Property

        Public Property IsAln_Z As Boolean Implements Interface_AlignmentStatus.IsAln_Z
            Get
                Return _IsAln_Z
            End Get
            Set(value As Boolean)
                _IsAln_Z = value
                If Not AlignmentStatusViewParentFeatureAndOpr Is Nothing Then
                    AlignmentStatusViewParentFeatureAndOpr.IsAln_Z = value
                End If
                If Not AlGCommandView Is Nothing Then
                    AlGCommandView.VerifyIfAlignmentIsValid()
                End If
                UpdateView()


                OnPropertyChanged("IsAln_Z")
            End Set
        End Property

        Private Sub CreateInstance(ByVal _IViewModel_CSVFeature As IViewModel_CSVFeature,
                       ByVal _AlignmentFeaturesView As ViewModel_AlignmentFeatures)
            Dim METHODINFO As String
            METHODINFO = String.Format("{0} - {1}", "ViewModel_StatusAlignmentFeature", "CreateInstance")

            Try

                Me.AlignmentFeaturesView = _AlignmentFeaturesView

                ' The two type checks are independent. An argument of either type fills only its
                ' matching field, and an argument of neither type leaves both fields Nothing.
                If TypeOf _IViewModel_CSVFeature Is ViewModel_FeatureAndOperation Then
                    i_VM_FeatureAndOPR = _IViewModel_CSVFeature
                End If

                Dim l_CSVFeatureView As ViewModel_CSVFeature = TryCast(_IViewModel_CSVFeature, ViewModel_CSVFeature)
                If Not l_CSVFeatureView Is Nothing Then
                    CSVFeatureView = l_CSVFeatureView
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, METHODINFO, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private Sub AssignUsabilityForAlignmentForCSVFeatureInAlignmentView()
            Dim METHODINFO As String
            METHODINFO = String.Format("{0} - {1}", "ViewModel_StatusAlignmentFeature", "AssignUsabilityForAlignmentForCSVFeatureInAlignmentView")

            Try
                ' Throws if CSVFeatureInAlignmentView or its FeatureAndOprInAlignmentView is
                ' Nothing. The catch then shows the message and every usability flag stays False.
                Dim l_FeatureAndOperation As ViewModel_FeatureAndOperation = CSVFeatureInAlignmentView.FeatureAndOprInAlignmentView.FeatureAndOprView
                Dim l_CSVFeature As ViewModel_CSVFeature = CSVFeatureInAlignmentView.CSVFeatureView

                ' A feature that is not a hole is usable only for the axis of its PCDLevelAxis,
                ' with either sign; for example, ENUM_YMINUS enables Y alone. Any other axis value
                ' enables all three axes.
                If l_FeatureAndOperation.IsHole = False Then
                    Select Case l_CSVFeature.CSVFeature.PCDLevelAxis
                        Case ENUM_AXIS_TYPE.ENUM_XPLUS, ENUM_AXIS_TYPE.ENUM_XMINUS
                            IsUseableForAln_X = True
                        Case ENUM_AXIS_TYPE.ENUM_YPLUS, ENUM_AXIS_TYPE.ENUM_YMINUS
                            IsUseableForAln_Y = True
                        Case ENUM_AXIS_TYPE.ENUM_ZPLUS, ENUM_AXIS_TYPE.ENUM_ZMINUS
                            IsUseableForAln_Z = True
                        Case Else
                            IsUseableForAln_X = True
                            IsUseableForAln_Y = True
                            IsUseableForAln_Z = True
                    End Select
                Else
                    ' For a point all Axis are useable
                    IsUseableForAln_X = True
                    IsUseableForAln_Y = True
                    IsUseableForAln_Z = True
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, METHODINFO, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private Sub UpdateView()
            Dim METHODINFO As String
            METHODINFO = String.Format("{0} - {1}", "ViewModel_StatusAlignmentFeature", "UpdateView")

            Try


                ' Picks a single-axis function only when exactly one flag is True; no flags or
                ' several flags give ENUM_NONE. Assigning Ausrichtfunktion here runs its setter,
                ' which may set flags on the linked feature view.
                If Me.IsAln_X = True AndAlso ((Me.IsAln_Y Or Me.IsAln_Z) = False) Then
                    Ausrichtfunktion = ENUM_AUSRICHTFUNKTION.ENUM_FX
                ElseIf Me.IsAln_Y = True AndAlso ((Me.IsAln_X Or Me.IsAln_Z) = False) Then
                    Ausrichtfunktion = ENUM_AUSRICHTFUNKTION.ENUM_FY
                ElseIf Me.IsAln_Z = True AndAlso ((Me.IsAln_X Or Me.IsAln_Y) = False) Then
                    Ausrichtfunktion = ENUM_AUSRICHTFUNKTION.ENUM_FZ
                Else
                    Ausrichtfunktion = ENUM_AUSRICHTFUNKTION.ENUM_NONE
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, METHODINFO, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


        ''' <summary>
        ''' Returns the corresponding PCDLRN.PAXISTYPE value of the selected alignment axis
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetPCDAxisType() As PAXISTYPE
            Dim METHODINFO As String
            METHODINFO = String.Format("{0} - {1}", "ViewModel_StatusAlignmentFeature", "GetPCDAxisType")

            ' Stays 0 when no axis is flagged.
            Dim returnValue As PAXISTYPE = 0
            Try

                ' The checks run X, then Y, then Z, and the first True flag wins, so X and Z both
                ' True return ENUM_XPLUS. Only the plus direction is ever returned.
                If Me.IsAln_X = True Then
                    returnValue = PAXISTYPE.ENUM_XPLUS
                    Exit Try
                End If

                If Me.IsAln_Y = True Then
                    returnValue = PAXISTYPE.ENUM_YPLUS
                    Exit Try
                End If

                If Me.IsAln_Z = True Then
                    returnValue = PAXISTYPE.ENUM_ZPLUS
                    Exit Try
                End If

                ' Reached only when no flag is True. The catch below shows the message, and the
                ' method returns 0 instead of throwing.
                Throw New System.Exception("Not yet supported")
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, METHODINFO, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return returnValue

        End Function

        '****************************************************
        '* Standard NotifyPropertyChanged
        '*
        '*****************************************************
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' The string must match the property name exactly for bindings to refresh.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
