' Wraps one displayed value of a feature as a bindable property with a type tag, visibility,
' display format and a change flag that carries a list of reasons. Values come in through one of
' three constructors: a double formatted with a given format, a string parsed to a number and
' reformatted, or a string shown as it is. Every property setter except IsChangeOnPropertyReason
' stores the value and raises PropertyChanged through the base presenter; that one appends instead
' of storing. Callers mark a change by setting IsChangeOnProperty and appending reason text, and
' clear both with ResetChangeStatus.
Imports System.Globalization
Imports System.Windows
Imports CSVConverter.ViewModel
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib

Namespace ViewModel

Public Class ClsIppPropertyPresenter
   Inherits ClsIppBasePresenter

   Public Enum ENUM_TYPE
      IS_DOUBLE
      IS_STRING
      IS_UNDEFINED
   End Enum

   Private FeatureAndOperationView As ViewModel_FeatureAndOperation

   ''' <summary>
   ''' Starts collapsed; only the value-taking constructors make the property visible.
   ''' </summary>
   Protected _PropertyVisibility As Visibility = Visibility.Collapsed
   Protected _PropertyType As ENUM_TYPE = ENUM_TYPE.IS_UNDEFINED
   Protected _PropertyValue As String
   ''' <summary>
   ''' Default format, kept whenever a constructor does not pass one.
   ''' </summary>
   Protected _StringFormat As String = "{}{0:F3}"

   Protected _IsChangeOnProperty As Boolean
   Protected _IsChangeOnPropertyReason As Reason

   ''' <summary>
   ''' Leaves every field at its default: collapsed, type undefined, no value and no reason
   ''' collection.
   ''' </summary>
   Public Sub New()

   End Sub

   ''' <summary>
   ''' The double is formatted at once and stored as text, and the format string is kept in
   ''' StringFormat too. An exception, for example from a malformed format string, is shown in a
   ''' message box and leaves the object partly set.
   ''' </summary>
   Public Sub New(ByVal dValue As Double, ByVal _sFormat As String)

      Try
         StringFormat = _sFormat
         PropertyType = ENUM_TYPE.IS_DOUBLE
         PropertyValue = String.Format(_sFormat, dValue)
         _IsChangeOnPropertyReason = New Reason
         _IsChangeOnProperty = False
         _PropertyVisibility = Visibility.Visible
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, "ClsIppPropertyPresenter - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

   End Sub

   ''' <summary>
   ''' Accepts numeric text with either a decimal comma or a decimal point. Example with format
   ''' "{0:F3}": "1,5" becomes "1.5", parses to 1.5 and is stored as "1.500"; the output separator
   ''' follows the current culture because String.Format is called without one. Text that does not
   ''' parse, such as "abc", is stored as the formatted 0.
   ''' </summary>
   Public Sub New(sValue As String, ByVal _sFormat As String)

      Dim dValue As Double
      Try
         ' Null or empty input returns at once, leaving the value Nothing, the view collapsed and
         ' no reason collection created.
         If String.IsNullOrEmpty(sValue) Then
            Exit Sub
         End If
         If sValue.Contains(",") Then
            sValue = sValue.Replace(",", ".")
         End If
         ' Parsing uses the invariant culture, so after the comma swap the point is always read as
         ' the decimal separator.
         If Not Double.TryParse(sValue, NumberStyles.Any, CultureInfo.InvariantCulture, dValue) Then dValue = 0
         StringFormat = _sFormat
         ' The type tag is IS_STRING here even though the stored text is a formatted number.
         PropertyType = ENUM_TYPE.IS_STRING
         PropertyValue = String.Format(_sFormat, dValue)
         _PropertyVisibility = Visibility.Visible
         _IsChangeOnPropertyReason = New Reason
         _IsChangeOnProperty = False
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, "ClsIppPropertyPresenter - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

   End Sub

   ''' <summary>
   ''' Stores the text unchanged; StringFormat keeps its default and is not applied.
   ''' </summary>
   Public Sub New(ByVal sValue As String)

      Try
         PropertyType = ENUM_TYPE.IS_STRING
         PropertyValue = sValue
         _IsChangeOnPropertyReason = New Reason
         _IsChangeOnProperty = False
         _PropertyVisibility = Visibility.Visible
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, "ClsIppPropertyPresenter - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

   End Sub

   Public Property PropertyVisibility As Visibility
      Get
         Return _PropertyVisibility
      End Get
      Set(ByVal Value As Visibility)

         _PropertyVisibility = Value
         OnPropertyChanged("PropertyVisibility")
      End Set
   End Property

   Public Property PropertyType As ENUM_TYPE
      Get
         Return _PropertyType
      End Get
      Set(ByVal Value As ENUM_TYPE)

         _PropertyType = Value
         OnPropertyChanged("PropertyType")
      End Set
   End Property

   Public Property PropertyValue As String
      Get
         Return _PropertyValue
      End Get
      Set(ByVal Value As String)

         _PropertyValue = Value
         OnPropertyChanged("PropertyValue")
      End Set
   End Property

   Public Property StringFormat As String
      Get
         Return _StringFormat
      End Get
      Set(ByVal Value As String)

         _StringFormat = Value
         OnPropertyChanged("StringFormat")
      End Set
   End Property

   Public Property IsChangeOnProperty As Boolean
      Get
         Return _IsChangeOnProperty
      End Get
      Set(ByVal Value As Boolean)

         _IsChangeOnProperty = Value
         OnPropertyChanged("IsChangeOnProperty")
      End Set
   End Property

   ''' <summary>
   ''' Reading joins the stored reasons with CRLF, one per line; setting appends the given text to
   ''' the existing reasons instead of replacing them.
   ''' </summary>
   Public Property IsChangeOnPropertyReason As String
      Get
         Return String.Join(vbCrLf, _IsChangeOnPropertyReason)
      End Get
      Set(ByVal Value As String)

         _IsChangeOnPropertyReason.Add(Value)
         OnPropertyChanged("IsChangeOnPropertyReason")
      End Set
   End Property

   ''' <summary>
   ''' Replaces the reason collection with a new empty one and clears the flag, notifying bindings;
   ''' returns True unless that throws.
   ''' </summary>
   Public Function ResetChangeStatus() As Boolean

      Dim bIsSuccess As Boolean
      bIsSuccess = False
      Try
         _IsChangeOnPropertyReason = New Reason
         IsChangeOnProperty = False
         bIsSuccess = True
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, "ClsIppPropertyPresenter - ResetChangeStatus()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
      Return bIsSuccess

   End Function

   ''' <summary>
   ''' Returns the current value of IsChangeOnProperty, so False whenever no change has been
   ''' flagged.
   ''' </summary>
   Public Function IsChangeFeature() As Boolean

      Dim bIsChange As Boolean
      bIsChange = False
      Try
         If IsChangeOnProperty Then
            bIsChange = True
         End If
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, "ClsIppPropertyPresenter - IsChangeFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
      Return bIsChange

   End Function

End Class
End Namespace
