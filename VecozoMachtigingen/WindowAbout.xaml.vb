Imports System.Windows

''' <summary>
''' Interaction logic for windowAbout.xaml
''' </summary>
Public Class windowAbout
	''' <summary>
	''' The button is both default and cancel, so Enter and Esc also close.
	''' </summary>
	Private Sub BtnOK_Click(sender As Object, e As RoutedEventArgs)
		Close()
	End Sub
End Class
