#Region " Imports "

Imports System.Web
Imports System.Windows
Imports System.Windows.Controls
Imports System.Web.UI
Imports System.Globalization.CultureInfo
Imports System.Windows.Threading
Imports System.Net.Mime.MediaTypeNames
Imports System.Data.SqlClient


Imports MeldaVik.VecozoMachtigingen

Imports Microsoft.Web.WebView2.Wpf
Imports Microsoft.Web.WebView2.Core
Imports System.Web.Services.Description

#End Region ' Imports

Partial Public Class MainWindow
    Inherits System.Windows.Window

End Class
