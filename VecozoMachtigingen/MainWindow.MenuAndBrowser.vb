' Holds the main window's menu handlers, its browser navigation buttons and events, and its
' treatment-selection handler. The Vecozo site opens either in the registry's default browser or
' in a modal window. Navigation calls go to the WebView2 control or to the older WebBrowser
' control, depending on m_bWebView2Active. Each navigation event restores the cursor, the progress
' bar and the status-bar style. The treatment handler rebuilds CurrentBehandelingsItems and sets
' m_strStatusBarAccesstext before it calls CalculateSelectedItems. Option Strict Off is relied on
' for string widths, Object-typed styles and InStr results used as Booleans.
Option Strict Off
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports Microsoft.Web.WebView2.Wpf
Imports Microsoft.Web.WebView2.Core
Imports System.Runtime.InteropServices.Marshal
Imports System.Xml.Schema
Imports MeldaVik.VecozoMachtigingen
Imports System.Reflection
Imports MeldaVik.VecozoMachtigingen.Request
Imports Microsoft.Win32
Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "XAML Variables"
    '    <!-- StatusBar -->

    '    <!-- Aanvrager machtigingen -->

    '    <!--DataGrid Begrotingen (DataGridBegrotingen)-->

    '    <!--DataGrid Behandelingen (DataGridBehandelingen)-->

    ' Browsers
#End Region

#Region "Windows: Open, Close, Etc."

    ''' <summary>
    ''' Finds the default browser's executable from the ProgId of the .htm UserChoice key and that
    ''' ProgId's shell open command. Any failure falls back to the HTTP protocol's open command. If
    ''' both fail, it returns the formatted error text rather than a path, so Process.Start in the
    ''' caller fails and its Catch shows the message.
    ''' </summary>
    Friend Function GetDefaultBrowser() As String
        Dim strBrowser As String = String.Empty
        Dim strQuote As String = """"
        Dim regKey As RegistryKey = Nothing
        Try
            ' If the UserChoice key is absent, OpenSubKey returns Nothing and the next line
            ' throws, which leads to the HTTP fallback.
            Dim userChoiceKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\.htm\UserChoice", False)
            Dim strProgId As String = CStr(userChoiceKey.GetValue("ProgId"))
            userChoiceKey.Close()
            regKey = Registry.ClassesRoot.OpenSubKey(strProgId & "\shell\open\command", False)
            ' The command is lowercased and stripped of quotes. For example, "c:\x\browser.exe"
            ' -arg %1 becomes c:\x\browser.exe -arg %1, and the Substring below cuts it after
            ' ".exe" to c:\x\browser.exe.
            strBrowser = regKey.GetValue(Nothing).ToString().ToLower().Replace(strQuote, "")
            If Not strBrowser.EndsWith("exe") Then
                strBrowser = strBrowser.Substring(0, strBrowser.LastIndexOf(".exe") + 4)
            End If
        Catch ex As System.Exception
            ' Built before the fallback so that the returned text describes the first exception,
            ' not the second.
            Dim strError As String = String.Format("ERROR: An exception of type: {0} occurred in method: {1} in the following module: {2}", ex.GetType(), ex.TargetSite, Me.GetType())
            Try
                regKey = My.Computer.Registry.ClassesRoot.OpenSubKey("HTTP\shell\open\command", False)
                strBrowser = regKey.GetValue(Nothing).ToString().ToLower().Replace(strQuote, "")
                If Not strBrowser.EndsWith("exe") Then
                    strBrowser = strBrowser.Substring(0, strBrowser.LastIndexOf(".exe") + 4)
                End If
            Catch ex2 As System.Exception
                strBrowser = strError
            End Try
        Finally
            ' Closes only the key held last in regKey; userChoiceKey is closed separately above.
            If regKey IsNot Nothing Then
                regKey.Close()
            End If
        End Try
        Return strBrowser
    End Function

    ''' <summary>
    ''' When OpenInSeparateWindow is set, the site opens in the external default browser with the
    ''' URL as its argument. Otherwise it opens in the in-app windowWebSiteVecozo dialog, which
    ''' blocks until closed.
    ''' </summary>
    Private Sub MnuFileWebsiteVecozo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If OpenInSeparateWindow Then
            Dim objProcess As New System.Diagnostics.Process()
            objProcess.StartInfo.FileName = GetDefaultBrowser()
            objProcess.StartInfo.Arguments = "http://www.vecozo.nl"
            Try
                objProcess.Start()
            Catch ex As Exception
                MsgBox("De browser kan niet worden geopend:" & Environment.NewLine & Environment.NewLine & ex.Message, vbInformation + vbOKOnly + vbMsgBoxSetForeground, "MeldaVik")
            End Try
        Else
            Dim mywindowWebSiteVecozo As New windowWebSiteVecozo()
            mywindowWebSiteVecozo.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Clears both budget grids before closing. Any exception from clearing is swallowed, and the
    ''' Finally still closes the window in every case.
    ''' </summary>
    Private Sub MnuFileClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            With DataGridBegrotingen_Selected
                .Columns.Clear()
                .Items.Clear()
                .ItemsSource = Nothing
            End With
            With DataGridBegrotingen_Available
                .Columns.Clear()
                .Items.Clear()
                .ItemsSource = Nothing
            End With
        Catch ex As System.Exception

        Finally
            Me.Close()
        End Try
    End Sub

    Private Sub MnuSettingsExplorer_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ' Opens the Internet Options control panel applet with a tab argument; a failure is
            ' reported in a message box.
            System.Diagnostics.Process.Start("inetcpl.cpl", " ,3")
        Catch ex As System.Exception
            MessageBox.Show("mnuSettingsExplorer_Click fout" & Environment.NewLine & ex.Message, ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Asterisk)
        End Try
    End Sub

    Private Sub MnuHelpContext_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Does nothing when no help file path is configured.
        If PathHelpFile <> "" Then
            Try
                System.Diagnostics.Process.Start(PathHelpFile)
            Catch ex As System.Exception
                MessageBox.Show("mnuHelpContext_Click fout" & Environment.NewLine & ex.Message, ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Asterisk)
            End Try

        End If
    End Sub

    Private Sub BtnClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

#End Region
#Region "BrowserControls"

    ''' <summary>
    ''' Steps forward in whichever browser control is active. Exceptions are ignored, so a failed
    ''' click simply does nothing.
    ''' </summary>
    Private Sub BtnNext_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If m_bWebView2Active Then
            Try
                If WebBrowserVecozoMachtigingen.CanGoForward Then
                    WebBrowserVecozoMachtigingen.GoForward()
                End If
            Catch ex As System.Exception

            End Try
        Else
            Try
                If WebBrowserVecozoMachtigingenOud.CanGoForward Then
                    WebBrowserVecozoMachtigingenOud.GoForward()
                End If
            Catch ex As System.Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Mirrors BtnNext_Click for backward navigation on the active control.
    ''' </summary>
    Private Sub BtnPrevious_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If m_bWebView2Active Then
            Try
                If WebBrowserVecozoMachtigingen.CanGoBack Then
                    WebBrowserVecozoMachtigingen.GoBack()
                End If
            Catch ex As System.Exception

            End Try
        Else
            Try
                If WebBrowserVecozoMachtigingenOud.CanGoBack Then
                    WebBrowserVecozoMachtigingenOud.GoBack()
                End If
            Catch ex As System.Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Hides both browsers and shows the "opening" label and progress bar until a navigation event
    ''' hides them again. It then reloads the page for the last used tab.
    ''' </summary>
    Private Sub BtnRefreshWebsite_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Verberg Vecozo-website
        WebBrowserVecozoMachtigingen.Visibility = System.Windows.Visibility.Hidden
        WebBrowserVecozoMachtigingenOud.Visibility = System.Windows.Visibility.Hidden
        lblClickFirst.Content = "Openen van de website van Vecozo..."
        lblClickFirst.Visibility = System.Windows.Visibility.Visible
        lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo."
        ' Maak het procesmeetstaafje zichtbaar
        WaitingProgressBar.Width = "150"
        WaitingProgressBar.Visibility = System.Windows.Visibility.Visible
        ' 0 means the Aanvragen page; any other value means Inzien. Both calls pass True, whereas
        ' BtnInzien_Click passes False.
        If m_lLastTabUsed = 0 Then
            ShowWebsite_Aanvragen(True)
        Else
            ShowWebsite_Inzien(True)
        End If
    End Sub
    ''' <summary>
    ''' Records tab 1 so that a later refresh reopens the Inzien page.
    ''' </summary>
    Private Sub BtnInzien_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        m_lLastTabUsed = 1
        ShowWebsite_Inzien(False)
    End Sub
    ''' <summary>
    ''' Hides the progress bar, zeroes its width and resets the cursor, the same cleanup the
    ''' navigation handlers perform inline.
    ''' </summary>
    Private Sub WaitingProgressBar_Hide()
        If WaitingProgressBar.Visibility = System.Windows.Visibility.Visible Then
            WaitingProgressBar.Visibility = System.Windows.Visibility.Hidden
        End If
        WaitingProgressBar.Width = "0"
        ' Set mouse to original state...
        Mouse.OverrideCursor = System.Windows.Input.Cursors.Arrow
    End Sub
    ''' <summary>
    ''' Sets the back and forward buttons from the WebView2 history and makes both visible. The
    ''' status text reports success unless reading that state throws.
    ''' </summary>
    Private Sub WebBrowserVecozoMachtigingen_NavigationCompleted(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs) Handles WebBrowserVecozoMachtigingen.NavigationCompleted
        Try
            If WebBrowserVecozoMachtigingen.CanGoBack Then
                btnPrevious.IsEnabled = True
            Else
                btnPrevious.IsEnabled = False
            End If
            btnPrevious.Visibility = System.Windows.Visibility.Visible
            If WebBrowserVecozoMachtigingen.CanGoForward Then
                btnNext.IsEnabled = True
            Else
                btnNext.IsEnabled = False
            End If
            btnNext.Visibility = System.Windows.Visibility.Visible
            lblStatusBarAccesstext.Content = "Verbonden met de website van Vecozo"
        Catch ex As System.Exception
            lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo. Navigatie niet gelukt"
        Finally
            ' Set mouse back to original cursor...
            Mouse.OverrideCursor = System.Windows.Input.Cursors.Arrow
            ' Hide Progress bar
            WaitingProgressBar.Visibility = System.Windows.Visibility.Hidden
            WaitingProgressBar.Width = "0"
            lblStatusBarAccesstext.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
            lblStatusBarAccesstext.FontWeight = FontWeights.Normal
        End Try

    End Sub


    ''' <summary>
    ''' For the legacy control, this handler only clears the busy indicators and the status style;
    ''' Navigated does the rest.
    ''' </summary>
    Private Sub WebBrowserVecozoMachtigingenOud_LoadCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Navigation.NavigationEventArgs) Handles WebBrowserVecozoMachtigingenOud.LoadCompleted
        ' Set mouse back to original cursor...
        Mouse.OverrideCursor = System.Windows.Input.Cursors.Arrow
        ' Hide Progress bar
        WaitingProgressBar.Visibility = System.Windows.Visibility.Hidden
        WaitingProgressBar.Width = "0"
        lblStatusBarAccesstext.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
        lblStatusBarAccesstext.FontWeight = FontWeights.Normal

    End Sub

    ''' <summary>
    ''' Enables the back and forward buttons from the legacy browser's history. It then picks a
    ''' branch by the URI's local path, where the first match wins.
    ''' </summary>
    Private Sub WebBrowserVecozoMachtigingenOud_Navigated(ByVal sender As System.Object, ByVal e As System.Windows.Navigation.NavigationEventArgs) Handles WebBrowserVecozoMachtigingenOud.Navigated
        If WebBrowserVecozoMachtigingenOud.CanGoBack Then
            btnPrevious.IsEnabled = True
        Else
            btnPrevious.IsEnabled = False
        End If
        If WebBrowserVecozoMachtigingenOud.CanGoForward Then
            btnNext.IsEnabled = True
        Else
            btnNext.IsEnabled = False
        End If

        ' The first and the form branch compare the whole path exactly. The others use InStr,
        ' which returns 0 when the text is absent and a positive position otherwise, and the
        ' comparison is case-sensitive. For example, "/idp/login.aspx" matches the first "/idp"
        ' branch, while "/IDP/Login.aspx" reaches only its own branch.
        If e.Uri.LocalPath = "/logon" Then
            '                Use https://www.secure.vecozo.nl/machtigingen
            HideScriptErrors(WebBrowserVecozoMachtigingenOud, False)
            ' Login control
        ElseIf InStr(e.Uri.LocalPath, "/idp") Then
            '                Use https://www.secure.vecozo.nl/machtigingen/idp
            HideScriptErrors(WebBrowserVecozoMachtigingenOud, False)
            '                                        /idp/login.aspx?AppID=machtigingen
            '                                        /idp/login.aspx?AppID=machtigingen&err=4
            ' Login control
        ElseIf InStr(e.Uri.LocalPath, "/idp") Then
            '                Use https://www.secure.vecozo.nl/machtigingen/idp
            HideScriptErrors(WebBrowserVecozoMachtigingenOud, False)
            '                                        /idp/login.aspx?AppID=machtigingen
            '                                        /idp/login.aspx?AppID=machtigingen&err=4
            ' Login control
        ElseIf InStr(e.Uri.LocalPath, "/X509") Then
            ' Every branch except the request form turns script-error suppression off.
            HideScriptErrors(WebBrowserVecozoMachtigingenOud, False)
            ' Login control
        ElseIf InStr(e.Uri.LocalPath, "/IDP/Login.aspx") Then
            '                Use https://www.secure.vecozo.nl/idp/login.aspx?AppID=machtigingen
            HideScriptErrors(WebBrowserVecozoMachtigingenOud, False)
        ElseIf e.Uri.LocalPath = "/machtigingen/aanvragen/formulier" Then
            '                Use https://www.secure.vecozo.nl/machtigingen/aanvragen/formulier
            HideScriptErrors(WebBrowserVecozoMachtigingenOud, True)
            ' Only the request form page suppresses script errors. It also disables the Previous
            ' button after the history check above.
            lblStatusBarAccesstext.Content = "Verbonden met het machtigingsportaal"
            btnPrevious.IsEnabled = False
        ElseIf InStr(e.Uri.LocalPath, "/ErrorPages") Then
            HideScriptErrors(WebBrowserVecozoMachtigingenOud, False)
            ' On an error page, Aanvragen is re-enabled so that the request can be tried again.
            btnAanvragen.IsEnabled = True
            lblStatusBarAccesstext.Content = "Verbinden met de website van Vecozo: openen van het bestand niet gelukt"
        Else
            HideScriptErrors(WebBrowserVecozoMachtigingenOud, False)
            '                Use https://www.secure.vecozo.nl/IDP/Login.aspx?AppID=mi                is already connected
        End If

        ' Set mouse back to original cursor...
        Mouse.OverrideCursor = System.Windows.Input.Cursors.Arrow
        ' Hide Progress bar
        WaitingProgressBar.Visibility = System.Windows.Visibility.Hidden
        WaitingProgressBar.Width = "0"
        lblStatusBarAccesstext.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
        lblStatusBarAccesstext.FontWeight = FontWeights.Normal
    End Sub
    ''' <summary>
    ''' Reaches the WPF WebBrowser's private ActiveX instance through reflection and sets its Silent
    ''' property. When Silent is True, the browser does not show dialogs such as script-error
    ''' prompts.
    ''' </summary>
    Private Sub HideScriptErrors(ByVal wb As System.Windows.Controls.WebBrowser, ByVal Hide As Boolean)
        Try
            Dim fiComWebBrowser As FieldInfo = GetType(System.Windows.Controls.WebBrowser).GetField("_axIWebBrowser2", BindingFlags.Instance Or BindingFlags.NonPublic)
            ' Returns quietly if the framework has no field of this name, or if the field is still
            ' Nothing because the underlying control has not been created yet. Any other failure
            ' is swallowed below.
            If fiComWebBrowser Is Nothing Then
                Return
            End If
            Dim objComWebBrowser As Object = fiComWebBrowser.GetValue(wb)
            If objComWebBrowser Is Nothing Then
                Return
            End If
            objComWebBrowser.[GetType]().InvokeMember("Silent", BindingFlags.SetProperty, Nothing, objComWebBrowser, New Object() {Hide})
        Catch
        End Try
    End Sub

#End Region


#Region "Behandelingen"
    ''' <summary>
    ''' Rebuilds the selected-treatment grid from every checked treatment in CurrentBehandelingen
    ''' and shows or hides the grids and labels. It then sets the applicant and type prompt and the
    ''' Aanvragen button state before calling CalculateSelectedItems.
    ''' </summary>
    Private Sub BehandelingIsSelected_Changed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim lstBehandelingsItem As List(Of BehandelingsItem)
        Try
            ' Detaching ItemsSource first lets the grid rebind to the new list below.
            With DataGridBehandelingen_Selected
                .AlternatingRowBackground = Brushes.AliceBlue
                .ItemsSource = Nothing
            End With
            lstBehandelingsItem = New List(Of BehandelingsItem)
            For Each objBehandeling As MeldaVik.VecozoMachtigingen.Request.Behandeling In CurrentBehandelingen
                If objBehandeling.IsChecked Then
                    For Each objBehandelingsItem As MeldaVik.VecozoMachtigingen.Request.BehandelingsItem In objBehandeling.BehandelingsItem

                        ' A count of 0 is written back as 1 on the source item itself, so the
                        ' change lasts beyond this call.
                        If objBehandelingsItem.Aantal = 0 Then
                            objBehandelingsItem.Aantal = 1
                        End If

                        ' Each item is copied into a new object. Only UPT is transformed, through
                        ' TariffCode2TrimmedExtendedCode; every other field is copied unchanged.
                        lstBehandelingsItem.Add(New BehandelingsItem With {.TreatmentID = objBehandelingsItem.TreatmentID,
                                            .Machtiging = objBehandelingsItem.Machtiging,
                                            .UPT = TariffCode2TrimmedExtendedCode(objBehandelingsItem.UPT),
                                            .Element = objBehandelingsItem.Element,
                                            .IsWlz = objBehandelingsItem.IsWlz,
                                            .Honorarium = objBehandelingsItem.Honorarium,
                                            .Techniek = objBehandelingsItem.Techniek,
                                            .Aantal = objBehandelingsItem.Aantal,
                                            .TreatmentDate = objBehandelingsItem.TreatmentDate,
                                            .AgbPraktijk = objBehandelingsItem.AgbPraktijk,
                                            .AgbOperator = objBehandelingsItem.AgbOperator,
                                            .EMail = objBehandelingsItem.EMail,
                                            .Omschrijving = objBehandelingsItem.Omschrijving})
                    Next

                End If
            Next
            CurrentBehandelingsItems = lstBehandelingsItem
            ' When no treatments are available, the available grid and its label are hidden and
            ' the not-available message text is shown.
            If DataGridBehandelingen_Available.Items.Count() = 0 Then
                DataGridBehandelingen_Available.Visibility = System.Windows.Visibility.Hidden
                lblBehandelingen_Available.Visibility = System.Windows.Visibility.Hidden
                lblBehandelingen_NotAvailable.Visibility = System.Windows.Visibility.Visible
                txtBehandelingsItems_NotAvailable.Text = m_strBehandeling_NotAvailable
            Else
                DataGridBehandelingen_Available.Visibility = System.Windows.Visibility.Visible
                lblBehandelingen_Available.Visibility = System.Windows.Visibility.Visible
                lblBehandelingen_NotAvailable.Visibility = System.Windows.Visibility.Hidden
                txtBehandelingsItems_NotAvailable.Text = m_strBehandelingsItems_NotAvailable
            End If
            ' The selected grid is shown only when at least one item was collected from a checked
            ' treatment.
            If lstBehandelingsItem.Count = 0 Then
                DataGridBehandelingen_Selected.Visibility = System.Windows.Visibility.Hidden
                lblBehandelingsItems_Available.Visibility = System.Windows.Visibility.Hidden
                lblBehandelingsItems_NotAvailable.Visibility = System.Windows.Visibility.Visible
            Else
                DataGridBehandelingen_Selected.Visibility = System.Windows.Visibility.Visible
                lblBehandelingsItems_Available.Visibility = System.Windows.Visibility.Visible
                lblBehandelingsItems_NotAvailable.Visibility = System.Windows.Visibility.Hidden
            End If
            ' The column indexes assume at least six columns exist once ItemsSource is set.
            ' Otherwise the exception goes to the empty Catch, and the button and status updates
            ' below are skipped. Columns 0, 2 and 5 are read-only, and column 5 is left-aligned.
            With DataGridBehandelingen_Selected
                .ItemsSource = CurrentBehandelingsItems
                .Columns(0).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                .Columns(0).CellStyle = TryFindResource("DataGridCellCenter")
                .Columns(0).IsReadOnly = True
                .Columns(1).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                .Columns(1).CellStyle = TryFindResource("DataGridCellCenter")
                .Columns(2).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                .Columns(2).CellStyle = TryFindResource("DataGridCellCenter")
                .Columns(2).IsReadOnly = True
                .Columns(3).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                .Columns(3).CellStyle = TryFindResource("DataGridCellCenter")
                .Columns(4).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                .Columns(4).CellStyle = TryFindResource("DataGridCellCenter")
                .Columns(5).HeaderStyle = TryFindResource("DataGridHeaderLeft")    ' Left indenderen Vergunningopmerking
                .Columns(5).CellStyle = TryFindResource("DataGridCellLeft")    ' Left indenderen Vergunningopmerking
                .Columns(5).IsReadOnly = True
            End With
            ' The default is a disabled button with a red, bold status line. Only the branch where
            ' both an applicant and a type are chosen restores the button and the normal style.
            btnAanvragen.IsEnabled = False
            lblStatusBarAccesstext.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Red)
            lblStatusBarAccesstext.FontWeight = FontWeights.Bold

            ' Index 0 in each combo box counts as nothing chosen. For example, applicant index 2
            ' with type index 0 gives "Kies het type machtiging" and leaves the button disabled.
            ' Once a type is chosen, the button is enabled even if no treatment items were
            ' collected.
            If cboAanvrager.SelectedIndex > 0 Then
                If cboType.SelectedIndex = 0 Then
                    m_strStatusBarAccesstext = "Kies het type machtiging"
                    CalculateSelectedItems()
                Else
                    btnAanvragen.IsEnabled = True
                    lblStatusBarAccesstext.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
                    lblStatusBarAccesstext.FontWeight = FontWeights.Normal
                    ' The budget count chooses only the prompt text; both prompts call
                    ' CalculateSelectedItems.
                    If CurrentBegrotingItems.Count <> 0 Then
                        m_strStatusBarAccesstext = "Klik op 'Machtiging aanvragen'"
                        CalculateSelectedItems()
                    Else
                        m_strStatusBarAccesstext = "Kies (zonodig) minimaal één begroting of klik op 'Machtiging aanvragen'"
                        CalculateSelectedItems()
                    End If
                End If
            Else
                m_strStatusBarAccesstext = "Kies de aanvrager van de machtiging"
                CalculateSelectedItems()
            End If
        Catch ex As System.Exception

        End Try
    End Sub

#End Region
End Class
