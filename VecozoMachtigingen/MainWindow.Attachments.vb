' Drives the main window's status bar and its four attachment lists: letters, X-rays, photos and
' extra documents. The tab-change handler picks guidance text for the active tab. For the request
' tab it stores that text in m_strStatusBarAccesstext and leaves the label to
' CalculateSelectedItems, which flags categories that have items but none checked, totals the
' checked items' bytes in kilobytes and writes the combined message. Each checkbox click re-runs
' that calculation, and the open handlers start the selected entry's full path. The base text must
' be set before CalculateSelectedItems runs, since it reads that field.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports MeldaVik.VecozoMachtigingen

Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector


#Region "DECLARATIONS"

#End Region


#Region "METHODS"

    ''' <summary>
    ''' Rebuilds the status bar for the selected tab. The browser indicator icon and label are
    ''' hidden first and only the tab 2 branches show them again. The base text is cleared so
    ''' guidance from an earlier tab does not carry over.
    ''' </summary>
    Private Sub TabMachtigingen_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        imgStatusbar_BrowserStatus.Visibility = Visibility.Hidden
        lblStatusBar_Browser.Visibility = Visibility.Hidden
        m_strStatusBarAccesstext = ""
        Select Case tabMachtigingen.SelectedIndex
            Case 0
                ' While m_bIsLoading is True nothing else happens on tab 0: the label content is
                ' not rewritten and the request button keeps its current state.
                If (m_bIsLoading = False) Then
                    ' The button starts disabled and the text red and bold. Only the branch where
                    ' both an applicant and a type are chosen enables it and switches back to
                    ' black normal text.
                    btnAanvragen.IsEnabled = False
                    lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Red)
                    lblStatusBarAccesstext.FontWeight = FontWeights.Bold
                    ' Index 0 of cboAanvrager and of cboType counts as "nothing chosen", so a real
                    ' choice means a higher index.
                    If (cboAanvrager.SelectedIndex > 0) Then
                        If (cboType.SelectedIndex = 0) Then
                            m_strStatusBarAccesstext = "Kies het type machtiging"
                            ' Each branch only stores its text in m_strStatusBarAccesstext;
                            ' CalculateSelectedItems writes it to the label with any
                            ' missing-attachment warnings appended.
                            CalculateSelectedItems()
                        Else
                            btnAanvragen.IsEnabled = True
                            lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Black)
                            lblStatusBarAccesstext.FontWeight = FontWeights.Normal
                            ' Only the wording depends on whether CurrentBegrotingItems has
                            ' entries; with none, a request is still allowed.
                            If (CurrentBegrotingItems.Count <> 0) Then
                                m_strStatusBarAccesstext = "Klik op 'Machtiging aanvragen'"
                            Else
                                m_strStatusBarAccesstext = "Kies (zonodig) minimaal één begroting of klik op 'Machtiging aanvragen'"
                            End If
                            CalculateSelectedItems()
                        End If
                    Else
                        m_strStatusBarAccesstext = "Kies de aanvrager van de machtiging"
                        CalculateSelectedItems()
                    End If
                End If
            Case 1
                ' Tabs 1 and 2 write the label directly and do not call CalculateSelectedItems, so
                ' the category labels and the size label keep their last values.
                lblStatusBarAccesstext.Content = "Kies een behandelaar en klik daarna op 'Machtiging inzien'"
                lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Black)
                lblStatusBarAccesstext.FontWeight = FontWeights.Normal
            Case 2
                ' The new browser is checked first, then the old one, then lblClickFirst. The
                ' "Gereed" fallback also shows the browser indicator.
                If WebBrowserVecozoMachtigingen.Visibility = Windows.Visibility.Visible Then
                    lblStatusBarAccesstext.Content = "Machtigingsportaal van Vecozo is actief"
                    imgStatusbar_BrowserStatus.Visibility = Visibility.Visible
                    lblStatusBar_Browser.Visibility = Visibility.Visible
                ElseIf WebBrowserVecozoMachtigingenOud.Visibility = Windows.Visibility.Visible Then
                    lblStatusBarAccesstext.Content = "Machtigingsportaal van Vecozo is actief"
                    imgStatusbar_BrowserStatus.Visibility = Visibility.Visible
                    lblStatusBar_Browser.Visibility = Visibility.Visible
                ElseIf lblClickFirst.Visibility = Windows.Visibility.Visible Then
                    lblStatusBarAccesstext.Content = "Machtigingsportaal van Vecozo is niet actief"
                Else
                    lblStatusBarAccesstext.Content = "Gereed"
                    imgStatusbar_BrowserStatus.Visibility = Visibility.Visible
                    lblStatusBar_Browser.Visibility = Visibility.Visible
                End If
                ' Applied after all four branches so the tab 2 text is always black and normal
                ' weight.
                lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Black)
                lblStatusBarAccesstext.FontWeight = FontWeights.Normal
        End Select
    End Sub

    ''' <summary>
    ''' Does nothing when SelectedIndex is -1 (no selection). A selected item that is not a
    ''' Request.Photo, or a failure of Process.Start for its path, lands in the Catch and is shown
    ''' with the exception's message.
    ''' </summary>
    Private Sub MyPhotos_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            If lstPhotos.SelectedIndex > -1 Then

                Dim TempFilePhotoPath As String = CType(lstPhotos.SelectedItem, Request.Photo).Photo_URL_FullPath

                'Open the file.
                Process.Start(TempFilePhotoPath)

            End If
        Catch exception As Exception
            MsgBox("De foto kan niet worden geopend." & Environment.NewLine & exception.Message, MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the photo handler, for the selected Request.XRay and its full path.
    ''' </summary>
    Private Sub MyXRays_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            If lstXRays.SelectedIndex > -1 Then

                Dim TempFileXRayPath As String = CType(lstXRays.SelectedItem, Request.XRay).XRay_URL_FullPath

                'Open the file.
                Process.Start(TempFileXRayPath)

            End If
        Catch exception As Exception
            MsgBox("De röntgenfoto kan niet worden geopend." & Environment.NewLine & exception.Message, MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the photo handler, for the selected Request.Letter and its full path.
    ''' </summary>
    Private Sub MyLetters_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            If lstBrieven.SelectedIndex > -1 Then

                Dim TempFileLetterPath As String = CType(lstBrieven.SelectedItem, Request.Letter).Letter_URL_FullPath

                'Open the file.
                Process.Start(TempFileLetterPath)

            End If
        Catch exception As Exception
            MsgBox("De brief kan niet worden geopend." & Environment.NewLine & exception.Message, MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the photo handler, for the selected Request.Bestand and its full path.
    ''' </summary>
    Private Sub MyBestand_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            If lstBestanden.SelectedIndex > -1 Then

                Dim TempFileBestandPath As String = CType(lstBestanden.SelectedItem, Request.Bestand).Bestand_URL_FullPath

                'Open the file.
                Process.Start(TempFileBestandPath)

            End If
        Catch exception As Exception
            MsgBox("Het bestand kan niet worden geopend." & Environment.NewLine & exception.Message, MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        End Try
    End Sub

    ''' <summary>
    ''' When the sender is a ListBoxItem it is selected and focused, so the list's SelectedIndex and
    ''' SelectedItem, which the open handlers read, point at the clicked entry. Any other sender is
    ''' ignored.
    ''' </summary>
    Private Sub SelectCurrentItem(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Try
            If TypeOf sender Is ListBoxItem Then
                Dim CurrentLVI As ListBoxItem = CType(sender, ListBoxItem)
                CurrentLVI.IsSelected = True
                CurrentLVI.Focus()
            End If
        Catch exception As Exception
            MsgBox("Het listbox item kan niet worden geconverteerd." & Environment.NewLine & exception.Message, MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        End Try
    End Sub

    ''' <summary>
    ''' Each of the four checkbox handlers only recalculates, so the category labels and the size
    ''' total follow every change to a check mark.
    ''' </summary>
    Private Sub ChkXRays_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        CalculateSelectedItems()
    End Sub

    Private Sub ChkPhotos_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        CalculateSelectedItems()
    End Sub

    Private Sub ChkLetters_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        CalculateSelectedItems()
    End Sub

    Private Sub ChkBestand_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        CalculateSelectedItems()
    End Sub

    ''' <summary>
    ''' m_dblTotalSize collects byte lengths across all four categories, while m_intSelectedItems is
    ''' reset per category. The extra text is cleared first so repeated calls do not pile up warning
    ''' suffixes.
    ''' </summary>
    Private Sub CalculateSelectedItems()
        Dim m_dblTotalSize As Double = 0
        m_strStatusBarAccesstext_Extra = ""

        ' Limit in kilobytes, compared with the total after it is converted from bytes.
        Const _MAX_SIZE_KB As Double = 22000
        Dim m_intSelectedItems As Integer = 0

        '*******************************BRIEVEN****************************
        With lblBrieven
            If (Me.lstBrieven.ItemsSource IsNot Nothing) Then
                ' Only checked items add their byte length and raise the count.
                For Each SelectedItem As Request.Letter In Me.lstBrieven.ItemsSource
                    If SelectedItem.IsChecked Then
                        m_dblTotalSize += SelectedItem.Letter_BinBytes.Length
                        m_intSelectedItems += 1
                    End If
                Next
                ' A category counts as fine when at least one item is checked or the list has no
                ' items. Otherwise its label turns red and bold and " - " plus that text is
                ' appended. With letters and photos present but unchecked, the suffix becomes " -
                ' Brieven niet geselecteerd - Foto's niet geselecteerd", in the order letters,
                ' X-rays, photos, extra documents.
                If m_intSelectedItems > 0 Or lstBrieven.Items.Count = 0 Then
                    .Content = "Brieven"
                    .FontWeight = FontWeights.Normal
                    .Foreground = New SolidColorBrush(Colors.Black)
                Else
                    .Content = "Brieven niet geselecteerd"
                    .FontWeight = FontWeights.Bold
                    .Foreground = New SolidColorBrush(Colors.Red)
                    m_strStatusBarAccesstext_Extra += " - " & .Content.ToString
                End If
            Else
                ' With no ItemsSource bound, the category is shown normally and never flagged.
                .Content = "Brieven"
                .FontWeight = FontWeights.Normal
                .Foreground = New SolidColorBrush(Colors.Black)
            End If
        End With

        '*******************************XRAYS****************************
        m_intSelectedItems = 0
        ' The counter is reset just before this block so the X-ray check does not see the letters'
        ' count, while the size keeps accumulating.
        With lblXRays
            If (lstXRays.ItemsSource IsNot Nothing) Then
                For Each SelectedItem As Request.XRay In Me.lstXRays.ItemsSource
                    If SelectedItem.IsChecked Then
                        m_dblTotalSize += SelectedItem.XRay_BinBytes.Length
                        m_intSelectedItems += 1
                    End If
                Next
                If m_intSelectedItems > 0 Or lstXRays.Items.Count = 0 Then
                    .Content = "Röntgenfoto's"
                    .FontWeight = FontWeights.Normal
                    .Foreground = New SolidColorBrush(Colors.Black)
                Else
                    .Content = "Röntgenfoto's niet geselecteerd"
                    .FontWeight = FontWeights.Bold
                    .Foreground = New SolidColorBrush(Colors.Red)
                    m_strStatusBarAccesstext_Extra += " - " & .Content.ToString
                End If
            Else
                .Content = "Röntgenfoto's"
                .FontWeight = FontWeights.Normal
                .Foreground = New SolidColorBrush(Colors.Black)
            End If
        End With

        '*******************************FOTOS****************************
        m_intSelectedItems = 0
        ' Same check for photos; the counter is reset just before this block.
        With lblPhotos
            If (lstPhotos.ItemsSource IsNot Nothing) Then
                For Each SelectedItem As Request.Photo In Me.lstPhotos.ItemsSource
                    If SelectedItem.IsChecked Then
                        m_dblTotalSize += SelectedItem.Photo_BinBytes.Length
                        m_intSelectedItems += 1
                    End If
                Next
                If m_intSelectedItems > 0 Or lstPhotos.Items.Count = 0 Then
                    .Content = "Foto's"
                    .FontWeight = FontWeights.Normal
                    .Foreground = New SolidColorBrush(Colors.Black)
                Else
                    .Content = "Foto's niet geselecteerd"
                    .FontWeight = FontWeights.Bold
                    .Foreground = New SolidColorBrush(Colors.Red)
                    m_strStatusBarAccesstext_Extra += " - " & .Content.ToString
                End If
            Else
                .Content = "Foto's"
                .FontWeight = FontWeights.Normal
                .Foreground = New SolidColorBrush(Colors.Black)
            End If
        End With

        '*******************************BESTANDEN****************************
        m_intSelectedItems = 0
        ' Same check for extra documents, the last category appended to the suffix.
        With lblBestanden
            If (lstBestanden.ItemsSource IsNot Nothing) Then
                For Each SelectedItem As Request.Bestand In Me.lstBestanden.ItemsSource
                    If SelectedItem.IsChecked Then
                        m_dblTotalSize += SelectedItem.Bestand_BinBytes.Length
                        m_intSelectedItems += 1
                    End If
                Next
                If m_intSelectedItems > 0 Or lstBestanden.Items.Count = 0 Then
                    .Content = "Extra documenten"
                    .FontWeight = FontWeights.Normal
                    .Foreground = New SolidColorBrush(Colors.Black)
                Else
                    .Content = "Extra documenten niet geselecteerd"
                    .FontWeight = FontWeights.Bold
                    .Foreground = New SolidColorBrush(Colors.Red)
                    m_strStatusBarAccesstext_Extra += " - " & .Content.ToString
                End If
            Else
                .Content = "Extra documenten"
                .FontWeight = FontWeights.Normal
                .Foreground = New SolidColorBrush(Colors.Black)
            End If
        End With

        ' Rounding and then integer division by 1024 gives whole kilobytes, truncated. For
        ' example, 3,000,000 bytes becomes 2929 KB.
        m_dblTotalSize = Math.Round(m_dblTotalSize) \ (1024)
        ' Greater than 21999 means 22000 KB and up is flagged. For example, 22,528,000 bytes gives
        ' 22000 KB and shows in red, while 22,527,999 bytes gives 21999 KB and stays black.
        If m_dblTotalSize > _MAX_SIZE_KB - 1 Then
            With lblStatusBarFileSize
                .Content = String.Format("Grootte ingesloten bestanden meer dan 22000 kb: {0} kb", m_dblTotalSize.ToString)
                .FontWeight = FontWeights.Bold
                .Foreground = New SolidColorBrush(Colors.Red)
            End With
        Else
            With lblStatusBarFileSize
                .Content = String.Format("Grootte ingesloten bestanden: {0} kb", m_dblTotalSize.ToString)
                .FontWeight = FontWeights.Normal
                .Foreground = New SolidColorBrush(Colors.Black)
            End With
        End If

        ' Joins the base text last stored by the tab handler with the missing-category suffix
        ' built above. A checkbox click therefore reuses whatever base text was stored most
        ' recently.
        lblStatusBarAccesstext.Content = m_strStatusBarAccesstext & m_strStatusBarAccesstext_Extra
    End Sub

    Private Sub Reserve()
    End Sub


#End Region

End Class
