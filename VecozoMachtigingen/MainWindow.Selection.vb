' Handles the window's selection events for treatment estimates and the attaching of files to an
' authorization request. When estimates are checked, BegrotingIsSelected_Changed copies the items
' of every checked estimate into VecozoMachtigingenModule.CurrentBegrotingItems, binds them to the
' selected-items grid and sets the labels, while ItemIsSelected_Changed only recounts the flagged
' items in that shared list. The estimate handler and the two combo-box handlers share one rule
' for the status bar and the request button: an applicant and a type must both be chosen (index
' above 0) before the button is enabled, and each branch ends in CalculateSelectedItems. The file
' buttons all funnel into AddFileName, which opens a dialog in a folder derived from the current
' path. It reads the chosen file into bytes and appends it to the module collection for X-rays,
' photos, letters or other files.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports Microsoft.Win32
Imports MeldaVik.VecozoMachtigingen.Request

Partial Public Class MainWindow
    Inherits System.Windows.Window


#Region "Request"


    ''' <summary>
    ''' Rebuilds the list of selected estimate items from scratch on every check change, so items of
    ''' an unchecked estimate simply drop out. Any exception is swallowed by the empty Catch, so a
    ''' failure part way leaves the grids and the status bar as far as they got.
    ''' </summary>
    Private Sub BegrotingIsSelected_Changed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try
            ' The grid is unbound before a new list replaces CurrentBegrotingItems, so it never
            ' shows a half-built list.
            With DataGridBegrotingen_Selected
                .AlternatingRowBackground = Brushes.AliceBlue
                .ItemsSource = Nothing
            End With


            ' Holds new copies, not the source items: edits made in the grid change these copies
            ' and leave the items in CurrentBegrotingen untouched.
            Dim lstBegrotingItem As New List(Of BegrotingItem)

            ' Counts the items flagged Machtiging; a count of zero drives the red, bold warning on
            ' the items label further down.
            Dim intMachtigingen As Integer = 0

            For Each objCurrentBegroting In VecozoMachtigingenModule.CurrentBegrotingen
                If objCurrentBegroting.IsChecked = True Then

                    For Each objCurrentBegrotingItem In objCurrentBegroting.BegrotingItem

                        ' A quantity of 0 is raised to 1 on the source item itself, before
                        ' copying, so the change also persists in CurrentBegrotingen. For example,
                        ' Aantal 0 becomes 1 and the copy also gets 1, while Aantal 3 stays 3.
                        If objCurrentBegrotingItem.Aantal = 0 Then objCurrentBegrotingItem.Aantal = 1

                        If objCurrentBegrotingItem.Machtiging Then intMachtigingen += 1

                        ' UPT is the only field transformed on the way, passing through
                        ' TariffCode2TrimmedExtendedCode; every other value is copied as it
                        ' stands.
                        lstBegrotingItem.Add(New BegrotingItem With {
                                             .TreatmentID = objCurrentBegrotingItem.TreatmentID,
                                             .Machtiging = objCurrentBegrotingItem.Machtiging,
                                             .UPT = TariffCode2TrimmedExtendedCode(objCurrentBegrotingItem.UPT),
                                             .Element = objCurrentBegrotingItem.Element,
                                             .IsWlz = objCurrentBegrotingItem.IsWlz,
                                             .Honorarium = objCurrentBegrotingItem.Honorarium,
                                             .Techniek = objCurrentBegrotingItem.Techniek,
                                             .Aantal = objCurrentBegrotingItem.Aantal,
                                             .TreatmentDate = objCurrentBegrotingItem.TreatmentDate,
                                             .AgbPraktijk = objCurrentBegrotingItem.AgbPraktijk,
                                             .AgbOperator = objCurrentBegrotingItem.AgbOperator,
                                             .EMail = objCurrentBegrotingItem.EMail,
                                             .Omschrijving = objCurrentBegrotingItem.Omschrijving})
                    Next
                End If
            Next

            ' Publishing the list in the module lets ItemIsSelected_Changed and the combo handlers
            ' read the same items that the grid shows.
            VecozoMachtigingenModule.CurrentBegrotingItems = lstBegrotingItem


            'Set optins

            If DataGridBegrotingen_Available.Items.Count Then
                ' Reached when the available-estimates grid has at least one row, because the
                ' Integer count is read as True when it is nonzero; the explanatory text then
                ' refers to items rather than estimates.
                DataGridBegrotingen_Available.Visibility = Visibility.Visible
                lblBegrotingen_Available.Visibility = Visibility.Visible
                lblBegrotingen_NotAvailable.Visibility = Visibility.Hidden
                txtBegrotingsItems_NotAvailable.Text = m_strBegrotingsItems_NotAvailable
            Else
                ' With no available estimates, both the grid and its label are hidden and the text
                ' explains that no estimate exists.
                DataGridBegrotingen_Available.Visibility = Visibility.Hidden
                lblBegrotingen_Available.Visibility = Visibility.Hidden
                lblBegrotingen_NotAvailable.Visibility = Visibility.Visible
                txtBegrotingsItems_NotAvailable.Text = m_strBegroting_NotAvailable
            End If

            ' Uses the same nonzero-count test on the freshly built list. For example, two checked
            ' estimates with 3 and 2 items give 5 rows and show the grid.
            If lstBegrotingItem.Count Then
                DataGridBegrotingen_Selected.Visibility = Visibility.Visible
                lblBegrotingsItems_Available.Visibility = Visibility.Visible

                ' At least one flagged item gives the normal black label; none gives the red, bold
                ' prompt, even when the list has rows.
                If intMachtigingen > 0 Then
                    lblBegrotingsItems_Available.Content = m_strBegrotingsItems_Available_Items_Selected
                    lblBegrotingsItems_Available.Foreground = New SolidColorBrush(Colors.Black)
                    lblBegrotingsItems_Available.FontWeight = FontWeights.Normal

                Else
                    lblBegrotingsItems_Available.Content = m_strBegrotingsItems_Available_Items_NoSelection
                    lblBegrotingsItems_Available.Foreground = New SolidColorBrush(Colors.Red)
                    lblBegrotingsItems_Available.FontWeight = FontWeights.Bold


                End If

                lblBegrotingsItems_NotAvailable.Visibility = Visibility.Hidden

            Else
                ' No checked estimate, or checked estimates without any items, hides the grid and
                ' shows the 'not available' label.
                DataGridBegrotingen_Selected.Visibility = Visibility.Hidden
                lblBegrotingsItems_Available.Visibility = Visibility.Hidden
                lblBegrotingsItems_NotAvailable.Visibility = Visibility.Visible
            End If

            'Set BindingSource

            With DataGridBegrotingen_Selected
                ' Binding happens only after CurrentBegrotingItems has been replaced, so the grid
                ' shows the new copies.
                .ItemsSource = VecozoMachtigingenModule.CurrentBegrotingItems
                ' Columns are styled by position, so indexes 0 to 8 must follow the grid's column
                ' order noted in the trailing comments. If fewer than nine columns exist,
                ' Columns.Item throws and the empty Catch skips the rest of the method, including
                ' the status bar update.
                .Columns.Item(0).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                .Columns.Item(0).CellStyle = TryFindResource("DataGridCellCenter")
                .Columns.Item(0).IsReadOnly = True   'TreatmentID

                .Columns.Item(1).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                ' Column 1 is not made read-only, unlike columns 0, 2, 7 and 8.
                .Columns.Item(1).CellStyle = TryFindResource("DataGridCellCenter")   'Machtiging

                .Columns.Item(2).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                .Columns.Item(2).CellStyle = TryFindResource("DataGridCellCenter")
                .Columns.Item(2).IsReadOnly = True 'UPT

                .Columns.Item(3).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                .Columns.Item(3).CellStyle = TryFindResource("DataGridCellCenter")

                .Columns.Item(4).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                .Columns.Item(4).CellStyle = TryFindResource("DataGridCellCenter")

                .Columns.Item(5).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                ' Columns 5 and 6 use the money cell style instead of the centered one.
                .Columns.Item(5).CellStyle = TryFindResource("DataGridCellMoney")

                .Columns.Item(6).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                .Columns.Item(6).CellStyle = TryFindResource("DataGridCellMoney")

                .Columns.Item(7).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                .Columns.Item(7).CellStyle = TryFindResource("DataGridCellCenter")
                .Columns.Item(7).IsReadOnly = True

                ' The last column is the only left-aligned one, and it is read-only.
                .Columns.Item(8).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                .Columns.Item(8).CellStyle = TryFindResource("DataGridCellLeft")
                .Columns.Item(8).IsReadOnly = True

            End With


            ' The status bar rule starts from the blocked state, with the button off and the text
            ' red and bold. Only a chosen applicant together with a chosen type switches the text
            ' to black and enables the button.
            btnAanvragen.IsEnabled = False

            lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Red)
            lblStatusBarAccesstext.FontWeight = FontWeights.Bold

            ' Index 0 of either combo counts as no choice. Applicant 0 gives 'choose the
            ' applicant', and applicant 2 with type 0 gives 'choose the type'. Applicant 2 with
            ' type 1 enables the button, with text that depends on whether any item rows exist.
            If cboAanvrager.SelectedIndex > 0 Then
                If cboType.SelectedIndex = 0 Then
                    ' In every branch m_strStatusBarAccesstext is set before
                    ' CalculateSelectedItems is called, so the new text is in place when that call
                    ' runs.
                    m_strStatusBarAccesstext = "Kies het type machtiging"
                    CalculateSelectedItems()
                Else
                    btnAanvragen.IsEnabled = True

                    lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Black)
                    lblStatusBarAccesstext.FontWeight = FontWeights.Normal

                    ' With items, the user is told to click the request button. With none, the
                    ' button still stays enabled and the text says an estimate may be chosen if
                    ' needed, so a request without items remains possible.
                    If VecozoMachtigingenModule.CurrentBegrotingItems.Count Then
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

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Recounts the flagged items in the shared list without rebuilding it, so only the label text
    ''' and colour change while the grid contents and status bar stay as they are. Errors are
    ''' swallowed.
    ''' </summary>
    Private Sub ItemIsSelected_Changed(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try

            Dim intMachtigingen As Integer = 0

            ' If CurrentBegrotingItems is still Nothing, the loop throws and the empty Catch
            ' leaves the label unchanged.
            For Each objCurrentBegrotingItems In VecozoMachtigingenModule.CurrentBegrotingItems
                If objCurrentBegrotingItems.Machtiging Then intMachtigingen += 1
            Next

            ' Follows the same label rule as BegrotingIsSelected_Changed. For example, 4 items
            ' with 1 flagged give the black label, and 4 items with none flagged give the red,
            ' bold one.
            If intMachtigingen > 0 Then
                lblBegrotingsItems_Available.Content = m_strBegrotingsItems_Available_Items_Selected
                lblBegrotingsItems_Available.Foreground = New SolidColorBrush(Colors.Black)
                lblBegrotingsItems_Available.FontWeight = FontWeights.Normal

            Else
                lblBegrotingsItems_Available.Content = m_strBegrotingsItems_Available_Items_NoSelection
                lblBegrotingsItems_Available.Foreground = New SolidColorBrush(Colors.Red)
                lblBegrotingsItems_Available.FontWeight = FontWeights.Bold
            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Applies the shared status-bar rule when the type changes, but only while
    ''' m_bShowCalculateSelectedItems is True; while it is False the change leaves the button and
    ''' status bar untouched. Unlike the estimate handlers there is no Try here, so an exception
    ''' propagates to the caller.
    ''' </summary>
    Private Sub CboType_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboType.SelectionChanged
        If m_bShowCalculateSelectedItems Then

            btnAanvragen.IsEnabled = False

            lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Red)
            lblStatusBarAccesstext.FontWeight = FontWeights.Bold

            If cboAanvrager.SelectedIndex > 0 Then
                If cboType.SelectedIndex = 0 Then
                    m_strStatusBarAccesstext = "Kies het type machtiging"
                    CalculateSelectedItems()
                Else
                    btnAanvragen.IsEnabled = True

                    lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Black)
                    lblStatusBarAccesstext.FontWeight = FontWeights.Normal

                    If VecozoMachtigingenModule.CurrentBegrotingItems.Count Then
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
        End If
    End Sub

    ''' <summary>
    ''' Runs the same gated status-bar rule as the type handler, then stores the chosen applicant in
    ''' VecozoMachtigingenModule.Aanvrager. The status update and CalculateSelectedItems run first,
    ''' so during that call Aanvrager still holds the previous applicant.
    ''' </summary>
    Private Sub CboAanvrager_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboAanvrager.SelectionChanged
        If m_bShowCalculateSelectedItems Then

            btnAanvragen.IsEnabled = False

            lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Red)
            lblStatusBarAccesstext.FontWeight = FontWeights.Bold

            If cboAanvrager.SelectedIndex > 0 Then
                If cboType.SelectedIndex = 0 Then
                    m_strStatusBarAccesstext = "Kies het type machtiging"
                    CalculateSelectedItems()
                Else
                    btnAanvragen.IsEnabled = True

                    lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Black)
                    lblStatusBarAccesstext.FontWeight = FontWeights.Normal

                    If VecozoMachtigingenModule.CurrentBegrotingItems.Count Then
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

            ' An empty applicant list skips the lookup and leaves Aanvrager as it was.
            If cboAanvrager.Items.Count > 0 Then
                Dim Id As Integer = GetCurrentTagAanvrager
                ' An Id of 0 from GetCurrentTagAanvrager clears the applicant instead of
                ' searching.
                If Id = 0 Then
                    VecozoMachtigingenModule.Aanvrager = Nothing
                    Return
                Else
                    ' Each item of lvwOperators.ItemsSource is cast to Behandelaar, and the first
                    ' one whose Id matches becomes the applicant. If none matches, the loop ends
                    ' and Aanvrager keeps its previous value.
                    For Each operator1 As Behandelaar In lvwOperators.ItemsSource
                        If operator1.Id = Id Then
                            VecozoMachtigingenModule.Aanvrager = operator1
                            Return
                        End If
                    Next
                End If
            End If
        End If

    End Sub

#End Region


#Region "Addfile"

    ''' <summary>
    ''' Each file button only picks a folder name. That name steers the dialog's start folder and
    ''' filter in AddFileName, and it also selects which module collection receives the file.
    ''' </summary>
    Private Sub BtnXRay_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim sInitialDirectory As String = "MeldaVikXRays"

        AddFileName(sInitialDirectory)

    End Sub

    Private Sub BtnLetter_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim sInitialDirectory As String = "MeldaVikLetters"

        AddFileName(sInitialDirectory)
    End Sub


    Private Sub BtnPhoto_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim sInitialDirectory As String = "MeldaVikPhotos"

        AddFileName(sInitialDirectory)

    End Sub

    ''' <summary>
    ''' The empty name is the 'other files' case: it strips the letters folder from the path and
    ''' falls to the Case Else branches, which allow all six extensions and prefer the patient's own
    ''' folder.
    ''' </summary>
    Private Sub BtnMisc_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim sInitialDirectory As String = ""

        AddFileName(sInitialDirectory)

    End Sub

    ''' <summary>
    ''' Runs the whole add flow: it sets the start folder and filter, shows the dialog, classifies
    ''' the chosen file by extension and skips it if it is already listed. Otherwise it reads the
    ''' file's bytes and appends it to the collection for sInitialDirectory, then refreshes totals
    ''' through CalculateSelectedItems. Exceptions are shown in a message box instead of being
    ''' swallowed.
    ''' </summary>
    Private Sub AddFileName(ByVal sInitialDirectory As String)

        Try
            Dim sPath = VecozoMachtigingenModule.GetCurrentPath
            ' The current path is expected to contain "MeldaVikLetters\", and the replacement
            ' drops that trailing backslash. For example "C:\Data\MeldaVikLetters\" becomes
            ' "C:\Data\MeldaVikXRays" for X-rays, and "C:\Data\" for the misc button, which passes
            ' an empty string. A path without that text is left as it is.
            sPath = Replace(sPath, "MeldaVikLetters\", sInitialDirectory)
            ' The filter depends on the folder name only: images for X-rays and photos, documents
            ' for letters, and all six extensions otherwise.
            Dim sFilter As String = Nothing
            Select Case sInitialDirectory
                Case "MeldaVikXRays", "MeldaVikPhotos"
                    sFilter = "Foto bestanden (.TIFF; .JPG; .PNG;)|*.TIFF; *.JPG; *.PNG;)"
                Case "MeldaVikLetters"
                    sFilter = "Alle brieven en Pdf (.DOC; .DOCX; .PDF;)|*.DOC; *.DOCX; *.PDF;)"
                Case Else
                    sFilter = "Alle bestanden (.DOC; .DOCX; .PDF; .TIFF; .JPG; .PNG;)|*.DOC; *.DOCX; *.PDF; *.TIFF; *.JPG; *.PNG;)"
                    ' The dialog opens in the patient-number folder only if that folder exists;
                    ' otherwise it opens at sPath.
                    If Dir(VecozoMachtigingenModule.GetCurrentPath & "\" & "0", vbDirectory) <> "" Then
                        If Dir(VecozoMachtigingenModule.GetCurrentPath & "\" & VecozoMachtigingenModule.CurrentPatient.PatientNr, vbDirectory) <> "" Then
                            ' The folder used is GetCurrentPath followed directly by the patient
                            ' number and a trailing backslash.
                            sPath = VecozoMachtigingenModule.GetCurrentPath & VecozoMachtigingenModule.CurrentPatient.PatientNr & "\"
                        End If
                    Else
                        If Dir(VecozoMachtigingenModule.GetCurrentPath & "\" & VecozoMachtigingenModule.CurrentPatient.PatientNr, vbDirectory) <> "" Then
                            sPath = VecozoMachtigingenModule.GetCurrentPath & VecozoMachtigingenModule.CurrentPatient.PatientNr & "\"
                        End If
                    End If
            End Select

            ' CheckFileExists and CheckPathExists make the dialog reject a typed name that does
            ' not exist, so a confirmed FileName points to a file that existed at that moment.
            Dim dlg As OpenFileDialog = New OpenFileDialog With {
                .Filter = sFilter,
                .InitialDirectory = sPath,
                .CheckFileExists = True,
                .CheckPathExists = True
            }

            ' ShowDialog returns a nullable Boolean, and only True (OK) enters the block. Cancel
            ' or no result skips everything, including the CalculateSelectedItems call.
            If dlg.ShowDialog() Then

                Dim sFileName As String = dlg.FileName
                ' SafeFileName is the name without its folder and becomes the entry's display name
                ' and URL, while FileName is the full path used for the duplicate checks.
                Dim sShortName As String = dlg.SafeFileName
                Dim bAddFile As Boolean = False
                Dim sURLImage As String = String.Empty

                ' Only the extension decides the type, so a name like "scan.pdf.jpg" gets an
                ' image preview.
                Dim sExtension As String = IO.Path.GetExtension(sShortName).ToUpper
                ' The comparison is on the upper-cased extension, so 'Brief.docx' and 'BRIEF.DOCX'
                ' both match. Any extension outside the six listed, such as .JPEG or .TIF, leaves
                ' bAddFile False and nothing is added.
                If sExtension = ".DOC" Or sExtension = ".DOCX" Then
                    bAddFile = True
                    ' Documents get an icon from the application's resources, chosen by type, with
                    ' the size suffix held in m_strExtraLargeImageSource.
                    sURLImage = "/VecozoMachtigingen;component/Images/Word_365_" + m_strExtraLargeImageSource + ".png"
                ElseIf sExtension = ".PDF" Then
                    bAddFile = True
                    sURLImage = "/VecozoMachtigingen;component/Images/PDF_" + m_strExtraLargeImageSource + ".png"
                ElseIf sExtension = ".TIFF" Or sExtension = ".JPG" Or sExtension = ".PNG" Then
                    bAddFile = True
                    ' For images, the preview source is the file itself.
                    sURLImage = sFileName
                Else
                    bAddFile = False
                End If

                Dim lstBestand As ObservableCollection(Of Bestand)
                Dim lstLetter As ObservableCollection(Of Letter)
                Dim lstPhoto As ObservableCollection(Of Photo)
                Dim lstXRay As ObservableCollection(Of XRay)

                ' The target list depends on the button pressed, not on the file type; the filter
                ' only narrows what the dialog lists.
                Select Case sInitialDirectory
                    Case "MeldaVikXRays"
                        lstXRay = VecozoMachtigingenModule.CurrentXRays

                        ' A file counts as a duplicate when its full path equals one already in
                        ' the list. A duplicate is skipped without any message.
                        For Each X As XRay In lstXRay
                            If X.XRay_URL_FullPath = sFileName Then
                                bAddFile = False
                                Exit For
                            End If
                        Next
                        If bAddFile Then
                            ' ReadFileBytes returning Nothing is the failure case: a message box
                            ' is shown and the list is left unchanged.
                            Dim imageData As Byte() = VecozoMachtigingenModule.ReadFileBytes(sFileName)
                            If imageData Is Nothing Then
                                MsgBox("Het bestand :" & System.Environment.NewLine & System.Environment.NewLine &
                                       $"{sFileName}" & System.Environment.NewLine & System.Environment.NewLine &
                                       "is al opgenomen in een lijst.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
                            Else
                                ' New entries start checked and use the short name as both URL and
                                ' description. X-rays store no preview path, unlike letters and
                                ' other files, and XRay_ID is 1 for every entry added here.
                                lstXRay.Add(New XRay With {
                                              .IsChecked = True,
                                              .Patient_ID = VecozoMachtigingenModule.CurrentPatient.Patient_ID,
                                              .XRay_URL = sShortName,
                                              .XRay_URL_FullPath = sFileName,
                                              .XRay_Description = sShortName,
                                              .XRay_BinBytes = imageData,
                                              .XRay_ID = 1
                                              })

                                ' Count is at least 1 after Add, so the list box is always rebound
                                ' to the module collection. Because it is an ObservableCollection,
                                ' it then reports later additions itself.
                                If lstXRay.Count Then lstXRays.ItemsSource = lstXRay
                            End If
                        End If
                    Case "MeldaVikPhotos"
                        ' Photos follow the same steps as X-rays: duplicate check by full path,
                        ' byte read, append, and rebinding of lstPhotos.
                        lstPhoto = VecozoMachtigingenModule.CurrentPhotos

                        For Each X As Photo In lstPhoto
                            If X.Photo_URL_FullPath = sFileName Then
                                bAddFile = False
                                Exit For
                            End If
                        Next
                        If bAddFile Then
                            Dim imageData As Byte() = VecozoMachtigingenModule.ReadFileBytes(sFileName)
                            If imageData Is Nothing Then
                                MsgBox("Het bestand :" & System.Environment.NewLine & System.Environment.NewLine &
                                       $"{sFileName}" & System.Environment.NewLine & System.Environment.NewLine &
                                       "is al opgenomen in een lijst.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
                            Else
                                lstPhoto.Add(New Photo With {
                                                          .IsChecked = True,
                                                          .Patient_ID = VecozoMachtigingenModule.CurrentPatient.Patient_ID,
                                                          .Photo_URL = sShortName,
                                                          .Photo_URL_FullPath = sFileName,
                                                          .Photo_Description = sShortName,
                                                          .Photo_BinBytes = imageData,
                                                          .Photo_ID = 1})

                                If lstPhoto.Count Then lstPhotos.ItemsSource = lstPhoto
                            End If
                        End If


                    Case "MeldaVikLetters"

                        ' Letters also keep sURLImage, so Word and PDF letters show their icon,
                        ' while image letters show their own file.
                        lstLetter = VecozoMachtigingenModule.CurrentLetters

                        For Each X As Letter In lstLetter
                            If X.Letter_URL_FullPath = sFileName Then
                                bAddFile = False
                                Exit For
                            End If
                        Next
                        If bAddFile Then
                            Dim imageData As Byte() = VecozoMachtigingenModule.ReadFileBytes(sFileName)
                            If imageData Is Nothing Then
                                MsgBox("Het bestand :" & System.Environment.NewLine & System.Environment.NewLine &
                                       $"{sFileName}" & System.Environment.NewLine & System.Environment.NewLine &
                                       "is al opgenomen in een lijst.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
                            Else

                                lstLetter.Add(New Letter With {
                                              .IsChecked = True,
                                              .Patient_ID = VecozoMachtigingenModule.CurrentPatient.Patient_ID,
                                              .Letter_URL = sShortName,
                                              .Letter_URL_FullPath = sFileName,
                                              .Letter_URL_ImagePath = sURLImage,
                                              .Letter_BinBytes = imageData,
                                              .Letter_ID = 1
                                              })

                                If lstLetter.Count Then lstBrieven.ItemsSource = lstLetter
                            End If
                        End If
                    Case Else

                        ' Files from the misc button go to CurrentBestanden, and so does any
                        ' folder name not matched above; this collection also stores the preview
                        ' path.
                        lstBestand = VecozoMachtigingenModule.CurrentBestanden

                        For Each X As Bestand In lstBestand
                            If X.Bestand_URL_FullPath = sFileName Then
                                bAddFile = False
                                Exit For
                            End If
                        Next

                        If bAddFile Then
                            Dim imageData As Byte() = VecozoMachtigingenModule.ReadFileBytes(sFileName)
                            If imageData Is Nothing Then
                                MsgBox("Het bestand :" & System.Environment.NewLine & System.Environment.NewLine &
                                       $"{sFileName}" & System.Environment.NewLine & System.Environment.NewLine &
                                       "is al opgenomen in een lijst.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
                            Else
                                lstBestand.Add(New Bestand With {
                                              .IsChecked = True,
                                              .Patient_ID = VecozoMachtigingenModule.CurrentPatient.Patient_ID,
                                              .Bestand_URL = sShortName,
                                              .Bestand_URL_FullPath = sFileName,
                                              .Bestand_URL_ImagePath = sURLImage,
                                              .Bestand_BinBytes = imageData,
                                              .Bestand_ID = 1
                                              })

                                If lstBestand.Count Then lstBestanden.ItemsSource = lstBestand
                            End If

                        End If
                End Select

                ' Runs after every confirmed dialog, even when the file was a duplicate,
                ' unsupported or unreadable, so totals are recomputed in all of those cases.
                CalculateSelectedItems()
            End If

        Catch ex As Exception
            ' Any exception that reaches this method, including one from the dialog or from
            ' building the paths, is shown here with its message rather than ignored.
            MsgBox("addFileName fout:" & System.Environment.NewLine & System.Environment.NewLine & ex.Message, vbInformation + vbMsgBoxSetForeground, "MeldaVik")
        End Try

    End Sub


#End Region


End Class
