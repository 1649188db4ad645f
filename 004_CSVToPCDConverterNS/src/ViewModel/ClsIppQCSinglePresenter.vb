' Presents one QCSingle tolerance entry of a feature as six bindable property presenters (uuid,
' dimension axis, lower and upper tolerance, detail, description) and manages their change flags
' together. The constructor reads the entry's tolerance type name and system uuid and builds each
' presenter from the entry's values. GetChangeStatus reports whether any of the six is flagged,
' and ResetChangeStatus clears them all. SetDimensionIsMissingStatus clears them and then flags
' all six with one reason text. The presenters must exist before the status methods run; otherwise
' the null access is caught and shown in a message box.
Imports System.Windows
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports CSVConverter.Common
Imports CSVConverter.ViewModel
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports IppDMSServiceLibraryNS.IppDmsNS

Namespace ViewModel

Partial Public Class ClsIppQCSinglePresenter
   Inherits ClsIppBasePresenter

   ''' <summary>
   ''' The wrapped tolerance entry; the presenters below hold text taken from its values at
   ''' construction.
   ''' </summary>
   Private _QCSingle As QCSingle
   ''' <summary>
   ''' Name of the entry's tolerance type, shown through DimensionAxisView.
   ''' </summary>
   Private _Type As String
   ''' <summary>
   ''' uuid of the entry's system ID, shown through UuidView and added to the GetChangeStatus error
   ''' text.
   ''' </summary>
   Private _Name As String

   ''' <summary>
   ''' Flag and reason list for a missing dimension axis; the reason list is created empty in the
   ''' constructor.
   ''' </summary>
   Private _IsDimensionAxisMissing As Boolean
   Protected _IsDimensionAxisMissingReason As Reason

   Private _UuidView As ClsIppPropertyPresenter
   Private _LowerToleranceView As ClsIppPropertyPresenter
   Private _UpperToleranceView As ClsIppPropertyPresenter
   Private _DimensionAxisView As ClsIppPropertyPresenter
   Private _DetailView As ClsIppPropertyPresenter
   Private _DescriptionView As ClsIppPropertyPresenter

   ''' <summary>
   ''' Type and Name stay Nothing when the tolerance type or system ID is missing, and the uuid and
   ''' axis presenters are then built from Nothing. Both tolerance presenters are built with the
   ''' STRING_FORMAT_3 format.
   ''' </summary>
   Public Sub New(ByRef _QCSingle As QCSingle,
                  _IppDMSFeatureView As ClsIppDMSFeaturePresenter)

      Try
         ' Set first so CSVFeaturesPresenter can reach the owning feature's CSV features view.
         IppDMSFeatureView = _IppDMSFeatureView
         QCSingle = _QCSingle
         ' Created here so the IsDimensionAxisMissingReason setter has a collection to append to.
         _IsDimensionAxisMissingReason = New Reason
         If _QCSingle.ToleranceType IsNot Nothing Then
            Type = _QCSingle.ToleranceType.Name
         End If
         If _QCSingle.SystemID IsNot Nothing Then
            Name = _QCSingle.SystemID.uuid
         End If
         UuidView = New ClsIppPropertyPresenter(Name)
         DimensionAxisView = New ClsIppPropertyPresenter(Type)
         LowerToleranceView = New ClsIppPropertyPresenter(QCSingle.LowerTolerance, STRING_FORMAT_3)
         UpperToleranceView = New ClsIppPropertyPresenter(QCSingle.UpperTolerance, STRING_FORMAT_3)
         DetailView = New ClsIppPropertyPresenter(QCSingle.Detail)
         DescriptionView = New ClsIppPropertyPresenter(QCSingle.Description)
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, "ClsIppQCSinglePresenter - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

   End Sub

   Public Property QCSingle As QCSingle
      Get
         Return _QCSingle
      End Get
      Set(ByVal Value As QCSingle)

         _QCSingle = Value
      End Set
   End Property

   ''' <summary>
   ''' Delegates to the feature presenter passed to the constructor.
   ''' </summary>
   Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
      Get
         Return IppDMSFeatureView.CSVFeaturesPresenter
      End Get
   End Property

   Public Property Type As String
      Get
         Return _Type
      End Get
      Set(ByVal Value As String)

         _Type = Value
      End Set
   End Property

   Public Property Name As String
      Get
         Return _Name
      End Get
      Set(ByVal Value As String)

         _Name = Value
      End Set
   End Property

   Public Property IsDimensionAxisMissing As Boolean
      Get
         Return _IsDimensionAxisMissing
      End Get
      Set(ByVal Value As Boolean)

         _IsDimensionAxisMissing = Value
      End Set
   End Property

   ''' <summary>
   ''' Reading joins the reasons with CRLF; setting appends to them and notifies bindings.
   ''' </summary>
   Public Property IsDimensionAxisMissingReason As String
      Get
         Return String.Join(vbCrLf, _IsDimensionAxisMissingReason)
      End Get
      Set(ByVal Value As String)

         _IsDimensionAxisMissingReason.Add(Value)
         OnPropertyChanged("IsDimensionAxisMissingReason")
      End Set
   End Property

   Public Property UuidView As ClsIppPropertyPresenter
      Get
         Return _UuidView
      End Get
      Set(ByVal Value As ClsIppPropertyPresenter)

         _UuidView = Value
      End Set
   End Property

   Public Property LowerToleranceView As ClsIppPropertyPresenter
      Get
         Return _LowerToleranceView
      End Get
      Set(ByVal Value As ClsIppPropertyPresenter)

         _LowerToleranceView = Value
      End Set
   End Property

   Public Property UpperToleranceView As ClsIppPropertyPresenter
      Get
         Return _UpperToleranceView
      End Get
      Set(ByVal Value As ClsIppPropertyPresenter)

         _UpperToleranceView = Value
      End Set
   End Property

   Public Property DimensionAxisView As ClsIppPropertyPresenter
      Get
         Return _DimensionAxisView
      End Get
      Set(ByVal Value As ClsIppPropertyPresenter)

         _DimensionAxisView = Value
      End Set
   End Property

   Public Property DetailView As ClsIppPropertyPresenter
      Get
         Return _DetailView
      End Get
      Set(ByVal Value As ClsIppPropertyPresenter)

         _DetailView = Value
      End Set
   End Property

   Public Property DescriptionView As ClsIppPropertyPresenter
      Get
         Return _DescriptionView
      End Get
      Set(ByVal Value As ClsIppPropertyPresenter)

         _DescriptionView = Value
      End Set
   End Property

   ''' <summary>
   ''' Checks the six presenters in a fixed order and stops at the first flagged one via Exit Try.
   ''' If a presenter is Nothing, the exception is shown with the entry's Name. The result is then
   ''' False, since no earlier presenter was flagged.
   ''' </summary>
   Public Function GetChangeStatus() As Boolean

      Dim bIsChange As Boolean

      bIsChange = False
      Try
         If LowerToleranceView.IsChangeOnProperty Then
            bIsChange = True
            Exit Try
         End If
         If UpperToleranceView.IsChangeOnProperty Then
            bIsChange = True
            Exit Try
         End If
         If UuidView.IsChangeOnProperty Then
            bIsChange = True
            Exit Try
         End If
         If DimensionAxisView.IsChangeOnProperty Then
            bIsChange = True
            Exit Try
         End If
         If DetailView.IsChangeOnProperty Then
            bIsChange = True
            Exit Try
         End If
         If DescriptionView.IsChangeOnProperty Then
            bIsChange = True
            Exit Try
         End If

      Catch ex As Exception
         CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & "GetChangeStatus() - " & Name, "ClsIppQCSinglePresenter - " & Name, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
      Return bIsChange

   End Function

   ''' <summary>
   ''' Resets each presenter in turn; if one throws, the ones after it are left unreset.
   ''' </summary>
   Public Sub ResetChangeStatus()

      Try
         UuidView.ResetChangeStatus()
         DimensionAxisView.ResetChangeStatus()
         LowerToleranceView.ResetChangeStatus()
         UpperToleranceView.ResetChangeStatus()
         DetailView.ResetChangeStatus()
         DescriptionView.ResetChangeStatus()
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, "ClsIppQCSinglePresenter - ResetChangeStatus()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

   End Sub

   ''' <summary>
   ''' Starts from a clean state, so each presenter ends with exactly this one reason rather than
   ''' accumulating earlier ones. Returns with all flags cleared when the axis presenter shows no
   ''' text; otherwise it sets the flag and the given reason on all six presenters.
   ''' </summary>
   Public Sub SetDimensionIsMissingStatus(ByVal _DimensionIsMissing As String)

      Try
         ResetChangeStatus()
         ' Example: with tolerance type name "X" the axis presenter holds "X", so all six get
         ' flagged. With no tolerance type its value is Nothing and the method stops after the
         ' reset.
         If String.IsNullOrEmpty(DimensionAxisView.PropertyValue) Then
            Exit Sub
         End If
         UuidView.IsChangeOnProperty = True
         UuidView.IsChangeOnPropertyReason = _DimensionIsMissing
         DimensionAxisView.IsChangeOnProperty = True
         DimensionAxisView.IsChangeOnPropertyReason = _DimensionIsMissing
         LowerToleranceView.IsChangeOnProperty = True
         LowerToleranceView.IsChangeOnPropertyReason = _DimensionIsMissing
         UpperToleranceView.IsChangeOnProperty = True
         UpperToleranceView.IsChangeOnPropertyReason = _DimensionIsMissing
         DetailView.IsChangeOnProperty = True
         DetailView.IsChangeOnPropertyReason = _DimensionIsMissing
         DescriptionView.IsChangeOnProperty = True
         DescriptionView.IsChangeOnPropertyReason = _DimensionIsMissing
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, "ClsIppQCSinglePresenter - SetDimensionIsMissingStatus()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

   End Sub

End Class
End Namespace
