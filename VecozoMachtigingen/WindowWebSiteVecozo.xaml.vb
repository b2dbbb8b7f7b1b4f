' Opens an embedded browser on the Vecozo website when the window loads and reports progress in
' the status bar.
Imports System.Windows

''' <summary>
''' Interaction logic for windowWebSiteVecozo.xaml
''' </summary>
Public Class windowWebSiteVecozo
	Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		lblStatusBarAccesstext.Content = "Website Vecozo laden..."

		Try
			WebBrowser1.Navigate("http://www.vecozo.nl")
			' Set as soon as Navigate returns; only errors thrown by the call itself reach the
			' handler.
			lblStatusBarAccesstext.Content = "Website Vecozo laden gereed"
		Catch ex As Exception
			lblStatusBarAccesstext.Content = "Website Vecozo laden niet geladen"
			MessageBox.Show("windowWebSiteVecozo Window_Loaded fout:" & Environment.NewLine & Environment.NewLine & ex.Message, ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
		End Try
	End Sub
End Class
