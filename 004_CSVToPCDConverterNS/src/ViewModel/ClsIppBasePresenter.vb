' A base presenter that holds an image, a feature view and a list of base types, and raises
' property-change notifications for bound views. Its main logic compares a measured point with a
' nominal point axis by axis. For each axis that differs by at least a threshold, it flags that
' axis on the given vector presenter and stores a tooltip message. Errors are shown in a warning
' message box instead of being thrown.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel
Imports System.Windows.Media.Imaging
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.SharedProperties
Imports Common.WpfCustomControlLib

Imports Common.Math.WAI

Namespace ViewModel
Public Class ClsIppBasePresenter
	Implements INotifyPropertyChanged

	Public Shared Property STRING_FORMAT_2 As String = "{0:F2}"
	Public Shared Property STRING_FORMAT_3 As String = "{0:F3}"

	Private Const ConstClassName As String = "ClsIppBasePresenter"

	Public Property BaseTypes As List(Of String)

	Public Property IppDMSFeatureView As ClsIppDMSFeaturePresenter

	Protected _Image As BitmapSource

	Public Property Image As BitmapSource
		Get
			Return _Image
		End Get
		Set(value As BitmapSource)
			_Image = value
		End Set
	End Property

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' Returns True only if all three axes are within the threshold. It only ever sets the
	''' presenter's change flags and never clears them, so flags from an earlier call remain.
	''' </summary>
	Public Function CompareTwoPoints(IstPunkt As Point,
																	 SollPunkt As Point,
																	 _IppVectorView As ClsIppVectorPresenter,
																	 sToolTipMessage As String,
																	 IsVector As Boolean) As Boolean
		Dim bRet As Boolean = True
		Try
			Dim DezimalStellen As String = "{0:0.000}"
			Dim Threshold As Double = TRESH_COORD
			' Vectors use the vector threshold and show seven decimal places in the message.
			' Coordinates use the coordinate threshold and three decimal places.
			If IsVector Then
				DezimalStellen = "{0:0.0000000}"
				Threshold = TRESH_VECTOR
			End If

			Dim Message As String = String.Empty
			' The difference is rounded to four decimals before the check, so 0.00004 becomes 0.
			' The message shows the measured value, not the difference.
			If Math.Round(Math.Abs(IstPunkt.X - SollPunkt.X), 4) >= Threshold Then
				bRet = False
				Message = sToolTipMessage & String.Format(DezimalStellen, IstPunkt.X)
				_IppVectorView.IsChangeOnX = True
				_IppVectorView.IsChangeOnXReason = Message
			End If

			Dim Message1 As String = String.Empty
			If Math.Round(Math.Abs(IstPunkt.Y - SollPunkt.Y), 4) >= Threshold Then
				bRet = False
				Message1 = sToolTipMessage & String.Format(DezimalStellen, IstPunkt.Y)
				_IppVectorView.IsChangeOnY = True
				_IppVectorView.IsChangeOnYReason = Message1
			End If

			Dim Message2 As String = String.Empty
			If Math.Round(Math.Abs(IstPunkt.Z - SollPunkt.Z), 4) >= Threshold Then
				bRet = False
				Message2 = sToolTipMessage & String.Format(DezimalStellen, IstPunkt.Z)
				_IppVectorView.IsChangeOnZ = True
				_IppVectorView.IsChangeOnZReason = Message2
			End If

		Catch ex As Exception
			' On an exception, the axes flagged before the failure stay flagged.
			CustomMessageBox.Show(ex.Message, "ClsIppBasePresenter - CompareTwoPoints()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
		End Try
		Return bRet
	End Function

	Public Function UpdateFeature(_Feature As ClsVWFeature) As Boolean
		Dim bRet As Boolean = False
		Try

			bRet = True
		Catch ex As Exception
			CustomMessageBox.Show(ex.Message, "ClsIppBasePresenter - UpdateFeature()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
		End Try
		Return bRet
	End Function

	''' <summary>
	''' Derived presenters call this to notify bindings of a changed property.
	''' </summary>
	Protected Overridable Sub OnPropertyChanged(propertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
	End Sub
End Class
End Namespace
