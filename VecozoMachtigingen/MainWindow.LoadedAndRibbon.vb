' Sets up the main ribbon window and keeps it between sessions. On load, it restores the saved
' window size, position and maximized state from the per-user registry key, keeping them on the
' virtual screen. It also reads the certificate settings, puts the controls into their start state
' and sets up the ribbon. On close, it writes the bounds and environment-specific settings back to
' the registry, closes the database connection and any open auxiliary windows. The rest handles
' the ribbon menu: the external website, certificate settings, a PDF guide, the About box, help,
' and the ribbon expand/collapse button with its tooltip.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Members"

#End Region

#Region "Windows Events"
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        WaitingProgressBar.Visibility = Visibility.Hidden
        ' The string "0" is converted to the Double width, so the bar takes no layout space until
        ' it is used.
        WaitingProgressBar.Width = "0"
        lblStatusBarAccesstext.Content = "Gereed"

        InitilizeAll()
        Dim bMaximized As Boolean = False

        Try

            ' CreateSubKey opens the key under HKEY_CURRENT_USER, or creates it if it is missing.
            ' Every read below reopens the same key rather than keeping a handle.
            If Not My.Computer.Registry.CurrentUser.CreateSubKey(RegistryPath & "VecozoMachtigingen") Is Nothing Then
                Dim iLeft As Double = 0
                Dim iTop As Double = 0
                Dim iWidth As Double = 0
                Dim iHeight As Double = 0
                My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen")
                ' Registry values come back as strings and are converted implicitly to Boolean or
                ' Double. A value that cannot be converted throws, and the outer Catch shows it,
                ' leaving the window at its default bounds.
                If Not My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen").GetValue("IsMaximized") Is Nothing Then
                    bMaximized = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen").GetValue("IsMaximized").ToString()
                End If
                If Not My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen").GetValue("Left") Is Nothing Then
                    iLeft = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen").GetValue("Left").ToString()
                End If
                If Not My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen").GetValue("Top") Is Nothing Then
                    iTop = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen").GetValue("Top").ToString()
                End If

                If Not My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen").GetValue("Width") Is Nothing Then
                    iWidth = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen").GetValue("Width").ToString()
                End If
                If Not My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen").GetValue("Height") Is Nothing Then
                    iHeight = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen").GetValue("Height").ToString()
                End If
                ' Saved bounds are only used when both stored dimensions are positive. A missing
                ' Width or Height stays 0, so a first run keeps the design-time size.
                If iWidth > 0 And iHeight > 0 Then
                    Dim bPositionVisible As Boolean = False
                    ' The saved top-left corner must lie inside the virtual screen spanning all
                    ' monitors. Otherwise bPositionVisible stays False and the stored bounds are
                    ' ignored completely.
                    If iLeft >= SystemParameters.VirtualScreenLeft And iLeft <= SystemParameters.VirtualScreenWidth + SystemParameters.VirtualScreenLeft Then
                        If iTop >= SystemParameters.VirtualScreenTop And iTop <= SystemParameters.VirtualScreenHeight + SystemParameters.VirtualScreenTop Then
                            ' A window that runs past the right edge is shrunk to fit, but never
                            ' below the current design width. Example: virtual screen left 0 and
                            ' width 1920, saved left 1500 and width 800, design width 600. The
                            ' width becomes 420, which is below 600, so the width becomes 600 and
                            ' left becomes 1320.
                            If iLeft + iWidth > SystemParameters.VirtualScreenWidth + SystemParameters.VirtualScreenLeft Then
                                iWidth = SystemParameters.VirtualScreenWidth + SystemParameters.VirtualScreenLeft - iLeft
                                If iWidth < Me.Width Then 'minimaal
                                    iWidth = Me.Width
                                    iLeft = (SystemParameters.VirtualScreenWidth + SystemParameters.VirtualScreenLeft) - iWidth
                                End If
                            End If
                            ' Same clamp vertically: the height is cut to the bottom edge, or the
                            ' window is moved up so at least the design height fits.
                            If iTop + iHeight > SystemParameters.VirtualScreenHeight + SystemParameters.VirtualScreenTop Then
                                iHeight = SystemParameters.VirtualScreenHeight + SystemParameters.VirtualScreenTop - iTop
                                If iHeight < Me.Height Then 'minimaal
                                    iHeight = Me.Height
                                    iTop = (SystemParameters.VirtualScreenHeight + SystemParameters.VirtualScreenTop) - iHeight

                                End If
                            End If
                            bPositionVisible = True
                        End If
                    End If
                    If bPositionVisible = True Then
                        Me.Left = iLeft
                        Me.Top = iTop
                        Me.Width = iWidth
                        Me.Height = iHeight
                    End If
                End If
            Else
                MsgBox("Het certificaat voor VecozoMachtigingen is niet ingesteld.", vbOKOnly + vbInformation + vbMsgBoxSetForeground, "MeldaVik")
            End If

            If Not My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "BSNVecozo") Is Nothing Then

                ' A missing certificate ID value gives an empty string, and a missing force flag
                ' gives False. When the BSNVecozo key itself is absent, both keep whatever they
                ' held before.
                If Not My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "BSNVecozo").GetValue("VecozoCertificaatID") Is Nothing Then
                    VecozoCertificaatID = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "BSNVecozo").GetValue("VecozoCertificaatID").ToString()
                Else
                    VecozoCertificaatID = ""
                End If
                If Not My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "BSNVecozo").GetValue("ForceVecozoCertificaatID") Is Nothing Then
                    ForceVecozoCertificaatID = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "BSNVecozo").GetValue("ForceVecozoCertificaatID").ToString()
                Else
                    ForceVecozoCertificaatID = False
                End If
            End If

        Catch ex As Exception
            MsgBox("MainWindow_Loaded fout:" & Environment.NewLine & Environment.NewLine & ex.Message, vbInformation + vbOKOnly + vbMsgBoxSetForeground, "MeldaVik")
        Finally

            ' In Finally so the loading flag is cleared even when a registry read fails.
            m_bIsLoading = False
        End Try

        ' Help can only be used when a help file path is set. The same check guards the click
        ' handler.
        If PathHelpFile <> "" Then
            cmdHelp.IsEnabled = True
        Else
            cmdHelp.IsEnabled = False
        End If

        cmdExpand.Visibility = Visibility.Visible
        cmdHelp.Visibility = Visibility.Visible
        btnClose.Visibility = Visibility.Hidden

        SetToolBarButtonsSize()

        imgStatusbar_BrowserStatus.Visibility = Visibility.Hidden
        lblStatusBar_Browser.Content = ""

        WebBrowserVecozoMachtigingen.AllowDrop = False
        WebBrowserVecozoMachtigingenOud.AllowDrop = False

        ' Gives scripts in the older browser control an object they can call through
        ' window.external.
        WebBrowserVecozoMachtigingenOud.ObjectForScripting = New HtmlInteropInternalClass()

        DataGridBegrotingen_Selected.Items.Clear()
        DataGridBegrotingen_Selected.ItemsSource = Nothing
        DataGridBegrotingen_Selected.Visibility = Visibility.Hidden
        WebBrowserVecozoMachtigingen.Visibility = Visibility.Hidden
        WebBrowserVecozoMachtigingenOud.Visibility = Visibility.Hidden

        lblStartUP.Content = "Verbinding maken met de database..."

        btnAanvragen.IsEnabled = False

        lblStatusBarAccesstext.Content = "Kies de aanvrager van de machtiging"

        ' The window is minimized while ResetData_Patient runs. It is then switched to the saved
        ' state, maximized or normal, and activated below.
        WindowState = WindowState.Minimized

        ResetData_Patient(False)

        If bMaximized = True Then
            Me.WindowState = WindowState.Maximized
        Else
            Me.WindowState = WindowState.Normal
        End If
        Try


        Finally
            ' Activate and Focus failures are swallowed so they cannot stop the load from
            ' finishing.
            Try
                Activate()
                Focus()
            Catch ex As Exception

            End Try


        End Try
        ' The flag is set before CalculateSelectedItems is called, so the call runs with it on.
        m_bShowCalculateSelectedItems = True
        CalculateSelectedItems()
    End Sub

    ''' <summary>
    ''' Runs a nested dispatcher loop until ExitFrame is processed. ExitFrame is queued at
    ''' Background priority, so all pending higher-priority work such as input and rendering is
    ''' handled first. Any exception is swallowed.
    ''' </summary>
    Sub DoEvents()
        Try
            'Process all other events in the 'event queue'
            Dim f As New System.Windows.Threading.DispatcherFrame()

            System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, New System.Windows.Threading.DispatcherOperationCallback(AddressOf ExitFrame), f)
            System.Windows.Threading.Dispatcher.PushFrame(f)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Ends the nested frame pushed by DoEvents by clearing Continue, which makes PushFrame return.
    ''' </summary>
    Function ExitFrame(f As Object) As Object
        Try
            DirectCast(f, System.Windows.Threading.DispatcherFrame).Continue = False

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed

        Try

            ' Opens or creates the settings key. Window bounds are only saved when the window is
            ' not minimized.
            Dim rkApp As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(RegistryPath & "VecozoMachtigingen")
            If Not rkApp Is Nothing Then
                If Me.WindowState <> WindowState.Minimized Then
                    If Me.WindowState = System.Windows.WindowState.Normal Then
                        rkApp.SetValue("IsMaximized", False)
                        rkApp.SetValue("Left", Me.Left)
                        rkApp.SetValue("Top", Me.Top)
                        rkApp.SetValue("Width", Me.Width)
                        rkApp.SetValue("Height", Me.Height)

                    ElseIf Me.WindowState = System.Windows.WindowState.Maximized Then
                        ' While maximized, stored bounds are inset by 180 on each side. Example:
                        ' Left -8 and Width 1936 are stored as 172 and 1576. On the next load
                        ' these pass the visibility check and give a smaller normal-state size
                        ' behind the maximized window.
                        rkApp.SetValue("Left", Me.Left + 180)
                        rkApp.SetValue("Top", Me.Top + 180)
                        rkApp.SetValue("Width", Me.Width - 360)
                        rkApp.SetValue("Height", Me.Height - 360)
                        rkApp.SetValue("IsMaximized", True)
                    End If

                End If

                ' Production and test keep separate value names, so switching environments does
                ' not overwrite the other's certificate name, address or window preference.
                If IsProduction Then
                    rkApp.SetValue("x509CertificateIssuerName", X509CertificateFriendlyName)
                    rkApp.SetValue("VecozoMachtigingenAddress_Azure", URLVecozoMachtigingenAddress)

                    rkApp.SetValue("OpenInSeparateWindow2", OpenInSeparateWindow)
                Else
                    rkApp.SetValue("x509CertificateIssuerNameTest", X509CertificateFriendlyName)
                    rkApp.SetValue("VecozoMachtigingenAddressTest_Azure", URLVecozoMachtigingenAddress)

                    rkApp.SetValue("OpenInSeparateWindowTest2", OpenInSeparateWindow)


                End If
                rkApp.Close()

            End If
            Try
                ' State is a flags enum, so the Open bit is tested with a bitwise And.
                If (con.State And ConnectionState.Open) <> 0 Then
                    con.Close()
                End If
            Catch ex As Exception

                MsgBox("MainWindow_Closed: " & Err.Description, vbQuestion + vbOKOnly + vbMsgBoxSetForeground, "MeldaVik")

            End Try

        Catch ex As Exception
            MsgBox("MainWindow_Closed: " & Err.Description, vbQuestion + vbOKOnly + vbMsgBoxSetForeground, "MeldaVik")

        Finally

            Try
                ' The backing fields are checked first, because reading a My.Windows
                ' default-instance property creates the window when none exists.
                If Not My.Windows.m_windowAbout Is Nothing Then
                    My.Windows.windowAbout.Close()
                End If
                If Not My.Windows.m_windowWebSiteVecozo Is Nothing Then
                    My.Windows.windowWebSiteVecozo.Close()
                End If
                If Not My.Windows.m_windowSettings Is Nothing Then
                    My.Windows.windowSettings.Close()
                End If
            Catch ex As Exception
                MsgBox("MainWindow_Closed: windowAbout en  windowWebSiteVecozo windowSettings not closed?: " & Err.Description, vbQuestion + vbOKOnly + vbMsgBoxSetForeground, "MeldaVik")

            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Index 0 is treated as no choice and returns an empty string. Otherwise the selected item
    ''' must be a ComboBoxItem with a non-null Tag, or the cast or ToString throws.
    ''' </summary>
    Public ReadOnly Property GetCurrentTag() As String
        Get

            If Me.cboType.SelectedIndex > 0 Then
                Dim item As ComboBoxItem = DirectCast(Me.cboType.SelectedItem, ComboBoxItem)


                Return item.Tag.ToString()
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Expects a selected ListBoxItem. A selected item without a Tag yields "0".
    ''' </summary>
    Public ReadOnly Property GetCurrentTagAanvrager() As String
        Get

            Dim item As ListBoxItem = cboAanvrager.SelectedItem

            If Not item.Tag Is Nothing Then
                Return item.Tag.ToString()
            Else
                Return "0"
            End If
        End Get
    End Property

#End Region

#Region "Windows Events UI"

    ''' <summary>
    ''' A second Loaded handler for the ribbon. A negative top margin equal to the quick access
    ''' toolbar's height pulls the ribbon up over the hidden toolbar's space.
    ''' </summary>
    Private Sub RibbonWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded


        Ribbon.Visibility = System.Windows.Visibility.Visible
        Dim myThickness As New Thickness()
        myThickness.Top = -RibbonQuickAccessToolBar.ActualHeight
        myThickness.Bottom = 0
        Ribbon.Margin = myThickness
        RibbonQuickAccessToolBar.Visibility = System.Windows.Visibility.Hidden
        Panel.SetZIndex(LayoutRoot, 0)

        ' The ribbon starts expanded, and the expand button's image and tooltip are then set to
        ' match that state.
        Ribbon.IsMinimized = False

        SetTooltipRibbonButtonExpand()

        Ribbon.Visibility = System.Windows.Visibility.Visible
        cmdExpand.Visibility = System.Windows.Visibility.Visible
        cmdHelp.Visibility = System.Windows.Visibility.Visible

        ' Clears any wait cursor override left from startup.
        Mouse.OverrideCursor = Cursors.Arrow

    End Sub



    ''' <summary>
    ''' Marking the event handled suppresses the ribbon's built-in context menu.
    ''' </summary>
    Private Sub Ribbon_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs)
        e.Handled = True

    End Sub

#End Region

#Region "RibbonApplicationMenu"


    Private Sub RibbonApplicationMenuMenuItem_WebSite_Open_Click(sender As Object, e As RoutedEventArgs)


        ' The setting chooses between an external browser process and a modal in-app browser
        ' window. A browser that fails to start is reported and nothing else happens.
        If OpenInSeparateWindow = True Then

            Dim myProcess As New System.Diagnostics.Process

            With myProcess
                ' GetDefaultBrowser supplies the executable, and the site address is passed as its
                ' argument.
                .StartInfo.FileName = GetDefaultBrowser()
                .StartInfo.Arguments = "http://www.vecozo.nl"

            End With

            Try
                myProcess.Start()
            Catch ex As Exception
                MsgBox("De browser kan niet worden geopend:" & Environment.NewLine & Environment.NewLine & ex.Message, vbInformation + vbOKOnly + vbMsgBoxSetForeground, "MeldaVik")
            End Try

        Else


            Dim mywindowWebSiteVecozo As New windowWebSiteVecozo
            mywindowWebSiteVecozo.ShowDialog()
        End If
    End Sub

    Private Sub RibbonApplicationMenuMenuItem_Certificaat_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Opens the Windows Internet Options control panel on the given tab. Failures are
            ' shown with the application title.
            Process.Start("inetcpl.cpl", " ,3") 'tab 3=certificaten

        Catch ex As Exception
            MessageBox.Show("mnuSettingsExplorer_Click fout" & Environment.NewLine & ex.Message, ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)

        End Try

    End Sub


    Private Sub RibbonApplicationMenuMenuItem_Save_Click(sender As Object, e As RoutedEventArgs)

    End Sub


    Private Sub RibbonApplicationMenuMenuItem_Setting_Click(sender As Object, e As RoutedEventArgs)
        Dim mywindowSettings As New windowSettings
        mywindowSettings.ShowDialog()

    End Sub

    Private Sub RibbonApplicationMenuMenuItem_PDF_Click(sender As Object, e As RoutedEventArgs)
        Try
            Try
                ' The pattern has no wildcards, so at most the file with that exact name is found.
                ' A missing folder throws and is reported by the inner Catch.
                Dim PdfFiles As String() = Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MeldaVik\Database Test\MeldaVikDocuments\", "MeldaVik - Vecozo systeemcertificaat installeren-verlengen.pdf")

                If PdfFiles.Length = 0 Then
                    Dim strMsgError As String = "Het bestand 'MeldaVik - MeldaVik - Vecozo systeemcertificaat installeren-verlengen' is niet gevonden"
                    System.Windows.MessageBox.Show(Me, strMsgError, CType(System.Windows.Application.Current.Resources("applicationTitle"), String), MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
                Else
                    For Each filename As String In PdfFiles
                        ' Each match is opened with the application registered for PDF files.
                        Process.Start(filename)
                    Next
                End If
            Catch ex As Exception
                Dim strMsgError As String = "Het bestand 'MeldaVik - MeldaVik - Vecozo systeemcertificaat installeren-verlengen" & Environment.NewLine & Environment.NewLine & ex.Message
                System.Windows.MessageBox.Show(Me, strMsgError, CType(System.Windows.Application.Current.Resources("applicationTitle"), String), MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
            End Try


        Catch ex As Exception

        End Try

    End Sub

    Private Sub RibbonApplicationMenu_About_Click(sender As Object, e As RoutedEventArgs)
        ' The version is looked up lazily and only when still 0. A result of 0 afterwards is shown
        ' as not determined.
        If CurrentVersionMeldaVik() = 0 Then
            GetCurrentVersionMeldaVik()

        End If
        Dim s As String = String.Empty
        ' Test builds get a TEST prefix here and red version text below, so the environment is
        ' visible in the About box.
        If IsProduction = False Then
            s = "TEST - Versie 3 - Build "

        Else
            s = "Versie 3 - Build "
        End If
        If CurrentVersionMeldaVik() = 0 Then
            s &= "Niet bepaald"
        Else
            s &= CurrentVersionMeldaVik().ToString
        End If
        s &= String.Format(", subversie {0}", My.Application.Info.Version.ToString) & " [27-08-2026] - Azure en VECOZO - G4"

        Dim mywindowAbout As New windowAbout
        mywindowAbout.txtVersion.Text = s
        If IsProduction = False Then
            mywindowAbout.txtVersion.Foreground = Brushes.Red
        End If

        s = ApplicationTitle & " is gebaseerd op de Windows Presentation Foundation™"
        mywindowAbout.txtWPF.Text = s
        mywindowAbout.txtWPF.Foreground = Brushes.DarkGray

        Dim strX509CertificateFriendlyName As String = X509CertificateFriendlyName
        ' The certificate line is only filled in when a friendly name is configured.
        If strX509CertificateFriendlyName <> "" Then
            mywindowAbout.txtCertificaat.Text = String.Format("Certificaat: {0} (ingesteld in MeldaVik BSN Vecozo)", strX509CertificateFriendlyName)
        End If


        ' Modal, so the reference is cleared only after the About window closes.
        mywindowAbout.ShowDialog()
        mywindowAbout = Nothing

    End Sub


    Private Sub RibbonApplicationMenu_Close_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()

    End Sub

#End Region

#Region "Menu"

    Private Sub RibbonTab_Tab_Start_Group_Save_RibbonButton_Save_Click(sender As Object, e As RoutedEventArgs)


    End Sub

#End Region


    ''' <summary>
    ''' Toggles the ribbon between minimized and expanded, then updates the button's image and
    ''' tooltip to match the new state.
    ''' </summary>
    Private Sub RibbonButtonExpand_Click(sender As Object, e As RoutedEventArgs) Handles cmdExpand.Click

        If Ribbon.IsMinimized = True Then
            Ribbon.IsMinimized = False

        Else
            Ribbon.IsMinimized = True
        End If


        SetTooltipRibbonButtonExpand()


    End Sub


    Private Sub RibbonButtonHelp_Click(sender As Object, e As RoutedEventArgs) Handles cmdHelp.Click

        ' Opens the help file with its associated application. An empty path does nothing.
        If PathHelpFile <> "" Then
            Try
                System.Diagnostics.Process.Start(PathHelpFile)
            Catch ex As Exception
                MessageBox.Show("mnuHelpContext_Click fout" & Environment.NewLine & ex.Message, ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Builds relative image URIs from the state prefix plus the size suffixes in
    ''' m_strSmallImageSource and m_strExtraSmallImageSource. A minimized ribbon shows the minimize
    ''' images with the expand tooltip, and an expanded one the reverse. Load failures are
    ''' swallowed, and the button keeps its previous image.
    ''' </summary>
    Private Sub SetTooltipRibbonButtonExpand()

        Try

            With cmdExpand

                'Tooltip
                If Ribbon.IsMinimized = True Then
                    .SmallImageSource = New BitmapImage(New Uri("Images/minimize_" & m_strSmallImageSource & ".png", UriKind.Relative))
                    .ToolTipImageSource = New BitmapImage(New Uri("Images/minimize_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                    .ToolTipTitle = "Het lint uitvouwen (Ctrl + F1)"
                    .ToolTipDescription = "Het lint weergeven zodat het altijd Is uitgevouwen, ook als op een opdracht Is geklikt"
                Else
                    .SmallImageSource = New BitmapImage(New Uri("Images/maximize_" & m_strSmallImageSource & ".png", UriKind.Relative))
                    .ToolTipImageSource = New BitmapImage(New Uri("Images/maximize_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                    .ToolTipTitle = "Het lint minimaliseren (Ctrl + F1)"
                    .ToolTipDescription = "Alleen de namen van de tabbladen weergeven op het lint"
                End If
            End With
        Catch ex As Exception

        End Try

    End Sub

#Region "Private Members"


#End Region

End Class
