' Holds the state of the application's main WPF window: numeric text values, Dutch user-facing
' messages, status bar text, the last used tab, and flags that track rendering, WebView2 and
' loading progress. It also fixes the Word table format that the class uses. The constructor only
' builds the XAML-defined interface, so every other member depends on that having run first.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Runtime.InteropServices
Imports MeldaVik.VecozoMachtigingen
Imports Microsoft.Office.Interop
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Controls.Ribbon
Imports Microsoft.Web.WebView2.Core
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region " "

    ''' <summary>
    ''' These four values are mutable, unlike the ReadOnly date picker value below, so they may be
    ''' reassigned at runtime.
    ''' </summary>
    Private m_strExtraSmallImageSource As String = "16"
    Private m_strSmallImageSource As String = "16"
    Private m_strLargeImageSource As String = "32"
    Private m_strExtraLargeImageSource As String = "48"
    Private ReadOnly m_strExtraSmallImageSource_Datepicker As String = "16"

    Private ReadOnly m_strBegroting_NotAvailable As String = "Begroting niet beschikbaar"
    ''' <summary>
    ''' The vbCrLf pairs put blank lines around "of", so the message shows as three separated lines.
    ''' </summary>
    Private ReadOnly m_strBegrotingsItems_NotAvailable As String = "Selecteer één of meer begrotingen" & vbCrLf & vbCrLf &
                                                                   "         of" & vbCrLf & vbCrLf &
                                                                   "kies NA inloggen op de Vecozo site" & " de UPT codes"

    Private ReadOnly m_strBehandeling_NotAvailable As String = "Behandeling niet beschikbaar"
    Private ReadOnly m_strBehandelingsItems_NotAvailable As String = "Selecteer één of meer behandelingen" & vbCrLf & vbCrLf &
                                                                     "         of" & vbCrLf & vbCrLf &
                                                                     "maak eerst in MeldaVik een Pdf van de behandelhistorie en laadt deze NA inloggen op de Vecozo site"

#Region " "

    Private ReadOnly m_strBegrotingsItems_Available_Items_NoSelection As String = "Begroting: geen selectie gedaan. " &
                                                                                   "Selecteer één of meer UPT code voor het aanvragen van een machtiging"
    Private ReadOnly m_strBegrotingsItems_Available_Items_Selected As String = "Begroting: selecteer één of meer UPT code voor het aanvragen van een machtiging"

#End Region

#Region " "

    ''' <summary>
    ''' Both start empty rather than Nothing, so they can be concatenated or shown without a null
    ''' check.
    ''' </summary>
    Private m_strStatusBarAccesstext As String = ""
    Private m_strStatusBarAccesstext_Extra As String = ""

#End Region

#End Region

#Region " "

    Private m_strHeaderHistorie As String = String.Empty

#End Region

#Region " "

    Private m_lLastTabUsed As Int32 = 0  ' 0 = Aanvragen, 1 = Raadplegen, 2 = Website

#End Region

#Region " "

    Private m_bContentRendered As Boolean = False  ' Content is not fully rendered when loaded method is called
    ' Content is fully rendered when contentrendered method is called

#Region " "

    Private m_bWebView2Active As Boolean = False
    Private m_bWebView2Loaded As Boolean = False
    Private m_bWebSiteVisible As Boolean = False
    ''' <summary>
    ''' This is the only flag here that starts True, so the window is treated as loading until code
    ''' clears it.
    ''' </summary>
    Private m_bIsLoading As Boolean = True
    Private m_bShowCalculateSelectedItems As Boolean = False

#End Region

#End Region

#Region " "

    ''' <summary>
    ''' This is ReadOnly, so the Word table format stays wdTableFormatClassic1 for the window's
    ''' lifetime.
    ''' </summary>
    Private ReadOnly m_objTableFormat As Microsoft.Office.Interop.Word.WdTableFormat = Microsoft.Office.Interop.Word.WdTableFormat.wdTableFormatClassic1

#End Region

#Region " "

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to this instance's events once the field is assigned.
    ''' </summary>
    Friend WithEvents MyMainWindow As MainWindow

#End Region

    ''' <summary>
    ''' InitializeComponent must run before any XAML-named control is accessed.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
