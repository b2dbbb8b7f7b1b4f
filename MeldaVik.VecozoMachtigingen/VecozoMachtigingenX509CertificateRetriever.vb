' Picks a client certificate that has a private key from the current user's personal store. It
' tries the production or test G4 issuer first, then G3, then G2, and after those several looser
' fallbacks. For the G4, G3 and G2 rounds it builds a description string from the subject's O= and
' CN= parts. A certificate is accepted when that string contains VECOZO and, if forcing is on,
' equals the configured ID or the ID is empty. Each round runs only while the shared found-flag is
' still False. The store is opened in the constructor and closed in the Finally of Retrieve, and
' problems are reported with message boxes rather than exceptions.
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Public Class VecozoMachtigingenX509CertificateRetriever
    ''' <summary>
    ''' "MY" is the current user's personal certificate store. It is created with the instance and
    ''' queried by every Find call in Retrieve.
    ''' </summary>
    Private ReadOnly _store As New X509Store("MY", StoreLocation.CurrentUser)
    ''' <summary>
    ''' Chooses between the production and the test issuer names in the G4, G3 and G2 rounds only;
    ''' the later fallbacks do not read it.
    ''' </summary>
    Private ReadOnly _IsProductieOmgeving As Boolean
    ''' <summary>
    ''' When True, a candidate's built description must equal _VecozoCertificaatID exactly, unless
    ''' that ID is empty.
    ''' </summary>
    Private ReadOnly _ForceVecozoCertificaatID As Boolean
    ''' <summary>
    ''' Compared as a whole against a built description. In the G4 and G3 rounds that description
    ''' includes the CN digits and the "geldig tot" date text, so the ID must contain them too.
    ''' </summary>
    Private ReadOnly _VecozoCertificaatID As String

    Public Sub New(ByVal IsProductieOmgeving As Boolean, ByVal VecozoCertificaatID As String, ByVal ForceVecozoCertificaatID As Boolean)
        _IsProductieOmgeving = IsProductieOmgeving
        _VecozoCertificaatID = VecozoCertificaatID
        _ForceVecozoCertificaatID = ForceVecozoCertificaatID
        ' OpenExistingOnly without a ReadWrite flag opens the store read-only and does not create
        ' a missing store. This runs once per instance, before any call to Retrieve.
        _store.Open(OpenFlags.OpenExistingOnly)
    End Sub

    Public ReadOnly Property VecozoCertificaatID() As String
        Get
            Return _VecozoCertificaatID
        End Get
    End Property

    ''' <summary>
    ''' When an accepted certificate is found, Exit Do leaves it in x509certificate2, and that
    ''' variable is what gets returned. Each later round is skipped once
    ''' BlnVecozoCertificaatGevonden is True.
    ''' </summary>
    Public Function Retrieve() As X509Certificate2

        ' This ServicePointManager setting is process-wide. It limits later HTTPS connections to
        ' TLS 1.1 and 1.2 and is applied on every call, before any lookup.
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 Or _
                                   SecurityProtocolType.Tls12

        Dim x509certificate2 As X509Certificate2 = Nothing
        Try
            ' Shared by all rounds. Once it becomes True, every later round's guard fails and the
            ' search ends.
            Dim BlnVecozoCertificaatGevonden As Boolean = False
            Dim intStartIdx1 As Int32 = 0
            Dim intEindIdx1 As Int32 = 0
            ' Holds the description of the current candidate. It is reused across iterations and
            ' rounds, so each branch either rebuilds it or blanks it before the acceptance test.
            Dim strOrganisatieNaam1 As String = String.Empty
            Dim x509Certificate2Collection As X509Certificate2Collection


            ' Find with validOnly True returns only certificates that pass chain validation. The
            ' issuer name differs between production and test.
            If _IsProductieOmgeving Then
                x509Certificate2Collection = _store.Certificates.Find(X509FindType.FindByIssuerName, "VECOZO - G4", True)
            Else
                x509Certificate2Collection = _store.Certificates.Find(X509FindType.FindByIssuerName, "VECOZO TEST - G4", True)
            End If

            If x509Certificate2Collection.Count > 0 Then
                Dim x509Certificate2Enumerator As X509Certificate2Enumerator = x509Certificate2Collection.GetEnumerator
                ' Candidates are visited in collection order, and the first one accepted wins.
                Do While x509Certificate2Enumerator.MoveNext
                    x509certificate2 = x509Certificate2Enumerator.Current
                    ' A certificate without a private key cannot authenticate the client side of
                    ' TLS, so it is not considered.
                    If x509certificate2.HasPrivateKey Then

                        ' The subject is uppercased so the O=, CN= and VECOZO matches work
                        ' regardless of the case in the certificate.
                        intStartIdx1 = x509certificate2.Subject.ToString().ToUpper().IndexOf("O=")
                        If intStartIdx1 > -1 Then
                            ' Example: the subject "CN=12345678901234567, O=EXAMPLE VECOZO, C=NL"
                            ' gives "O=EXAMPLE VECOZO, C=NL", and the comma cut below leaves
                            ' "O=EXAMPLE VECOZO".
                            strOrganisatieNaam1 = x509certificate2.Subject.ToString().ToUpper().Substring(x509certificate2.Subject.ToString().ToUpper().IndexOf("O="))
                            intEindIdx1 = strOrganisatieNaam1.IndexOf(",")
                            If intEindIdx1 > -1 Then
                                strOrganisatieNaam1 = strOrganisatieNaam1.Substring(0, intEindIdx1)
                            End If

                            ' Toevoeging id van het certificaat indien voldaan aan systeemeis Vecozo
                            Dim strVecozoId1 As String = x509certificate2.Subject.ToString().ToUpper().Substring(x509certificate2.Subject.ToString().ToUpper().IndexOf("CN="))
                            ' A comma means other parts follow CN. The value then lies between the
                            ' three characters of "CN=" and that comma.
                            intEindIdx1 = strVecozoId1.IndexOf(",")
                            If intEindIdx1 > -1 Then
                                If intEindIdx1 - 3 > 0 Then
                                    ' Example: in "CN=12345678901234567, O=..." the comma is at
                                    ' index 20, so Substring(3, 17) yields "12345678901234567".
                                    strVecozoId1 = strVecozoId1.Substring(3, intEindIdx1 - 3)
                                    ' A value longer than 14 characters is cut to its first 14 and
                                    ' must then be numeric. A value of 14 characters or fewer is
                                    ' accepted only as the literal old-style name in the Else
                                    ' branch.
                                    If Len(strVecozoId1) > 14 Then
                                        strVecozoId1 = strVecozoId1.Substring(0, 14)
                                        If IsNumeric(strVecozoId1) Then ' en voldaan aan systeemeis Vecozo
                                            ' Example result: "O=EXAMPLE VECOZO -
                                            ' systeemcertificaat [vertrouwd - G4] 12345678901234
                                            ' geldig tot " followed by NotAfter as a long date in
                                            ' the current culture.
                                            strOrganisatieNaam1 = strOrganisatieNaam1 + " - systeemcertificaat [vertrouwd - G4] "
                                            strOrganisatieNaam1 = strOrganisatieNaam1 + strVecozoId1
                                            strOrganisatieNaam1 = strOrganisatieNaam1 + " geldig tot " + x509certificate2.NotAfter.ToLongDateString
                                        Else
                                            ' An empty description cannot contain VECOZO, so the
                                            ' acceptance test below rejects the certificate.
                                            strOrganisatieNaam1 = ""
                                        End If
                                    Else
                                        ' The CN must be exactly "VECOZO - G4" after uppercasing.
                                        ' Appending it puts VECOZO into the description, so this
                                        ' branch passes the check below whatever the O= value is.
                                        If strVecozoId1 = "VECOZO - G4" Then ' oude vecozo systeemcertificaat
                                            strOrganisatieNaam1 = strOrganisatieNaam1 + " - systeemcertificaat [vertrouwd oude versie - G4] "
                                            strOrganisatieNaam1 = strOrganisatieNaam1 + strVecozoId1
                                            strOrganisatieNaam1 = strOrganisatieNaam1 + " geldig tot " + x509certificate2.NotAfter.ToLongDateString
                                        Else
                                            strOrganisatieNaam1 = ""
                                        End If
                                    End If
                                Else
                                    ' A comma at index 3 or lower leaves no CN value, so the
                                    ' certificate is rejected.
                                    strOrganisatieNaam1 = ""
                                End If
                            Else
                                ' With no comma, CN is the last part and its value is read up to
                                ' the first hyphen. Example: "CN=12345678901234-X" has the hyphen
                                ' at 17, so Substring(3, 14) gives "12345678901234".
                                intEindIdx1 = strVecozoId1.IndexOf("-")
                                If intEindIdx1 > -1 Then
                                    If intEindIdx1 - 3 > 0 Then
                                        strVecozoId1 = strVecozoId1.Substring(3, intEindIdx1 - 3)
                                        ' Unlike the comma branch, short values here are not
                                        ' compared with the old-style name. They only have to be
                                        ' numeric.
                                        If Len(strVecozoId1) > 14 Then
                                            strVecozoId1 = strVecozoId1.Substring(0, 14)
                                        End If
                                        If IsNumeric(strVecozoId1) Then ' en voldaan aan systeemeis Vecozo
                                            strOrganisatieNaam1 = strOrganisatieNaam1 + " - systeemcertificaat [vertrouwd - G4] "
                                            strOrganisatieNaam1 = strOrganisatieNaam1 + strVecozoId1
                                            strOrganisatieNaam1 = strOrganisatieNaam1 + " geldig tot " + x509certificate2.NotAfter.ToLongDateString
                                        Else
                                            strOrganisatieNaam1 = ""
                                        End If
                                    End If
                                Else
                                    ' A CN with neither a comma nor a hyphen after it gives an
                                    ' empty description and is rejected.
                                    strOrganisatieNaam1 = ""
                                End If
                            End If
                        End If

                        ' This is the acceptance test for the G4 round. With a numeric CN, the
                        ' VECOZO text can only come from the O= part, because the appended label
                        ' and digits never contain it.
                        If strOrganisatieNaam1.IndexOf("VECOZO") > -1 Then
                            If _ForceVecozoCertificaatID = True Then
                                ' The comparison uses the whole description, date text included.
                                ' So a stored ID matches only while NotAfter renders in the same
                                ' long-date form in the current culture.
                                If _VecozoCertificaatID = strOrganisatieNaam1 Or _VecozoCertificaatID = "" Then
                                    BlnVecozoCertificaatGevonden = True
                                End If
                            Else
                                BlnVecozoCertificaatGevonden = True
                            End If
                            ' Leaving the loop here keeps this certificate in x509certificate2 as
                            ' the return value.
                            If BlnVecozoCertificaatGevonden Then
                                Exit Do
                            End If
                        End If

                    End If
                Loop
            End If

            ' The G3 round repeats the G4 parsing and acceptance step for step; only the issuer
            ' names and the "G3" labels differ. A change to the G4 rules must be copied here and
            ' into the G2 round.
            If BlnVecozoCertificaatGevonden = False Then

                If _IsProductieOmgeving Then
                    x509Certificate2Collection = _store.Certificates.Find(X509FindType.FindByIssuerName, "VECOZO - G3", True)
                Else
                    x509Certificate2Collection = _store.Certificates.Find(X509FindType.FindByIssuerName, "VECOZO TEST - G3", True)
                End If

                ' An empty collection skips the loop, and the flag stays False for the next round.
                If x509Certificate2Collection.Count > 0 Then
                    Dim x509Certificate2Enumerator As X509Certificate2Enumerator = x509Certificate2Collection.GetEnumerator
                    Do While x509Certificate2Enumerator.MoveNext
                        x509certificate2 = x509Certificate2Enumerator.Current
                        If x509certificate2.HasPrivateKey Then

                            intStartIdx1 = x509certificate2.Subject.ToString().ToUpper().IndexOf("O=")
                            If intStartIdx1 > -1 Then
                                strOrganisatieNaam1 = x509certificate2.Subject.ToString().ToUpper().Substring(x509certificate2.Subject.ToString().ToUpper().IndexOf("O="))
                                intEindIdx1 = strOrganisatieNaam1.IndexOf(",")
                                If intEindIdx1 > -1 Then
                                    strOrganisatieNaam1 = strOrganisatieNaam1.Substring(0, intEindIdx1)
                                End If

                                ' Toevoeging id van het certificaat indien voldaan aan systeemeis Vecozo
                                Dim strVecozoId1 As String = x509certificate2.Subject.ToString().ToUpper().Substring(x509certificate2.Subject.ToString().ToUpper().IndexOf("CN="))
                                intEindIdx1 = strVecozoId1.IndexOf(",")
                                If intEindIdx1 > -1 Then
                                    If intEindIdx1 - 3 > 0 Then
                                        strVecozoId1 = strVecozoId1.Substring(3, intEindIdx1 - 3)
                                        If Len(strVecozoId1) > 14 Then
                                            strVecozoId1 = strVecozoId1.Substring(0, 14)
                                            If IsNumeric(strVecozoId1) Then ' en voldaan aan systeemeis Vecozo
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + " - systeemcertificaat [vertrouwd - G3] "
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + strVecozoId1
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + " geldig tot " + x509certificate2.NotAfter.ToLongDateString
                                            Else
                                                strOrganisatieNaam1 = ""
                                            End If
                                        Else
                                            ' In this round the old-style CN must equal "VECOZO -
                                            ' G3" exactly.
                                            If strVecozoId1 = "VECOZO - G3" Then ' oude vecozo systeemcertificaat
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + " - systeemcertificaat [vertrouwd oude versie - G3] "
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + strVecozoId1
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + " geldig tot " + x509certificate2.NotAfter.ToLongDateString
                                            Else
                                                strOrganisatieNaam1 = ""
                                            End If
                                        End If
                                    Else
                                        strOrganisatieNaam1 = ""
                                    End If
                                Else
                                    intEindIdx1 = strVecozoId1.IndexOf("-")
                                    If intEindIdx1 > -1 Then
                                        If intEindIdx1 - 3 > 0 Then
                                            strVecozoId1 = strVecozoId1.Substring(3, intEindIdx1 - 3)
                                            If Len(strVecozoId1) > 14 Then
                                                strVecozoId1 = strVecozoId1.Substring(0, 14)
                                            End If
                                            ' Example: "CN=98765432109876-A" with O=EXAMPLE VECOZO
                                            ' gives "O=EXAMPLE VECOZO - systeemcertificaat
                                            ' [vertrouwd - G3] 98765432109876 geldig tot " plus
                                            ' the long date.
                                            If IsNumeric(strVecozoId1) Then ' en voldaan aan systeemeis Vecozo
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + " - systeemcertificaat [vertrouwd - G3] "
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + strVecozoId1
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + " geldig tot " + x509certificate2.NotAfter.ToLongDateString
                                            Else
                                                strOrganisatieNaam1 = ""
                                            End If
                                        End If
                                    Else
                                        strOrganisatieNaam1 = ""
                                    End If
                                End If
                            End If

                            ' The same acceptance rule as the G4 round, applied to the G3
                            ' description.
                            If strOrganisatieNaam1.IndexOf("VECOZO") > -1 Then
                                If _ForceVecozoCertificaatID = True Then
                                    If _VecozoCertificaatID = strOrganisatieNaam1 Or _VecozoCertificaatID = "" Then
                                        BlnVecozoCertificaatGevonden = True
                                    End If
                                Else
                                    BlnVecozoCertificaatGevonden = True
                                End If
                                If BlnVecozoCertificaatGevonden Then
                                    Exit Do
                                End If
                            End If

                        End If
                    Loop
                End If
            End If

            ' The G2 round parses the same way, but it appends only a label, with no CN value and
            ' no "geldig tot" date. A forced ID for a G2 certificate is therefore just the O= part
            ' plus the label.
            If BlnVecozoCertificaatGevonden = False Then
                If _IsProductieOmgeving Then
                    x509Certificate2Collection = _store.Certificates.Find(X509FindType.FindByIssuerName, "VECOZO - G2", True)
                Else
                    x509Certificate2Collection = _store.Certificates.Find(X509FindType.FindByIssuerName, "VECOZO TEST - G2", True)
                End If
                If x509Certificate2Collection.Count > 0 Then
                    Dim x509Certificate2Enumerator As X509Certificate2Enumerator = x509Certificate2Collection.GetEnumerator
                    Do While x509Certificate2Enumerator.MoveNext
                        x509certificate2 = x509Certificate2Enumerator.Current
                        If x509certificate2.HasPrivateKey Then

                            intStartIdx1 = x509certificate2.Subject.ToString().ToUpper().IndexOf("O=")
                            If intStartIdx1 > -1 Then
                                strOrganisatieNaam1 = x509certificate2.Subject.ToString().ToUpper().Substring(x509certificate2.Subject.ToString().ToUpper().IndexOf("O="))
                                intEindIdx1 = strOrganisatieNaam1.IndexOf(",")
                                If intEindIdx1 > -1 Then
                                    strOrganisatieNaam1 = strOrganisatieNaam1.Substring(0, intEindIdx1)
                                End If

                                ' Toevoeging id van het certificaat indien voldaan aan systeemeis Vecozo
                                Dim strVecozoId1 As String = x509certificate2.Subject.ToString().ToUpper().Substring(x509certificate2.Subject.ToString().ToUpper().IndexOf("CN="))
                                intEindIdx1 = strVecozoId1.IndexOf(",")
                                If intEindIdx1 > -1 Then
                                    If intEindIdx1 - 3 > 0 Then
                                        strVecozoId1 = strVecozoId1.Substring(3, intEindIdx1 - 3)
                                        If Len(strVecozoId1) > 14 Then
                                            strVecozoId1 = strVecozoId1.Substring(0, 14)
                                            If IsNumeric(strVecozoId1) Then ' en voldaan aan systeemeis Vecozo
                                                ' Example: O=EXAMPLE VECOZO with a numeric CN gives
                                                ' "O=EXAMPLE VECOZO - systeemcertificaat [vertrouwd
                                                ' - G2]", with no trailing space.
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + " - systeemcertificaat [vertrouwd - G2]"
                                            Else
                                                strOrganisatieNaam1 = ""
                                            End If
                                        Else
                                            If strVecozoId1 = "VECOZO - G2" Then ' oude vecozo systeemcertificaat
                                                ' The label holds no CN text here. So, unlike in G4
                                                ' and G3, this old-style branch passes the check
                                                ' below only when the O= part itself contains
                                                ' VECOZO.
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + " - systeemcertificaat [vertrouwd oude versie - G2]"
                                            Else
                                                strOrganisatieNaam1 = ""
                                            End If
                                        End If
                                    Else
                                        strOrganisatieNaam1 = ""
                                    End If
                                Else
                                    intEindIdx1 = strVecozoId1.IndexOf("-")
                                    If intEindIdx1 > -1 Then
                                        If intEindIdx1 - 3 > 0 Then
                                            strVecozoId1 = strVecozoId1.Substring(3, intEindIdx1 - 3)
                                            If Len(strVecozoId1) > 14 Then
                                                strVecozoId1 = strVecozoId1.Substring(0, 14)
                                            End If
                                            If IsNumeric(strVecozoId1) Then ' en voldaan aan systeemeis Vecozo
                                                strOrganisatieNaam1 = strOrganisatieNaam1 + " - systeemcertificaat [vertrouwd - G2]"
                                            Else
                                                strOrganisatieNaam1 = ""
                                            End If
                                        End If
                                    Else
                                        strOrganisatieNaam1 = ""
                                    End If
                                End If
                            End If

                            ' The same acceptance rule as the earlier rounds, applied to the
                            ' shorter G2 descriptions.
                            If strOrganisatieNaam1.IndexOf("VECOZO") > -1 Then
                                If _ForceVecozoCertificaatID = True Then
                                    If _VecozoCertificaatID = strOrganisatieNaam1 Or _VecozoCertificaatID = "" Then
                                        BlnVecozoCertificaatGevonden = True
                                    End If
                                Else
                                    BlnVecozoCertificaatGevonden = True
                                End If
                                If BlnVecozoCertificaatGevonden Then
                                    Exit Do
                                End If
                            End If

                        End If
                    Loop
                End If
            End If

            ' This fallback ignores the production flag, the private-key check and the forced ID.
            ' It takes the first certificate whose subject contains "SOAP" (case-sensitive) and
            ' "QUAVELIN" but not "TEST".
            If BlnVecozoCertificaatGevonden = False Then
                ' Here the description is only the CN= part up to the first comma, such as
                ' "CN=SOME SOAP NAME", and nothing compares it afterwards.
                x509Certificate2Collection = _store.Certificates.Find(X509FindType.FindByIssuerName, "Vecozo", True)
                If x509Certificate2Collection.Count > 0 Then
                    Dim x509Certificate2Enumerator As X509Certificate2Enumerator = x509Certificate2Collection.GetEnumerator
                    Do While x509Certificate2Enumerator.MoveNext
                        x509certificate2 = x509Certificate2Enumerator.Current
                        If x509certificate2.Subject.ToString().IndexOf("SOAP") > -1 Then
                            If x509certificate2.Subject.ToString().ToUpper().IndexOf("QUAVELIN") > -1 Then
                                ' The ToUpper makes the TEST exclusion case-insensitive, while the
                                ' SOAP match above uses the subject as stored.
                                If x509certificate2.Subject.ToString().ToUpper().IndexOf("TEST") = -1 Then
                                    strOrganisatieNaam1 = x509certificate2.Subject.ToString().ToUpper().Substring(x509certificate2.Subject.ToString().ToUpper().IndexOf("CN="))
                                    intEindIdx1 = strOrganisatieNaam1.IndexOf(",")
                                    If intEindIdx1 > -1 Then
                                        strOrganisatieNaam1 = strOrganisatieNaam1.Substring(0, intEindIdx1)
                                    End If
                                    BlnVecozoCertificaatGevonden = True
                                    Exit Do
                                End If
                            End If
                        End If
                    Loop
                End If
            End If

            ' The remaining rounds pass validOnly False, so certificates that fail chain
            ' validation, such as expired ones, are considered as well. None of these rounds reads
            ' the production flag.
            If BlnVecozoCertificaatGevonden = False Then
                x509Certificate2Collection = _store.Certificates.Find(X509FindType.FindByIssuerName, "VECOZO - G2", False)
                If x509Certificate2Collection.Count > 0 Then
                    Dim x509Certificate2Enumerator As X509Certificate2Enumerator = x509Certificate2Collection.GetEnumerator
                    Do While x509Certificate2Enumerator.MoveNext
                        x509certificate2 = x509Certificate2Enumerator.Current
                        If x509certificate2.HasPrivateKey Then
                            ' Here the description comes from CN instead of O=. Example:
                            ' "CN=EXAMPLE VECOZO, O=X" gives "CN=EXAMPLE VECOZO".
                            intStartIdx1 = x509certificate2.Subject.ToString().ToUpper().IndexOf("CN=")
                            If intStartIdx1 > -1 Then
                                strOrganisatieNaam1 = x509certificate2.Subject.ToString().ToUpper().Substring(x509certificate2.Subject.ToString().ToUpper().IndexOf("CN="))
                                intEindIdx1 = strOrganisatieNaam1.IndexOf(",")
                                If intEindIdx1 > -1 Then
                                    strOrganisatieNaam1 = strOrganisatieNaam1.Substring(0, intEindIdx1)
                                End If
                                ' VECOZO must appear in the CN value itself. A forced ID must
                                ' equal text such as "CN=EXAMPLE VECOZO" rather than a built
                                ' description.
                                If strOrganisatieNaam1.IndexOf("VECOZO") > -1 Then
                                    If _ForceVecozoCertificaatID = True Then
                                        If _VecozoCertificaatID = strOrganisatieNaam1 Or _VecozoCertificaatID = "" Then
                                            BlnVecozoCertificaatGevonden = True
                                        End If
                                    Else
                                        BlnVecozoCertificaatGevonden = True
                                    End If
                                    If BlnVecozoCertificaatGevonden Then
                                        Exit Do
                                    End If
                                End If
                            End If
                        End If
                    Loop
                End If

                ' This is a second pass over the same unfiltered G2 collection. It accepts any
                ' subject containing "QUAVELIN", without the VECOZO or ID check.
                If BlnVecozoCertificaatGevonden = False Then
                    ' The same issuer query runs again, because the first G2 pass may have left
                    ' the flag False after visiting every entry.
                    x509Certificate2Collection = _store.Certificates.Find(X509FindType.FindByIssuerName, "VECOZO - G2", False)
                    If x509Certificate2Collection.Count > 0 Then
                        Dim x509Certificate2Enumerator As X509Certificate2Enumerator = x509Certificate2Collection.GetEnumerator
                        Do While x509Certificate2Enumerator.MoveNext
                            x509certificate2 = x509Certificate2Enumerator.Current
                            If x509certificate2.HasPrivateKey Then
                                If x509certificate2.Subject.ToString().ToUpper().IndexOf("QUAVELIN") > -1 Then
                                    strOrganisatieNaam1 = x509certificate2.Subject.ToString().ToUpper().Substring(x509certificate2.Subject.ToString().ToUpper().IndexOf("CN="))
                                    intEindIdx1 = strOrganisatieNaam1.IndexOf(",")
                                    If intEindIdx1 > -1 Then
                                        strOrganisatieNaam1 = strOrganisatieNaam1.Substring(0, intEindIdx1)
                                    End If
                                    ' The certificate is accepted with the CN part as its
                                    ' description; no forced-ID comparison takes place.
                                    BlnVecozoCertificaatGevonden = True
                                    Exit Do
                                End If
                            End If
                        Loop
                    End If
                End If

                If BlnVecozoCertificaatGevonden = False Then
                    ' The last search uses the broad issuer name without validation. Unlike the
                    ' earlier round with this name, it requires a private key, and it applies the
                    ' same SOAP, name-marker and no-TEST subject test.
                    x509Certificate2Collection = _store.Certificates.Find(X509FindType.FindByIssuerName, "Vecozo", False)
                    If x509Certificate2Collection.Count > 0 Then
                        Dim x509Certificate2Enumerator As X509Certificate2Enumerator = x509Certificate2Collection.GetEnumerator
                        Do While x509Certificate2Enumerator.MoveNext
                            x509certificate2 = x509Certificate2Enumerator.Current
                            If x509certificate2.HasPrivateKey Then
                                If x509certificate2.Subject.ToString().IndexOf("SOAP") > -1 Then
                                    If x509certificate2.Subject.ToString().ToUpper().IndexOf("QUAVELIN") > -1 Then
                                        If x509certificate2.Subject.ToString().ToUpper().IndexOf("TEST") = -1 Then
                                            strOrganisatieNaam1 = x509certificate2.Subject.ToString().ToUpper().Substring(x509certificate2.Subject.ToString().ToUpper().IndexOf("CN="))
                                            intEindIdx1 = strOrganisatieNaam1.IndexOf(",")
                                            If intEindIdx1 > -1 Then
                                                strOrganisatieNaam1 = strOrganisatieNaam1.Substring(0, intEindIdx1)
                                            End If
                                            BlnVecozoCertificaatGevonden = True
                                            Exit Do
                                        End If
                                    End If
                                End If
                            End If
                        Loop
                    End If
                End If
            End If
            ' Reached when every round failed. The user sees an information box, and the method
            ' still goes on to return.
            If BlnVecozoCertificaatGevonden = False Then
                Dim strMelding As String = "Het certificaat kan niet worden geopend."

                ' MsgBoxSetForeground brings the box to the front, and the call blocks until the
                ' user closes it.
                Dim Resultaat1 As MsgBoxResult = MsgBox(strMelding, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")

            End If
        Catch ex As Exception
            ' Any exception from parsing or from the store ends here. It is shown with its message
            ' and not rethrown, so the caller receives a return value instead of an exception.
            Dim Resultaat1 As MsgBoxResult = MsgBox("GetSecurityCertificate_Vecozo fout:" & Environment.NewLine & Environment.NewLine & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        Finally
            ' The store opened in the constructor is closed here on every path out of the Try.
            If _store IsNot Nothing = True Then
                _store.Close()
            End If
        End Try
        Return x509certificate2
    End Function

End Class
