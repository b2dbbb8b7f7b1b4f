' Lets the user edit and test the Vecozo authorizations address and the separate-window option,
' and shows the system certificate status. The address read at load is kept as the reset value,
' and SetSaveEnabled compares the text box with both it and the current setting to drive the Save
' and Reset buttons and the dirty flag. Saving writes the address, tests it with GetInstroomID and
' reverts it on failure; closing by button or by window first asks to save pending changes.
Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for windowSettings.xaml
''' </summary>
Public Class windowSettings
	''' <summary>
	''' Address as it was when the window loaded; Reset and a failed save fall back to it.
	''' </summary>
	Private m_strURLVecozoMachtigingenAddress As String

	Private _IsDirty As Boolean = False
	''' <summary>
	''' Stays True until Loaded, so text changes raised while the window is built do not touch the
	''' buttons or the dirty flag.
	''' </summary>
	Private _IsLoading As Boolean = True

	Property IsDirty As Boolean
		Get
			Return _IsDirty
		End Get
		Set(value As Boolean)
			_IsDirty = value
		End Set
	End Property

	''' <summary>
	''' Yes tests and saves, and keeps the window open if the test fails. Cancel keeps it open. No
	''' discards the edit by putting the current address back in the text box.
	''' </summary>
	Private Sub windowSettings_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		Dim rslt As MsgBoxResult
		If _IsDirty = True Then
			rslt = MsgBox("De veranderde waarden opslaan?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
			If rslt = MsgBoxResult.Yes Then
				' SaveSettings has already shown its own message by the time this returns.
				If SaveSettings() = False Then
					e.Cancel = True
				End If
				Return
			End If

			If rslt = MsgBoxResult.Cancel Then
				e.Cancel = True
				Return
			End If

			_IsDirty = False
			txtURLVecozoMachtigingenAddress.Text = URLVecozoMachtigingenAddress
		End If
	End Sub

	''' <summary>
	''' Same prompt as the Closing handler; after Yes or No the dirty flag ends up False, so the
	''' Close call below does not prompt a second time.
	''' </summary>
	Private Sub BtnClose_Click(sender As Object, e As RoutedEventArgs)
		Dim rslt As MsgBoxResult
		If _IsDirty = True Then
			rslt = MsgBox("De veranderde waarden opslaan?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
			If rslt = MsgBoxResult.Yes Then
				If SaveSettings() = False Then
					Return
				End If
			ElseIf rslt = MsgBoxResult.Cancel Then
				' Cancel skips the Close call and leaves the window open.
				GoTo AfsluitenReturnSettings
			Else
				_IsDirty = False
				txtURLVecozoMachtigingenAddress.Text = URLVecozoMachtigingenAddress
			End If
		End If

		Me.Close()

AfsluitenReturnSettings:
	End Sub

	Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
		Dim rslt As MsgBoxResult
		rslt = MsgBox("De ingevoerde waarden worden eerst getest alvorens te worden gebruikt.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
		If rslt <> MsgBoxResult.Ok Then
			Return
		End If

		' The result is not needed here; SaveSettings shows the outcome and updates the buttons
		' itself.
		SaveSettings()
	End Sub

	''' <summary>
	''' Writes the trimmed text to the setting, then probes it with GetInstroomID("impl12"); a
	''' result of 0 counts as failure and puts the load-time address back. Returns False only in
	''' that case.
	''' </summary>
	Private Function SaveSettings() As Boolean
		SaveSettings = True

		'Controleer URL
		URLVecozoMachtigingenAddress = txtURLVecozoMachtigingenAddress.Text.Trim()

		If GetInstroomID("impl12") = 0 Then
			Dim strID As String = String.Empty

			URLVecozoMachtigingenAddress = m_strURLVecozoMachtigingenAddress
			MsgBox("De ingevoerde waarde(n) zijn niet correct." & Environment.NewLine _
						  & Environment.NewLine &
						  "Let op het exact juiste gebruik van hoofd- en kleine letters!" & Environment.NewLine _
						  & Environment.NewLine &
						  "Klik op 'Herstellen' om de oude waarde over te nemen of voer een andere waarde in.",
						   MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
			SaveSettings = False
		Else
			MsgBox("De website reageert correct." & Environment.NewLine _
						  & Environment.NewLine &
						  "De waarden zijn opgeslagen.",
						   MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
		End If

		' On success the text matches the setting, so Save turns off; on failure the setting was
		' reverted, so the edit stays dirty. Example: loaded "a", entered "b", success leaves Save
		' off and Reset on.
		SetSaveEnabled()
	End Function

	Private Sub windowSettings_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
		' Cleared before the text box is filled, so that assignment fires TextChanged and
		' SetSaveEnabled sets the initial button states.
		_IsLoading = False
		m_strURLVecozoMachtigingenAddress = URLVecozoMachtigingenAddress.Trim()
		Try
			chkOpenInSeparateWindow.IsChecked = OpenInSeparateWindow
			txtURLVecozoMachtigingenAddress.Text = URLVecozoMachtigingenAddress.Trim()

			Dim strtext As String = String.Empty
			strtext = strtext & "Het machtigingenportaal maakt gebruik van 2 certificaten: het systeemcertificaat en het persoonlijk certificaat van de aanvrager van de machtiging." & Environment.NewLine
			strtext = strtext & "Het systeemcertificaat wordt overgenomen van de instelling in MeldaVik BSN Vecozo." & Environment.NewLine
			strtext = strtext & "Het persoonlijk certificaat wordt gevraagd bij het indienen van de machtiging." & Environment.NewLine
			strtext = strtext & "Het AGB van het systeemcertificaat moet identiek zijn aan het AGB van de indiener van de machtiging." & Environment.NewLine
			strtext = strtext & "Voor het machtigingenportaal is een speciale toevoeging van Vecozo nodig op zowel het systeemcertificaat als het persoonlijk certificaat."

			txtCertificate.Text = strtext

			Dim objRetriever As New MeldaVik.VecozoMachtigingen.VecozoMachtigingenX509CertificateRetriever(VecozoMachtigingenModule.IsProduction, VecozoMachtigingenModule.VecozoCertificaatID, VecozoMachtigingenModule.ForceVecozoCertificaatID)
			Dim objCertificate = objRetriever.Retrieve()
			' A Nothing result shows "Niet ingesteld" with a notice; exceptions from creating or
			' using the retriever reach the handler below.
			If (objCertificate IsNot Nothing) Then
				txtSysteemcertificaat.Text = GetVecozoCertificaatID()
			Else
				txtSysteemcertificaat.Text = "Niet ingesteld"
				MsgBox("Het certificaat voor VecozoMachtigingen is niet ingesteld.", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
			End If
		Catch ex As Exception
			txtSysteemcertificaat.Text = "Niet ingesteld"
			MsgBox("GetVecozoMachtigingenCertificates fout:" & Environment.NewLine & Environment.NewLine & ex.Message, MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
		End Try
	End Sub

	Private Sub BtnReset_Click(sender As Object, e As RoutedEventArgs)
		Dim rslt As MsgBoxResult
		rslt = MsgBox("De oorspronkelijke waarden worden hersteld." & Environment.NewLine,
					   MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
		If rslt = MsgBoxResult.Ok Then
			' Restores both the setting and the text, undoing any save made earlier in this
			' window.
			URLVecozoMachtigingenAddress = m_strURLVecozoMachtigingenAddress
			txtURLVecozoMachtigingenAddress.Text = m_strURLVecozoMachtigingenAddress
			SetSaveEnabled()
		End If
	End Sub

	Private Sub txtURLVecozoMachtigingenAddress_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtURLVecozoMachtigingenAddress.TextChanged
		SetSaveEnabled()
	End Sub

	''' <summary>
	''' Save follows the difference from the current setting, Reset the difference from the
	''' load-time value.
	''' </summary>
	Private Sub SetSaveEnabled()
		If _IsLoading Then
			Return
		End If

		If txtURLVecozoMachtigingenAddress.Text.Trim() = URLVecozoMachtigingenAddress Then
			btnSave.IsEnabled = False
			_IsDirty = False
		Else
			btnSave.IsEnabled = True
			_IsDirty = True
		End If

		If txtURLVecozoMachtigingenAddress.Text.Trim() = m_strURLVecozoMachtigingenAddress Then
			btnReset.IsEnabled = False
		Else
			btnReset.IsEnabled = True
		End If
	End Sub

	Private Sub ChkOpenInSeparateWindow_Click(sender As Object, e As RoutedEventArgs)
		' GetValueOrDefault treats an indeterminate (Nothing) state as unchecked.
		If (chkOpenInSeparateWindow.IsChecked.GetValueOrDefault = True) Then
			OpenInSeparateWindow = True
		Else
			OpenInSeparateWindow = False
		End If
	End Sub

End Class
