' Chooses icon pixel sizes from the window's display scale factor and loads the matching images
' into the main window's ribbon, tabs, navigation buttons and status bar. SetToolBarButtonsSize
' reads the device transform from the window's presentation source, so it can only take effect
' once the window is attached to one. If it is not attached, the failure lands in the empty Catch
' and every image keeps its previous source. Four size strings are stored in the extra small,
' small, large and extra large fields. They are then appended to file names of the form
' Images/name_size.png.
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows
Imports System.Windows.Controls.Ribbon
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.Web.WebView2
Imports Microsoft.Web.WebView2.Core
Imports MeldaVik.VecozoMachtigingen

Partial Public Class MainWindow
    Inherits Window

#Region "Private"
#End Region

    Private Sub SetToolBarButtonsSize()
        Try
            ' M11 is the horizontal scale from device-independent units to pixels: 1.0 at 100%
            ' display scaling, 1.5 at 150%, 2.0 at 200%.
            Dim matrix As Matrix = PresentationSource.FromVisual(Me).CompositionTarget.TransformToDevice
            ' At 2.0 or higher, large and extra large both use 64, because 64 is the largest size
            ' any branch puts into a file name.
            If matrix.M11 >= 2 Then
                m_strExtraSmallImageSource = "32"
                m_strSmallImageSource = "48"
                m_strLargeImageSource = "64"
                m_strExtraLargeImageSource = "64"
                IsHighDPI = True
            ElseIf matrix.M11 >= 1.5 Then
                m_strExtraSmallImageSource = "16"
                m_strSmallImageSource = "32"
                m_strLargeImageSource = "48"
                m_strExtraLargeImageSource = "64"
                IsHighDPI = True
            Else
                m_strExtraSmallImageSource = "16"
                m_strSmallImageSource = "16"
                m_strLargeImageSource = "32"
                m_strExtraLargeImageSource = "48"
            End If
            ' Names are built by concatenation, so an image must exist for every size the branches
            ' can yield. For the small size that means document_information_16, _32 and _48.
            RibbonApplicationMenu_About.SmallImageSource = New BitmapImage(New Uri("Images/document_information_" & m_strSmallImageSource & ".png", UriKind.Relative))
            RibbonApplicationMenu_Close.SmallImageSource = New BitmapImage(New Uri("Images/windows_close_" & m_strSmallImageSource & ".png", UriKind.Relative))

            RibbonApplicationMenuMenuItem_WebSite_Open.ImageSource = New BitmapImage(New Uri("Images/vecozo_" & m_strLargeImageSource & ".png", UriKind.Relative))
            RibbonApplicationMenuMenuItem_Certificaat.ImageSource = New BitmapImage(New Uri("Images/window_key_" & m_strLargeImageSource & ".png", UriKind.Relative))
            RibbonApplicationMenuMenuItem_Setting.ImageSource = New BitmapImage(New Uri("Images/vecozo_" & m_strLargeImageSource & ".png", UriKind.Relative))
            RibbonApplicationMenuMenuItem_PDF.ImageSource = New BitmapImage(New Uri("Images/pdf_" & m_strLargeImageSource & ".png", UriKind.Relative))

            ' The tooltip text is Dutch like the rest of the interface, and its footer points the
            ' user to the installation PDF in the application menu.
            With cmdHelp
                .SmallImageSource = New BitmapImage(New Uri("Images/question_and_answer_" & m_strSmallImageSource & ".png", UriKind.Relative))
                .ToolTipTitle = "MeldaVik Vecozo Help"
                Dim strToolTipDescription As String
                strToolTipDescription = "Help informatie weergeven voor het werken met MeldaVik Vecozo."
                strToolTipDescription = strToolTipDescription & Environment.NewLine
                strToolTipDescription = strToolTipDescription & "Het direct doorschakelen naar de juiste pagina wordt niet door Microsoft ondersteund. Kies daarom In de introductiepagina van MeldaVik Help de link MeldaVik Vecozo machtigingsportaal."
                .ToolTipDescription = strToolTipDescription
                ' Tooltip and footer icons use the extra small size, which is 16 except at 200%
                ' scaling and above.
                .ToolTipImageSource = New BitmapImage(New Uri("Images/question_and_answer_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                .ToolTipFooterImageSource = New BitmapImage(New Uri("Images/pdf_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))

                .ToolTipFooterTitle = "Zie ook de PDF(via het uitklapbare menu linksboven) 'Document installeren certificaat'"

            End With

            ' This button is given the large size string even though it fills SmallImageSource.
            cmdExpand.SmallImageSource = New BitmapImage(New Uri("Images/maximize_" & m_strLargeImageSource & ".png", UriKind.Relative))

            ' The group gets the extra large image for its large slot and the large image for its
            ' small slot.
            RibbonTab_Tab_Start_Group_Patient.LargeImageSource = New BitmapImage(New Uri("Images/users_family_" & m_strExtraLargeImageSource & ".png", UriKind.Relative))
            RibbonTab_Tab_Start_Group_Patient.SmallImageSource = New BitmapImage(New Uri("Images/users_family_" & m_strLargeImageSource & ".png", UriKind.Relative))

            RibbonTab_Tab_Start_Group_Patient_Image_Gender.Source = New BitmapImage(New Uri("Images/users_family_" & m_strExtraLargeImageSource & ".png", UriKind.Relative))

            imgTab_Aanvragen.Source = New BitmapImage(New Uri("Images/rubber_stamp_blue_" & m_strLargeImageSource & ".png", UriKind.Relative))
            imgTab_Raadplegen.Source = New BitmapImage(New Uri("Images/rubber_stamp_green_" & m_strLargeImageSource & ".png", UriKind.Relative))
            imgTab_Website.Source = New BitmapImage(New Uri("Images/vecozo_" & m_strLargeImageSource & ".png", UriKind.Relative))

            imgUpload.Source = New BitmapImage(New Uri("Images/server_mail_upload_" & m_strExtraLargeImageSource & ".png", UriKind.Relative))
            imgDownload.Source = New BitmapImage(New Uri("Images/server_mail_download_" & m_strExtraLargeImageSource & ".png", UriKind.Relative))

            imgRefreshWebsite.Source = New BitmapImage(New Uri("Images/refresh_" & m_strSmallImageSource & ".png", UriKind.Relative))
            imgPrevious.Source = New BitmapImage(New Uri("Images/navigate_left_" & m_strSmallImageSource & ".png", UriKind.Relative))
            imgNext.Source = New BitmapImage(New Uri("Images/navigate_right_" & m_strSmallImageSource & ".png", UriKind.Relative))

            imgStatusbar_CurrentStatus.Source = New BitmapImage(New Uri("Images/document_information_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
            ' Capping the height at 16 units keeps the status bar from growing when a
            ' higher-resolution file such as the 32-pixel image is loaded.
            imgStatusbar_CurrentStatus.MaxHeight = 16
            imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/explorer_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
            imgStatusbar_BrowserStatus.MaxHeight = 16

        Catch ex As Exception

        End Try

    End Sub

End Class
