' Builds a Word document through Office interop from the checked entries in CurrentBehandelingen,
' saves it as a PDF at strFilename and adds that PDF to CurrentBestanden. The layout is a one-cell
' title table holding m_strHeaderHistorie, then, for each checked treatment, a two-by-two date and
' operator table followed by a five-column item table with one row per item whose UPT is neither
' "WRK" nor empty. Every table is sized to a 19 cm content width on an A4 page with 1 cm margins,
' and the last column takes whatever width the auto-fitted columns leave. Progress is reported
' through lblStatusBarAccesstext, lblStatusBarFileSize and WaitingProgressBar as each stage runs.
' The function returns the PDF path on success, and an empty string when the Word version is
' rejected or any step throws.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports MeldaVik.VecozoMachtigingen
Imports System.Windows.Data

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Naar Word"

    ''' <summary>
    ''' strSafeFileName is only stored as the display name of the new Bestand entry, while
    ''' strFilename is the full path used to write, read back and match the PDF. iUPTCounter comes
    ''' in as the expected number of UPT rows and is used only for the progress text. All Word work
    ''' runs before the single Await at the end.
    ''' </summary>
    Private Async Function NaarWord(strSafeFileName As String, strFilename As String, iUPTCounter As Integer) As Task(Of String)
        Try
            Dim strStatus As String = String.Empty
            ' strHeader starts as the document title and is then reused as scratch text for every
            ' cell written below.
            Dim strHeader As String = m_strHeaderHistorie
            Dim iRow As Integer = 0
            Dim iMaxLength As Integer = 0
            Dim cvsHistorie As New CollectionViewSource
            Dim iColumn As Integer = 0
            Dim iNewTableWidth As Single = 0.0
            Dim iColumnWidth As Single = 0.0
            strStatus = "Starten met openen van Word..."
            lblStatusBarAccesstext.Content = strStatus
            WaitingProgressBar.Value += 1
            DoEvents()

            Dim oWordApplication As New Microsoft.Office.Interop.Word.Application
            ' Val reads the leading number of the version string, so a version such as "16.0"
            ' gives 16 and passes the check. Values below 9 stop the export before any document is
            ' created.
            Dim strVersion As String = oWordApplication.Version
            If Val(strVersion) < 9 Then
                strStatus = "Versie " & strVersion & " is geen geldige WORD versie"
                MessageBox.Show(strStatus, "MeldaVik", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
                ' Returning inside the Try still runs the Finally block, so the status bar is set
                ' to "Gereed" on this path too.
                Return ""
            End If

            ' Screen updating is turned off while the many per-cell formatting calls below run.
            oWordApplication.ScreenUpdating = False
            oWordApplication.Documents.Add()
            ' The new document becomes the active document, and that reference is used for all
            ' further edits.
            Dim oDocument As Microsoft.Office.Interop.Word.Document = oWordApplication.ActiveDocument

            With oDocument.PageSetup
                .PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperA4
                ' Word measures page setup in points and there are 72 points per inch and 2.54 cm
                ' per inch, so 72 / 2.54 ≈ 28.35 points, which is a 1 cm margin on every side.
                .LeftMargin = 72 / 2.54
                .TopMargin = 72 / 2.54
                .RightMargin = 72 / 2.54
                .BottomMargin = 72 / 2.54
                .Orientation = Microsoft.Office.Interop.Word.WdOrientation.wdOrientPortrait
            End With
            ' Removes the spacing around the document's only paragraph, where the title table is
            ' inserted next.
            oDocument.Paragraphs(oDocument.Paragraphs.Count).SpaceBefore = 0
            oDocument.Paragraphs(oDocument.Paragraphs.Count).SpaceAfter = 0

            ' 19 cm is the A4 width of 21 cm minus the two 1 cm margins, giving ≈ 538.6 points.
            ' Every table's final column is sized against this value.
            iNewTableWidth = 19 * 72 / 2.54
            If iNewTableWidth < 0 Then iNewTableWidth = 0

            iRow = iMaxLength

            '#Rij metBehandelaar
            strStatus = "Opmaken Word tabel..."
            lblStatusBarAccesstext.Content = strStatus
            WaitingProgressBar.Value += 1
            DoEvents()

            With oDocument.Paragraphs(oDocument.Paragraphs.Count)
                .SpaceBefore = 0
                .SpaceAfter = 6
            End With
            Dim tblHeader As Microsoft.Office.Interop.Word.Table
            ' Inserts a 1 by 1 title table at the current selection, which is still at the start
            ' of the new document.
            tblHeader = oDocument.Tables.Add(oWordApplication.Selection.Range, 1, 1, Microsoft.Office.Interop.Word.WdDefaultTableBehavior.wdWord9TableBehavior, Microsoft.Office.Interop.Word.WdAutoFitBehavior.wdAutoFitContent)
            ' AutoFormat applies the table style held in m_objTableFormat, without borders and
            ' with font, colour and auto-fit. This title table also takes the first-column
            ' styling, which the other tables leave out.
            tblHeader.AutoFormat(CDbl(m_objTableFormat), False, , True, True, , , True, , True)

            ' A heading-format row is repeated by Word at the top of each page when its table
            ' spans pages.
            tblHeader.Rows(1).HeadingFormat = True

            iColumn = 0
            tblHeader.Cell(1, 1).Range.Font.Size = 8
            tblHeader.Cell(1, 1).Range.Font.Italic = 0
            tblHeader.Cell(1, 1).Range.Font.Bold = True
            tblHeader.Cell(1, 1).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
            tblHeader.Cell(1, 1).Range.FitTextWidth = True
            tblHeader.Cell(1, 1).Range.Text = strHeader
            iColumnWidth = tblHeader.Columns(1).Width
            ' The single column is stretched to the full 19 cm, so the title spans the whole
            ' content width regardless of the auto-fitted width read just before.
            tblHeader.Columns(1).Width = iNewTableWidth

            ' iUPTTotal keeps the expected total for the "done / total" display. iUPTCounter is
            ' reused as the running count from 0.
            Dim iUPTTotal As Integer = iUPTCounter
            iUPTCounter = 0
            ' Only treatments with IsChecked set produce tables. If none are checked, the PDF
            ' holds just the title table.
            For Each rBehandeling As Request.Behandeling In CurrentBehandelingen
                If rBehandeling.IsChecked Then

                    '# Toevoegen aan tabel BEHANDELING
                    With oDocument.Paragraphs(oDocument.Paragraphs.Count)
                        .SpaceBefore = 0
                        .SpaceAfter = 0
                        ' Shrinking the trailing paragraph to 1-point text with no spacing makes
                        ' the separator between consecutive tables almost invisible.
                        .Range.Font.Size = 1
                    End With
                    oDocument.Paragraphs.Add()
                    ' Adding a paragraph and moving the selection to the end of the story places
                    ' the next table after everything written so far, not inside the previous
                    ' table.
                    oWordApplication.Selection.Move(Microsoft.Office.Interop.Word.WdUnits.wdStory)

                    Dim tblBehandeling As Microsoft.Office.Interop.Word.Table
                    ' This two by two table has labels in the first row and the treatment's values
                    ' in the second.
                    tblBehandeling = oDocument.Tables.Add(oWordApplication.Selection.Range, 2, 2, Microsoft.Office.Interop.Word.WdDefaultTableBehavior.wdWord9TableBehavior, Microsoft.Office.Interop.Word.WdAutoFitBehavior.wdAutoFitContent)
                    tblBehandeling.AutoFormat(CDbl(m_objTableFormat), False, , True, True, , , False, , True)

                    tblBehandeling.Rows(1).HeadingFormat = True

                    iColumn = 0

                    'kolom 1
                    strHeader = "Behandeldatum"
                    tblBehandeling.Cell(1, 1).Range.Font.Size = 8
                    tblBehandeling.Cell(1, 1).Range.Font.Bold = 0
                    tblBehandeling.Cell(1, 1).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                    tblBehandeling.Cell(1, 1).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                    tblBehandeling.Cell(1, 1).Range.Font.ColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdGray50
                    tblBehandeling.Cell(1, 1).Range.FitTextWidth = True
                    tblBehandeling.Cell(1, 1).Range.Text = strHeader
                    ' The treatment date is written in day, month, four-digit year order, the same
                    ' format used in the status messages below.
                    strHeader = Format(rBehandeling.TreatmentDate, "dd/MM/yyyy")
                    tblBehandeling.Cell(2, 1).Range.Font.Size = 10
                    tblBehandeling.Cell(2, 1).Range.Font.Bold = 0
                    tblBehandeling.Cell(2, 1).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                    tblBehandeling.Cell(2, 1).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                    tblBehandeling.Cell(2, 1).Range.Text = strHeader

                    'kolom 2
                    iColumn = 1
                    strHeader = "Behandelaar"
                    tblBehandeling.Cell(1, 2).Range.Font.Size = 8
                    tblBehandeling.Cell(1, 2).Range.Font.Bold = 0
                    tblBehandeling.Cell(1, 2).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                    tblBehandeling.Cell(1, 2).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphLeft
                    tblBehandeling.Cell(1, 2).Range.Font.ColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdGray50
                    tblBehandeling.Cell(1, 2).Range.FitTextWidth = True
                    tblBehandeling.Cell(1, 2).Range.Text = strHeader
                    strHeader = rBehandeling.Operator_LastName
                    tblBehandeling.Cell(2, 2).Range.Font.Size = 10
                    tblBehandeling.Cell(2, 2).Range.Font.Bold = 0
                    tblBehandeling.Cell(2, 2).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                    tblBehandeling.Cell(2, 2).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphLeft
                    tblBehandeling.Cell(2, 2).Range.Text = strHeader
                    ' Column 1 is fitted to the date and column 2 receives the remaining width.
                    ' For example, a 70-point date column leaves 538.6 − 70 = 468.6 points for the
                    ' operator.
                    tblBehandeling.Columns(1).AutoFit()
                    iColumnWidth = tblBehandeling.Columns(1).Width
                    ' When the first column already fills or exceeds the 19 cm width, column 2 is
                    ' auto-fitted instead, so it is never given a zero or negative width.
                    If iNewTableWidth - iColumnWidth > 0 Then
                        tblBehandeling.Columns(2).Width = iNewTableWidth - iColumnWidth
                    Else
                        tblBehandeling.Columns(2).AutoFit()
                    End If

                    ' Only the local reference to this table is released. The table itself stays
                    ' in the document.
                    tblBehandeling = Nothing

                    '# Toevoegen aan tabel BEHANDELINGSITEMS
                    Dim iCountUPTs As Integer = 0
                    ' This count must use the same filter as the fill loop below, because the
                    ' table is created with exactly that many data rows. For example, items with
                    ' UPT "A", "WRK", "" and "B" give 2, so a 3-row table, and the fill loop
                    ' writes rows 2 and 3.
                    For Each rBehandelingsItems As Request.BehandelingsItem In rBehandeling.BehandelingsItem
                        If rBehandelingsItems.UPT <> "WRK" AndAlso rBehandelingsItems.UPT <> "" Then
                            iCountUPTs += 1
                        End If
                    Next

                    With oDocument.Paragraphs(oDocument.Paragraphs.Count)
                        .SpaceBefore = 0
                        .SpaceAfter = 0
                        .Range.Font.Size = 1
                    End With
                    oDocument.Paragraphs.Add()
                    oWordApplication.Selection.Move(Microsoft.Office.Interop.Word.WdUnits.wdStory)

                    Dim tblBehandelingsItems As Microsoft.Office.Interop.Word.Table
                    ' The table gets one header row plus one row per counted item. When no item
                    ' qualifies, it is created with the header row only.
                    tblBehandelingsItems = oDocument.Tables.Add(oWordApplication.Selection.Range, iCountUPTs + 1, 5, Microsoft.Office.Interop.Word.WdDefaultTableBehavior.wdWord9TableBehavior, Microsoft.Office.Interop.Word.WdAutoFitBehavior.wdAutoFitContent)
                    strStatus = "Opmaken Word tabel met behandeling op " & Format(rBehandeling.TreatmentDate, "dd/MM/yyyy") & "..."
                    lblStatusBarAccesstext.Content = strStatus
                    WaitingProgressBar.Value += 1
                    DoEvents()

                    ' iRow is the row cursor for this table. It is set to 1 for the header and
                    ' advanced once per written item.
                    iRow = 0
                    With tblBehandelingsItems
                        .AutoFormat(CDbl(m_objTableFormat), False, , True, True, , , False, , True)

                        .Rows(1).HeadingFormat = True

                        iRow += 1
                        iColumn = 1

                        'kolom 1
                        .Cell(iRow, iColumn).Range.Font.Size = 8
                        .Cell(iRow, iColumn).Range.Font.Bold = 0
                        .Cell(iRow, iColumn).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                        .Cell(iRow, iColumn).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                        .Cell(iRow, iColumn).Range.Font.ColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdGray50
                        .Cell(iRow, iColumn).Range.FitTextWidth = True
                        .Cell(iRow, iColumn).Range.Text = "Behandeldatum"

                        'kolom 2
                        iColumn += 1
                        strHeader = "Aantal"
                        .Cell(iRow, iColumn).Range.Font.Size = 8
                        .Cell(iRow, iColumn).Range.Font.Bold = 0
                        .Cell(iRow, iColumn).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                        .Cell(iRow, iColumn).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                        .Cell(iRow, iColumn).Range.Font.ColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdGray50
                        .Cell(iRow, iColumn).Range.FitTextWidth = True
                        .Cell(iRow, iColumn).Range.Text = strHeader

                        'kolom 3
                        iColumn += 1
                        strHeader = "Element"
                        .Cell(iRow, iColumn).Range.Font.Size = 8
                        .Cell(iRow, iColumn).Range.Font.Bold = 0
                        .Cell(iRow, iColumn).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                        .Cell(iRow, iColumn).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                        .Cell(iRow, iColumn).Range.Font.ColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdGray50
                        .Cell(iRow, iColumn).Range.FitTextWidth = True
                        .Cell(iRow, iColumn).Range.Text = strHeader

                        'kolom 4
                        iColumn += 1
                        strHeader = "UPT"
                        .Cell(iRow, iColumn).Range.Font.Size = 8
                        .Cell(iRow, iColumn).Range.Font.Bold = 0
                        .Cell(iRow, iColumn).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                        .Cell(iRow, iColumn).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                        .Cell(iRow, iColumn).Range.Font.ColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdGray50
                        .Cell(iRow, iColumn).Range.FitTextWidth = True
                        .Cell(iRow, iColumn).Range.Text = strHeader

                        'kolom 5
                        iColumn += 1
                        strHeader = "Omschrijving"
                        .Cell(iRow, iColumn).Range.Font.Size = 8
                        .Cell(iRow, iColumn).Range.Font.Bold = 0
                        .Cell(iRow, iColumn).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                        .Cell(iRow, iColumn).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphLeft
                        .Cell(iRow, iColumn).Range.Font.ColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdGray50
                        .Cell(iRow, iColumn).Range.FitTextWidth = True
                        .Cell(iRow, iColumn).Range.Text = strHeader

                        ' Columns 1 to 4 are auto-fitted against their header text, and their
                        ' total width decides how much of the 19 cm is left for the description
                        ' column.
                        .Columns(1).AutoFit()
                        .Columns(2).AutoFit()
                        .Columns(3).AutoFit()
                        .Columns(4).AutoFit()
                        ' For example, fitted widths of 60, 40, 50 and 45 points sum to 195,
                        ' leaving 538.6 − 195 = 343.6 points for column 5. If the sum reaches
                        ' 538.6 or more, column 5 is auto-fitted instead.
                        iColumnWidth = .Columns(1).Width + .Columns(2).Width + .Columns(3).Width + .Columns(4).Width
                        If iNewTableWidth - iColumnWidth > 0 Then
                            .Columns(5).Width = iNewTableWidth - iColumnWidth
                        Else
                            .Columns(5).AutoFit()
                        End If

                        ' Column 1 was auto-fitted while it held "Behandeldatum", so after this
                        ' cell is emptied the column keeps the width measured for that text.
                        .Cell(iRow, 1).Range.Text = ""
                    End With


                    '# Toevoegen aan tabel BEHANDELINGSITEM
                    'bereken totale tabel breedtes
                    For Each rBehandelingsItems As Request.BehandelingsItem In rBehandeling.BehandelingsItem
                        ' Same filter as the counting loop above, so the rows written here line up
                        ' one-to-one with the rows the table was created with.
                        If rBehandelingsItems.UPT <> "WRK" AndAlso rBehandelingsItems.UPT <> "" Then
                            If rBehandelingsItems.Aantal = 0 Then
                                ' A zero quantity is replaced by 1 on the item object itself, so
                                ' the change remains in CurrentBehandelingen after the export.
                                rBehandelingsItems.Aantal = 1
                            End If
                            strStatus = "Opmaken Word tabel met behandeling op " & Format(rBehandeling.TreatmentDate, "dd/MM/yyyy") & " met UPT - " & rBehandelingsItems.UPT & "..."
                            iUPTCounter += 1
                            ' Shows the running count against the caller's expected total. For
                            ' example, "3 / 12" after the third row of the whole export, counted
                            ' across all treatments.
                            lblStatusBarFileSize.Content = $"Aantal UPT codes naar tabel: {iUPTCounter.ToString} / {iUPTTotal.ToString}"
                            lblStatusBarAccesstext.Content = strStatus
                            WaitingProgressBar.Value += 1
                            DoEvents()

                            With tblBehandelingsItems
                                iRow += 1
                                iColumn = 1

                                'kolom 1
                                .Cell(iRow, iColumn).Range.Font.Size = 8
                                .Cell(iRow, iColumn).Range.Font.Bold = 0
                                .Cell(iRow, iColumn).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                                .Cell(iRow, iColumn).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                                .Cell(iRow, iColumn).Range.Font.ColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdGray50
                                .Cell(iRow, iColumn).Range.FitTextWidth = True
                                .Cell(iRow, iColumn).Range.Text = "Behandeldatum"

                                'kolom 2
                                iColumn += 1
                                ' Columns 2 to 5 take the item's quantity, element, UPT code and
                                ' description in 10-point text. Column 1 follows the header
                                ' pattern and is emptied again after fitting.
                                strHeader = rBehandelingsItems.Aantal.ToString
                                .Cell(iRow, iColumn).Range.Font.Size = 10
                                .Cell(iRow, iColumn).Range.Font.Bold = 0
                                .Cell(iRow, iColumn).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                                .Cell(iRow, iColumn).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                                .Cell(iRow, iColumn).Range.Text = strHeader

                                'kolom 3
                                iColumn += 1
                                strHeader = rBehandelingsItems.Element.ToString
                                .Cell(iRow, iColumn).Range.Font.Size = 10
                                .Cell(iRow, iColumn).Range.Font.Bold = 0
                                .Cell(iRow, iColumn).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                                .Cell(iRow, iColumn).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                                .Cell(iRow, iColumn).Range.Text = strHeader

                                'kolom 4
                                iColumn += 1
                                strHeader = rBehandelingsItems.UPT
                                .Cell(iRow, iColumn).Range.Font.Size = 10
                                .Cell(iRow, iColumn).Range.Font.Bold = 0
                                .Cell(iRow, iColumn).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                                .Cell(iRow, iColumn).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                                .Cell(iRow, iColumn).Range.Text = strHeader

                                'kolom 5
                                iColumn += 1
                                strHeader = rBehandelingsItems.Omschrijving

                                .Cell(iRow, iColumn).Range.Font.Size = 10
                                .Cell(iRow, iColumn).Range.Font.Bold = 0
                                .Cell(iRow, iColumn).Range.Orientation = Microsoft.Office.Interop.Word.WdTextOrientation.wdTextOrientationHorizontal
                                .Cell(iRow, iColumn).Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphLeft
                                .Cell(iRow, iColumn).Range.Text = strHeader

                                .Columns(1).AutoFit()
                                .Columns(2).AutoFit()
                                .Columns(3).AutoFit()
                                .Columns(4).AutoFit()
                                ' Widths are fitted and recalculated after each added row, so the
                                ' description column keeps filling the remaining width as longer
                                ' values arrive.
                                iColumnWidth = .Columns(1).Width + .Columns(2).Width + .Columns(3).Width + .Columns(4).Width
                                If iNewTableWidth - iColumnWidth > 0 Then
                                    .Columns(5).Width = iNewTableWidth - iColumnWidth
                                Else
                                    .Columns(5).AutoFit()
                                End If
                                ' As in the header row, column 1 was fitted while holding the
                                ' label and is then left empty.
                                .Cell(iRow, 1).Range.Text = ""
                            End With
                        End If
                    Next
                End If
            Next

            ' Dir returns a non-empty name when the file exists, and that file is deleted before
            ' the PDF is written to the same path.
            If Dir(strFilename) <> "" Then
                IO.File.Delete(strFilename)
            End If
            strStatus = "Pdf opslaan..."
            lblStatusBarAccesstext.Content = strStatus
            WaitingProgressBar.Value += 1
            DoEvents()
            ' Missing.Value is passed below for the optional Quit arguments that are left
            ' unspecified.
            Dim oMissing As Object = System.Reflection.Missing.Value
            Dim oFileName As Object = strFilename
            Dim oFileFormat As Object = Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatPDF
            ' SaveAs2 with the PDF format writes the document as a PDF at strFilename, without
            ' saving a .docx alongside it.
            oDocument.SaveAs2(oFileName, oFileFormat)
            oDocument = Nothing

            ' Word is quit after the save, and the local references are cleared so the interop
            ' objects can be released.
            oWordApplication.Quit(oMissing, oMissing, oMissing)
            oWordApplication = Nothing
            strStatus = "Pdf opslaan... gereed"
            lblStatusBarAccesstext.Content = strStatus
            WaitingProgressBar.Value += 1
            DoEvents()

            ' Every running process named WINWORD is ended, not only the instance created above,
            ' and each one ended adds a progress step.
            Dim oProcesses() As Process = System.Diagnostics.Process.GetProcesses()
            For Each oProcess As Process In oProcesses
                If oProcess.ProcessName = "WINWORD" Then
                    oProcess.Kill()
                    strStatus = "Word sluiten..."
                    lblStatusBarAccesstext.Content = strStatus
                    WaitingProgressBar.Value += 1
                    DoEvents()
                End If
            Next

            ' The PDF is added only when no existing Bestand already has the same full path. If
            ' one does, the list is left unchanged and the path is still returned.
            Dim bAddFile As Boolean = True
            For Each rBestand As Request.Bestand In CurrentBestanden
                If rBestand.Bestand_URL_FullPath = strFilename Then
                    bAddFile = False
                    Exit For
                End If
            Next
            If bAddFile Then
                strStatus = "Pdf tonen..."
                lblStatusBarAccesstext.Content = strStatus
                WaitingProgressBar.Value += 1
                DoEvents()
                Dim bin As Byte()
                Try
                    ' The PDF bytes are read back from disk so that the new Bestand entry carries
                    ' the file's content in Bestand_BinBytes.
                    bin = ReadFileBytes(strFilename)
                    ' The icon is a pack URI into this assembly's Images folder, with its file
                    ' name varying by m_strExtraLargeImageSource.
                    Dim strImageFilename As String = $"/VecozoMachtigingen;component/Images/PDF_{m_strExtraLargeImageSource}.png"
                    If bin IsNot Nothing Then
                        ' The new entry is checked, linked to CurrentPatient's ID, and always
                        ' given Bestand_ID 1.
                        CurrentBestanden.Add(New Request.Bestand With {.IsChecked = True, .Patient_ID = CurrentPatient.Patient_ID, .Bestand_URL = strSafeFileName, .Bestand_URL_FullPath = strFilename, .Bestand_URL_ImagePath = strImageFilename, .Bestand_BinBytes = bin, .Bestand_ID = 1})
                    Else
                        ' When ReadFileBytes yields Nothing, no entry is added and the user gets a
                        ' foreground information box naming the file.
                        MsgBox($"Het bestand :{Environment.NewLine}{Environment.NewLine}{String.Format("{0}", strFilename)}{Environment.NewLine}{Environment.NewLine}is al opgenomen in een lijst.", vbOKOnly + vbInformation + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    End If
                Catch ex As Exception
                    ' A failure while reading or adding the file returns an empty string without a
                    ' message box, unlike the outer handler.
                    Return ""
                End Try
            End If
            ' The function waits three seconds after all work, and this is its only asynchronous
            ' step before handing back the path.
            Await Task.Delay(3000)
            Return strFilename

        Catch ex As Exception
            ' Any exception from the interop, file or UI steps is shown with its message and
            ' turned into an empty return value, so callers must treat "" as failure.
            System.Windows.MessageBox.Show("NaarWord fout: " & ex.Message, "MeldaVik", System.Windows.MessageBoxButton.OK, MessageBoxImage.Information)
            Return ""
        Finally
            ' Runs on every exit path, including the early version return and both catch blocks,
            ' leaving the status bar at "Gereed".
            lblStatusBarAccesstext.Content = "Gereed"
        End Try
    End Function

#End Region

End Class
