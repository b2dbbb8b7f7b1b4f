' Loads one patient, whose id comes from the start-up command text, over the shared OleDb
' connection con and fills the main window from it. The SQL dialect is chosen by IsSQLServer. The
' patient query runs first and sets CurrentPatient, which the later letter, X-ray and photo
' sections need for their queries; the operator list and two grouped treatment lists (begrotingen
' and behandelingen) follow. Each section builds its own SQL, reuses the shared reader variable
' and closes it before the next command, and catches its own errors so later sections still run.
' Results go to window state such as CurrentPatient, CurrentVerzekeringen, CurrentLetters,
' CurrentXRays, CurrentPhotos, CurrentBegrotingen and CurrentBehandelingen. The string
' strErrorHandled carries the outcome to the Finally block, which sets the final status texts and
' whether btnAanvragen is enabled.
Imports System.Data.OleDb
Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports MeldaVik.VecozoMachtigingen


Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Reloads every patient-dependent part of the window for the id in the start-up command.
    ''' bNextInstance only puts "** " in front of the summary shown in lblStartUP; the rest of the
    ''' load is the same either way. The method expects con and IsSQLServer to be set before it is
    ''' called, and it runs all queries one after another on the calling thread.
    ''' </summary>
    Friend Sub ResetData_Patient(ByVal bNextInstance As Boolean)

        ' The id is taken from the start-up command text. Everything up to and including the first
        ' "]" is dropped and the rest is trimmed, so "[abc] 12345" yields "12345"; text without
        ' "]" is used whole after trimming.
        Dim strPatient_ID = Trim(My.MyWpfExtension.Application.MijnCommand.ToString)

        ' An empty command skips the bracket search and reaches the Val check below as an empty
        ' string, which Val turns into 0.
        If Trim(My.MyWpfExtension.Application.MijnCommand.ToString) <> "" Then
            Dim intPosition = strPatient_ID.IndexOf("]")
            If intPosition > -1 Then
                strPatient_ID = Trim(strPatient_ID.Substring(intPosition + 1))
            End If
        End If

        ' Val reads leading digits only: "12345" gives 12345, "12a" gives 12, and empty or
        ' non-numeric text gives 0. A zero id stops here, before the Try block, so the Finally
        ' block does not run, no cursor is changed and btnAanvragen keeps whatever state it had.
        ' The label always reports number 0 because only a zero value reaches this branch.
        If Val(strPatient_ID) = 0 Then
            MsgBox("Geen geldig patiëntnummer bij opstarten", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
            Me.lblStartUP.Content = "Patiëntgegevens opvragen... niet gevonden in de database met nummer 0"
            WaitingProgressBar.Visibility = Visibility.Hidden
            WaitingProgressBar.Width = "0"
            Me.lblStatusBarAccesstext.Content = "Database openen... niet gelukt"
            Exit Sub
        End If

        ' The culture's short date pattern is used later inside the X-ray and photo SQL: as the
        ' FORMAT pattern on the non-SQL Server path, and on SQL Server only to choose between a
        ' day-first and a month-first CONVERT style.
        Dim strShortDateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        ' These twelve parallel arrays hold the rows parked by the two treatment passes, one slot
        ' per parked row at index counter. Both passes share them; each pass shrinks them with
        ' ReDim Preserve to a single slot, which keeps whatever the earlier pass left in slot 0.
        Dim intTreatmentIDCheck() As Integer = Nothing
        Dim bAuthorizedCheck() As Boolean = Nothing
        Dim strTariffcodeCheck() As String = Nothing
        Dim strElementCheck() As String = Nothing
        Dim dblTechniekKostenCheck() As Double = Nothing
        Dim intAantalCheck() As Integer = Nothing
        Dim datTreatmentDatumCheck() As DateTime = Nothing
        Dim strOperatorAGBsCheck() As String = Nothing
        Dim strPraktijkAGBsCheck() As String = Nothing
        Dim strOperatorEMailsCheck() As String = Nothing
        Dim strOmschrijvingsCheck() As String = Nothing
        Dim intTariffPrivatesCheck() As Integer = Nothing
        ' Set in the patient read loop from the insurer id and never reset to False in this
        ' method. It changes how the remark lines supply the insurance number and is copied into
        ' the IsWlz flag of every begroting and behandeling item built later, so the patient
        ' section must run before the treatment sections.
        Dim bIsWlz As Boolean = 0

        Dim strCommand As String = String.Empty
        ' Patient query: the patient row joined to its insurer row, with the id bound to the
        ' single "?" placeholder. The join sits in the WHERE clause, so a patient whose
        ' InsuranceName_ID has no InsuranceName row returns no row and is handled as not found.
        strCommand = "SELECT "
        strCommand += "Card_Number, "
        strCommand += "Patient_ID, "
        strCommand += "BirthDate, "
        strCommand += "Gender_ID, "
        strCommand += "Initials, "
        strCommand += "FirstName, "
        strCommand += "FirstName_Use_ID, "
        strCommand += "LastName, "
        strCommand += "LastName_Partner, "
        strCommand += "LastName_Order_ID, "
        strCommand += "Patient.Address, "
        strCommand += "Patient.PostalCode, "
        strCommand += "Patient.City, "
        strCommand += "Invoice_Sofi_Number, "
        strCommand += "LastDateCOV, "
        strCommand += "RemarksCOV, "
        strCommand += "Photo_Enface, "
        strCommand += "Patient.InsuranceName_ID, "
        strCommand += "InsuranceNumber, "
        strCommand += "InsuranceNameExtra_ID, "
        strCommand += "InsuranceNumberExtra, "
        strCommand += "InsuranceName.NumberAlphaNumeric, "
        strCommand += "InsuranceName.Name_Default "
        strCommand += "FROM Patient, InsuranceName "
        strCommand += "WHERE Patient_ID = ? AND InsuranceName.InsuranceName_ID = Patient.InsuranceName_ID "

        ' Both stamps start at the same moment; later code subtracts lastTime from a fresh
        ' currentTime, so every elapsed time shown counts from the start of this method.
        Dim lastTime As DateTime = DateTime.Now
        Dim currentTime As DateTime = DateTime.Now

        ' Progress feedback: a startup text, a step text in the status bar and a visible progress
        ' bar, which the Finally block hides again on every exit from the Try block.
        Me.lblStartUP.Content = "Patiëntgegevens opvragen..."
        Me.lblStatusBarAccesstext.Content = "Database openen... stap 1"
        WaitingProgressBar.Width = "150"
        WaitingProgressBar.Visibility = Visibility.Visible
        ' strErrorHandled carries the outcome to the Finally block: empty means a clean load,
        ' "ErrorHandled" means a message has already been shown, and any other text (retry notes
        ' or a single space) makes the Finally block show the red access-rights message.
        Dim strErrorHandled As String = String.Empty
        ' The request button stays disabled until the Finally block sees a clean load with both a
        ' requester and a type chosen.
        btnAanvragen.IsEnabled = False

        Try
            ' ConnectionState is a flags enum, so the Open bit is tested with And and Open is
            ' called only on a closed connection. A failure here is reported but does not stop the
            ' method; the later state checks decide whether any query runs.
            If ((con.State And ConnectionState.Open) = 0) Then
                con.Open()
            End If
        Catch ex As OleDbException
            ' An OleDb failure only shows its message; any other failure also marks the startup
            ' label as failed. Neither sets strErrorHandled.
            MsgBox("ResetData_Patient OleDbException fout 1:" + Environment.NewLine + Environment.NewLine + ex.Message,
                vbInformation + vbMsgBoxSetForeground, "MeldaVik")
        Catch ex As Exception
            MsgBox("ResetData_Patient fout 1:" + Environment.NewLine + Environment.NewLine + ex.Message,
                vbInformation + vbMsgBoxSetForeground, "MeldaVik")
            Me.lblStartUP.Content = "Patiëntgegevens opvragen... niet geslaagd."
        End Try

        Dim reader As OleDbDataReader = Nothing
        Try
            Me.lblStatusBarAccesstext.Content = "Database openen... stap 2"

            Me.lblStatusBarAccesstext.Content = "Database openen... stap 3"
            ' OleDb binds "?" placeholders by position, so the parameter name is only a label and
            ' the order of AddWithValue calls must match the order of placeholders. CInt rounds
            ' the Val result, so "12.7" would bind as 13.
            Dim cmd As OleDbCommand = New OleDbCommand(strCommand, con)
            cmd.Parameters.AddWithValue("@Patient_ID", CInt(Val(strPatient_ID)))

            Me.lblStatusBarAccesstext.Content = "Database openen... stap connectie"
            ' For SQL Server the open is retried. Each OleDbException closes the connection and
            ' loops again. The fourth failure (intRetryCount = 4) gives up and jumps to StillNotOpen with
            ' the connection closed; success and any other error jump there as well.
            If IsSQLServer Then
                ' The Do loop has no exit condition of its own and is left only through GoTo
                ' StillNotOpen. The wait cursor set on each pass is turned back into an arrow in
                ' the Finally block.
                Dim intRetryCount As Int32 = 0
                Do
                    Mouse.OverrideCursor = Cursors.Wait
                    Try
                        If ((cmd.Connection.State And ConnectionState.Open) = 0) Then
                            cmd.Connection.Open()
                        End If
                        If ((cmd.Connection.State And ConnectionState.Open) = ConnectionState.Open) Then
                            ' A successful Open jumps to the same label as a final failure; only
                            ' the connection state tested after the label tells the two apart.
                            GoTo StillNotOpen
                        End If
                    Catch ex As OleDbException
                        intRetryCount += 1
                        ' Each failed attempt appends " retryN", so two failures leave " retry1
                        ' retry2". Any such note makes the Finally block take its failure branch,
                        ' even when a later attempt opened the connection and the data loaded.
                        strErrorHandled &= " retry" + intRetryCount.ToString
                        ' Closing after a failed attempt lets the next pass call Open on a closed
                        ' connection again.
                        If ((cmd.Connection.State And ConnectionState.Open) <> 0) Then cmd.Connection.Close()
                        If intRetryCount > 3 Then GoTo StillNotOpen
                        currentTime = DateTime.Now
                        ' The elapsed time runs from the start of the method, not from the
                        ' previous attempt, and is shown as hours, minutes and seconds; 75 seconds
                        ' shows as 00:01:15.
                        Dim elapsed As TimeSpan = currentTime - lastTime
                        Me.lblStatusBarAccesstext.Content = "Database openen... stap connectie - time out " + elapsed.ToString("hh':'mm':'ss") + ". [retry " + intRetryCount.ToString.Trim + "]"
                        Continue Do
                    Catch ex As Exception
                        ' Any error that is not an OleDbException ends the retries at once after a
                        ' message; the connection state then decides whether the queries run.
                        MsgBox("De MeldaVik database kan niet worden geopend." + Environment.NewLine + ex.Message, vbQuestion + vbMsgBoxSetForeground, "MeldaVik")
                        GoTo StillNotOpen
                    End Try
                Loop
            End If


            ' Reached only on the non-SQL Server path, because every way out of the SQL Server
            ' loop jumps past this line. A failure to open here is not caught locally and goes to
            ' the outer Catch as "fout 2".
            If ((cmd.Connection.State And ConnectionState.Open) = 0) Then
                cmd.Connection.Open()
            End If

StillNotOpen:

            ' All queries below run only on an open connection; otherwise the Else branch at the
            ' end writes the failure text and marks strErrorHandled.
            If ((cmd.Connection.State And ConnectionState.Open) <> 0) Then

                Me.lblStatusBarAccesstext.Content = "Database openen... verzekeringen"
                ' CommandBehavior.Default leaves the connection open when the reader is closed,
                ' which every later section relies on because they all run on the same connection.
                reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default)
                ' strPatientData collects the multi-line summary for lblStartUP; strRemarksCOV and
                ' strPeildatum keep the remark text and the extracted date for use after the loop.
                Dim strPatientData = String.Empty
                Dim strRemarksCOV = String.Empty
                Dim strPeildatum = String.Empty

                If bNextInstance Then strPatientData += "** "

                ' Normally one row. If several came back, each would overwrite the labels, the
                ' header text and CurrentPatient, so the last row wins, while strPatientData would
                ' gather text from all of them.
                While reader.Read
                    Dim strFirstnames = String.Empty

                    Dim strLastnames = String.Empty
                    ' This first value, LastName plus the trimmed partner name, only tests whether
                    ' either name is present; it is replaced by the layout chosen below.
                    strLastnames = reader.Item("LastName").ToString
                    strLastnames += Trim(reader.Item("LastName_Partner").ToString & "")

                    ' LastName_Order_ID picks the layout, each part passed through
                    ' PlacePreFixInFront and trimmed: "2" partner name only, "3" partner then own
                    ' name, "4" own then partner name, any other value own name only. With own
                    ' name A and partner name B, "3" gives "B-A" and "4" gives "A-B". This copy
                    ' feeds lblAanschrijfnaam.
                    If strLastnames <> "" Then
                        If reader.Item("LastName_Order_ID").ToString = "2" Then
                            strLastnames = Trim(PlacePreFixInFront((reader.Item("LastName_Partner").ToString & "")))
                        ElseIf reader.Item("LastName_Order_ID").ToString = "3" Then
                            strLastnames = Trim(PlacePreFixInFront((reader.Item("LastName_Partner").ToString & ""))) + "-" +
                                Trim(PlacePreFixInFront((reader.Item("LastName").ToString & "")))
                        ElseIf reader.Item("LastName_Order_ID").ToString = "4" Then
                            strLastnames = Trim(PlacePreFixInFront((reader.Item("LastName").ToString & ""))) + "-" +
                                Trim(PlacePreFixInFront((reader.Item("LastName_Partner").ToString & "")))
                        Else
                            strLastnames = Trim(PlacePreFixInFront(reader.Item("LastName").ToString & ""))
                        End If
                    Else
                        strLastnames = Trim(PlacePreFixInFront((reader.Item("LastName").ToString & "")))
                    End If

                    Me.lblStatusBarAccesstext.Content = "Database openen... stap 6"
                    ' "(00) 0000-0" zero-pads the id to seven digits around literal brackets,
                    ' space and dash: 1234567 gives "(12) 3456-7" and 12345 gives "(00) 1234-5".
                    ' The same format is used for lblPatientnummer and the history header.
                    strPatientData += Format((reader.Item("Patient_ID")), "(00) 0000-0")
                    ' Gender_ID "1" is shown as [M]; every other value, including an empty column,
                    ' is shown as [V]. The same test picks the header text and the fallback icon.
                    If reader.Item("Gender_ID").ToString = "1" Then
                        strPatientData += " [M] "
                        strFirstnames += "[M] "
                    Else
                        strPatientData += " [V] "
                        strFirstnames += "[V] "
                    End If
                    ' The salutation uses FirstName, or Initials when FirstName is blank, while
                    ' the summary line always uses Initials.
                    If reader.Item("FirstName").ToString.Trim <> "" Then
                        strFirstnames += reader.Item("FirstName").ToString.Trim
                    Else
                        strFirstnames += reader.Item("Initials").ToString.Trim
                    End If
                    strFirstnames += " "
                    strPatientData += reader.Item("Initials").ToString
                    strPatientData += " "

                    ' The same layout rules are computed again into strLastnamesLocale, which goes
                    ' into the summary text and CurrentPatient.LastName; both copies must be
                    ' changed together to stay identical.
                    Dim strLastnamesLocale = reader.Item("LastName").ToString
                    strLastnamesLocale += Trim(reader.Item("LastName_Partner").ToString & "")

                    If strLastnamesLocale <> "" Then
                        If reader.Item("LastName_Order_ID").ToString = "2" Then
                            strLastnamesLocale = Trim(PlacePreFixInFront((reader.Item("LastName_Partner").ToString & "")))
                        ElseIf reader.Item("LastName_Order_ID").ToString = "3" Then
                            strLastnamesLocale = Trim(PlacePreFixInFront((reader.Item("LastName_Partner").ToString & ""))) + "-" +
                                Trim(PlacePreFixInFront((reader.Item("LastName").ToString & "")))
                        ElseIf reader.Item("LastName_Order_ID").ToString = "4" Then
                            strLastnamesLocale = Trim(PlacePreFixInFront((reader.Item("LastName").ToString & ""))) + "-" +
                                Trim(PlacePreFixInFront((reader.Item("LastName_Partner").ToString & "")))
                        Else
                            strLastnamesLocale = Trim(PlacePreFixInFront(reader.Item("LastName").ToString & ""))
                        End If
                    Else
                        strLastnamesLocale = Trim(PlacePreFixInFront((reader.Item("LastName").ToString & "")))
                    End If
                    ' Summary line one reads "id [M] initials last names   (birth date)"; line two
                    ' starts with "BSN " and may be followed by the peildatum text added further
                    ' on.
                    strPatientData += strLastnamesLocale

                    strPatientData += "   ("
                    ' In a .NET date format "/" stands for the current culture's date separator,
                    ' so this birth date follows the machine's separator rather than always
                    ' showing slashes.
                    strPatientData += Format((reader.Item("BirthDate")), "dd/MM/yyyy")
                    strPatientData += ")"
                    strPatientData += Environment.NewLine
                    ' The summary shows the BSN column as stored, without the zero padding applied
                    ' for the label below.
                    strPatientData += "BSN " + reader.Item("Invoice_Sofi_Number").ToString + "   "

                    Dim strGeboortedatum = Format((reader.Item("BirthDate")), "dd/MM/yyyy")
                    With lblGeboortedatum_Value
                        .Text = strGeboortedatum
                        .Visibility = Visibility.Visible
                    End With
                    With lblPatientnummer
                        .Text = Format((reader.Item("Patient_ID")), "(00) 0000-0")
                        .Visibility = Visibility.Visible
                    End With

                    ' An eight-character BSN gets a leading zero, so "12345678" becomes
                    ' "012345678". The label then formats the number: Val gives 12345678 and "00
                    ' 00 00 000" pads it back to nine digits, "01 23 45 678". Values of any other
                    ' length are formatted without padding.
                    Dim strBSN = reader.Item("Invoice_Sofi_Number").ToString.Trim
                    If strBSN <> "999999999" Then
                        If strBSN.Length = 8 Then strBSN = "0" & strBSN
                    End If

                    With lblBSN_Value
                        .Text = Format(Val(strBSN), "00 00 00 000")
                        .Visibility = Visibility.Visible
                    End With

                    strFirstnames += strLastnames.Trim

                    ' The salutation label reads "[M] " or "[V] ", the first name or initials, a
                    ' space, then the last names from the first layout.
                    With lblAanschrijfnaam
                        .Text = strFirstnames
                        .Visibility = Visibility.Visible
                    End With
                    ' m_strHeaderHistorie is a window field rebuilt for each row; it uses LastName
                    ' alone, without the partner name, and the padded BSN.
                    m_strHeaderHistorie = "Behandelhistorie van"
                    If reader.Item("Gender_ID").ToString = "1" Then
                        m_strHeaderHistorie += " [M] "
                    Else
                        m_strHeaderHistorie += " [V] "
                    End If
                    m_strHeaderHistorie += reader.Item("Initials").ToString
                    m_strHeaderHistorie += " "
                    m_strHeaderHistorie += Trim(PlacePreFixInFront(reader.Item("LastName").ToString & ""))
                    m_strHeaderHistorie += ", Geboortedatum: " + Format((reader.Item("BirthDate")), "dd/MM/yyyy")
                    m_strHeaderHistorie += ", Patiëntnummer: " + Format((reader.Item("Patient_ID")), "(00) 0000-0")
                    m_strHeaderHistorie += ", BSN: " + strBSN

                    ' Photo_Enface holds a file name appended to GetCurrentPath_Photos. If
                    ' building any of the three images throws, the name is cleared so the gender
                    ' icon fallback below replaces whatever was already set.
                    Dim strPhoto_Enface = reader.Item("Photo_Enface").ToString
                    If strPhoto_Enface <> "" Then
                        strPhoto_Enface = GetCurrentPath_Photos + strPhoto_Enface
                        Try
                            RibbonTab_Tab_Start_Group_Patient_Image_Gender.Source = New BitmapImage(New Uri(strPhoto_Enface))
                            RibbonTab_Tab_Start_Group_Patient.LargeImageSource = New BitmapImage(New Uri(strPhoto_Enface))
                            RibbonTab_Tab_Start_Group_Patient.SmallImageSource = New BitmapImage(New Uri(strPhoto_Enface))
                        Catch ex As Exception
                            strPhoto_Enface = ""
                        End Try
                    End If
                    ' The fallback icons come from the application's Images folder through
                    ' relative URIs, with the size suffix from m_strExtraLargeImageSource or
                    ' m_strLargeImageSource; any error while loading them is ignored.
                    If strPhoto_Enface = "" Then
                        Try
                            If reader.Item("Gender_ID").ToString = "1" Then
                                RibbonTab_Tab_Start_Group_Patient_Image_Gender.Source = New BitmapImage(New Uri("Images/businessperson2_" + m_strExtraLargeImageSource + ".png", UriKind.Relative))
                                RibbonTab_Tab_Start_Group_Patient.LargeImageSource = New BitmapImage(New Uri("Images/businessperson2_" + m_strExtraLargeImageSource + ".png", UriKind.Relative))
                                RibbonTab_Tab_Start_Group_Patient.SmallImageSource = New BitmapImage(New Uri("Images/businessperson2_" + m_strLargeImageSource + ".png", UriKind.Relative))
                            Else
                                RibbonTab_Tab_Start_Group_Patient_Image_Gender.Source = New BitmapImage(New Uri("Images/businesswoman_" + m_strExtraLargeImageSource + ".png", UriKind.Relative))
                                RibbonTab_Tab_Start_Group_Patient.LargeImageSource = New BitmapImage(New Uri("Images/businesswoman_" + m_strExtraLargeImageSource + ".png", UriKind.Relative))
                                RibbonTab_Tab_Start_Group_Patient.SmallImageSource = New BitmapImage(New Uri("Images/businesswoman_" + m_strLargeImageSource + ".png", UriKind.Relative))
                            End If
                        Catch ex As Exception
                        End Try
                    End If


                    Try
                        ' AndAlso binds tighter than OrElse, so the test reads (77 to 108
                        ' inclusive) or exactly 199: 90 and 199 set bIsWlz, 109 does not. A column
                        ' that cannot be converted to Integer throws inside this Try and leaves
                        ' bIsWlz unchanged.
                        Dim intInsuranceName_ID As Integer = reader.Item("InsuranceName_ID")

                        If intInsuranceName_ID >= 77 AndAlso intInsuranceName_ID <= 108 OrElse intInsuranceName_ID = 199 Then ' Is Wlz
                            bIsWlz = True
                        End If
                    Catch ex As Exception

                    End Try

                    ' The remarks are searched for a PEILDATUM: marker and, line by line, for
                    ' PAKKET:, NR. and UZOVI: fields, all matched without regard to case through
                    ' ToUpper.
                    strRemarksCOV = reader.Item("RemarksCOV").ToString.Trim

                    Dim strPakketcodeNHG = String.Empty
                    Dim strPakketcodeZF = String.Empty
                    ' Start values from the database row; the remark parsing below may replace the
                    ' insurance number and UZOVI code before they are stored in CurrentPatient.
                    Dim strVerzekeringsNummer = reader.Item("InsuranceNumber").ToString.Trim
                    Dim strUzoviaNHG = reader.Item("NumberAlphaNumeric").ToString.Trim
                    Dim strVerzekeraarZF = reader.Item("Name_Default").ToString.Trim

                    ' The insurer label is set from the database columns now and is not updated
                    ' when a remark line later supplies a different UZOVI code.
                    lblVerzekeraar_Value.Text = strVerzekeraarZF + "(" + strUzoviaNHG + ")"

                    strCommand += "InsuranceName.NumberAlphaNumeric, "
                    strCommand += "InsuranceName.Name_Default "

                    Dim iPos = 0
                    ' Offset 11 skips the ten-character marker plus one more character, and the
                    ' next ten characters are taken as the date text, so "PEILDATUM: dd-mm-yyyy"
                    ' yields "dd-mm-yyyy". Fewer than eleven characters after the marker make
                    ' Substring throw, which ends the whole load in the outer Catch.
                    iPos = strRemarksCOV.ToUpper.IndexOf("PEILDATUM:")
                    If iPos > -1 Then
                        strPatientData += "Laatste peildatum verzekeringsrecht: "
                        strPatientData += strRemarksCOV.Substring(iPos + 11, 10)
                        strPeildatum = strRemarksCOV.Substring(iPos + 11, 10)
                        'Ziekenfondsverzekeraar maken in Patient
                        Dim listCurrentVerzekeringen = New List(Of Request.Verzekering)
                        ' The remark text is split into lines and searched from index 1, so a
                        ' PAKKET: field on the first line is never read. Every line carrying
                        ' PAKKET: adds exactly one insurance entry.
                        Dim strAllRemarks() As String = strRemarksCOV.Split(Environment.NewLine)
                        For i = 1 To UBound(strAllRemarks)
                            Dim strRegel As String = strAllRemarks(i).Trim
                            iPos = strRegel.ToUpper.IndexOf("PAKKET:")
                            If iPos > -1 Then
                                ' Offset 8 skips the seven-character marker and one more
                                ' character; the rest of the line, with each "~" turned into a
                                ' space, becomes the package code.
                                strPakketcodeZF = strRegel.Substring(iPos + 8) ' Indien "   ~NP  "
                                strPakketcodeZF = Replace(strPakketcodeZF, "~", " ")
                                ' For Wlz the number comes from the NR. field of the same remark
                                ' line, cut at the first comma, so "NR. 123456, ..." gives
                                ' "123456". Other insurers, and a line without NR., keep the
                                ' InsuranceNumber column.
                                If bIsWlz AndAlso strRegel.ToUpper.Contains("NR.") Then
                                    iPos = strRegel.ToUpper.IndexOf("NR.")
                                    ' Offset 4 skips "NR." and one more character before the
                                    ' number is cut at the comma.
                                    strVerzekeringsNummer = strRegel.Substring(iPos + 4).Trim
                                    iPos = strVerzekeringsNummer.IndexOf(",")
                                    If iPos > -1 Then
                                        strVerzekeringsNummer = strVerzekeringsNummer.Substring(0, iPos).Trim
                                    End If
                                Else
                                    ' Lines not used for the number reset it to the column value,
                                    ' so a number taken from an earlier line does not carry over
                                    ' to this one.
                                    strVerzekeringsNummer = reader.Item("InsuranceNumber").ToString.Trim
                                End If
                                ' Offset 7 skips "UZOVI:" and one more character, then four
                                ' characters are taken and trimmed; fewer than four characters
                                ' after that point make Substring throw into the outer Catch. A
                                ' line without UZOVI: adds an entry with the code already in
                                ' strUzoviaNHG, which is the column value or an earlier line's
                                ' code.
                                iPos = strRegel.ToUpper.IndexOf("UZOVI:")
                                If iPos > -1 Then
                                    strUzoviaNHG = strRegel.Substring(iPos + 7, 4).Trim ' Indien "3513 "
                                    ' Every entry is valid from today for one year and has an
                                    ' empty Type, whatever the remark line says.
                                    listCurrentVerzekeringen.Add(New Request.Verzekering() With {
                                        .EindDatum = Today.AddYears(1),
                                        .PakketCode = strPakketcodeZF,
                                        .StartDatum = Date.Today,
                                        .Type = "",
                                        .Verzekeringsnummer = strVerzekeringsNummer,
                                        .Uzovi = strUzoviaNHG
                                    })
                                Else
                                    listCurrentVerzekeringen.Add(New Request.Verzekering() With {
                                    .EindDatum = Today.AddYears(1),
                                    .PakketCode = strPakketcodeZF,
                                    .StartDatum = Date.Today,
                                    .Type = "",
                                    .Verzekeringsnummer = strVerzekeringsNummer,
                                    .Uzovi = strUzoviaNHG
                                })
                                End If

                            End If

                        Next
                        ' CurrentVerzekeringen is replaced only when the PEILDATUM marker was
                        ' found; otherwise it keeps its earlier value. CurrentPatient below takes
                        ' the number and UZOVI code left by the last PAKKET line read.
                        CurrentVerzekeringen = listCurrentVerzekeringen
                    End If

                    Me.lblStatusBarAccesstext.Content = "Database openen... patiëntgegevens"
                    ' CurrentPatient is what the later sections build on: the letter, X-ray and
                    ' photo queries use its Patient_ID and the letter folder uses PatientNr, which
                    ' holds the Card_Number column. PdfPath is GetCurrentPath without its last
                    ' character.
                    CurrentPatient = New Request.Patient() With {
                        .GeboorteDatum = reader.Item("BirthDate"),
                        .Patient_ID = reader.Item("Patient_ID").ToString,
                        .PatientNr = reader.Item("Card_Number").ToString,
                        .BSN = reader.Item("Invoice_Sofi_Number").ToString,
                        .LastName = strLastnamesLocale,
                        .VerzekerdenNummer = strVerzekeringsNummer,
                        .UzoviVerzekeraar = strUzoviaNHG,
                        .PdfPath = GetCurrentPath.Substring(0, GetCurrentPath.Length - 1)
                    }
                End While
                ' The reader must be closed before the next command runs on the same connection.
                reader.Close()

                ' CurrentPatient is assigned only inside the loop above and is not cleared
                ' beforehand, so it is Nothing here only when no row came back and no earlier call
                ' had set it. Setting "ErrorHandled" before Exit Sub stops the Finally block,
                ' which still runs, from replacing these messages.
                If CurrentPatient Is Nothing Then
                    MsgBox("Patiënt " + strPatient_ID + " is niet gevonden in de database.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
                    Me.lblStartUP.Content = "Patiëntgegevens opvragen... niet gevonden in de database met nummer " + strPatient_ID
                    WaitingProgressBar.Visibility = Visibility.Hidden
                    WaitingProgressBar.Width = "0"
                    Me.lblStatusBarAccesstext.Content = "Database openen... niet gelukt"
                    strErrorHandled = "ErrorHandled"
                    Exit Sub
                End If


                ' An empty summary means no row was read although CurrentPatient already held a
                ' patient; the space added to strErrorHandled makes the Finally block show the red
                ' failure text.
                If strPatientData = String.Empty Then
                    Me.lblStartUP.Content = "Patiëntgegevens opvragen... niet geslaagd." + Environment.NewLine + "Klik op 'Website verversen'."
                    strErrorHandled += " "
                Else
                    Me.lblStartUP.Content = strPatientData
                    ' strPeildatum is filled only when the remarks carried the marker; otherwise
                    ' the label shows "niet bekend".
                    If strPeildatum <> String.Empty Then
                        lblPeildatum_Value.Text = strPeildatum
                    Else
                        lblPeildatum_Value.Text = "niet bekend"
                    End If
                End If

                'Brieven
                Me.lblStatusBarAccesstext.Content = "Database openen... brieven"
                ' Letters query for the patient in CurrentPatient, whose id is written into the
                ' SQL text; rows come with the highest Letter_ID first.
                strCommand = "SELECT "
                strCommand += "Patient_ID, "
                strCommand += "Letters_URL, "
                strCommand += "Letter_ID "
                strCommand += "FROM Letters "
                strCommand += "WHERE Patient_ID =" + Str(CurrentPatient.Patient_ID)
                strCommand += " ORDER BY Letter_ID DESC"


                cmd = New OleDbCommand(strCommand, con)
                Try
                    Dim patientDirectory As DirectoryInfo = Nothing
                    ' CreateDirectory makes sure the root exists and does nothing when it already
                    ' does. If Dir finds an entry named 0 under the root, a subfolder named by
                    ' PatientNr is created and used; else an existing entry named by PatientNr is
                    ' used; else the root itself. The per-patient path ends with "\" so file names
                    ' can be appended directly.
                    patientDirectory = Directory.CreateDirectory(GetCurrentPath)
                    Dim letterSubDirectory As String = Nothing
                    If Dir(GetCurrentPath + "\0", vbDirectory) <> "" Then
                        patientDirectory = Directory.CreateDirectory(GetCurrentPath + CStr(CurrentPatient.PatientNr) + "\")
                        letterSubDirectory = patientDirectory.FullName
                    ElseIf Dir(GetCurrentPath + "\" + CStr(CurrentPatient.PatientNr), vbDirectory) <> "" Then
                        letterSubDirectory = GetCurrentPath + CStr(CurrentPatient.PatientNr) + "\"
                    Else
                        letterSubDirectory = patientDirectory.FullName
                    End If

                    ' lstBestanden and CurrentBestanden share one empty ObservableCollection, so
                    ' items added later through CurrentBestanden show up in the list.
                    Me.lstBestanden.Items.Clear()
                    Dim listCurrentBestanden As New System.Collections.ObjectModel.ObservableCollection(Of Request.Bestand)
                    CurrentBestanden = listCurrentBestanden
                    Me.lstBestanden.ItemsSource = listCurrentBestanden

                    Me.lstBrieven.Items.Clear()
                    Dim listCurrentLetters As New System.Collections.ObjectModel.ObservableCollection(Of Request.Letter)
                    Dim bLetterFileVisible As Boolean = False
                    Dim strLetter_URL_ImagePath As String = String.Empty


                    ' The connection is reopened if an earlier step left it closed; each following
                    ' section repeats this check before running its reader.
                    If ((con.State And ConnectionState.Open) = 0) Then
                        con.Open()
                    End If
                    reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default)
                    While reader.Read


                        ' InStr on the upper-cased name finds ".DOC" anywhere in it, which also
                        ' covers ".DOCX"; ".PDF" is tested next. Letters with any other name are
                        ' skipped. The icon is a component resource path with the extra-large size
                        ' suffix.
                        If InStr(reader.Item("Letters_URL").ToUpper, ".DOC") <> 0 Or InStr(reader.Item("Letters_URL").ToUpper, ".DOCX") <> 0 Then
                            bLetterFileVisible = True
                            strLetter_URL_ImagePath = "/VecozoMachtigingen;component/Images/Word_365_" + m_strExtraLargeImageSource + ".png"
                        ElseIf InStr(reader.Item("Letters_URL").ToUpper, ".PDF") <> 0 Then
                            bLetterFileVisible = True
                            strLetter_URL_ImagePath = "/VecozoMachtigingen;component/Images/PDF_" + m_strExtraLargeImageSource + ".png"
                        Else
                            bLetterFileVisible = False
                        End If


                        If bLetterFileVisible Then
                            ' Each listed letter's whole file is read into memory and kept on the
                            ' Letter object.
                            Dim bBinBytes = ReadFileBytes(letterSubDirectory + reader.Item("Letters_URL"))
                            ' Files for which ReadFileBytes returns Nothing are not listed.
                            If bBinBytes IsNot Nothing Then
                                ' Each letter starts unchecked and keeps its stored name, the full
                                ' path built from the chosen folder, its icon, its bytes and its
                                ' id.
                                listCurrentLetters.Add(New Request.Letter() With {
                                    .IsChecked = False,
                                    .Patient_ID = reader.Item("Patient_ID"),
                                    .Letter_URL = reader.Item("Letters_URL"),
                                    .Letter_URL_FullPath = letterSubDirectory + reader.Item("Letters_URL"),
                                    .Letter_URL_ImagePath = strLetter_URL_ImagePath,
                                    .Letter_BinBytes = bBinBytes,
                                    .Letter_ID = reader.Item("Letter_ID")
                                    })
                            End If
                        End If

                    End While
                    reader.Close()
                    ' Count is used as a condition and is True when non-zero, so an empty result
                    ' leaves lstBrieven without an ItemsSource, while CurrentLetters is always
                    ' replaced, even by an empty collection.
                    If listCurrentLetters.Count Then
                        Me.lstBrieven.ItemsSource = listCurrentLetters
                    End If
                    CurrentLetters = listCurrentLetters
                Catch ex As OleDbException
                    ' A database error in this section only changes the status text; the method
                    ' goes on with the X-ray section.
                    Me.lblStatusBarAccesstext.Content = "De MeldaVik database kan niet worden geopend voor behandelaars."
                Catch ex As Exception
                    MsgBox("De MeldaVik database kan niet worden geopend." + Environment.NewLine + ex.Message, vbQuestion + vbMsgBoxSetForeground, "MeldaVik")
                End Try

                'Röntgenfoto's
                Me.lblStatusBarAccesstext.Content = "Database openen... röntgenfoto's"
                ' Each X-ray gets a display text "name [date] " plus the first 30 characters of
                ' its trimmed free text. Off SQL Server the date uses the culture pattern; on SQL
                ' Server a pattern starting with d, such as "d-M-yyyy", selects style 105
                ' (dd-mm-yyyy), any other, such as "M/d/yyyy" or "yyyy-MM-dd", style 101
                ' (mm/dd/yyyy).
                strCommand = "SELECT "
                strCommand += "Patient_ID, "
                strCommand += "XRay_URL + ' [' + "
                If Not IsSQLServer Then
                    strCommand += "FORMAT(XRay_Date,'" + strShortDateFormat + "') + "
                Else
                    If Mid(UCase(strShortDateFormat), 1, 1) = "D" Then
                        strCommand += "CONVERT(VARCHAR(10), XRay_Date, 105) + "
                    Else
                        strCommand += "CONVERT(VARCHAR(10), XRay_Date, 101) + "
                    End If
                End If
                strCommand += "'] ' + LEFT(LTRIM(RTRIM('' + XRay_FreeText)), 30) AS XRay_Description, "
                strCommand += "XRay_URL, "
                strCommand += "XRay_ID "
                strCommand += "FROM XRay "
                strCommand += "WHERE Patient_ID =" + Str(CurrentPatient.Patient_ID)
                strCommand += " ORDER BY XRay_ID DESC"

                cmd = New OleDbCommand(strCommand, con)
                Try
                    Me.lstXRays.Items.Clear()
                    If ((con.State And ConnectionState.Open) = 0) Then
                        con.Open()
                    End If
                    reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default)
                    Dim listCurrentXRays As New System.Collections.ObjectModel.ObservableCollection(Of Request.XRay)
                    Dim XRaysSubDirectory As String = GetCurrentPath
                    ' X-rays are read from the letters root with MeldaVikLetters replaced by
                    ' MeldaVikXRays, matched case-sensitively. No per-patient folder is used, and
                    ' if that text is absent the letters path is used as is.
                    XRaysSubDirectory = Replace(XRaysSubDirectory, "MeldaVikLetters", "MeldaVikXRays")
                    Dim bXRayFileVisible As Boolean = False
                    While reader.Read
                        ' Only names containing .TIFF, .JPG or .PNG in any case are read; others,
                        ' such as .JPEG or .BMP, are skipped, as are files for which ReadFileBytes
                        ' returns Nothing.
                        If InStr(reader.Item("XRay_URL").ToUpper, ".TIFF") <> 0 Or InStr(reader.Item("XRay_URL").ToUpper, ".JPG") <> 0 Or InStr(reader.Item("XRay_URL").ToUpper, ".PNG") <> 0 Then
                            bXRayFileVisible = True
                        Else
                            bXRayFileVisible = False
                        End If


                        If bXRayFileVisible Then
                            Dim bBinBytes = ReadFileBytes(XRaysSubDirectory + reader.Item("XRay_URL"))
                            If bBinBytes IsNot Nothing Then
                                ' The SQL-built display text becomes XRay_Description; the full
                                ' path is the folder computed above plus the stored name.
                                listCurrentXRays.Add(New Request.XRay() With {
                                .Patient_ID = reader.Item("Patient_ID"),
                                .XRay_Description = reader.Item("XRay_Description"),
                                .XRay_URL = reader.Item("XRay_URL"),
                                .XRay_URL_FullPath = XRaysSubDirectory + reader.Item("XRay_URL"),
                                .XRay_BinBytes = bBinBytes,
                                .XRay_ID = reader.Item("XRay_ID")
                                })
                            End If
                        End If

                    End While
                    reader.Close()
                    ' As with letters, an empty result leaves lstXRays without an ItemsSource but
                    ' CurrentXRays is still replaced.
                    If listCurrentXRays.Count Then
                        Me.lstXRays.ItemsSource = listCurrentXRays
                    End If
                    CurrentXRays = listCurrentXRays
                Catch ex As OleDbException
                    Me.lblStatusBarAccesstext.Content = "De MeldaVik database kan niet worden geopend voor röntgenfoto's."
                Catch ex As Exception
                    MsgBox("De MeldaVik database kan niet worden geopend." + Environment.NewLine + ex.Message, vbQuestion + vbMsgBoxSetForeground, "MeldaVik")
                End Try

                'Foto's
                Me.lblStatusBarAccesstext.Content = "Database openen... foto's"
                ' Same shape as the X-ray query: a display text with the culture-dependent date
                ' and up to 30 characters of free text, highest Photo_ID first.
                strCommand = "SELECT "
                strCommand += "Patient_ID, "
                strCommand += "Photo_URL + ' [' + "
                If Not IsSQLServer Then
                    strCommand += "FORMAT(Photo_Date,'" + strShortDateFormat + "') + "
                Else
                    If Mid(UCase(strShortDateFormat), 1, 1) = "D" Then
                        strCommand += "CONVERT(VARCHAR(10), Photo_Date, 105) + "
                    Else
                        strCommand += "CONVERT(VARCHAR(10), Photo_Date, 101) + "
                    End If
                End If
                strCommand += "'] ' + LEFT(LTRIM(RTRIM('' + Photo_FreeText)), 30) AS Photo_Description, "
                strCommand += "Photo_URL, "
                strCommand += "Photo_ID "
                strCommand += "FROM Photo "
                strCommand += "WHERE Patient_ID =" + Str(CurrentPatient.Patient_ID)
                strCommand += " ORDER BY Photo_ID DESC"

                cmd = New OleDbCommand(strCommand, con)
                Try
                    Me.lstPhotos.Items.Clear()
                    If ((con.State And ConnectionState.Open) = 0) Then
                        con.Open()
                    End If
                    reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default)
                    Dim listCurrentPhotos As New System.Collections.ObjectModel.ObservableCollection(Of Request.Photo)
                    Dim PhotosSubDirectory As String = GetCurrentPath
                    ' Photos use the X-ray folder rule, with the photos folder name in place of
                    ' the letters folder name.
                    PhotosSubDirectory = Replace(PhotosSubDirectory, "MeldaVikLetters", "MeldaVikPhotos")
                    Dim bPhotoFileVisible As Boolean = False
                    While reader.Read
                        ' The same three extensions as for X-rays decide which photo files are
                        ' read and listed.
                        If InStr(reader.Item("Photo_URL").ToUpper, ".TIFF") <> 0 Or InStr(reader.Item("Photo_URL").ToUpper, ".JPG") <> 0 Or InStr(reader.Item("Photo_URL").ToUpper, ".PNG") <> 0 Then
                            bPhotoFileVisible = True
                        Else
                            bPhotoFileVisible = False
                        End If

                        If bPhotoFileVisible Then
                            Dim bBinBytes = ReadFileBytes(PhotosSubDirectory + reader.Item("Photo_URL"))
                            If bBinBytes IsNot Nothing Then
                                listCurrentPhotos.Add(New Request.Photo() With {
                                    .Patient_ID = reader.Item("Patient_ID"),
                                    .Photo_Description = reader.Item("Photo_Description"),
                                    .Photo_URL = reader.Item("Photo_URL"),
                                    .Photo_URL_FullPath = PhotosSubDirectory + reader.Item("Photo_URL"),
                                    .Photo_BinBytes = bBinBytes,
                                    .Photo_ID = reader.Item("Photo_ID")
                                })
                            End If
                        End If

                    End While
                    reader.Close()
                    If listCurrentPhotos.Count Then
                        Me.lstPhotos.ItemsSource = listCurrentPhotos
                    End If
                    CurrentPhotos = listCurrentPhotos
                Catch ex As OleDbException
                    Me.lblStatusBarAccesstext.Content = "De MeldaVik database kan niet worden geopend voor foto's."
                Catch ex As Exception
                    MsgBox("De MeldaVik database kan niet worden geopend." + Environment.NewLine + ex.Message, vbQuestion + vbMsgBoxSetForeground, "MeldaVik")
                End Try

                'Behandelaars
                Me.lblStatusBarAccesstext.Content = "Database openen... behandelaars"
                ' Operator query, independent of the patient: operators with a positive
                ' Operator_ID and Card_ID and a Profession_ID outside 5 to 6, joined to their
                ' profession and ordered by profession, then id. The SQL builds the display name
                ' and joins the two code parts into AgbOperator.
                strCommand = "SELECT "
                strCommand += "Operator.Operator_ID AS Operator_ID, "
                strCommand += "Operator.Card_ID AS StartCard_ID, "
                strCommand += "Profession.Description_Dutch AS Profession, "
                strCommand += "Profession.Profession_ID, "
                strCommand += "LTRIM(RTRIM(Operator.Initials + ' ' + LTRIM(RTRIM(LTRIM(RTRIM(Operator.Operator_Prefix + ' ' + Operator.LastName)))))) AS OperatorFirstAndLastName, "
                strCommand += "Operator.Address, "
                strCommand += "Operator.PostalCode, "
                strCommand += "Operator.City, "
                strCommand += "Operator.Telephone_1 AS Telephone_1, "
                strCommand += "Operator.Telephone_2 AS Telephone_2, "
                strCommand += "Operator.E_Mail AS EMail, "
                strCommand += "Operator.Practice_ID, "
                strCommand += "Operator.Title_ID, "
                strCommand += "LTRIM(RTRIM(Operator.RetirementCode_PreFix)) + LTRIM(RTRIM(Operator.RetirementCode)) AS AgbOperator, "
                strCommand += "Operator.PracticeNumber AS AgbPraktijk, "
                strCommand += "Operator.InvoicePrivateOnOperator_ID, "
                strCommand += "Operator.InvoiceInsuranceOnOperator_ID, "
                strCommand += "Operator.BankName, "
                strCommand += "Operator.BankNumber, "
                strCommand += "Operator.PostOfficeBankNumber, "
                strCommand += "Operator.Operator_Prefix, "
                strCommand += "Operator.LastName "
                strCommand += "FROM Operator, Profession "
                strCommand += "WHERE Operator.Profession_ID = Profession.Profession_ID "
                strCommand += "AND Operator.Operator_ID > 0 "
                strCommand += "AND ((Operator.Profession_ID < 5) OR (Operator.Profession_ID > 6)) "
                strCommand += "AND Operator.Card_ID > 0 "
                strCommand += "ORDER BY Profession.Profession_ID, Operator.Operator_ID"

                cmd = New OleDbCommand(strCommand, con)
                Try
                    If ((con.State And ConnectionState.Open) = 0) Then
                        con.Open()
                    End If
                    reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default)
                    Dim listCurrentOperatoren As New System.Collections.ObjectModel.ObservableCollection(Of Request.Behandelaar)
                    ' Index 0 of cboAanvrager is always this placeholder with Tag 0, so a
                    ' SelectedIndex above 0 means a real requester; the Finally block relies on
                    ' that.
                    Dim lbiOperator As ListBoxItem = New ListBoxItem()
                    Me.cboAanvrager.Items.Clear()
                    lbiOperator.Content = "< kies aanvrager machtiging >"
                    lbiOperator.Tag = 0
                    Me.cboAanvrager.Items.Add(lbiOperator)
                    While reader.Read
                        If reader.Item("Operator_ID") <> 0 Then
                            ' A missing e-mail address only shows a message for that operator; the
                            ' operator is still added to both the list and the combo.
                            If reader.Item("EMail").ToString.Trim = "" Then
                                MsgBox("Bij behandelaar " + reader.Item("OperatorFirstAndLastName") + " is geen VERPLICHT e-mail adres ingevuld." + Environment.NewLine +
                                   "Ga in MeldaVik naar menu>lijsten>behandelaars en voer een geldig e-mail adres in.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
                            End If
                            listCurrentOperatoren.Add(New Request.Behandelaar() With {
                                .Id = reader.Item("Operator_ID"),
                                .OperatorFirstAndLastName = reader.Item("OperatorFirstAndLastName"),
                                .Profession = reader.Item("Profession"),
                                .EMail = reader.Item("EMail"),
                                .AgbOperator = reader.Item("AgbOperator"),
                                .AgbPraktijk = reader.Item("AgbPraktijk")
                                })
                            Dim lbiOperator2 As ListBoxItem = New ListBoxItem()
                            ' The combo item reads "id - name, profession" and its Tag holds the
                            ' operator id as Integer.
                            lbiOperator2.Content = CStr(reader.Item("Operator_ID")) + " - " + CStr(reader.Item("OperatorFirstAndLastName")) + ", " + CStr(reader.Item("Profession"))
                            lbiOperator2.Tag = CInt(reader.Item("Operator_ID"))
                            Me.cboAanvrager.Items.Add(lbiOperator2)
                        End If
                    End While
                    reader.Close()
                    ' With the placeholder selected, a load without errors ends in the Finally
                    ' block's branch that asks for a requester.
                    Me.cboAanvrager.SelectedIndex = 0

                    ' lvwOperators keeps its previous ItemsSource when no operator qualifies.
                    If listCurrentOperatoren.Count Then
                        Me.lvwOperators.ItemsSource = listCurrentOperatoren
                    End If
                Catch ex As OleDbException
                    Me.lblStatusBarAccesstext.Content = "De MeldaVik database kan niet worden geopend voor behandelaars."
                Catch ex As Exception
                    MsgBox("De MeldaVik database kan niet worden geopend." + Environment.NewLine + ex.Message, vbQuestion + vbMsgBoxSetForeground, "MeldaVik")
                End Try

                'Begroting
                Me.lblStatusBarAccesstext.Content = "Database openen... begroting"
                ' Begroting rows: this patient's items from treatments whose
                ' InvoicePrivateOnOperator_ID and InvoicePrivate_ID are both 0, with Correction
                ' below 2, a non-empty tariff code and a positive AmountElementSurfaces.
                strCommand = "SELECT "
                strCommand += "TariffPrivate.Authorization_Obliged As Machtiging, "
                If Not IsSQLServer Then
                    strCommand += "TariffPrivate.Tariffcode_Dutch As UPT, "
                    ' AmountElementSurfaces packs several numbers: Element is (value \ 100000) MOD
                    ' 100 and Aantal is value \ 10000000, both formatted with "##" so a zero
                    ' becomes empty text. For 20460003, Element is 204 MOD 100 = "4" and Aantal is
                    ' "2". A negative value would add " - X" to the element.
                    strCommand += "IIF((Item.AmountElementSurfaces < 0), FORMAT((ABS(Item.AmountElementSurfaces \ 100000) MOD 100), '##') & ' - X', FORMAT(((Item.AmountElementSurfaces \ 100000) MOD 100), '##')) AS Element, "
                    strCommand += "FORMAT((ABS(Item.AmountElementSurfaces) \ 10000000), '##') AS Aantal, "
                Else
                    strCommand += "TariffPrivate.Tariffcode_Dutch AS UPT, "
                    ' For integer columns SQL Server's / and % give the same results as \ and MOD
                    ' on the other path; here " - X" is part of the FORMAT pattern instead of
                    ' being appended.
                    strCommand += "IIF((Item.AmountElementSurfaces < 0), FORMAT((ABS(Item.AmountElementSurfaces / 100000) % 100), '## - X') , FORMAT(((Item.AmountElementSurfaces / 100000) % 100), '##')) AS Element, "
                    strCommand += "FORMAT((ABS(Item.AmountElementSurfaces) / 10000000), '##') AS Aantal, "
                End If
                ' Each item's amount is split by tariff id: below 32703 AmountPrivate +
                ' AmountInsurance is Honorarium and Techniek is 0, from 32703 up the sum is
                ' Techniek. Tariff id 32703 with 10 and 5 gives Honorarium 0 and Techniek 15.
                strCommand += "IIF(Item.TariffPrivate_ID < 32703 , Item.AmountPrivate + Item.AmountInsurance, 0) AS Honorarium, "
                strCommand += "IIF(Item.TariffPrivate_ID > 32702 , Item.AmountPrivate + Item.AmountInsurance, 0) AS Techniek, "
                strCommand += "Treatment.TreatmentDate AS TreatmentDate, "
                strCommand += "TariffPrivate.Description_Dutch AS Omschrijving, "
                ' TariffPrivate_ID is selected from both TariffPrivate and Item; the read loop
                ' fetches it as "Item.TariffPrivate_ID" off SQL Server and as "TariffPrivate_ID"
                ' on SQL Server, so changing either select item means checking both reads.
                strCommand += "TariffPrivate.TariffPrivate_ID, "
                strCommand += "Item.Treatment_ID, "
                strCommand += "Item.AmountPrivate, "
                strCommand += "Item.TariffPrivate_ID, "
                strCommand += "Item.AmountElementSurfaces AS AmountElementSurfaces, "
                strCommand += "Item.ID, "
                strCommand += "Treatment.Operator_ID, "
                strCommand += "Operator.E_Mail AS EMail, "
                strCommand += "Operator.PracticeNumber AS AgbPraktijk, "
                strCommand += "LTRIM(RTRIM(Operator.RetirementCode_PreFix)) + LTRIM(RTRIM(Operator.RetirementCode)) AS AgbOperator, "
                strCommand += "LTRIM(RTRIM(Operator.Initials + ' ' + LTRIM(RTRIM(LTRIM(RTRIM(Operator.Operator_Prefix + ' ' + Operator.LastName)))))) AS OperatorFirstAndLastName, "
                strCommand += "Patient.Patient_ID AS Patientnummer, "
                strCommand += "Treatment.Treatment_ID AS TreatmentID "
                strCommand += "FROM Patient, Treatment, Item, TariffPrivate, Operator "
                strCommand += "WHERE Patient.Patient_ID = Treatment.Patient_ID "
                strCommand += "AND Operator.Operator_ID = Treatment.Operator_ID "
                strCommand += "AND Patient.Patient_ID = ? "
                strCommand += "AND Treatment.InvoicePrivateOnOperator_ID = 0 "
                strCommand += "AND Treatment.Treatment_ID = Item.Treatment_ID "
                strCommand += "AND Treatment.InvoicePrivate_ID = 0 "
                strCommand += "AND Patient.Patient_ID = Treatment.Patient_ID "
                strCommand += "AND Item.TariffPrivate_ID = TariffPrivate.TariffPrivate_ID "
                strCommand += "AND TariffPrivate.Tariffcode_Dutch <> ''"
                strCommand += "AND Treatment.Correction < 2 "
                strCommand += "AND Item.AmountElementSurfaces > 0 "
                ' Rows come newest treatment date first with each treatment's rows together, which
                ' the grouping loop needs. Within a treatment the order (by code, or by Item.ID on
                ' SQL Server) decides which rows are read after a parked row and so can take over
                ' its Techniek.
                If Not IsSQLServer Then
                    strCommand += "ORDER BY Treatment.TreatmentDate DESC, Treatment.Treatment_ID DESC, UPT ASC"
                Else
                    strCommand += "ORDER BY Treatment.TreatmentDate DESC, Treatment.Treatment_ID DESC, Item.ID ASC"
                End If
                cmd = New OleDbCommand(strCommand, con)
                ' Same positional parameter as the patient query, taken again from strPatient_ID
                ' rather than from CurrentPatient.
                cmd.Parameters.AddWithValue("@Patient_ID", CInt(Val(strPatient_ID)))
                Try
                    If ((con.State And ConnectionState.Open) = 0) Then
                        con.Open()
                    End If
                    ' Both grids are emptied and unbound before the read, so if the read fails
                    ' they show nothing of the previous patient.
                    With Me.DataGridBegrotingen_Available
                        .AlternatingRowBackground = Brushes.AliceBlue
                        .Items.Clear()
                        .ItemsSource = Nothing
                    End With
                    With Me.DataGridBegrotingen_Selected
                        .AlternatingRowBackground = Brushes.AliceBlue
                        .Items.Clear()
                        .ItemsSource = Nothing
                    End With

                    reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default)
                    ' CurrentBegrotingen is cleared first, so it stays Nothing when the read fails
                    ' before the list is assigned.
                    CurrentBegrotingen = Nothing
                    Dim begroting As Request.Begroting = Nothing
                    Dim lBegrotingItems = New List(Of Request.Begroting)()
                    Dim strUPT As String = String.Empty
                    Dim strElement As String = String.Empty
                    Dim dblHonorarium As Double = 0.0
                    Dim dblTechniekKosten As Double = 0.0
                    Dim intAantal As Integer = 1

                    Dim strOmschrijving As String = String.Empty
                    Dim intTreatment_ID As Integer = 0
                    Dim bAuthorized As Boolean = False
                    Dim datTreatmentDatum As DateTime = Today
                    Dim strAGBOperator As String = String.Empty
                    Dim strAGBPraktijk As String = String.Empty
                    Dim strOperatorEMail As String = String.Empty
                    Dim intItemID As Long = 1
                    Dim PreviousTreatment_ID As Long = 0 ' Ter controle van een nieuwe Treatment_ID
                    Dim counter = 0
                    Dim intTariffPrivateID As Integer = 0

                    ' Shrinks every parked-row array to a single slot. counter always points at
                    ' the next free slot, and each array is grown one past it after a row is
                    ' parked, so the last slot is always spare, with Techniek 0 and no code.
                    ReDim Preserve intTariffPrivatesCheck(counter)
                    ReDim Preserve intTreatmentIDCheck(counter)
                    ReDim Preserve bAuthorizedCheck(counter)
                    ReDim Preserve strTariffcodeCheck(counter)
                    ReDim Preserve strElementCheck(counter)
                    ReDim Preserve dblTechniekKostenCheck(counter)
                    ReDim Preserve intAantalCheck(counter)
                    ReDim Preserve datTreatmentDatumCheck(counter)
                    ReDim Preserve strOperatorAGBsCheck(counter)
                    ReDim Preserve strPraktijkAGBsCheck(counter)
                    ReDim Preserve strOperatorEMailsCheck(counter)
                    ReDim Preserve strOmschrijvingsCheck(counter)

                    While reader.Read
                        ' A change of TreatmentID closes the previous group; before the first row
                        ' there is no group, hence the > 0 test. Closing emits every parked entry
                        ' whose Techniek is still non-zero as its own item with Honorarium 0,
                        ' zeroes it so it is emitted only once, and keeps the group only if it has
                        ' at least one item.
                        If PreviousTreatment_ID <> reader.Item("TreatmentID") Then
                            If PreviousTreatment_ID > 0 Then
                                For intIndex = LBound(strTariffcodeCheck) To UBound(strTariffcodeCheck)
                                    If dblTechniekKostenCheck(intIndex) <> 0 Then
                                        If intAantalCheck(intIndex) = 0 Then intAantalCheck(intIndex) = 1
                                        ' A parked row contributes only its Techniek; a parked row
                                        ' whose Techniek was 0, or was taken over by a later row,
                                        ' never becomes an item.
                                        begroting.BegrotingItem.Add(New Request.BegrotingItem() With {
                                            .TreatmentID = intTreatmentIDCheck(intIndex),
                                            .Machtiging = bAuthorizedCheck(intIndex),
                                            .UPT = TariffCode2TrimmedExtendedCode(strTariffcodeCheck(intIndex)),
                                            .Element = strElementCheck(intIndex),
                                            .Honorarium = 0,
                                            .IsWlz = bIsWlz,
                                            .Techniek = dblTechniekKostenCheck(intIndex),
                                            .Aantal = intAantalCheck(intIndex),
                                            .TreatmentDate = datTreatmentDatumCheck(intIndex),
                                            .AgbOperator = strOperatorAGBsCheck(intIndex),
                                            .AgbPraktijk = strPraktijkAGBsCheck(intIndex),
                                            .EMail = strOperatorEMailsCheck(intIndex),
                                            .Omschrijving = strOmschrijvingsCheck(intIndex)
                                        })
                                        dblTechniekKostenCheck(intIndex) = 0
                                    End If
                                Next
                                If begroting.BegrotingItem.Count <> 0 Then lBegrotingItems.Add(begroting)
                            End If

                            intItemID += 1
                            PreviousTreatment_ID = reader.Item("TreatmentID")

                            ' The new group takes its id, an unchecked state, the operator name
                            ' and the treatment date from the first row of the treatment.
                            begroting = New Request.Begroting() With {
                                .TreatmentID = PreviousTreatment_ID,
                                .IsChecked = False,
                                .Operator_LastName = reader.Item("OperatorFirstAndLastName"),
                                .TreatmentDate = reader.Item("TreatmentDate")
                            }
                        End If

                        If Not IsSQLServer Then
                            strUPT = reader.Item("UPT").ToString
                        Else
                            strUPT = reader.Item("UPT").ToString
                        End If
                        If Not IsSQLServer Then
                            intTariffPrivateID = Val(reader.Item("Item.TariffPrivate_ID").ToString)
                        Else
                            intTariffPrivateID = Val(reader.Item("TariffPrivate_ID").ToString)
                        End If
                        strElement = reader.Item("Element").ToString
                        ' Honorarium and Techniek come from the SQL split by tariff id, so for any
                        ' one row at least one of them is 0.
                        dblHonorarium = reader.Item("Honorarium")
                        dblTechniekKosten = reader.Item("Techniek")
                        ' An empty Aantal, which is a zero formatted with "##", gives Val 0 and is
                        ' counted as one.
                        intAantal = Val(reader.Item("Aantal").ToString)
                        If intAantal = 0 Then intAantal = 1
                        strOmschrijving = reader.Item("Omschrijving")

                        intTreatment_ID = Val(reader.Item("TreatmentID").ToString)
                        ' The text of Machtiging is converted to Boolean for a parked row; a
                        ' directly listed item below takes the raw column value instead.
                        bAuthorized = reader.Item("Machtiging").ToString
                        datTreatmentDatum = reader.Item("TreatmentDate")
                        strAGBOperator = reader.Item("AgbOperator")
                        strAGBPraktijk = reader.Item("AgbPraktijk")
                        strOperatorEMail = reader.Item("EMail")

                        Dim bAddTreatment = False
                        ' Codes that are empty, or at most two characters long after trimming, are
                        ' dropped without creating an item.
                        If strUPT.Trim <> "" Then
                            If strUPT.Trim.Length > 2 Then
                                ' Codes whose second and third characters are "00", other than the
                                ' Q00.. correction codes, are not listed directly, except the C, P,
                                ' J and K codes named below. They are
                                ' rewritten through UPT2Code, keeping the first letter, and parked
                                ' in the Check arrays with their Techniek. A later row of the same
                                ' treatment whose code equals the rewritten code takes over that
                                ' Techniek. Whatever is still parked when the treatment ends
                                ' becomes its own item with Honorarium 0.
                                If strUPT.Substring(1, 2) = "00" And strUPT.Substring(0, 1) <> "Q" Then
                                    ' Niet voor patienten met correcties (Q00..) toevoegen aan begrotingslijst
                                    If Not (strUPT.Trim = "C001" Or strUPT.Trim = "C002" Or strUPT.Trim = "C003" Or
                               strUPT.Trim = "P001" Or strUPT.Trim = "P002" Or strUPT.Trim = "P003" Or strUPT.Trim = "P004" Or
                               strUPT.Trim = "J001" Or strUPT.Trim = "J002" Or strUPT.Trim = "K001" Or strUPT.Trim = "K002" Or strUPT.Trim = "K003") Then

                                        ' Only the last five digits of AmountElementSurfaces go to
                                        ' UPT2Code, with the tariff id and treatment date; for
                                        ' 20460003 that is 60003. The first letter of the original
                                        ' code is kept, the result passes through
                                        ' TariffCode2TrimmedExtendedCode, and two spaces are
                                        ' appended before parking.
                                        Dim AmountElementSurfaces_UBigint As Long = CLng(reader.Item("AmountElementSurfaces")) Mod 100000
                                        strUPT = strUPT.Substring(0, 1) + UPT2Code(AmountElementSurfaces_UBigint, intTariffPrivateID, datTreatmentDatum)
                                        strUPT = TariffCode2TrimmedExtendedCode(strUPT)
                                        strUPT += "  "

                                        ' Both outcomes of this test store the row in slot counter
                                        ' in the same way and grow every array by one.
                                        If strUPT.Substring(1, 2) <> "00" Then

                                            ' The parked row keeps its code, Techniek, count,
                                            ' element, date, operator data and a description with
                                            ' the rewritten code appended; its Honorarium is not
                                            ' kept.
                                            strTariffcodeCheck(counter) = strUPT
                                            intTreatmentIDCheck(counter) = intTreatment_ID
                                            bAuthorizedCheck(counter) = bAuthorized
                                            strElementCheck(counter) = strElement
                                            dblTechniekKostenCheck(counter) = dblTechniekKosten
                                            intAantalCheck(counter) = intAantal
                                            datTreatmentDatumCheck(counter) = datTreatmentDatum
                                            strOperatorAGBsCheck(counter) = strAGBOperator
                                            strPraktijkAGBsCheck(counter) = strAGBPraktijk
                                            strOperatorEMailsCheck(counter) = strOperatorEMail
                                            intTariffPrivatesCheck(counter) = intTariffPrivateID
                                            strOmschrijvingsCheck(counter) = strOmschrijving + " " + strUPT
                                            counter += 1
                                            ReDim Preserve intTreatmentIDCheck(counter)
                                            ReDim Preserve intTariffPrivatesCheck(counter)
                                            ReDim Preserve bAuthorizedCheck(counter)
                                            ReDim Preserve strTariffcodeCheck(counter)
                                            ReDim Preserve strElementCheck(counter)
                                            ReDim Preserve dblTechniekKostenCheck(counter)
                                            ReDim Preserve intAantalCheck(counter)
                                            ReDim Preserve datTreatmentDatumCheck(counter)
                                            ReDim Preserve strOperatorAGBsCheck(counter)
                                            ReDim Preserve strPraktijkAGBsCheck(counter)
                                            ReDim Preserve strOperatorEMailsCheck(counter)
                                            ReDim Preserve strOmschrijvingsCheck(counter)
                                        Else
                                            strTariffcodeCheck(counter) = strUPT
                                            intTreatmentIDCheck(counter) = intTreatment_ID
                                            bAuthorizedCheck(counter) = bAuthorized
                                            strElementCheck(counter) = strElement
                                            dblTechniekKostenCheck(counter) = dblTechniekKosten
                                            intAantalCheck(counter) = intAantal
                                            datTreatmentDatumCheck(counter) = datTreatmentDatum
                                            strOperatorAGBsCheck(counter) = strAGBOperator
                                            strPraktijkAGBsCheck(counter) = strAGBPraktijk
                                            strOperatorEMailsCheck(counter) = strOperatorEMail
                                            intTariffPrivatesCheck(counter) = intTariffPrivateID
                                            strOmschrijvingsCheck(counter) = strOmschrijving + " " + strUPT
                                            counter += 1
                                            ReDim Preserve intTreatmentIDCheck(counter)
                                            ReDim Preserve intTariffPrivatesCheck(counter)
                                            ReDim Preserve bAuthorizedCheck(counter)
                                            ReDim Preserve strTariffcodeCheck(counter)
                                            ReDim Preserve strElementCheck(counter)
                                            ReDim Preserve dblTechniekKostenCheck(counter)
                                            ReDim Preserve intAantalCheck(counter)
                                            ReDim Preserve datTreatmentDatumCheck(counter)
                                            ReDim Preserve strOperatorAGBsCheck(counter)
                                            ReDim Preserve strPraktijkAGBsCheck(counter)
                                            ReDim Preserve strOperatorEMailsCheck(counter)
                                            ReDim Preserve strOmschrijvingsCheck(counter)
                                        End If
                                        ' True here means the row was parked and is not listed
                                        ' directly; the C, P, J and K codes in the list above set
                                        ' it False and are listed like any other code.
                                        bAddTreatment = True
                                    Else
                                        bAddTreatment = False
                                    End If

                                End If
                                ' A directly listed row starts with Techniek 0, so its own
                                ' Techniek column is discarded. The first parked entry whose code,
                                ' after TariffCode2TrimmedExtendedCode, equals this row's code and
                                ' still has non-zero Techniek supplies it, and is zeroed so it is
                                ' claimed only once. Slots with no code, such as the spare last
                                ' slot, are skipped.
                                If Not bAddTreatment Then
                                    dblTechniekKosten = 0.0
                                    For intIndex = (LBound(strTariffcodeCheck)) To UBound(strTariffcodeCheck)
                                        If strTariffcodeCheck(intIndex) <> Nothing Then
                                            If TariffCode2TrimmedExtendedCode(strTariffcodeCheck(intIndex)) = strUPT Then
                                                If dblTechniekKostenCheck(intIndex) <> 0 Then
                                                    dblTechniekKosten = dblTechniekKostenCheck(intIndex)
                                                    dblTechniekKostenCheck(intIndex) = 0
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' The listed item takes Honorarium from the row, Techniek as
                                    ' found above, and Machtiging, date and operator fields
                                    ' straight from the reader.
                                    begroting.BegrotingItem.Add(New Request.BegrotingItem() With {
                                        .TreatmentID = CLng(reader.Item("TreatmentID")),
                                        .Machtiging = reader.Item("Machtiging"),
                                        .UPT = TariffCode2TrimmedExtendedCode(strUPT),
                                        .Element = strElement,
                                        .Honorarium = dblHonorarium,
                                        .IsWlz = bIsWlz,
                                        .Techniek = dblTechniekKosten,
                                        .Aantal = intAantal,
                                        .TreatmentDate = reader.Item("TreatmentDate"),
                                        .AgbOperator = reader.Item("AgbOperator"),
                                        .AgbPraktijk = reader.Item("AgbPraktijk"),
                                        .EMail = reader.Item("EMail"),
                                        .Omschrijving = strOmschrijving
                                        })
                                End If
                            End If
                        End If
                    End While
                    reader.Close()
                    ' The last treatment is closed here because no further TreatmentID change
                    ' triggers it: its leftover parked Techniek is emitted and the group is kept
                    ' if it has items.
                    If PreviousTreatment_ID > 0 Then
                        'Laatste Treatment_ID verwerken als dat niet met een gebeurd is
                        For intIndex = LBound(strTariffcodeCheck) To UBound(strTariffcodeCheck)
                            If dblTechniekKostenCheck(intIndex) <> 0 Then
                                If intAantalCheck(intIndex) = 0 Then intAantalCheck(intIndex) = 1
                                begroting.BegrotingItem.Add(New Request.BegrotingItem() With {
                                    .TreatmentID = intTreatmentIDCheck(intIndex),
                                    .Machtiging = bAuthorizedCheck(intIndex),
                                    .UPT = TariffCode2TrimmedExtendedCode(strTariffcodeCheck(intIndex)),
                                    .Element = strElementCheck(intIndex),
                                    .Honorarium = 0,
                                    .IsWlz = bIsWlz,
                                    .Techniek = dblTechniekKostenCheck(intIndex),
                                    .Aantal = intAantalCheck(intIndex),
                                    .TreatmentDate = datTreatmentDatumCheck(intIndex),
                                    .AgbOperator = strOperatorAGBsCheck(intIndex),
                                    .AgbPraktijk = strPraktijkAGBsCheck(intIndex),
                                    .EMail = strOperatorEMailsCheck(intIndex),
                                    .Omschrijving = strOmschrijvingsCheck(intIndex)
                                    })
                                dblTechniekKostenCheck(intIndex) = 0
                            End If
                        Next
                        If begroting.BegrotingItem.Count <> 0 Then lBegrotingItems.Add(begroting)
                    End If

                    ' The grid binds directly to the list. Columns 0, 1 and 3 are made read-only
                    ' and column 2 stays editable; the styles come from resources, and
                    ' TryFindResource yields Nothing when a key is absent.
                    CurrentBegrotingen = lBegrotingItems
                    Me.DataGridBegrotingen_Available.ItemsSource = CurrentBegrotingen
                    Me.DataGridBegrotingen_Available.Columns(0).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                    Me.DataGridBegrotingen_Available.Columns(0).CellStyle = TryFindResource("DataGridCellCenter")
                    Me.DataGridBegrotingen_Available.Columns(0).IsReadOnly = True

                    Me.DataGridBegrotingen_Available.Columns(1).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                    Me.DataGridBegrotingen_Available.Columns(1).CellStyle = TryFindResource("DataGridCellRight")
                    Me.DataGridBegrotingen_Available.Columns(1).IsReadOnly = True

                    Me.DataGridBegrotingen_Available.Columns(2).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                    Me.DataGridBegrotingen_Available.Columns(2).CellStyle = TryFindResource("DataGridCellCenter")

                    Me.DataGridBegrotingen_Available.Columns(3).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                    Me.DataGridBegrotingen_Available.Columns(3).CellStyle = TryFindResource("DataGridCellLeft")
                    Me.DataGridBegrotingen_Available.Columns(3).IsReadOnly = True


                    ' With any groups the available grid is shown, and the selected-items grid
                    ' only when its ItemsSource is set, which this section cleared above. With
                    ' none, both grids hide and both not-available labels show
                    ' m_strBegroting_NotAvailable.
                    If CurrentBegrotingen.Count > 0 Then
                        lblBegrotingen_NotAvailable.Visibility = Visibility.Hidden
                        DataGridBegrotingen_Available.Visibility = Visibility.Visible
                        lblBegrotingen_Available.Visibility = Visibility.Visible
                        If DataGridBegrotingen_Selected.ItemsSource IsNot Nothing Then
                            DataGridBegrotingen_Selected.Visibility = Visibility.Visible
                            lblBegrotingsItems_NotAvailable.Visibility = Visibility.Hidden
                            lblBegrotingsItems_Available.Visibility = Visibility.Visible
                            lblBegrotingsItems_Available.Foreground = New SolidColorBrush(Colors.Red)
                            lblBegrotingsItems_Available.FontWeight = FontWeights.Bold
                            lblBegrotingsItems_Available.Content = m_strBegrotingsItems_Available_Items_NoSelection
                        Else
                            DataGridBegrotingen_Selected.Visibility = Visibility.Hidden
                            lblBegrotingsItems_NotAvailable.Visibility = Visibility.Visible
                            lblBegrotingsItems_Available.Visibility = Visibility.Hidden
                            txtBegrotingsItems_NotAvailable.Text = m_strBegrotingsItems_NotAvailable
                        End If
                    Else
                        DataGridBegrotingen_Available.Visibility = Visibility.Hidden
                        DataGridBegrotingen_Selected.Visibility = Visibility.Hidden
                        lblBegrotingen_Available.Visibility = Visibility.Hidden
                        lblBegrotingsItems_Available.Visibility = Visibility.Hidden
                        lblBegrotingen_NotAvailable.Visibility = Visibility.Visible
                        lblBegrotingsItems_NotAvailable.Visibility = Visibility.Visible
                        lblBegrotingen_NotAvailable.Content = m_strBegroting_NotAvailable
                        txtBegrotingsItems_NotAvailable.Text = m_strBegroting_NotAvailable
                    End If

                Catch ex As OleDbException
                    ' A database error in this section only updates the status bar; loading
                    ' continues with the treatments section.
                    Me.lblStatusBarAccesstext.Content = "De MeldaVik database kan niet worden geopend voor een begroting."
                Catch ex As Exception
                    MsgBox("De MeldaVik database kan niet worden geopend." + Environment.NewLine + ex.Message, vbQuestion + vbMsgBoxSetForeground, "MeldaVik")
                End Try

                'Behandelingen
                Me.lblStatusBarAccesstext.Content = "Database openen... behandelingen"
                ' Same query as the begroting pass except for the invoice filter: treatments with
                ' a non-zero InvoicePrivateOnOperator_ID, with no test on InvoicePrivate_ID. A
                ' treatment's items therefore land in at most one of the two passes.
                strCommand = "SELECT "
                strCommand += "TariffPrivate.Authorization_Obliged As Machtiging, "
                If Not IsSQLServer Then
                    strCommand += "TariffPrivate.Tariffcode_Dutch As UPT, "
                    strCommand += "IIF((Item.AmountElementSurfaces < 0), FORMAT((ABS(Item.AmountElementSurfaces \ 100000) MOD 100), '##') & ' - X', FORMAT(((Item.AmountElementSurfaces \ 100000) MOD 100), '##')) AS Element, "
                    strCommand += "FORMAT((ABS(Item.AmountElementSurfaces) \ 10000000), '##') AS Aantal, "
                Else
                    strCommand += "TariffPrivate.Tariffcode_Dutch AS UPT, "
                    strCommand += "IIF((Item.AmountElementSurfaces < 0), FORMAT((ABS(Item.AmountElementSurfaces / 100000) % 100), '## - X') , FORMAT(((Item.AmountElementSurfaces / 100000) % 100), '##')) AS Element, "
                    strCommand += "FORMAT((ABS(Item.AmountElementSurfaces) / 10000000), '##') AS Aantal, "
                End If
                strCommand += "IIF(Item.TariffPrivate_ID < 32703 , Item.AmountPrivate + Item.AmountInsurance, 0) AS Honorarium, "
                strCommand += "IIF(Item.TariffPrivate_ID > 32702 , Item.AmountPrivate + Item.AmountInsurance, 0) AS Techniek, "
                strCommand += "Treatment.TreatmentDate AS TreatmentDate, "
                strCommand += "TariffPrivate.Description_Dutch AS Omschrijving, "
                strCommand += "TariffPrivate.TariffPrivate_ID, "
                strCommand += "Item.Treatment_ID, "
                strCommand += "Item.AmountPrivate, "
                strCommand += "Item.TariffPrivate_ID, "
                strCommand += "Item.AmountElementSurfaces AS AmountElementSurfaces, "
                strCommand += "Item.ID, "
                strCommand += "Treatment.Operator_ID, "
                strCommand += "Operator.E_Mail AS EMail, "
                strCommand += "Operator.PracticeNumber AS AgbPraktijk, "
                strCommand += "LTRIM(RTRIM(Operator.RetirementCode_PreFix)) + LTRIM(RTRIM(Operator.RetirementCode)) AS AgbOperator, "
                strCommand += "LTRIM(RTRIM(Operator.Initials + ' ' + LTRIM(RTRIM(LTRIM(RTRIM(Operator.Operator_Prefix + ' ' + Operator.LastName)))))) AS OperatorFirstAndLastName, "
                strCommand += "Patient.Patient_ID AS Patientnummer, "
                strCommand += "Treatment.Treatment_ID AS TreatmentID "
                strCommand += "FROM Patient, Treatment, Item, TariffPrivate, Operator "
                strCommand += "WHERE Patient.Patient_ID = Treatment.Patient_ID "
                strCommand += "AND Operator.Operator_ID = Treatment.Operator_ID "
                strCommand += "AND Patient.Patient_ID = ? "
                strCommand += "AND Treatment.InvoicePrivateOnOperator_ID <> 0 "
                strCommand += "AND Treatment.Treatment_ID = Item.Treatment_ID "
                strCommand += "AND Patient.Patient_ID = Treatment.Patient_ID "
                strCommand += "AND Item.TariffPrivate_ID = TariffPrivate.TariffPrivate_ID "
                strCommand += "AND TariffPrivate.Tariffcode_Dutch <> ''"
                strCommand += "AND Treatment.Correction < 2 "
                strCommand += "AND Item.AmountElementSurfaces > 0 "
                If Not IsSQLServer Then
                    strCommand += "ORDER BY Treatment.TreatmentDate DESC, Treatment.Treatment_ID DESC, UPT ASC"
                Else
                    strCommand += "ORDER BY Treatment.TreatmentDate DESC, Treatment.Treatment_ID DESC, Item.ID ASC"
                End If
                cmd = New OleDbCommand(strCommand, con)
                cmd.Parameters.AddWithValue("@Patient_ID", CInt(Val(strPatient_ID)))
                Try
                    If ((con.State And ConnectionState.Open) = 0) Then
                        con.Open()
                    End If
                    With Me.DataGridBehandelingen_Available
                        .AlternatingRowBackground = Brushes.AliceBlue
                        .Items.Clear()
                        .ItemsSource = Nothing
                    End With
                    With Me.DataGridBehandelingen_Selected
                        .AlternatingRowBackground = Brushes.AliceBlue
                        .Items.Clear()
                        .ItemsSource = Nothing
                    End With

                    reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default)
                    CurrentBehandelingen = Nothing
                    Dim Behandeling As Request.Behandeling = Nothing
                    Dim lBehandelingsItems As List(Of Request.Behandeling) = New List(Of Request.Behandeling)()
                    Dim strUPT As String = String.Empty
                    Dim strElement As String = String.Empty
                    Dim dblHonorarium As Double = 0.0
                    Dim dblTechniekKosten As Double = 0.0
                    Dim intAantal As Integer = 1

                    Dim strOmschrijving As String = String.Empty
                    Dim intTreatment_ID As Integer = 0
                    Dim bAuthorized As Boolean = False
                    Dim datTreatmentDatum As DateTime = Today
                    Dim strAGBOperator As String = String.Empty
                    Dim strAGBPraktijk As String = String.Empty
                    Dim strOperatorEMail As String = String.Empty
                    Dim intItemID As Long = 1
                    Dim PreviousTreatment_ID As Long = 0 ' Ter controle van een nieuwe Treatment_ID
                    Dim counter = 0
                    Dim intTariffPrivateID As Integer = 0

                    ' Shrinks the shared arrays back to one slot; slot 0 keeps the values left by
                    ' the begroting pass, and when that pass ran to its end its Techniek is 0, so
                    ' the leftover is neither emitted nor matched here.
                    ReDim Preserve intTariffPrivatesCheck(counter)
                    ReDim Preserve intTreatmentIDCheck(counter)
                    ReDim Preserve bAuthorizedCheck(counter)
                    ReDim Preserve strTariffcodeCheck(counter)
                    ReDim Preserve strElementCheck(counter)
                    ReDim Preserve dblTechniekKostenCheck(counter)
                    ReDim Preserve intAantalCheck(counter)
                    ReDim Preserve datTreatmentDatumCheck(counter)
                    ReDim Preserve strOperatorAGBsCheck(counter)
                    ReDim Preserve strPraktijkAGBsCheck(counter)
                    ReDim Preserve strOperatorEMailsCheck(counter)
                    ReDim Preserve strOmschrijvingsCheck(counter)

                    While reader.Read
                        ' Grouping follows the begroting pass exactly, building Behandeling groups
                        ' of BehandelingsItem entries; counter restarts at 0, so new parked rows
                        ' overwrite the arrays from slot 0 upward.
                        If PreviousTreatment_ID <> reader.Item("TreatmentID") Then
                            If PreviousTreatment_ID > 0 Then
                                For intIndex = LBound(strTariffcodeCheck) To UBound(strTariffcodeCheck)
                                    If dblTechniekKostenCheck(intIndex) <> 0 Then
                                        If intAantalCheck(intIndex) = 0 Then intAantalCheck(intIndex) = 1
                                        Behandeling.BehandelingsItem.Add(New Request.BehandelingsItem() With {
                                        .TreatmentID = intTreatmentIDCheck(intIndex),
                                        .Machtiging = bAuthorizedCheck(intIndex),
                                        .UPT = TariffCode2TrimmedExtendedCode(strTariffcodeCheck(intIndex)),
                                        .Element = strElementCheck(intIndex),
                                        .Honorarium = 0,
                                        .IsWlz = bIsWlz,
                                        .Techniek = dblTechniekKostenCheck(intIndex),
                                        .Aantal = intAantalCheck(intIndex),
                                        .TreatmentDate = datTreatmentDatumCheck(intIndex),
                                        .AgbOperator = strOperatorAGBsCheck(intIndex),
                                        .AgbPraktijk = strPraktijkAGBsCheck(intIndex),
                                        .EMail = strOperatorEMailsCheck(intIndex),
                                        .Omschrijving = strOmschrijvingsCheck(intIndex)
                                    })
                                        dblTechniekKostenCheck(intIndex) = 0
                                    End If
                                Next
                                If Behandeling.BehandelingsItem.Count <> 0 Then lBehandelingsItems.Add(Behandeling)
                            End If

                            intItemID += 1
                            PreviousTreatment_ID = reader.Item("TreatmentID")
                            Behandeling = New Request.Behandeling() With {
                            .TreatmentID = PreviousTreatment_ID,
                            .IsChecked = False,
                            .Operator_LastName = reader.Item("OperatorFirstAndLastName"),
                            .TreatmentDate = reader.Item("TreatmentDate")
                        }
                        End If

                        If Not IsSQLServer Then
                            strUPT = reader.Item("UPT").ToString
                        Else
                            strUPT = reader.Item("UPT").ToString
                        End If
                        If Not IsSQLServer Then
                            intTariffPrivateID = Val(reader.Item("Item.TariffPrivate_ID").ToString)
                        Else
                            intTariffPrivateID = Val(reader.Item("TariffPrivate_ID").ToString)
                        End If
                        strElement = reader.Item("Element").ToString
                        dblHonorarium = reader.Item("Honorarium")
                        dblTechniekKosten = reader.Item("Techniek")
                        intAantal = Val(reader.Item("Aantal").ToString)
                        If intAantal = 0 Then intAantal = 1
                        strOmschrijving = reader.Item("Omschrijving")

                        intTreatment_ID = Val(reader.Item("TreatmentID").ToString)
                        bAuthorized = reader.Item("Machtiging").ToString
                        datTreatmentDatum = reader.Item("TreatmentDate")
                        strAGBOperator = reader.Item("AgbOperator")
                        strAGBPraktijk = reader.Item("AgbPraktijk")
                        strOperatorEMail = reader.Item("EMail")

                        Dim bAddTreatment = False
                        If strUPT.Trim <> "" Then
                            If strUPT.Trim.Length > 2 Then
                                ' The same codes are rewritten and parked here as in the begroting
                                ' pass, with the same exception list.
                                If strUPT.Substring(1, 2) = "00" And strUPT.Substring(0, 1) <> "Q" Then
                                    ' Niet voor patienten met correcties (Q00..) toevoegen aan begrotingslijst
                                    If Not (strUPT.Trim = "C001" Or strUPT.Trim = "C002" Or strUPT.Trim = "C003" Or
                               strUPT.Trim = "P001" Or strUPT.Trim = "P002" Or strUPT.Trim = "P003" Or strUPT.Trim = "P004" Or
                               strUPT.Trim = "J001" Or strUPT.Trim = "J002" Or strUPT.Trim = "K001" Or strUPT.Trim = "K002" Or strUPT.Trim = "K003") Then

                                        Dim AmountElementSurfaces_UBigint As Long = CLng(reader.Item("AmountElementSurfaces")) Mod 100000
                                        strUPT = strUPT.Substring(0, 1) + UPT2Code(AmountElementSurfaces_UBigint, intTariffPrivateID, datTreatmentDatum)
                                        strUPT = TariffCode2TrimmedExtendedCode(strUPT)
                                        strUPT += "  "

                                        If strUPT.Substring(1, 2) <> "00" Then

                                            strTariffcodeCheck(counter) = strUPT
                                            intTreatmentIDCheck(counter) = intTreatment_ID
                                            bAuthorizedCheck(counter) = bAuthorized
                                            strElementCheck(counter) = strElement
                                            dblTechniekKostenCheck(counter) = dblTechniekKosten
                                            intAantalCheck(counter) = intAantal
                                            datTreatmentDatumCheck(counter) = datTreatmentDatum
                                            strOperatorAGBsCheck(counter) = strAGBOperator
                                            strPraktijkAGBsCheck(counter) = strAGBPraktijk
                                            strOperatorEMailsCheck(counter) = strOperatorEMail
                                            intTariffPrivatesCheck(counter) = intTariffPrivateID
                                            strOmschrijvingsCheck(counter) = strOmschrijving + " " + strUPT
                                            counter += 1
                                            ReDim Preserve intTreatmentIDCheck(counter)
                                            ReDim Preserve intTariffPrivatesCheck(counter)
                                            ReDim Preserve bAuthorizedCheck(counter)
                                            ReDim Preserve strTariffcodeCheck(counter)
                                            ReDim Preserve strElementCheck(counter)
                                            ReDim Preserve dblTechniekKostenCheck(counter)
                                            ReDim Preserve intAantalCheck(counter)
                                            ReDim Preserve datTreatmentDatumCheck(counter)
                                            ReDim Preserve strOperatorAGBsCheck(counter)
                                            ReDim Preserve strPraktijkAGBsCheck(counter)
                                            ReDim Preserve strOperatorEMailsCheck(counter)
                                            ReDim Preserve strOmschrijvingsCheck(counter)
                                        Else
                                            strTariffcodeCheck(counter) = strUPT
                                            intTreatmentIDCheck(counter) = intTreatment_ID
                                            bAuthorizedCheck(counter) = bAuthorized
                                            strElementCheck(counter) = strElement
                                            dblTechniekKostenCheck(counter) = dblTechniekKosten
                                            intAantalCheck(counter) = intAantal
                                            datTreatmentDatumCheck(counter) = datTreatmentDatum
                                            strOperatorAGBsCheck(counter) = strAGBOperator
                                            strPraktijkAGBsCheck(counter) = strAGBPraktijk
                                            strOperatorEMailsCheck(counter) = strOperatorEMail
                                            intTariffPrivatesCheck(counter) = intTariffPrivateID
                                            strOmschrijvingsCheck(counter) = strOmschrijving + " " + strUPT
                                            counter += 1
                                            ReDim Preserve intTreatmentIDCheck(counter)
                                            ReDim Preserve intTariffPrivatesCheck(counter)
                                            ReDim Preserve bAuthorizedCheck(counter)
                                            ReDim Preserve strTariffcodeCheck(counter)
                                            ReDim Preserve strElementCheck(counter)
                                            ReDim Preserve dblTechniekKostenCheck(counter)
                                            ReDim Preserve intAantalCheck(counter)
                                            ReDim Preserve datTreatmentDatumCheck(counter)
                                            ReDim Preserve strOperatorAGBsCheck(counter)
                                            ReDim Preserve strPraktijkAGBsCheck(counter)
                                            ReDim Preserve strOperatorEMailsCheck(counter)
                                            ReDim Preserve strOmschrijvingsCheck(counter)
                                        End If
                                        bAddTreatment = True
                                    Else
                                        bAddTreatment = False
                                    End If

                                End If
                                ' As in the begroting pass, a listed row's Techniek comes only
                                ' from a matching parked entry, never from its own column.
                                If Not bAddTreatment Then
                                    dblTechniekKosten = 0.0
                                    For intIndex = (LBound(strTariffcodeCheck)) To UBound(strTariffcodeCheck)
                                        If strTariffcodeCheck(intIndex) <> Nothing Then
                                            If TariffCode2TrimmedExtendedCode(strTariffcodeCheck(intIndex)) = strUPT Then
                                                If dblTechniekKostenCheck(intIndex) <> 0 Then
                                                    dblTechniekKosten = dblTechniekKostenCheck(intIndex)
                                                    dblTechniekKostenCheck(intIndex) = 0
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Next
                                    Behandeling.BehandelingsItem.Add(New Request.BehandelingsItem() With {
                                    .TreatmentID = CLng(reader.Item("TreatmentID")),
                                    .Machtiging = reader.Item("Machtiging"),
                                    .UPT = TariffCode2TrimmedExtendedCode(strUPT),
                                    .Element = strElement,
                                    .Honorarium = dblHonorarium,
                                    .IsWlz = bIsWlz,
                                    .Techniek = dblTechniekKosten,
                                    .Aantal = intAantal,
                                    .TreatmentDate = reader.Item("TreatmentDate"),
                                    .AgbOperator = reader.Item("AgbOperator"),
                                    .AgbPraktijk = reader.Item("AgbPraktijk"),
                                    .EMail = reader.Item("EMail"),
                                    .Omschrijving = strOmschrijving
                                })
                                End If
                            End If
                        End If
                    End While
                    reader.Close()
                    ' Closes the last Behandeling group in the same way as the last begroting
                    ' group.
                    If PreviousTreatment_ID > 0 Then
                        'Laatste Treatment_ID verwerken als dat niet met een gebeurd is
                        For intIndex = LBound(strTariffcodeCheck) To UBound(strTariffcodeCheck)
                            If dblTechniekKostenCheck(intIndex) <> 0 Then
                                If intAantalCheck(intIndex) = 0 Then intAantalCheck(intIndex) = 1
                                Behandeling.BehandelingsItem.Add(New Request.BehandelingsItem() With {
                                .TreatmentID = intTreatmentIDCheck(intIndex),
                                .Machtiging = bAuthorizedCheck(intIndex),
                                .UPT = TariffCode2TrimmedExtendedCode(strTariffcodeCheck(intIndex)),
                                .Element = strElementCheck(intIndex),
                                .Honorarium = 0,
                                .IsWlz = bIsWlz,
                                .Techniek = dblTechniekKostenCheck(intIndex),
                                .Aantal = intAantalCheck(intIndex),
                                .TreatmentDate = datTreatmentDatumCheck(intIndex),
                                .AgbOperator = strOperatorAGBsCheck(intIndex),
                                .AgbPraktijk = strPraktijkAGBsCheck(intIndex),
                                .EMail = strOperatorEMailsCheck(intIndex),
                                .Omschrijving = strOmschrijvingsCheck(intIndex)
                            })
                                dblTechniekKostenCheck(intIndex) = 0
                            End If
                        Next
                        If Behandeling.BehandelingsItem.Count <> 0 Then lBehandelingsItems.Add(Behandeling)
                    End If

                    ' The treatment grid gets the same column styles and read-only settings as the
                    ' begroting grid.
                    CurrentBehandelingen = lBehandelingsItems
                    Me.DataGridBehandelingen_Available.ItemsSource = CurrentBehandelingen
                    Me.DataGridBehandelingen_Available.Columns(0).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                    Me.DataGridBehandelingen_Available.Columns(0).CellStyle = TryFindResource("DataGridCellCenter")
                    Me.DataGridBehandelingen_Available.Columns(0).IsReadOnly = True

                    Me.DataGridBehandelingen_Available.Columns(1).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                    Me.DataGridBehandelingen_Available.Columns(1).CellStyle = TryFindResource("DataGridCellRight")
                    Me.DataGridBehandelingen_Available.Columns(1).IsReadOnly = True

                    Me.DataGridBehandelingen_Available.Columns(2).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                    Me.DataGridBehandelingen_Available.Columns(2).CellStyle = TryFindResource("DataGridCellCenter")

                    Me.DataGridBehandelingen_Available.Columns(3).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                    Me.DataGridBehandelingen_Available.Columns(3).CellStyle = TryFindResource("DataGridCellLeft")
                    Me.DataGridBehandelingen_Available.Columns(3).IsReadOnly = True

                    ' Unlike the begroting branch, no text, colour or weight is set on
                    ' lblBehandelingsItems_Available when the selected grid has a source.
                    If CurrentBehandelingen.Count > 0 Then
                        lblBehandelingen_NotAvailable.Visibility = Visibility.Hidden
                        DataGridBehandelingen_Available.Visibility = Visibility.Visible
                        lblBehandelingen_Available.Visibility = Visibility.Visible
                        If DataGridBehandelingen_Selected.ItemsSource IsNot Nothing Then
                            DataGridBehandelingen_Selected.Visibility = Visibility.Visible
                            lblBehandelingsItems_NotAvailable.Visibility = Visibility.Hidden
                            lblBehandelingsItems_Available.Visibility = Visibility.Visible
                        Else
                            DataGridBehandelingen_Selected.Visibility = Visibility.Hidden
                            lblBehandelingsItems_NotAvailable.Visibility = Visibility.Visible
                            lblBehandelingsItems_Available.Visibility = Visibility.Hidden
                            txtBehandelingsItems_NotAvailable.Text = m_strBehandelingsItems_NotAvailable
                        End If
                    Else
                        DataGridBehandelingen_Available.Visibility = Visibility.Hidden
                        DataGridBehandelingen_Selected.Visibility = Visibility.Hidden
                        lblBehandelingen_Available.Visibility = Visibility.Hidden
                        lblBehandelingsItems_Available.Visibility = Visibility.Hidden
                        lblBehandelingen_NotAvailable.Visibility = Visibility.Visible
                        lblBehandelingsItems_NotAvailable.Visibility = Visibility.Visible
                        lblBehandelingen_NotAvailable.Content = m_strBehandeling_NotAvailable
                        txtBehandelingsItems_NotAvailable.Text = m_strBehandeling_NotAvailable
                    End If

                Catch ex As OleDbException
                    ' As for begrotingen, a database error here only changes the status bar text.
                    Me.lblStatusBarAccesstext.Content = "De MeldaVik database kan niet worden geopend voor een behandeling."
                Catch ex As Exception
                    MsgBox("De MeldaVik database kan niet worden geopend." + Environment.NewLine + ex.Message, vbQuestion + vbMsgBoxSetForeground, "MeldaVik")
                End Try


            Else
                ' Reached when the connection never opened; the space added to strErrorHandled
                ' makes the Finally block show the access-rights message with the elapsed time.
                Me.lblStartUP.Content = "Patiëntgegevens opvragen... niet geslaagd." + Environment.NewLine + "Klik op 'Website verversen'."
                strErrorHandled += " "
            End If

        Catch ex As OleDbException
            ' Errors that no section catches, such as a short remark field or a failed Open off
            ' SQL Server, end the load here; "ErrorHandled" keeps the Finally block from adding
            ' its own failure text.
            MsgBox("ResetData_Patient OleDbException fout 2:" + Environment.NewLine + Environment.NewLine + ex.Message,
                vbInformation + vbMsgBoxSetForeground, "MeldaVik")
            strErrorHandled = "ErrorHandled"
        Catch ex As Exception
            MsgBox("ResetData_Patient fout 2:" + Environment.NewLine + Environment.NewLine + ex.Message,
                vbInformation + vbMsgBoxSetForeground, "MeldaVik")
            Me.lblStartUP.Content = "Patiëntgegevens opvragen... niet geslaagd."
            strErrorHandled = "ErrorHandled"
        Finally
            ' Runs on every exit from the Try block, including the Exit Sub for a missing patient.
            ' reader may still refer to a reader that an earlier section already closed.
            If reader IsNot Nothing Then reader.Close()
            WaitingProgressBar.Visibility = Visibility.Hidden
            WaitingProgressBar.Width = "0"
            currentTime = DateTime.Now
            Dim elapsed As TimeSpan = currentTime - lastTime
            ' Three outcomes: "ErrorHandled" leaves the texts already shown; any other non-empty
            ' text shows the red failure message with the time since the method began; empty text
            ' means a clean load and sets up the guidance for the next step.
            If strErrorHandled <> "ErrorHandled" Then
                If strErrorHandled <> String.Empty Then
                    Me.lblStartUP.Content = "Patiëntgegevens opvragen... niet geslaagd." + Environment.NewLine + "Klik op 'Website verversen' voor een volgende poging."
                    Me.lblStatusBarAccesstext.Content = "Controleer de toegangsrechten op de database server. De database is niet verbonden in " + elapsed.ToString("hh':'mm':'ss") + "."
                    Me.lblStartUP.Foreground = New SolidColorBrush(Colors.Red)
                    Me.lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Red)
                Else
                    ' After a clean load the button is enabled only when a requester (index above
                    ' 0) is chosen and the type combo is not at index 0; otherwise the status bar
                    ' stays red and bold.
                    btnAanvragen.IsEnabled = False
                    Me.lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Red)
                    Me.lblStatusBarAccesstext.FontWeight = FontWeights.Bold
                    If Me.cboAanvrager.SelectedIndex > 0 Then
                        If Me.cboType.SelectedIndex = 0 Then
                            ' These branches set only the field m_strStatusBarAccesstext, not the
                            ' label, which keeps the last section's text. CalculateSelectedItems
                            ' is called in every branch except this one.
                            m_strStatusBarAccesstext = "Kies het type machtiging"
                        Else
                            btnAanvragen.IsEnabled = True
                            Me.lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Black)
                            Me.lblStatusBarAccesstext.FontWeight = FontWeights.Normal
                            ' Count used as a condition: any items in CurrentBegrotingItems give
                            ' the request prompt, none gives the prompt to pick at least one
                            ' begroting.
                            If CurrentBegrotingItems.Count Then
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
                    Me.lblStartUP.Foreground = New SolidColorBrush(Colors.Black)
                End If
            End If
            ' Sets an explicit Arrow override instead of clearing the override; this also replaces
            ' the wait cursor set during the SQL Server retries.
            Mouse.OverrideCursor = Cursors.Arrow
        End Try
    End Sub

End Class
