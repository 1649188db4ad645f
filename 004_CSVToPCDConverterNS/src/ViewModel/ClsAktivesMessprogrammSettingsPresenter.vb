Imports CommunityToolkit.Mvvm.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.IO

Namespace ViewModel

	''' <summary>
	''' Keeps the visibility flags of the command lists in AktivesMessprogrammSettings.xml. Every
	''' setter writes the whole file again.
	''' </summary>
	Public Class ClsAktivesMessprogrammSettingsPresenter

		Inherits ObservableObject
#Region "Private Constants"
		Private Const ConstClassName As String = "ClsAktivesMessprogrammSettingsPresenter"
#End Region ' Private Constants

#Region "Properties"

' Der Pfad in dem die Datei liegt, d.h. somit hier AppData roaming eien third Party
		Public Property DI As DirectoryInfo = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & System.Windows.Forms.Application.CompanyName & "\" & System.Windows.Forms.Application.ProductName)
		Public Property FISettings As FileInfo

		Private ReadOnly AktivesMessprogrammPresenter As ClsAktivesMessprogrammPresenter
		Private _Settings As ClsAktivesMessprogrammSettings

#Region "Constructor"
		Sub New(ByVal _AktivesMessprogrammPresenter As ClsAktivesMessprogrammPresenter)
			Dim strMethodeName As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")

			Try
				AktivesMessprogrammPresenter = _AktivesMessprogrammPresenter
				' Settingspfad kontrollieren
				If Not DI.Exists Then
					DI.Create()
				End If

				FISettings = New FileInfo(DI.FullName & "\AktivesMessprogrammSettings.xml")
				' Wenn noch keine Datei vorhanden ist, wird sie mit Standardeinstellungen erzeugt
				If Not FISettings.Exists Then
					' The empty file is created first and then overwritten with the defaults.
					' After this the file always exists, and the load below reads it back even on
					' first run.
					Using FisElektrodenSettings As FileStream = FISettings.Create
					End Using

					_Settings = New ClsAktivesMessprogrammSettings

					_Settings.XMLSerialize(FISettings.FullName)
					' FileInfo caches Exists from its first check, so a new instance is needed to
					' see the file just written; otherwise the branch below would report it as
					' missing.
					FISettings = New FileInfo(DI.FullName & "\AktivesMessprogrammSettings.xml")
				End If

				If Not FISettings.Exists Then
					Trace.WriteLine("Error - AktivesMessprogrammSettings does not exist : " & FISettings.FullName)
				Else

					Trace.WriteLine("AktivesMessprogrammSettings : " & FISettings.FullName)
					' The settings always come from the file, including the defaults written just
					' above. If any step throws, defaults are used in memory instead, and every
					' property accessor below depends on _Settings.
					_Settings = ClsAktivesMessprogrammSettings.XmlDeserialize(FISettings.FullName)

				End If

			Catch ex As Exception
				If _Settings Is Nothing Then
					_Settings = New ClsAktivesMessprogrammSettings
				End If
				CustomMessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
			End Try

		End Sub


#End Region ' Constructor

		''' <summary>
		''' Wenn die Liste aller Commands sichtbar geschaltet wird, wird die dazugehörige View umgeschaltet
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Property IsAllCommandsPresenterVisible As Boolean
			Get
				' The getter has a side effect: each binding read pushes the stored value onto the
				' list presenter. The setter relies on this, because it raises PropertyChanged and
				' the re-read of the getter updates LCVCommandPresenter.
				If AktivesMessprogrammPresenter.LCVCommandPresenter.IsVisible <> _Settings.IsAllCommandsPresenterVisible Then
					AktivesMessprogrammPresenter.LCVCommandPresenter.IsVisible = _Settings.IsAllCommandsPresenterVisible
				End If
				Return _Settings.IsAllCommandsPresenterVisible
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsAllCommandsPresenterVisible = value
				' Exists holds the state found at construction. If the file was missing then,
				' changes stay in memory only and are lost at exit.
				If FISettings.Exists Then
					_Settings.XMLSerialize(FISettings.FullName)
				End If
				' Raised after saving, so the re-read getter syncs the list's IsVisible with the
				' value just stored.
				OnPropertyChanged("IsAllCommandsPresenterVisible")
			End Set
		End Property

		''' <summary>
		''' Wenn die Feature-Command-Liste sichtbar geschaltet wird, wird die dazugehörige View umgeschaltet
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Property IsFeatureCommandsPresenterVisible As Boolean
			Get
				If AktivesMessprogrammPresenter.FeatureCommandPresenter.IsVisible <> _Settings.IsFeatureCommandsPresenterVisible Then
					AktivesMessprogrammPresenter.FeatureCommandPresenter.IsVisible = _Settings.IsFeatureCommandsPresenterVisible
				End If
				Return _Settings.IsFeatureCommandsPresenterVisible
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsFeatureCommandsPresenterVisible = value
				If FISettings.Exists Then
					_Settings.XMLSerialize(FISettings.FullName)
				End If
				OnPropertyChanged("IsFeatureCommandsPresenterVisible")
			End Set
		End Property

		''' <summary>
		''' Wenn die Dimension-Command-Liste sichtbar geschaltet wird, wird die dazugehörige View umgeschaltet
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Property IsDimensionCommandsPresenterVisible As Boolean
			Get
				If AktivesMessprogrammPresenter.DimensionCommandPresenter.IsVisible <> _Settings.IsDimensionCommandsPresenterVisible Then
					AktivesMessprogrammPresenter.DimensionCommandPresenter.IsVisible = _Settings.IsDimensionCommandsPresenterVisible
				End If
				Return _Settings.IsDimensionCommandsPresenterVisible
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsDimensionCommandsPresenterVisible = value
				If FISettings.Exists Then
					_Settings.XMLSerialize(FISettings.FullName)
				End If
				OnPropertyChanged("IsDimensionCommandsPresenterVisible")
			End Set
		End Property

		''' <summary>
		''' Wenn die Label-Command-Liste sichtbar geschaltet wird, wird die dazugehörige View umgeschaltet
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Property IsLabelCommandsPresenterVisible As Boolean
			Get
				If AktivesMessprogrammPresenter.LabelCommandPresenter.IsVisible <> _Settings.IsLabelCommandsPresenterVisible Then
					AktivesMessprogrammPresenter.LabelCommandPresenter.IsVisible = _Settings.IsLabelCommandsPresenterVisible
				End If
				Return _Settings.IsLabelCommandsPresenterVisible
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsLabelCommandsPresenterVisible = value
				If FISettings.Exists Then
					_Settings.XMLSerialize(FISettings.FullName)
				End If
				OnPropertyChanged("IsLabelCommandsPresenterVisible")
			End Set
		End Property

		''' <summary>
		''' Wenn die CommentCommand-Liste sichtbar geschaltet wird, wird die dazugehörige View umgeschaltet
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Property IsCommentCommandsPresenterVisible As Boolean
			Get
				If AktivesMessprogrammPresenter.CommentCommandPresenter.IsVisible <> _Settings.IsCommentCommandsPresenterVisible Then
					AktivesMessprogrammPresenter.CommentCommandPresenter.IsVisible = _Settings.IsCommentCommandsPresenterVisible
				End If
				Return _Settings.IsCommentCommandsPresenterVisible
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsCommentCommandsPresenterVisible = value
				If FISettings.Exists Then
					_Settings.XMLSerialize(FISettings.FullName)
				End If
				OnPropertyChanged("IsCommentCommandsPresenterVisible")
			End Set
		End Property


		''' <summary>
		''' Has no list presenter to sync; it is only stored.
		''' </summary>
		Property IsCommandDetailVisible As Boolean
			Get
				Return _Settings.IsCommandDetailVisible
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsCommandDetailVisible = value
				If FISettings.Exists Then
					_Settings.XMLSerialize(FISettings.FullName)
				End If
				OnPropertyChanged("IsCommandDetailVisible")
			End Set
		End Property


#End Region ' Properties

	End Class

End Namespace
