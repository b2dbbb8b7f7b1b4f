' Handles the request button by counting the checked treatments and their items whose UPT code is
' neither "WRK" nor empty, then deciding whether a treatment-history PDF is needed. When such
' items exist, it switches the progress bar to a fixed range and awaits NaarWord with the file
' name, path and count. Otherwise it deletes any existing PDF at that path and removes its entry
' from CurrentBestanden. Both branches then recompute the selected items and open the Vecozo
' website, with status labels and DoEvents calls updating the window between steps.
Imports System.Windows
Imports System.Windows.Media
Imports System.IO
Imports Microsoft.Web.WebView2.Core
Imports System.Windows.Threading
Imports MeldaVik.VecozoMachtigingen.Request


Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Async Sub BtnAanvragen_Click(sender As Object, e As RoutedEventArgs)
        m_lLastTabUsed = 0
        lblStatusBarAccesstext.Content = "Testen op behandelhistorie..."
        Await WaitingProgressBar_Show()
        Await Task.Delay(250)
        DoEvents()

        Dim UPTcount As Integer = 0
        Dim SelectedBehandelingCount As Integer = 0
        Dim HasBehandelhistorie As Boolean = False
        For Each Behandeling As Behandeling In CurrentBehandelingen
            If Behandeling.IsChecked = True Then
                SelectedBehandelingCount += 1
                For Each Item In Behandeling.BehandelingsItem
                    ' Only items of checked treatments are counted, and an item whose UPT is "WRK"
                    ' or empty adds nothing to the history count.
                    If Item.UPT <> "WRK" AndAlso Item.UPT <> "" Then
                        HasBehandelhistorie = True
                        UPTcount += 1
                    End If
                Next
            End If
        Next

        If UPTcount = 0 Then
            lblStatusBarFileSize.Content = "Behandelhistorie niet geselecteerd"
        Else

            lblStatusBarFileSize.Content = String.Format("Aantal UPT codes naar tabel: {0} / {1}", UPTcount.ToString, 0)
        End If
        lblStatusBarFileSize.FontWeight = FontWeights.Normal
        lblStatusBarFileSize.Foreground = New SolidColorBrush(Colors.Black)

        ' Both branches use this name and the Temp path built from it, so the cleanup branch
        ' targets the same file that NaarWord is given.
        Dim filename As String = "Behandelhistorie van BSN " & CurrentPatient.BSN.ToString & " " & CurrentPatient.LastName.ToString & " " & Format(CurrentPatient.Patient_ID, "(0#) ####-#") & " " & Format(CurrentPatient.GeboorteDatum, "dd/MM/yyyy") & ".pdf"
        Dim path As String = Replace(CurrentPatient.PdfPath, "MeldaVikLetters", "Temp") & "\" & filename
        Await Task.Delay(250)
        DoEvents()
        If HasBehandelhistorie = True Then
            WaitingProgressBar_Hide()
            WaitingProgressBar.Visibility = Visibility.Visible
            WaitingProgressBar.IsIndeterminate = False
            WaitingProgressBar.Width = "150"
            ' The range allows one step per checked treatment, one per history item, plus seven;
            ' for example, 2 checked treatments with 3 UPT items give a maximum of 12, and the
            ' value reaches 2 after the increment below.
            WaitingProgressBar.Maximum = SelectedBehandelingCount + UPTcount + 7
            WaitingProgressBar.Value = 1
            lblStatusBarAccesstext.Content = "Starten met openen van Word..."
            WaitingProgressBar.Value += 1
            DoEvents()

            Await Task.Delay(100)

            Await NaarWord(filename, path, UPTcount)

            lblStatusBarFileSize.Content = ""

            lblStatusBarAccesstext.Content = "Behandelhistorie sluiten..."
            DoEvents()

        Else
            Try
                If Dir(path) <> "" Then
                    File.Delete(path)
                End If
                ' The loop runs over a ToList snapshot because removing items from
                ' CurrentBestanden while enumerating it directly would throw.
                For Each OneFile In CurrentBestanden.ToList()
                    If OneFile.Bestand_URL_FullPath = path Then CurrentBestanden.Remove(OneFile)
                Next
            Catch ex As Exception
            End Try
        End If
        lblStatusBarFileSize.Content = ""
        lblStatusBarAccesstext.Content = "Grootte ingesloten bestanden bepalen..."
        DoEvents()
        WaitingProgressBar_Hide()
        DoEvents()

        ' The waiting bar is shown again for the size calculation and the website opening, which
        ' run whether or not a PDF was made.
        Await WaitingProgressBar_Show()
        CalculateSelectedItems()

        lblStatusBarAccesstext.Content = "Website Vecozo openen..."
        DoEvents()

        ShowWebsite_Aanvragen(False)
        WaitingProgressBar_Hide()

    End Sub

End Class
