' Opens the authorisation portal for the current record, either inside the window or in an
' external browser, and keeps the status bar, wait cursor, progress bar and navigation buttons in
' step with the result. ShowWebsite_Inzien and ShowWebsite_Aanvragen share one path: build the
' URL, then try each way of showing it until one works. The fields m_bWebView2Active,
' m_bWebView2Loaded and m_bWebSiteVisible carry state between calls. m_bWebView2Loaded decides
' whether the next call reuses the embedded WebView2 or builds a new environment.
' m_bWebView2Active decides whether the Finally blocks tidy up the UI.
Imports System.IO
Imports System.Security.Principal
Imports System.Web
Imports System.Windows
Imports System.Net
Imports Microsoft.Web

Imports Microsoft.Win32
Imports Microsoft.Web.WebView2.Wpf
Imports Microsoft.Web.WebView2.Core
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Interop
Imports System.Windows.Media.Imaging
Imports System.Windows.Automation
Imports System.Runtime.Serialization.Formatters
Imports System.Threading.Tasks

Partial Public Class MainWindow
	Inherits Window

    ''' <summary>
    ''' Sets the wait cursor on every call, but only sets up and shows the indeterminate bar when it
    ''' is hidden, so repeated calls do not restart it. It then pauses 250 ms without blocking so
    ''' the bar can paint. It always returns True.
    ''' </summary>
    Private Async Function WaitingProgressBar_Show() As Task(Of Boolean)
        Mouse.OverrideCursor = Cursors.Wait
        If WaitingProgressBar.Visibility = Visibility.Hidden Then
            WaitingProgressBar.IsIndeterminate = True
            WaitingProgressBar.Width = "150"
            WaitingProgressBar.Visibility = Visibility.Visible
            DoEvents()
            Await Task.Delay(250)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Opens the authorisation page for the current record's intake ID. If OpenInSeparateWindow is
    ''' set, it uses the default browser. Otherwise it tries, in order: the already initialised
    ''' WebView2, a new WebView2 environment in UserProfile_AppData_Directory_Temp, one in a fixed
    ''' folder under roaming AppData, the legacy WebBrowser, the microsoft-edge: protocol, and
    ''' finally the default browser. With bInzien no intake ID is asked for, and the portal's
    ''' machtigingen page for viewing authorisations is opened instead.
    ''' </summary>
    Private Async Sub ShowWebsite_Aanvragen(bDelay As Boolean, Optional bInzien As Boolean = False)
        ' The wait cursor is set before the Try, so even an early failure reaches a Finally that
        ' can reset it.
        Mouse.OverrideCursor = Cursors.Wait
        Try
            If bDelay Then
                'Even de laatste transacties afronden
                Await Task.Delay(1000)
            End If

            ' Cleared first so that, if anything throws before a browser is chosen, both Finally
            ' blocks treat the run as not using WebView2 and restore the cursor and progress bar.
            m_bWebView2Active = False
            lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo: aanvragen instroom ID..."
            WaitingProgressBar.Width = "150"
            WaitingProgressBar.Visibility = Visibility.Visible

            ' Both browser controls are hidden so the previous page is not shown while the new one
            ' loads.
            WebBrowserVecozoMachtigingen.Visibility = Visibility.Hidden
            WebBrowserVecozoMachtigingenOud.Visibility = Visibility.Hidden

            ' Only the successful WebView2 branch turns this button back on; every other path
            ' leaves it disabled.
            btnRefreshWebsite.IsEnabled = False

            imgStatusbar_BrowserStatus.Visibility = Visibility.Hidden
            lblStatusBar_Browser.Visibility = Visibility.Visible
            lblStatusBar_Browser.Content = "Browser openen..."
            ' These status texts are set before GetInstroomID, so they are current while the ID is
            ' requested.
            lblStatusBarFileSize.Content = "Instroom ID aanvragen..."
            DoEvents()


            ' With bInzien no ID is requested and lngID is 0; otherwise the current tag picks the
            ' record. Example: an ID of 12345 gives strID "12345".
            Dim lngID = If(bInzien, 0, GetInstroomID(GetCurrentTag))
            Dim strID As String = lngID.ToString
            ' A zero ID stops here unless bInzien is set. Example: without bInzien, strID "0"
            ' gives Val 0, so the Else branch reports "instroom ID = 0" and no browser is opened.
            If bInzien OrElse Val(strID) <> 0 Then

                lblStatusBarFileSize.Content = "Instroom ID aanvragen... gereed"
                lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo: openen van het bestand met instroom ID " & strID & "..."
                DoEvents()

                Dim sURL_Vecozo As String = String.Empty
                ' Both templates only use placeholder {1}, so the empty first argument to
                ' String.Format is not placed anywhere. With ID 12345 the query ends in
                ' InstroomID=12345.
                If IsProduction = True Then
                    sURL_Vecozo = "https://diensten.vecozo.nl/mp/site/machtigingen/Instromen/aanvragen?InstroomID={1}"
                    sURL_Vecozo = String.Format(sURL_Vecozo, "", strID)
                Else
                    sURL_Vecozo = "https://tst-diensten.vecozo.nl/tst/mp/site/machtigingen/Instromen/aanvragen?InstroomID={1}"
                    sURL_Vecozo = String.Format(sURL_Vecozo, "", strID)
                End If
                ' Cuts the URL just before "/Instromen/", so the path ends at the machtigingen
                ' page. The query string is dropped, including the InstroomID=0 from the zero ID.
                ' Both templates contain "/Instromen/", so IndexOf never returns -1 here.
                If bInzien Then sURL_Vecozo = sURL_Vecozo.Substring(0, sURL_Vecozo.IndexOf("/Instromen/"))

                ' SelectedIndex is zero-based, so this selects the third tab.
                tabMachtigingen.SelectedIndex = 2

                lblStatusBar_Browser.Visibility = Visibility.Visible
                ' Sets a process-wide value for .NET's ServicePointManager, so later connections
                ' made through it use TLS 1.2 only.
                ServicePointManager.SecurityProtocol =
                    SecurityProtocolType.Tls12

                Try
                    lblClickFirst.Content = "Openen van de website van Vecozo..."

                    lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo: openen van de website van Vecozo... gereed. Wachten op reactie..."

                    If sURL_Vecozo <> "" Then

                        ' In separate-window mode the embedded browsers are not touched. The back
                        ' and forward buttons are hidden because there is no in-window history to
                        ' move through.
                        If OpenInSeparateWindow = True Then
                            lblClickFirst.Content = "De website wordt in een apart venster getoond." + Environment.NewLine + "Dit kan worden aangepast via menu 'URL website Vecozo', vink 'Open de website van Vecozo in een apart venster'."
                            lblClickFirst.HorizontalContentAlignment = HorizontalAlignment.Center
                            lblClickFirst.VerticalAlignment = VerticalAlignment.Center
                            btnPrevious.Visibility = Visibility.Hidden
                            btnNext.Visibility = Visibility.Hidden
                            Dim proc As New Process
                            Dim strDefaultBrowser = GetDefaultBrowser()
                            lblStatusBar_Browser.Content = "Eigen browser: " + strDefaultBrowser
                            ' The URL is passed as the only command-line argument to the
                            ' executable that GetDefaultBrowser returns.
                            proc.StartInfo.FileName = strDefaultBrowser
                            proc.StartInfo.Arguments = sURL_Vecozo
                            proc.Start()
                            imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/window_explorer_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                            imgStatusbar_BrowserStatus.Visibility = Visibility.Visible

                        Else
                            ' When bDelay was True the method has already waited 1000 ms, so this
                            ' shorter wait only applies when it was False.
                            If bDelay = False Then
                                'Even de laatste transacties afronden
                                Await Task.Delay(500)
                            End If
                            If sURL_Vecozo <> "" Then
                                Dim bError As Boolean = False

                                ' Set before any browser is tried. If every WebView2 attempt
                                ' fails, the fallback block clears it again, so after a fallback
                                ' the Finally blocks still run their cleanup.
                                m_bWebView2Active = True
                                ' The existing control is reused only if it has a CoreWebView2 and
                                ' an earlier call marked it as loaded; otherwise a new environment
                                ' is built below.
                                If WebBrowserVecozoMachtigingen.CoreWebView2 Is Nothing Then
                                    bError = True
                                Else
                                    If m_bWebView2Loaded = False Then
                                        bError = True

                                    Else
                                        lblStatusBar_Browser.Content = "Browser Edge"
                                        imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/edge_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                                        imgStatusbar_BrowserStatus.Visibility = Visibility.Visible
                                    End If
                                End If

                                ' First fallback: a WebView2 environment whose user data folder is
                                ' UserProfile_AppData_Directory_Temp. Directory.CreateDirectory
                                ' returns the folder if it already exists.
                                If bError = True Then
                                    bError = False
                                    Try
                                        Dim ProfileDirInfo As DirectoryInfo = Nothing
                                        ProfileDirInfo = Directory.CreateDirectory(UserProfile_AppData_Directory_Temp)

                                        ' A Nothing browser folder makes WebView2 use the
                                        ' installed runtime. Any exception from here, including a
                                        ' missing runtime, sets bError and moves on to the next
                                        ' fallback.
                                        Dim CoreWebView2Environment = Await Microsoft.Web.WebView2.Core.CoreWebView2Environment.CreateAsync(Nothing, ProfileDirInfo.FullName)
                                        ' If the control already has a CoreWebView2 created with
                                        ' another environment, this call throws and the next
                                        ' fallback is tried.
                                        Await WebBrowserVecozoMachtigingen.EnsureCoreWebView2Async(CoreWebView2Environment)
                                        lblStatusBar_Browser.Content = "Browser Edge"
                                        imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/edge_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                                        imgStatusbar_BrowserStatus.Visibility = Visibility.Visible

                                    Catch ex As Exception
                                        bError = True
                                    End Try
                                End If

                                ' Second fallback: the same steps with a fixed folder under the
                                ' roaming AppData path, so a profile can still be created when the
                                ' first folder fails.
                                If bError = True Then
                                    bError = False
                                    Try
                                        Dim ProfileDirInfo As DirectoryInfo = Nothing
                                        ProfileDirInfo = Directory.CreateDirectory(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MeldaVik\Database Test\Temp\"))

                                        Dim CoreWebView2Environment = Await Microsoft.Web.WebView2.Core.CoreWebView2Environment.CreateAsync(Nothing, ProfileDirInfo.FullName)
                                        Await WebBrowserVecozoMachtigingen.EnsureCoreWebView2Async(CoreWebView2Environment)

                                        ' The "2" in the text shows in the status bar which of the
                                        ' two environment folders was used.
                                        lblStatusBar_Browser.Content = "Browser Edge 2"
                                        imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/edge_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                                        imgStatusbar_BrowserStatus.Visibility = Visibility.Visible

                                    Catch ex As Exception
                                        bError = True

                                    End Try
                                End If

                                ' Third fallback: the older WebBrowser control. It stays hidden
                                ' during the Navigate call and is shown only if Navigate does not
                                ' throw.
                                If bError = True Then
                                    bError = False

                                    Try
                                        WebBrowserVecozoMachtigingenOud.Visibility = Visibility.Hidden
                                        lblClickFirst.Visibility = Visibility.Hidden
                                        WebBrowserVecozoMachtigingenOud.Navigate(New System.Uri(sURL_Vecozo))
                                        WebBrowserVecozoMachtigingenOud.Visibility = Visibility.Visible
                                        m_bWebSiteVisible = True

                                        ' On a high-DPI screen the status text warns that this
                                        ' control may be scaled wrongly.
                                        If IsHighDPI Then
                                            lblStatusBar_Browser.Content = "Browser explorer met (mogelijk) schalingsprobleem"
                                        Else
                                            lblStatusBar_Browser.Content = "Browser explorer"
                                        End If
                                        imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/explorer_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                                        btnRefreshWebsite.Visibility = Visibility.Visible

                                    Catch ex As Exception
                                        bError = True
                                    End Try
                                    ' Reached only when the older browser also threw. The message
                                    ' in the window then explains why an external browser is
                                    ' opening.
                                    If bError = True Then
                                        Dim strMessage As String = String.Empty
                                        lblClickFirst.Visibility = Visibility.Visible
                                        strMessage = strMessage & "De geïnstalleerde versie van de Edge-browser runtime is niet geschikt voor het tonen van gegevens binnnen het MeldaVik formulier." & Environment.NewLine & Environment.NewLine
                                        strMessage = strMessage & "Installeer de laatste versie van de Edge runtime om een betere gebruikerservaring te hebben." & Environment.NewLine & Environment.NewLine
                                        strMessage = strMessage & "De standaard browser wordt nu geopend."

                                        lblClickFirst.Content = strMessage
                                        lblClickFirst.Visibility = Visibility.Visible
                                        btnPrevious.Visibility = Visibility.Hidden
                                        btnNext.Visibility = Visibility.Hidden
                                        btnRefreshWebsite.Visibility = Visibility.Hidden
                                        Try
                                            ' Process.Start gets the URL behind the
                                            ' microsoft-edge: scheme. If that throws, the default
                                            ' browser from GetDefaultBrowser is started with the
                                            ' URL as argument.
                                            Process.Start("microsoft-edge:" & sURL_Vecozo)
                                            lblStatusBar_Browser.Content = "Edge in aparte browser"
                                            imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/edge_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                                            imgStatusbar_BrowserStatus.Visibility = Visibility.Visible

                                        Catch ex As Exception
                                            bError = True
                                        End Try
                                        If bError = True Then
                                            Dim proc As New Process
                                            Dim strDefaultBrowser = GetDefaultBrowser()
                                            lblStatusBar_Browser.Content = "Eigen browser: " + strDefaultBrowser
                                            proc.StartInfo.FileName = strDefaultBrowser
                                            proc.StartInfo.Arguments = sURL_Vecozo
                                            proc.Start()
                                            imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/window_explorer_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                                            imgStatusbar_BrowserStatus.Visibility = Visibility.Visible
                                        End If
                                    End If
                                    ' Both flags are cleared after any fallback. The Finally
                                    ' blocks then restore the UI, and the next call builds a new
                                    ' WebView2 environment instead of reusing the control.
                                    m_bWebView2Active = False
                                    m_bWebView2Loaded = False

                                Else
                                    ' Gives page scripts a new HtmlInteropInternalClass instance
                                    ' under the host-object name "external" before the page is
                                    ' loaded.
                                    WebBrowserVecozoMachtigingen.CoreWebView2.AddHostObjectToScript("external", New HtmlInteropInternalClass())
                                    WebBrowserVecozoMachtigingen.CoreWebView2.Navigate(sURL_Vecozo)

                                    lblClickFirst.Content = "Openen van de website van Vecozo......"

                                    Me.WebBrowserVecozoMachtigingen.Visibility = Windows.Visibility.Visible
                                    m_bWebSiteVisible = True

                                    ' Marks the control as usable, so the next call takes the
                                    ' reuse branch at the top and skips creating an environment.
                                    m_bWebView2Loaded = True
                                    lblClickFirst.Visibility = Visibility.Hidden
                                    btnRefreshWebsite.Visibility = Visibility.Visible
                                    btnRefreshWebsite.IsEnabled = True
                                    ' In this branch m_bWebView2Active was set True above and
                                    ' nothing has cleared it. The back and forward buttons follow
                                    ' the WebView2 history, so Back is enabled only when CanGoBack
                                    ' is True.
                                    If m_bWebView2Active = True Then
                                        If WebBrowserVecozoMachtigingen.CanGoBack Then
                                            btnPrevious.IsEnabled = True
                                        Else
                                            btnPrevious.IsEnabled = False
                                        End If
                                        btnPrevious.Visibility = Visibility.Visible
                                        If WebBrowserVecozoMachtigingen.CanGoForward Then
                                            btnNext.IsEnabled = True
                                        Else
                                            btnNext.IsEnabled = False
                                        End If
                                        lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo: openen van de website van Vecozo... gereed. Wachten op reactie..."

                                    Else
                                        If WebBrowserVecozoMachtigingenOud.CanGoBack Then
                                            btnPrevious.IsEnabled = True
                                        Else
                                            btnPrevious.IsEnabled = False
                                        End If
                                        btnPrevious.Visibility = Visibility.Visible
                                        If WebBrowserVecozoMachtigingenOud.CanGoForward Then
                                            btnNext.IsEnabled = True
                                        Else
                                            btnNext.IsEnabled = False
                                        End If
                                        lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo. Gereed"

                                    End If
                                    ' The Next button is made visible after both branches, while
                                    ' its enabled state comes from the branch that ran.
                                    btnNext.Visibility = Visibility.Visible
                                    m_bWebSiteVisible = True
                                End If

                            Else
                                MsgBox("Vecozo heeft geen URL informatie retour gezonden." & Environment.NewLine & Environment.NewLine &
                                       "Neem contact op met systeembeheer om deze fout te beoordelen.", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")

                                lblClickFirst.Content = "De URL van Vecozo is leeg."
                                lblClickFirst.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)

                                lblStatusBar_Browser.Content = "Browser openen... afgebroken"
                            End If
                        End If

                    Else
                        lblClickFirst.Visibility = Visibility.Visible
                        lblClickFirst.Content = "De URL van Vecozo is leeg."
                        lblClickFirst.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)

                        WebBrowserVecozoMachtigingen.Visibility = Visibility.Hidden
                        WebBrowserVecozoMachtigingenOud.Visibility = Visibility.Hidden
                        m_bWebSiteVisible = False

                        lblStatusBar_Browser.Content = "Browser openen... afgebroken"
                    End If

                Catch ex As Exception
                    ' Any exception while choosing or opening a browser ends up here. The status
                    ' bar then shows that the connection failed.
                    MsgBox("ResetData_Patient ShowPien fout:" & Environment.NewLine & Environment.NewLine & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo niet gelukt."
                    lblStatusBar_Browser.Content = "Browser openen... afgebroken"

                Finally
                    ' After a successful WebView2 navigation the wait cursor is left on here.
                    If m_bWebView2Active = False Then
                        Mouse.OverrideCursor = Cursors.Arrow
                    End If
                End Try

            Else
                lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo: openen van de website van Vecozo niet gelukt: instroom ID = 0"
                lblStatusBar_Browser.Content = "Browser openen... afgebroken"
                DoEvents()
            End If

        Catch ex As Exception
            lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo: openen van de website van Vecozo niet gelukt"
            ' Catches exceptions from outside the inner Try, such as the ID request or building
            ' the URL.
            MsgBox("btnInzien_Click fout:" & Environment.NewLine & Environment.NewLine & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            lblStatusBar_Browser.Content = "Browser openen... afgebroken"

        Finally
            ' Runs whenever m_bWebView2Active is False at the end. That covers separate-window
            ' mode, every fallback and every failure. Each of these hides the progress bar,
            ' shrinks it to width 0, resets the status text style and clears the file-size label.
            ' After a successful WebView2 navigation these controls are left as they are.
            If m_bWebView2Active = False Then
                lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo niet gelukt"
                Mouse.OverrideCursor = Cursors.Arrow
                WaitingProgressBar.Visibility = Windows.Visibility.Hidden

                WaitingProgressBar.Width = "0"
                lblStatusBarAccesstext.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
                lblStatusBarAccesstext.FontWeight = FontWeights.Normal
                lblStatusBarFileSize.Content = ""
            End If
        End Try

    End Sub

    ''' <summary>
    ''' 'Machtiging inzien': the same browsers and status texts as ShowWebsite_Aanvragen, on the
    ''' portal's machtigingen page, without an intake ID.
    ''' </summary>
    Private Sub ShowWebsite_Inzien(bDelay As Boolean)
        ' ShowWebsite_Aanvragen is an Async Sub, so this call cannot be awaited. It returns at the
        ' first Await, and the rest of the work runs later on the UI thread.
        ShowWebsite_Aanvragen(bDelay, True)
    End Sub

End Class
