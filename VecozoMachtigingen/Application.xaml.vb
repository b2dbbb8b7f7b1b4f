' Joins the startup command-line arguments into one string, MijnCommand, and exposes the running
' assembly's information as Info.
Partial Public Class Application
	Inherits System.Windows.Application

	' Application-level events, such as Startup, Exit, and
	' DispatcherUnhandledException can be handled in this file.
	Private m_strCommand As String

	Private Sub Application_Startup(sender As System.Object, e As System.Windows.StartupEventArgs) Handles Me.Startup
		Dim intI As Integer
		m_strCommand = ""

		' Index 0 is the program path, so arguments a and b yield " a b".
		For intI = 1 To Environment.GetCommandLineArgs().Length - 1
			MijnCommand = Trim(Environment.GetCommandLineArgs()(intI))
		Next

	End Sub

	Friend Property MijnCommand() As String
		Get
			Return m_strCommand
		End Get
		Set(value As String)
			' Appends rather than replaces.
			m_strCommand = m_strCommand + " " + value
		End Set
	End Property

	Friend ReadOnly Property Info As ApplicationServices.AssemblyInfo
		Get
			Return New ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly)
		End Get
	End Property

End Class
