' Module-wide state and helpers for sending one prior-authorization request to the VECOZO
' machtigingen intake web service. When the module is first used, the initializer of
' m_strCurrentPath calls CurrentPath. CurrentPath reads the host program's registry settings to
' build the database connection string, pick the test or production environment and derive the
' letters folder. InitilizeAll must run next: it loads the service address, certificate name and
' help-file path and opens the shared connection con, after which GetCurrentVersionMeldaVik can
' query it. Callers fill the Current* properties with the patient, requester, budget items and
' checked files, and GetInstroomID turns them into one intake request, sends it with the retrieved
' client certificate and returns the ID the service gives back.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Data.OleDb
Imports System.IO
Imports System.Linq
Imports System.Security.Cryptography.X509Certificates
Imports System.Web.Services.Protocols
Imports System.Windows
Imports System.Windows.Input
Imports Microsoft.Win32
Imports MeldaVik.VecozoMachtigingen
Imports MeldaVik.VecozoMachtigingen.Request

Module VecozoMachtigingenModule

    ''' <summary>
    ''' Fallback endpoints. InitilizeAll uses the production one when IsProduction is True and the
    ''' test one otherwise, but only when the registry gives no address for that environment.
    ''' </summary>
    Private Const URL_VecozoMachtigingen_Test As String = "https://tst-api.vecozo.nl/tst/machtigingen/zorgverlenerinstroomservice/v1/soap12"
    Private Const URL_VecozoMachtigingen_Productie As String = "https://api.vecozo.nl/machtigingen/zorgverlenerinstroomservice/v1/soap12"
    Private Const NonPrintableASCII_160 As String = ChrW(160)
    ''' <summary>
    ''' Shared connection to the host database. It stays Nothing until InitilizeAll creates it, and
    ''' GetCurrentVersionMeldaVik reuses it, opening it again if it is not open.
    ''' </summary>
    Public con As OleDbConnection = Nothing

    Private ReadOnly m_bVisiQuickOpen As Boolean = False
    Private m_bForceVecozoCertificaatID As Boolean = False
    Private m_bIsHighDPI As Boolean = False
    Private m_bIsSQLServer As Boolean = False '20200601
    ''' <summary>
    ''' Set to False in the Finally of InitilizeAll, so it ends False even when that setup throws.
    ''' </summary>
    Private m_bIsLoading As Boolean = True
    Private m_bIsProduction As Boolean = False
    Private m_bOpenInSeparateWindow As Boolean = False
    ''' <summary>
    ''' Filled by GetCurrentVersionMeldaVik and returned as is by CurrentVersionMeldaVik; it stays 0
    ''' until that query succeeds.
    ''' </summary>
    Private m_lCurrentVersionMeldaVik As Long = 0
    Private m_strAppTitle As String = "MeldaVik Vecozo Machtigingen"
    Private m_strVisiQuickPath As String = String.Empty
    Private m_strCurrentDatabaseNameAndDirectory As String = String.Empty
    Private m_strCurrentSoftwareTitle As String = String.Empty
    Private m_strRegistryPath As String = String.Empty
    Private m_strPathHelpFile As String = String.Empty
    Private m_strVecozoCertificaatID As String = String.Empty
    Private m_strConnection As String = String.Empty
    ''' <summary>
    ''' This initializer runs CurrentPath, which itself writes the software title, registry path,
    ''' connection string, SQL Server flag and environment flag. Module fields initialize in
    ''' declaration order, so every field CurrentPath writes must be declared above this line; a
    ''' field declared below it with an initializer would overwrite the value CurrentPath has just
    ''' set.
    ''' </summary>
    Private m_strCurrentPath As String = CurrentPath()
    Private m_strX509CertificateFriendlyName As String = String.Empty
    Private m_strURLVecozoMachtigingenAddress As String = String.Empty
    ''' <summary>
    ''' Both are cleared at the start of each GetInstroomID call; apart from that, the shown code
    ''' changes them only through their properties.
    ''' </summary>
    Private _strURLVecozoMachtigingen As String = String.Empty
    Private _strURLVecozoMachtigingenRetour As String = String.Empty
    Private m_strCurrentPath_Photos As String = String.Empty
    Private m_strUserProfile_AppData_Directory_Temp As String = String.Empty

    ''' <summary>
    ''' Working set of the case being requested. The caller fills these through the Friend
    ''' properties before GetInstroomID, which reads the patient, the requester, the budget items
    ''' and the checked letters, X-rays, photos and files. GetVecozoMachtigingenRequest reads the
    ''' history, patient, budgets and insurances.
    ''' </summary>
    Private _CurrentPatient As Patient
    Private _CurrentBehandelaar As Behandelaar
    Private _CurrentVerzekeringen As List(Of Verzekering) = New List(Of Verzekering)()
    Private _CurrentBegrotingen As List(Of Begroting) = New List(Of Begroting)()
    Private _CurrentBehandelingen As List(Of Behandeling) = New List(Of Behandeling)()

    Private _CurrentBestanden As ObservableCollection(Of Bestand) = New ObservableCollection(Of Bestand)()
    Private _CurrentPhotos As ObservableCollection(Of Photo) = New ObservableCollection(Of Photo)()
    Private _CurrentLetters As ObservableCollection(Of Letter) = New ObservableCollection(Of Letter)()
    Private _CurrentXRays As ObservableCollection(Of XRay) = New ObservableCollection(Of XRay)()
    Private _CurrentBehandelingsItems As List(Of BehandelingsItem) = New List(Of BehandelingsItem)()
    Private _CurrentBegrotingItems As List(Of BegrotingItem) = New List(Of BegrotingItem)()

    Private _CurrentHistorie As Historie = New Historie()

    Friend Property UserProfile_AppData_Directory_Temp() As String
        Get
            Return m_strUserProfile_AppData_Directory_Temp
        End Get
        Set(value As String)
            m_strUserProfile_AppData_Directory_Temp = value
        End Set
    End Property

    Friend Property GetCurrentPath_Photos() As String
        Get
            Return m_strCurrentPath_Photos
        End Get
        Set(value As String)
            m_strCurrentPath_Photos = value
        End Set
    End Property

    Friend Property PathHelpFile() As String
        Get
            Return m_strPathHelpFile
        End Get
        Set(value As String)
            m_strPathHelpFile = value
        End Set
    End Property

    Friend Property IsHighDPI() As Boolean
        Get
            Return m_bIsHighDPI
        End Get
        Set(value As Boolean)
            m_bIsHighDPI = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the letters folder that CurrentPath derives. InitilizeAll builds the temp and photo
    ''' folders from it by replacing its letters-folder segment, so those folders only differ from
    ''' it when that segment is present.
    ''' </summary>
    Friend Property GetCurrentPath() As String
        Get
            Return m_strCurrentPath
        End Get
        Set(value As String)
            m_strCurrentPath = value
        End Set
    End Property

    Friend Property CurrentPatient() As Patient
        Get
            Return _CurrentPatient
        End Get
        Set(value As Patient)
            _CurrentPatient = value
        End Set
    End Property

    ''' <summary>
    ''' The requesting practitioner. GetInstroomID reads its practice and operator AGB codes and its
    ''' e-mail address, and leaves them out when this is Nothing.
    ''' </summary>
    Friend Property Aanvrager() As Behandelaar
        Get
            Return _CurrentBehandelaar
        End Get
        Set(value As Behandelaar)
            _CurrentBehandelaar = value
        End Set
    End Property

    Friend Property CurrentVerzekeringen() As List(Of Verzekering)
        Get
            Return _CurrentVerzekeringen
        End Get
        Set(value As List(Of Verzekering))
            _CurrentVerzekeringen = value
        End Set
    End Property

    Friend Property CurrentBestanden() As ObservableCollection(Of Bestand)
        Get
            Return _CurrentBestanden
        End Get
        Set(value As ObservableCollection(Of Bestand))
            _CurrentBestanden = value
        End Set
    End Property

    Friend Property CurrentLetters() As ObservableCollection(Of Letter)
        Get
            Return _CurrentLetters
        End Get
        Set(value As ObservableCollection(Of Letter))
            _CurrentLetters = value
        End Set
    End Property

    Friend Property CurrentXRays() As ObservableCollection(Of XRay)
        Get
            Return _CurrentXRays
        End Get
        Set(value As ObservableCollection(Of XRay))
            _CurrentXRays = value
        End Set
    End Property

    Friend Property CurrentPhotos() As ObservableCollection(Of Photo)
        Get
            Return _CurrentPhotos
        End Get
        Set(value As ObservableCollection(Of Photo))
            _CurrentPhotos = value
        End Set
    End Property

    Friend Property CurrentBehandelingen() As List(Of Behandeling)
        Get
            Return _CurrentBehandelingen
        End Get
        Set(value As List(Of Behandeling))
            _CurrentBehandelingen = value
        End Set
    End Property

    Friend Property CurrentBehandelingsItems() As List(Of BehandelingsItem)
        Get
            Return _CurrentBehandelingsItems
        End Get
        Set(value As List(Of BehandelingsItem))
            _CurrentBehandelingsItems = value
        End Set
    End Property


    Friend Property CurrentBegrotingen() As List(Of Begroting)
        Get
            Return _CurrentBegrotingen
        End Get
        Set(value As List(Of Begroting))
            _CurrentBegrotingen = value
        End Set
    End Property

    ''' <summary>
    ''' Only items whose Machtiging flag is set become requested performances in GetInstroomID.
    ''' </summary>
    Friend Property CurrentBegrotingItems() As List(Of BegrotingItem)
        Get
            Return _CurrentBegrotingItems
        End Get
        Set(value As List(Of BegrotingItem))
            _CurrentBegrotingItems = value
        End Set
    End Property


    Friend Property CurrentHistorie() As Historie
        Get
            Return _CurrentHistorie
        End Get
        Set(value As Historie)
            _CurrentHistorie = value
        End Set
    End Property

    ''' <summary>
    ''' Moves a surname prefix written after a comma to the front, treating a double name joined by
    ''' a hyphen part by part. Only the first hyphen is used, and in each part only the first comma.
    ''' Example: "Berg, van den" gives "van den Berg", and "Berg, van den-Jansen, de" gives "van den
    ''' Berg-de Jansen". Blank input returns an empty string, and any exception returns the input
    ''' unchanged.
    ''' </summary>
    Friend Function PlacePreFixInFront(strToDo As String) As String
        Dim iPos As Integer
        Dim strResult As String
        Try

            strResult = Trim(strToDo)
            If strResult <> "" Then
                ' 31 okt 2006 Bij sommige Patienten stonden alleen Name en Prefix, het Family
                ' was leeg in de Db. Dan ISC. Dus ontdubbeling nodig
                If InStr(strResult, "-") > 0 Then
                    ' InStr is 1-based, so the first iPos - 1 characters are the text before the
                    ' hyphen, and Mid from iPos + 1 is the text after it; the right part is
                    ' rebuilt from the original text, not from strResult.
                    iPos = InStr(strResult, "-")
                    strResult = Trim(Left(Trim(strToDo), iPos - 1))
                    If InStr(strResult, ",") > 0 Then   ' twee komma's is fout...
                        iPos = InStr(strResult, ",")
                        strResult = LTrim(Mid(strResult, iPos + 1)) & " " & Left(strResult, iPos - 1)
                    End If
                    strResult = strResult & "-"
                    iPos = InStr(Trim(strToDo), "-")
                    Dim strTemp As String = LTrim(Mid(Trim(strToDo), iPos + 1))
                    If InStr(strTemp, ",") > 0 Then   ' twee komma's is fout...
                        iPos = InStr(strTemp, ",")
                        strTemp = LTrim(Mid(strTemp, iPos + 1)) & " " & Left(strTemp, iPos - 1)
                    End If
                    strResult = strResult & strTemp
                ElseIf InStr(strResult, ",") > 0 Then
                    iPos = InStr(strResult, ",")
                    strResult = LTrim(Mid(strResult, iPos + 1)) & " " & Left(strResult, iPos - 1)
                End If
            End If
            Return strResult

        Catch ex As Exception
            Return strToDo
        End Try
    End Function

    ''' <summary>
    ''' Reduces a tariff code to its base part by cutting off a trailing number, then removes every
    ''' "+" and trims. The code is upper-cased and trimmed before any test.
    ''' </summary>
    Friend Function TariffCode2TrimmedExtendedCode(sCode As String) As String
        Dim sResult As String

        ' In VB, comparing a String with = Nothing is also True for "", so both Nothing and an
        ' empty code return "" here.
        If sCode = Nothing Then
            TariffCode2TrimmedExtendedCode = ""
            Exit Function
        End If

        sCode = sCode.ToUpper
        sCode = sCode.Trim

        ' Padding with seven spaces keeps every Substring below in range: a one-character code
        ' such as "C" becomes eight characters, and index 5 is then a space.
        sCode = sCode + "       "      'opvulling met spaties.

        ' The checks run in order and the first match decides how much is kept. "abc002" gives
        ' "ABC" (001 to 004 at index 3, second character not F); "AF0001" keeps four characters,
        ' "AF00"; "ABCD01" gives "ABCD" through index 4; "ABCDE3" gives "ABCDE" through index 5. A
        ' code matching none is kept whole, so "C+" becomes "C" once the "+" is removed.
        If sCode.Substring(0, 3) = "WRK" Then
            sResult = "WRK"

        ElseIf sCode.Substring(3, 3) = "001" Or sCode.Substring(3, 3) = "002" Or sCode.Substring(3, 3) = "003" Or sCode.Substring(3, 3) = "004" Then
            If sCode.Substring(1, 1) = "F" Then
                sResult = sCode.Substring(0, 4)
            Else
                sResult = sCode.Substring(0, 3)
            End If

        ElseIf sCode.Substring(4, 2) = "01" Or sCode.Substring(4, 2) = "02" Or sCode.Substring(4, 2) = "03" Or sCode.Substring(4, 2) = "04" Then
            sResult = sCode.Substring(0, 4)

        ElseIf sCode.Substring(5, 1) = "1" Or sCode.Substring(5, 1) = "2" Or sCode.Substring(5, 1) = "3" Or sCode.Substring(5, 1) = "4" Then
            sResult = sCode.Substring(0, 5)

        Else
            sResult = sCode
        End If

        sResult = Replace(sResult, "+", "", , , vbBinaryCompare)
        TariffCode2TrimmedExtendedCode = sResult.Trim

    End Function

    ''' <summary>
    ''' Turns the number lCountSurfaces into a code text by its decimal digits. The part below 1000
    ''' gives the digits, the thousands digit picks a letter, and the ten-thousands part gives "CU",
    ''' "CV" or a trailing digit. Treatment dates before the first cutoff use the older layout, with
    ''' the letter as a suffix. Later dates use the newer layout, with the letter as a prefix and a
    ''' digit width that can depend on tariff ID and date. Any exception returns "00".
    ''' </summary>
    Friend Function UPT2Code(lCountSurfaces As Long, lTariffPrivate_ID As Long, dateTreatmentDate As DateTime) As String
        Dim sResult = String.Empty

        Try
            ' The older layout applies only when the date is before the first cutoff and is not
            ' the OLE Automation zero date. A date equal to that zero value therefore takes the
            ' newer layout.
            If DateTime.Compare(dateTreatmentDate, CDate("1/1/2020")) < 0 _
                  AndAlso Not dateTreatmentDate = CDate("30/12/1899") Then

                ' Older layout example: 12003 gives "003" (last three digits), the thousands digit
                ' 2 adds "I", and the ten-thousands digit 1 is appended, giving "003I1". With
                ' thousands digit 0, as in 10003, the "0" branch takes the letter's place, giving
                ' "00301". A value below 100, such as 5, gives "05".
                If lCountSurfaces < 100 Then
                    sResult = Format(lCountSurfaces, "00")

                Else
                    sResult = Format(lCountSurfaces Mod 1000, "000")
                End If

                ' "CU" is tested on the whole ten-thousands part and "CV" on its last digit, so
                ' 80012 gives "012CU" and 190012 gives "012CV".
                If lCountSurfaces \ 10000 = 8 Then
                    sResult = sResult + "CU"

                ElseIf ((lCountSurfaces \ 10000) Mod 10) = 9 Then
                    sResult = sResult + "CV"

                ElseIf ((lCountSurfaces \ 1000) Mod 10) = 1 Then
                    sResult = sResult + "V"

                ElseIf ((lCountSurfaces \ 1000) Mod 10) = 2 Then
                    sResult = sResult + "I"

                ElseIf ((lCountSurfaces \ 1000) Mod 10) = 3 Then
                    sResult = sResult + "P"

                ElseIf ((lCountSurfaces \ 1000) Mod 10) = 4 Then
                    sResult = sResult + "R"

                ElseIf ((lCountSurfaces \ 1000) Mod 10) = 5 Then
                    sResult = sResult + "O"

                ElseIf ((lCountSurfaces \ 1000) Mod 10) = 6 Then
                    sResult = sResult + "S"

                ElseIf ((lCountSurfaces \ 1000) Mod 10) = 7 Then
                    sResult = sResult + "B"

                ElseIf ((lCountSurfaces \ 1000) Mod 10) = 8 Then
                    sResult = sResult + "C"

                ElseIf ((lCountSurfaces \ 1000) Mod 10) = 9 Then
                    sResult = sResult + "A"

                ElseIf lCountSurfaces \ 10000 > 0 And lCountSurfaces \ 10000 < 5 Then
                    sResult = sResult + "0"
                End If

                ' Only ten-thousands values 1 to 4 are appended as a trailing digit; 8 and 9 are
                ' already expressed by CU and CV, and 5 to 7 add nothing.
                If lCountSurfaces \ 10000 > 0 And lCountSurfaces \ 10000 < 5 Then
                    sResult = sResult & lCountSurfaces \ 10000
                End If
                Return sResult
            End If

            ' Newer layout, below 100: the listed tariff IDs get three digits from their cutoff
            ' date on and two digits before it, and every other ID gets two. Example: 7 with
            ' tariff ID 32707 on or after its cutoff gives "007", and before it "07".
            If lCountSurfaces < 100 Then
                Select Case lTariffPrivate_ID
                    Case 32707, 32710, 32759, 32765 To 32767
                        If DateTime.Compare(dateTreatmentDate, CDate("1/1/2022")) >= 0 Then
                            sResult = Format(lCountSurfaces, "000")
                        Else
                            sResult = Format(lCountSurfaces, "00")
                        End If
                    Case 32740, 32742, 32752, 32760
                        If DateTime.Compare(dateTreatmentDate, CDate("1/1/2023")) >= 0 Then
                            sResult = Format(lCountSurfaces, "000")
                        Else
                            sResult = Format(lCountSurfaces, "00")
                        End If
                    Case Else
                        sResult = Format(lCountSurfaces, "00")
                End Select

            ElseIf lCountSurfaces < 1000 Then
                ' From here on lCountSurfaces holds only its last two digits, so the letter and
                ' CU/CV tests below see a value under 100 and add nothing; 345 ends as "45".
                lCountSurfaces = lCountSurfaces Mod 100       '## Pakt de laatste 2 posities.

                Select Case lTariffPrivate_ID
                    Case 32707, 32710, 32759, 32765 To 32767
                        If DateTime.Compare(dateTreatmentDate, CDate("1/1/2022")) >= 0 Then
                            sResult = Format(lCountSurfaces, "000") & sResult
                        Else
                            sResult = Format(lCountSurfaces, "00") & sResult
                        End If
                    Case 32740, 32742, 32752, 32760
                        If DateTime.Compare(dateTreatmentDate, CDate("1/1/2023")) >= 0 Then
                            sResult = Format(lCountSurfaces, "000")
                        Else
                            sResult = Format(lCountSurfaces, "00")
                        End If
                    Case Else
                        sResult = Format(lCountSurfaces, "00") & sResult
                End Select

            Else
                ' From 1000 up, the last three digits are formatted with at least two places, so
                ' 12003 starts as "03" and 12345 as "345".
                sResult = Format(lCountSurfaces Mod 1000, "00")
            End If

            ' In the newer layout CU and CV are prefixed together with a leading space, so 80012
            ' gives " CU12".
            If lCountSurfaces \ 10000 = 8 Then
                sResult = " CU" + sResult
            ElseIf (lCountSurfaces \ 10000) Mod 10 = 9 Then
                sResult = " CV" + sResult
            ElseIf ((lCountSurfaces \ 1000) Mod 10) = 5 Then
                If lTariffPrivate_ID = 32761 Then
                    sResult = sResult & "A"
                ElseIf lTariffPrivate_ID = 32762 Then
                    sResult = sResult & "B"
                ElseIf lTariffPrivate_ID = 32763 Then
                    sResult = sResult & "C"

                Else

                    If Val(sResult) < 100 Then
                        sResult = "0" + sResult
                    End If
                End If
            ElseIf ((lCountSurfaces \ 1000) Mod 10) = 7 Then
                ' Thousands digit 7 keeps the digits without any letter, so 7012 gives "12".
                sResult = Format(lCountSurfaces Mod 1000, "00")
            Else

                ' The remaining cases put the letter in front. With a ten-thousands part of 1 to 4
                ' the digits stay as formatted above; otherwise a value over 1000 keeps only its
                ' last two digits. Examples: 12003 gives "I03", 6123 gives "S23", and 10045 has no
                ' letter and gets a trailing "0", giving "450".
                If lCountSurfaces \ 10000 > 0 And lCountSurfaces \ 10000 < 5 Then
                    sResult = sResult

                ElseIf lCountSurfaces > 1000 Then
                    sResult = Format(lCountSurfaces Mod 100, "00")

                End If

                If (lCountSurfaces \ 1000) Mod 10 = 1 Then
                    sResult = "V" + sResult

                ElseIf (lCountSurfaces \ 1000) Mod 10 = 2 Then
                    sResult = "I" + sResult

                ElseIf (lCountSurfaces \ 1000) Mod 10 = 3 Then
                    sResult = "P" + sResult

                ElseIf (lCountSurfaces \ 1000) Mod 10 = 4 Then
                    sResult = "R" + sResult

                ElseIf (lCountSurfaces \ 1000) Mod 10 = 6 Then
                    sResult = "S" + sResult

                ElseIf (lCountSurfaces \ 1000) Mod 10 = 7 Then
                    sResult = "B" + sResult

                ElseIf (lCountSurfaces \ 1000) Mod 10 = 8 Then
                    sResult = "C" + sResult

                ElseIf (lCountSurfaces \ 1000) Mod 10 = 9 Then
                    sResult = "A" + sResult

                ElseIf lCountSurfaces \ 10000 > 0 And lCountSurfaces \ 10000 < 5 Then
                    sResult = sResult + "0"

                End If
            End If


            Return sResult
        Catch ex As Exception
            Return "00"

        End Try
    End Function

    Friend Function GetHistorie() As Historie
        Return CurrentHistorie
    End Function

    Friend Function GetPatient() As Patient
        Return CurrentPatient
    End Function

    Friend Function GetSoftware() As Software
        ' These fixed values are sent as the software identity, independent of
        ' CurrentVersionMeldaVik.
        Return New Software With {
            .Leverancier = "MeldaVik",
            .Naam = "MeldaVik Vecozo Machtigingen",
            .VecozoMachtigingenInterface = "1.0",
            .Versie = "3.00"
        }

    End Function

    Friend Function GetVerzekeringen() As List(Of Verzekering)
        Return CurrentVerzekeringen

    End Function

    Friend Function Getbegrotingen() As List(Of Begroting)
        Return CurrentBegrotingen

    End Function
    ''' <summary>
    ''' Assembles a request object from the module's current history, patient, budgets and
    ''' insurances, read at the moment of the call, together with the fixed software identity.
    ''' </summary>
    Private Function GetVecozoMachtigingenRequest() As VecozoMachtigingenRequest
        Return New VecozoMachtigingenRequest() With {.Historie = GetHistorie(), .Patient = GetPatient(), .Begrotingen = Getbegrotingen(), .Software = GetSoftware(), .Verzekeringen = GetVerzekeringen()}
    End Function

    ''' <summary>
    ''' Reads the host program's startup settings from the current user's registry and derives from
    ''' them the connection string, the test or production flag, and the letters folder it returns.
    ''' It runs from the m_strCurrentPath initializer and also stores its result through
    ''' GetCurrentPath. If anything inside the Try throws, it shows a message and returns whatever
    ''' path was built so far, which can be empty.
    ''' </summary>
    Friend Function CurrentPath() As String
        Dim strResult = String.Empty
        Dim strVisiQuickDatabaseDirectory As String = String.Empty

        CurrentSoftwareTitle = "MeldaVik"
        ' A non-blank My.Application.MijnCommand can override the software title. The title also
        ' names the registry branch used from here on, so each title reads its own settings.
        If Trim(My.Application.MijnCommand) <> "" Then
            Dim iPos = My.Application.MijnCommand.ToString().IndexOf("]")
            If iPos > -1 Then
                ' The title is read from index 2 up to the "]". Example: "/[MeldaVik EU]" gives
                ' "MeldaVik EU". A "]" before index 2 makes Substring throw, and this code is
                ' outside the Try.
                Dim sTemp As String = Trim(My.Application.MijnCommand.ToString().Substring(2, iPos - 2))
                If sTemp <> "" Then CurrentSoftwareTitle = sTemp
            End If
        End If
        ' RegistryPath ends with a backslash, so subkeys such as "StartUp" and
        ' "VecozoMachtigingen" are appended to it directly. Registry key names are
        ' case-insensitive, so "StartUp" and "Startup" open the same key.
        RegistryPath = "Software\VB and VBA Program Settings\" & CurrentSoftwareTitle & "\"

        Try
            'Bepaling van de database naam, nodig om de Connectionstring te maken (Access en SQL Server.
            If My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "StartUp")?.GetValue("DatabaseNameAndDirectory") IsNot Nothing Then
                If InStr(My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "Startup").GetValue("DatabaseNameAndDirectory").ToString(), ".accdb") <> 0 Then
                    CurrentConnection = "Provider=Microsoft.ACE.OLEDB.12.0;User Id=admin;Password=;Data Source=" & My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "Startup").GetValue("DatabaseNameAndDirectory").ToString()
                ElseIf InStr(My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "Startup").GetValue("DatabaseNameAndDirectory").ToString(), ".mdf") <> 0 Then
                    ' Each of these values must exist when the extension is ".mdf". A missing one
                    ' makes ToString throw, which goes to the Catch and leaves CurrentConnection
                    ' at its earlier value.
                    Dim strSQLServer_DataSource As String = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "Startup").GetValue("SQLServer_DataSource").ToString()
                    Dim strSQLServer_InitialCatalog As String = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "Startup").GetValue("SQLServer_InitialCatalog").ToString()
                    Dim strSQLServer_UserId As String = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "Startup").GetValue("SQLServer_UserId").ToString()
                    Dim strSQLServer_PoolParams As String = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "Startup").GetValue("SQLServer_PoolParams").ToString()
                    Dim strSQLServer_Password As String = String.Empty
                    ' An empty SQLServer_UserId selects Windows authentication. Otherwise the
                    ' password comes from SQLServer_Password or, when that is absent or empty,
                    ' from a prompt.
                    If strSQLServer_UserId = "" Then                                                                'Beveiligd met Windows authentication
                        strSQLServer_Password = ""
                    ElseIf strSQLServer_UserId = "" Then                                                            'Beveiligd met SQL Server authentication zonder wachtwoord.
                        strSQLServer_Password = ""
                    Else                                                                                            'Beveiligd met SQL Server authentication met wachtwoord
                        strSQLServer_Password = ""                                                                  'Ophalen uit de Registry
                        If My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "StartUp").GetValue("SQLServer_Password") IsNot Nothing Then
                            strSQLServer_Password = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "Startup").GetValue("SQLServer_Password").ToString()
                        End If
                        If strSQLServer_Password = "" Then
                            strSQLServer_Password = InputBox("De toegangscode tot SQL Server:", "MeldaVik SQL")
                            If strSQLServer_Password = "" Then strSQLServer_Password = "<SQL_SERVER_PASSWORD>"
                        End If
                    End If
                    If strSQLServer_UserId = "" Then                                                                'Beveiligd met Windows authentication
                        ' SQLServer_PoolParams is appended with no separator, so it must begin
                        ' with ";" to form keywords of its own.
                        CurrentConnection = "Provider=SQLOLEDB;Data Source=" & strSQLServer_DataSource & ";Integrated Security=SSPI;Initial Catalog=" & strSQLServer_InitialCatalog & strSQLServer_PoolParams
                    Else                                                                                            'Beveiligd met SQL Server authentication met wachtwoord
                        CurrentConnection = "Provider=SQLOLEDB;Data Source=" & strSQLServer_DataSource & ";Initial Catalog=" & strSQLServer_InitialCatalog & ";User Id=" & strSQLServer_UserId & ";Password=" & strSQLServer_Password & strSQLServer_PoolParams
                    End If
                    IsSQLServer = True
                Else

                    CurrentConnection = "Provider=Microsoft.Jet.OLEDB.4.0;User Id=admin;Password=;Data Source=" & My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "Startup").GetValue("DatabaseNameAndDirectory").ToString()
                End If
                strVisiQuickDatabaseDirectory = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "StartUp").GetValue("DatabaseNameAndDirectory").ToString()
            Else
                strVisiQuickDatabaseDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData).ToString() & "\MeldaVik\Database Test\MeldaVik.mdb"
                CurrentConnection = "Provider=Microsoft.Jet.OLEDB.4.0;User Id=admin;Password=;Data Source=" & strVisiQuickDatabaseDirectory
            End If

            m_strCurrentDatabaseNameAndDirectory = strVisiQuickDatabaseDirectory
            ' For SQL Server, the stored database name is changed to the .ini file with the
            ' matching name beside the .mdf.
            If InStr(m_strCurrentDatabaseNameAndDirectory, "MeldaVikSQL.mdf") <> 0 Then
                m_strCurrentDatabaseNameAndDirectory = Replace(m_strCurrentDatabaseNameAndDirectory, "\MeldaVikSQL.mdf", "\MeldaVikSQL.ini")
            End If

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'Bepaling van de juiste pad naam.
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'La morale:   Als er test in de connect string zit, is het Test, anders (b.v. de 8 cijfers) ...
            ' = Productie-omgeving.
            If InStr(strVisiQuickDatabaseDirectory, "Test") <> 0 Then              ' Test-omgeving.
                ' Any occurrence of "Test" in the database path marks the test environment.
                ' InitilizeAll later uses this flag to pick the registry value names, the default
                ' address and the default certificate name.
                IsProduction = False
                ' A recognized database file name is replaced by the letters subfolder name, so
                ' the folder stays the same and only the last segment changes. Any other file name
                ' falls back to a fixed folder under My Documents.
                If InStr(strVisiQuickDatabaseDirectory, "MeldaVik.mdb") <> 0 Then
                    strResult = Replace(strVisiQuickDatabaseDirectory, "\MeldaVik.mdb", "\MeldaVikLetters\")
                ElseIf InStr(strVisiQuickDatabaseDirectory, "MeldaVik.accdb") <> 0 Then
                    strResult = Replace(strVisiQuickDatabaseDirectory, "\MeldaVik.accdb", "\MeldaVikLetters\")
                ElseIf InStr(strVisiQuickDatabaseDirectory, "MeldaVikSQL.mdf") <> 0 Then
                    strResult = Replace(strVisiQuickDatabaseDirectory, "\MeldaVikSQL.mdf", "\MeldaVikLetters\")
                Else
                    strResult = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments).ToString & "\MeldaVik\Database Test\MeldaVikLetters\" ' Even gemakshalve voor de veiligheid...
                End If
            Else                                        ' De productie omgeving...
                IsProduction = True
                If InStr(strVisiQuickDatabaseDirectory, "MeldaVik.mdb") <> 0 Then
                    strResult = Replace(strVisiQuickDatabaseDirectory, "\MeldaVik.mdb", "\MeldaVikLetters\")
                ElseIf InStr(strVisiQuickDatabaseDirectory, "MeldaVik.accdb") <> 0 Then
                    strResult = Replace(strVisiQuickDatabaseDirectory, "\MeldaVik.accdb", "\MeldaVikLetters\")
                ElseIf InStr(strVisiQuickDatabaseDirectory, "MeldaVikSQL.mdf") <> 0 Then
                    strResult = Replace(strVisiQuickDatabaseDirectory, "\MeldaVikSQL.mdf", "\MeldaVikLetters\")
                Else
                    strResult = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments).ToString & "\MeldaVik\Database Test\MeldaVikLetters\"
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("VecozoMachtigingen Support. Fout: " & ex.Message, m_strAppTitle, MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        ' Setting GetCurrentPath stores the result in m_strCurrentPath, and its getter then
        ' returns that same value.
        GetCurrentPath = strResult
        Return GetCurrentPath
    End Function

    Friend Property VisiQuickPath() As String
        Get
            Return m_strVisiQuickPath
        End Get
        Set(value As String)
            m_strVisiQuickPath = value
        End Set
    End Property

    Friend Property IsSQLServer() As Boolean
        Get
            Return m_bIsSQLServer
        End Get
        Set(value As Boolean)
            m_bIsSQLServer = value
        End Set
    End Property

    Friend Property URLVecozoMachtigingenRetour() As String
        Get
            Return _strURLVecozoMachtigingenRetour
        End Get
        Set(value As String)
            _strURLVecozoMachtigingenRetour = value
        End Set
    End Property

    Friend Property URLVecozoMachtigingen() As String
        Get
            Return _strURLVecozoMachtigingen
        End Get
        Set(value As String)
            _strURLVecozoMachtigingen = value
        End Set
    End Property


    Friend Property CurrentConnection() As String
        Get
            Return m_strConnection
        End Get
        Set(value As String)
            m_strConnection = value
        End Set
    End Property

    ''' <summary> 
    ''' Programma titel van MeldaVik 
    ''' </summary>
    Friend Property ApplicationTitle() As String
        Get
            Return m_strAppTitle
        End Get
        Set(value As String)        'From Main Application
            m_strAppTitle = value
        End Set
    End Property

    ''' <summary> 
    ''' Programma titel van MeldaVik
    ''' Is bijvoorbeeld MeldaVik Europese Unie
    ''' </summary>
    Friend Property CurrentSoftwareTitle() As String
        Get
            Return m_strCurrentSoftwareTitle
        End Get
        Set(value As String)        'From Main Application
            m_strCurrentSoftwareTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the cached value without querying; it is 0 until GetCurrentVersionMeldaVik has run
    ''' successfully.
    ''' </summary>
    Friend Function CurrentVersionMeldaVik() As Long
        Return m_lCurrentVersionMeldaVik
    End Function

    Friend Property IsProduction() As Boolean
        Get
            Return m_bIsProduction
        End Get
        Set(value As Boolean)
            m_bIsProduction = value
        End Set
    End Property
    Friend Property RegistryPath() As String
        Get
            Return m_strRegistryPath
        End Get
        Set(value As String)
            m_strRegistryPath = value
        End Set
    End Property

    ''' <summary>
    ''' Set by InitilizeAll from the registry or the constants. GetInstroomID uses it as the proxy
    ''' URL, and URLVecozoMachtigingenBase is derived from it.
    ''' </summary>
    Public Property URLVecozoMachtigingenAddress() As String
        Get
            Return m_strURLVecozoMachtigingenAddress
        End Get
        Set(value As String)
            m_strURLVecozoMachtigingenAddress = value
        End Set
    End Property

    Public Property OpenInSeparateWindow() As Boolean
        Get
            Return m_bOpenInSeparateWindow
        End Get
        Set(value As Boolean)
            m_bOpenInSeparateWindow = value
        End Set

    End Property

    ''' <summary>
    ''' VecozoCertificaatID and ForceVecozoCertificaatID are passed to every certificate retriever
    ''' the module creates; what they change is decided inside that class.
    ''' </summary>
    Public Property VecozoCertificaatID() As String
        Get
            Return m_strVecozoCertificaatID
        End Get
        Set(value As String)
            m_strVecozoCertificaatID = value
        End Set
    End Property

    Public Property ForceVecozoCertificaatID() As Boolean
        Get
            Return m_bForceVecozoCertificaatID
        End Get
        Set(value As Boolean)
            m_bForceVecozoCertificaatID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the service address up to and including its last "/", so "a/b/soap12" gives "a/b/".
    ''' Without any "/", including an empty address, it shows a warning and returns the address
    ''' unchanged.
    ''' </summary>
    Friend ReadOnly Property URLVecozoMachtigingenBase() As String
        Get
            Dim strResult = m_strURLVecozoMachtigingenAddress
            If m_strURLVecozoMachtigingenAddress.IndexOf("/") > -1 Then
                strResult = strResult.Substring(0, m_strURLVecozoMachtigingenAddress.LastIndexOf("/") + 1)

            Else
                MessageBox.Show("Geen geldig Vecozo Machtigingen URL.", m_strAppTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.Cancel)

            End If
            Return strResult
        End Get
    End Property


    ''' <summary> 
    ''' De runtime variabele verwoordt van het X509certificaat.
    ''' </summary>
    Friend Property X509CertificateFriendlyName() As String
        Get
            Return m_strX509CertificateFriendlyName
        End Get
        Set(value As String)
            m_strX509CertificateFriendlyName = value
        End Set
    End Property

    ''' <summary> 
    ''' Haal de CertificaatID van VECOZO op
    ''' </summary>
    Friend Function GetVecozoCertificaatID() As String
        Dim strResult As String = Nothing
        Try
            Dim objRetriever As New VecozoMachtigingenX509CertificateRetriever(IsProduction, VecozoCertificaatID, ForceVecozoCertificaatID)
            Dim certificate As X509Certificate2 = objRetriever.Retrieve()
            If certificate IsNot Nothing Then
                strResult = objRetriever.VecozoCertificaatID
            Else
                MsgBox("Het certificaat voor VecozoMachtigingen is niet ingesteld.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
            End If

        Catch ex As Exception
            MsgBox("GetVecozoMachtigingenCertificates fout:" & Environment.NewLine & Environment.NewLine & ex.Message, vbInformation + vbMsgBoxSetForeground, "MeldaVik")
        End Try
        Return strResult
    End Function

    ''' <summary> 
    ''' De strFileName ontdoen van karakters die geen deel uit (mogen) maken van een bestandsnaam.
    ''' Karakters die een bestandsnaam onbruikbaar maken vervangen door een spatie.
    ''' </summary>
    Friend Function FilteredFileName(strFileName As String) As String
        ' Each character a Windows file name cannot contain, plus apostrophe, quote, dot,
        ' parentheses and ampersand, is overwritten by a space in place. Commas and all other
        ' characters stay.
        Dim strChar As String
        Dim strName As String = strFileName
        Dim I As Integer
        For I = 1 To Len(strName)

            strChar = Mid(strName, I, 1)
            Select Case strChar

                Case "\", "/", ":", "*", "?", "<", ">", "|"
                    ' The Mid statement replaces one character without changing the string's
                    ' length, so the loop bound Len(strName) stays valid.
                    Mid(strName, I, 1) = " "
                Case "'", ".", """"
                    Mid(strName, I, 1) = " "
                Case "(", ")", "&"       ' en achter de komma geen Spaties! Bijvoorbeeld: '8a, 8b, 8c' moet ook als string mogelijk zijn.
                    Mid(strName, I, 1) = " "
            End Select

        Next

        ' These four passes shrink the runs of spaces that the replacements leave behind. Nine
        ' spaces become three after the first pass and one after the third.
        strName = Replace(strName, "    ", " ")
        strName = Replace(strName, "    ", " ")
        strName = Replace(strName, "   ", " ")
        strName = Replace(strName, "  ", " ")

        ' The name is cut to 245 characters before trimming, so the result is never longer than
        ' 245 characters.
        If strName.Length > 245 Then strName = strName.Substring(0, 245)
        Return strName.Trim

    End Function

    ''' <summary>
    ''' Reads a version number from the Description_Dutch text of the TariffPrivate row with ID 0,
    ''' through the shared connection that InitilizeAll must already have created. The query runs
    ''' only when the fixed startup key, independent of RegistryPath, has an Exe_Directory value.
    ''' Val keeps the leading number, so "3125 x" yields 3125 and non-numeric text yields 0; with
    ''' several rows the last one wins. The Finally returns the field, which is 0 when the query did
    ''' not run or failed.
    ''' </summary>
    Friend Function GetCurrentVersionMeldaVik() As Long
        m_lCurrentVersionMeldaVik = 0

        Try
            ' con.State is a flag value, so the And test opens the connection only when the Open
            ' bit is clear. If con is still Nothing, this line throws and the general Catch
            ' reports it.
            If (con.State And ConnectionState.Open) = 0 Then : con.Open() : End If 'Add 16 October 2008
            If My.Computer.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\MeldaVik\Startup") IsNot Nothing Then
                If My.Computer.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\MeldaVik\Startup").GetValue("Exe_Directory") IsNot Nothing Then

                    Dim strSQL As String = String.Empty
                    strSQL = "SELECT "
                    strSQL = strSQL & "Description_Dutch "
                    strSQL = strSQL & "FROM TariffPrivate "
                    strSQL = strSQL & "WHERE TariffPrivate_ID = 0"
                    Dim cmd As OleDbCommand = New OleDbCommand(strSQL, con)
                    Dim reader As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.[Default])
                    While reader.Read()
                        m_lCurrentVersionMeldaVik = CLng(Val(reader(0).ToString()).ToString())
                    End While
                    reader.Close()     'Add 16 October 2008

                End If
            End If

        Catch ex As OleDbException
            MessageBox.Show("OleDbException: " & ex.Message, m_strAppTitle, MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.Cancel)
        Catch ex As Exception
            MsgBox("GetCurrentVersionMeldaVik fout:" & Environment.NewLine & Environment.NewLine & ex.Message, vbInformation + vbMsgBoxSetForeground, "MeldaVik")

        Finally
            GetCurrentVersionMeldaVik = m_lCurrentVersionMeldaVik
        End Try

    End Function

    ''' <summary>
    ''' Uses the same retriever setup as GetVecozoCertificaatID but returns the certificate itself,
    ''' which GetInstroomID attaches as the SOAP client certificate. It shows a message and returns
    ''' Nothing when no certificate is found or retrieval throws.
    ''' </summary>
    Friend Function GetVecozoMachtigingenCertificates() As X509Certificate2
        Dim objResult As X509Certificate2 = Nothing
        Try
            Dim objRetriever As New VecozoMachtigingenX509CertificateRetriever(IsProduction, VecozoCertificaatID, ForceVecozoCertificaatID)
            Dim certificate As X509Certificate2 = objRetriever.Retrieve()
            If certificate IsNot Nothing Then
                objResult = certificate
            Else
                MsgBox("Het certificaat voor VecozoMachtigingen is niet ingesteld.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
            End If

        Catch ex As Exception
            MsgBox("GetVecozoMachtigingenCertificates fout:" & Environment.NewLine & Environment.NewLine & ex.Message, vbInformation + vbMsgBoxSetForeground, "MeldaVik")
        End Try
        Return objResult
    End Function

    ''' <summary>
    ''' Builds one authorization intake request from the shared patient, requester, budget items and
    ''' checked files, sends it, and returns the ID from InstromenAanvraag. An empty CurrentTag, a
    ''' missing certificate or any exception shows a message and returns 0. Only the failure paths
    ''' restore the arrow cursor, so after a successful call the wait cursor stays set until the
    ''' caller resets it.
    ''' </summary>
    Friend Function GetInstroomID(ByVal CurrentTag As String) As Long
        Dim iResult As Long = 0
        Dim icounter As Integer

        _strURLVecozoMachtigingen = ""
        _strURLVecozoMachtigingenRetour = ""

        Mouse.OverrideCursor = Cursors.Wait

        Try

            ' CurrentTag is sent unchanged as SoortVerstrekking, and its first letter picks how
            ' the insured person is identified.
            If CurrentTag <> "" Then

                Dim certificaat As X509Certificate2 = GetVecozoMachtigingenCertificates()
                If certificaat IsNot Nothing Then

                    Dim client As MachtigingInstroomServiceWebReference.MachtigingenZorgverlenerInstroomController = New MachtigingInstroomServiceWebReference.MachtigingenZorgverlenerInstroomController()
                    ' The certificate is offered as the TLS client certificate. The address comes
                    ' from InitilizeAll, and the proxy is switched to SOAP 1.2 to match the soap12
                    ' endpoints.
                    client.ClientCertificates.Add(certificaat)
                    client.Url = URLVecozoMachtigingenAddress
                    client.SoapVersion = SoapProtocolVersion.Soap12

                    Dim MachtigingsaanvraagInstroomRequest As MachtigingInstroomServiceWebReference.MachtigingsaanvraagInstroomType = New MachtigingInstroomServiceWebReference.MachtigingsaanvraagInstroomType()


                    ' "W" sends only the patient number, with a default DateTime as birth date;
                    ' "Z" sends birth date and BSN; any other letter sends birth date, insured
                    ' number, BSN and patient number. CurrentPatient must be set, or these lines
                    ' throw into the Catch.
                    If CurrentTag.Substring(0, 1) = "W" Then
                        MachtigingsaanvraagInstroomRequest.Verzekerde = New MachtigingInstroomServiceWebReference.VerzekerdeType With {
                            .Geboortedatum = New DateTime,
                            .Patientnummer = CStr(CurrentPatient.Patient_ID)}

                    ElseIf CurrentTag.Substring(0, 1) = "Z" Then
                        MachtigingsaanvraagInstroomRequest.Verzekerde = New MachtigingInstroomServiceWebReference.VerzekerdeType With {
                            .Geboortedatum = CurrentPatient.GeboorteDatum,
                           .BSN = CurrentPatient.BSN}

                    ElseIf CurrentTag.Substring(0, 1) = "Z" Then
                        MachtigingsaanvraagInstroomRequest.Verzekerde = New MachtigingInstroomServiceWebReference.VerzekerdeType With {
                            .Geboortedatum = CurrentPatient.GeboorteDatum,
                            .VerzekerdenNummer = CurrentPatient.VerzekerdenNummer}
                    Else
                        MachtigingsaanvraagInstroomRequest.Verzekerde = New MachtigingInstroomServiceWebReference.VerzekerdeType With {
                            .Geboortedatum = CurrentPatient.GeboorteDatum,
                            .VerzekerdenNummer = CurrentPatient.VerzekerdenNummer,
                            .BSN = CurrentPatient.BSN,
                            .Patientnummer = CStr(CurrentPatient.Patient_ID)
                        }
                    End If

                    MachtigingsaanvraagInstroomRequest.Aanvrager = New MachtigingInstroomServiceWebReference.AanvragerType()
                    ' Convert.ToInt32 throws on a non-numeric AGB code, which ends the whole
                    ' request in the Catch with 0 returned.
                    If Aanvrager IsNot Nothing Then 'Add 22-08-2023
                        With MachtigingsaanvraagInstroomRequest.Aanvrager
                            .Instantie = New MachtigingInstroomServiceWebReference.InstantieType() With {
                               .AGB = New MachtigingInstroomServiceWebReference.AGB() With {
                                    .AgbCode = Convert.ToInt32(Aanvrager.AgbPraktijk),
                                    .AgbType = MachtigingInstroomServiceWebReference.AgbType.Praktijk}}

                            .Zorgverlener = New MachtigingInstroomServiceWebReference.ZorgverlenerType() With {
                                .AGB = New MachtigingInstroomServiceWebReference.AGB() With {
                                    .AgbCode = Convert.ToInt32(Aanvrager.AgbOperator),
                                    .AgbType = MachtigingInstroomServiceWebReference.AgbType.Zorgverlener}}

                        End With
                    End If
                    ' The e-mail array always has one slot, and without a requester that slot
                    ' stays Nothing. Every "*" in the address is removed before sending.
                    MachtigingsaanvraagInstroomRequest.Aanvrager.Emailadressen = New MachtigingInstroomServiceWebReference.Emailadres(0) {}
                    Dim Emailadres As MachtigingInstroomServiceWebReference.Emailadres = New MachtigingInstroomServiceWebReference.Emailadres()
                    If Aanvrager IsNot Nothing Then
                        Emailadres.Adres = Replace(Aanvrager.EMail, "*", "")
                        MachtigingsaanvraagInstroomRequest.Aanvrager.Emailadressen(0) = Emailadres
                    End If

                    MachtigingsaanvraagInstroomRequest.Uitvoerder = New MachtigingInstroomServiceWebReference.UitvoerderType()
                    MachtigingsaanvraagInstroomRequest.Verwijzer = New MachtigingInstroomServiceWebReference.VerwijzerType()

                    Dim Prestatie As MachtigingInstroomServiceWebReference.Prestatie
                    Dim AangevraagdePrestatie As MachtigingInstroomServiceWebReference.Prestatie()
                    AangevraagdePrestatie = Nothing
                    icounter = 0
                    ' Each budget item with Machtiging set yields up to two performances with its
                    ' UPT code: kind 2 for a nonzero Techniek and kind 1 for a nonzero Honorarium.
                    ' Bedrag is the amount per unit in cents, so Techniek 150.00 with Aantal 2
                    ' gives CInt(15000) \ 2 = 7500. An Aantal of zero makes the integer division
                    ' throw, which ends the request in the Catch.
                    For Each oBegrotingItem In CurrentBegrotingItems
                        If oBegrotingItem.Machtiging Then
                            If oBegrotingItem.Techniek <> 0 Then
                                Prestatie = New MachtigingInstroomServiceWebReference.Prestatie()
                                Prestatie.AanduidingPrestatieCodeLijst = "010"
                                Prestatie.Prestatiecode = oBegrotingItem.UPT
                                Prestatie.SoortPrestatie = 2
                                Prestatie.Bedrag = CInt(oBegrotingItem.Techniek * 100) \ oBegrotingItem.Aantal
                                ' The XML serializer writes a value-type field that has a matching
                                ' Specified flag only when that flag is True, so without these
                                ' lines Bedrag and Aantal would be left out of the message.
                                Prestatie.BedragSpecified = True '!!'SOAP!!
                                Prestatie.Aantal = oBegrotingItem.Aantal
                                Prestatie.AantalSpecified = True '!!'SOAP!!

                                ' The array grows by one element per performance; it stays Nothing
                                ' when no item qualifies and is then sent as Nothing.
                                ReDim Preserve AangevraagdePrestatie(icounter)
                                AangevraagdePrestatie(UBound(AangevraagdePrestatie, 1)) = Prestatie
                                icounter += 1

                            End If

                            If oBegrotingItem.Honorarium <> 0 Then
                                Prestatie = New MachtigingInstroomServiceWebReference.Prestatie()
                                Prestatie.AanduidingPrestatieCodeLijst = "010"
                                Prestatie.Prestatiecode = oBegrotingItem.UPT
                                Prestatie.SoortPrestatie = 1
                                Prestatie.Bedrag = CInt(oBegrotingItem.Honorarium * 100) \ oBegrotingItem.Aantal
                                Prestatie.BedragSpecified = True '!!'SOAP!!
                                Prestatie.Aantal = oBegrotingItem.Aantal
                                Prestatie.AantalSpecified = True '!!'SOAP!!

                                ReDim Preserve AangevraagdePrestatie(icounter)
                                AangevraagdePrestatie(UBound(AangevraagdePrestatie, 1)) = Prestatie
                                icounter += 1

                            End If
                        End If
                    Next

                    ' Letters, X-rays, photos and dossier files go into one array in that order,
                    ' and icounter keeps counting across all four loops, so each description ends
                    ' with the attachment's position: the first checked X-ray after two letters
                    ' gets 2. An item whose byte data is Nothing makes .Length throw and ends the
                    ' request.
                    Dim Bestand As MachtigingInstroomServiceWebReference.Bestand
                    Dim Bestanden As MachtigingInstroomServiceWebReference.Bestand()
                    Bestanden = Nothing
                    Dim strMeldaVikXML_filename As String = String.Empty
                    icounter = 0
                    For Each oLetter In CurrentLetters
                        If oLetter.IsChecked Then
                            Bestand = New MachtigingInstroomServiceWebReference.Bestand() With {.Data = oLetter.Letter_BinBytes}
                            Bestand.FileSize = Bestand.Data.Length
                            Bestand.Naam = oLetter.Letter_URL
                            Bestand.Omschrijving = "Brief " & oLetter.Patient_ID.ToString() & " " & icounter.ToString()
                            ReDim Preserve Bestanden(icounter)
                            Bestanden(UBound(Bestanden, 1)) = Bestand
                            icounter += 1
                        End If
                    Next


                    For Each oXRay In CurrentXRays
                        If oXRay.IsChecked Then
                            Bestand = New MachtigingInstroomServiceWebReference.Bestand() With {.Data = oXRay.XRay_BinBytes}
                            Bestand.FileSize = Bestand.Data.Length
                            Bestand.Naam = oXRay.XRay_URL
                            Bestand.Omschrijving = "Röntgenfoto " & oXRay.Patient_ID.ToString() & " " & icounter.ToString()
                            ReDim Preserve Bestanden(icounter)
                            Bestanden(UBound(Bestanden, 1)) = Bestand
                            icounter += 1
                        End If
                    Next
                    For Each oPhoto In CurrentPhotos
                        If oPhoto.IsChecked Then
                            Bestand = New MachtigingInstroomServiceWebReference.Bestand() With {.Data = oPhoto.Photo_BinBytes}
                            Bestand.FileSize = Bestand.Data.Length
                            Bestand.Naam = oPhoto.Photo_URL
                            Bestand.Omschrijving = "Foto " & oPhoto.Patient_ID.ToString() & " " & icounter.ToString()
                            ReDim Preserve Bestanden(icounter)
                            Bestanden(UBound(Bestanden, 1)) = Bestand
                            icounter += 1
                        End If
                    Next
                    For Each oDossierItem In CurrentBestanden
                        If oDossierItem.IsChecked Then
                            Dim strOmschrijving As String = String.Empty
                            ' The description follows the first matching extension found anywhere
                            ' in the upper-cased Bestand_URL. ".DOC" also matches ".DOCX", and a
                            ' name containing both ".DOC" and ".PDF" is described as a letter
                            ' because that test comes first.
                            If InStr(oDossierItem.Bestand_URL.ToUpper(), ".DOC") <> 0 _
                                    Or InStr(oDossierItem.Bestand_URL.ToUpper(), ".DOCX") <> 0 Then
                                strOmschrijving = "Brief " & oDossierItem.Patient_ID.ToString() & " - " & icounter.ToString()
                            ElseIf InStr(oDossierItem.Bestand_URL.ToUpper(), ".PDF") <> 0 Then
                                strOmschrijving = "Pdf " & oDossierItem.Patient_ID.ToString() & " - " & icounter.ToString()
                            ElseIf InStr(oDossierItem.Bestand_URL.ToUpper(), ".TIFF") <> 0 _
                                    Or InStr(oDossierItem.Bestand_URL.ToUpper(), ".JPG") <> 0 _
                                    Or InStr(oDossierItem.Bestand_URL.ToUpper(), ".PNG") <> 0 Then
                                strOmschrijving = "(Röntgen)foto " & oDossierItem.Patient_ID.ToString() & " - " & icounter.ToString()
                            Else
                                strOmschrijving = "Bestand " & oDossierItem.Patient_ID.ToString() & " - " & icounter.ToString()
                            End If

                            Bestand = New MachtigingInstroomServiceWebReference.Bestand() With {.Data = oDossierItem.Bestand_BinBytes}
                            Bestand.FileSize = Bestand.Data.Length
                            Bestand.Naam = oDossierItem.Bestand_URL
                            Bestand.Omschrijving = strOmschrijving
                            ReDim Preserve Bestanden(icounter)
                            Bestanden(UBound(Bestanden, 1)) = Bestand
                            icounter += 1
                        End If
                    Next

                    MachtigingsaanvraagInstroomRequest.Bestanden = Bestanden
                    MachtigingsaanvraagInstroomRequest.AangevraagdePrestaties = AangevraagdePrestatie
                    ' Fixed request fields: the start date is today, the care type and specialism
                    ' are constants, and the patient ID also serves as the provider's reference
                    ' code.
                    MachtigingsaanvraagInstroomRequest.Begindatum = Today()
                    MachtigingsaanvraagInstroomRequest.Zorgsoort = 2
                    MachtigingsaanvraagInstroomRequest.Specialisme = "1200"         ' Kaakchirurgie = 1200

                    MachtigingsaanvraagInstroomRequest.SoortVerstrekking = CurrentTag
                    MachtigingsaanvraagInstroomRequest.ReferentieCodeZorgverlener = CStr(CurrentPatient.Patient_ID)
                    MachtigingsaanvraagInstroomRequest.BeoordelingscriteriaAanvraagXML = Nothing

                    ' The call blocks until the service answers. A SOAP fault arrives as an
                    ' exception, so the Catch reports it and 0 is returned.
                    iResult = client.InstromenAanvraag(MachtigingsaanvraagInstroomRequest)


                Else
                    Mouse.OverrideCursor = Cursors.Arrow
                    MsgBox(String.Format("Het X509 certificaat met de naam '{0}' kan niet gevonden worden.", X509CertificateFriendlyName), vbInformation + vbMsgBoxSetForeground, "MeldaVik")
                End If
            Else
                Mouse.OverrideCursor = Cursors.Arrow
                MsgBox(String.Format("Het type machtiging is niet bepaald."), vbInformation + vbMsgBoxSetForeground, "MeldaVik")

            End If

        Catch ex As Exception
            Mouse.OverrideCursor = Cursors.Arrow
            MessageBox.Show("VecozoMachtigingen GetInstroomID. Fout: " & ex.Message, m_strAppTitle, MessageBoxButton.OK, MessageBoxImage.Error)

        End Try

        Return iResult
    End Function

    ''' <summary>
    ''' Returns the whole file as bytes, or Nothing when the file does not exist or reading fails,
    ''' since the Catch is empty. The length is converted with CInt, so a file longer than
    ''' Integer.MaxValue bytes overflows into the Catch and also returns Nothing.
    ''' </summary>
    Friend Function ReadFileBytes(ByVal fileName As String) As Byte()
        Dim fileData As Byte() = Nothing

        'Read the file as an array of bytes
        Try
            If My.Computer.FileSystem.FileExists(fileName) Then
                Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                    fileData = New BinaryReader(fs).ReadBytes(CInt(fs.Length)).ToArray()
                    fs.Close()
                End Using

            End If
        Catch ex As Exception

        End Try
        Return fileData
    End Function

    ''' <summary>
    ''' This needs RegistryPath and IsProduction, which CurrentPath sets during module
    ''' initialization. It must run before GetCurrentVersionMeldaVik, because it creates the shared
    ''' connection con.
    ''' </summary>
    Friend Sub InitilizeAll()
        Try
            ' CreateSubKey opens the key, or creates it when missing. The certificate name and
            ' address are then reset to empty and filled from the values for the current
            ' environment.
            If My.Computer.Registry.CurrentUser.CreateSubKey(RegistryPath & "VecozoMachtigingen") IsNot Nothing Then
                My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "VecozoMachtigingen")
                X509CertificateFriendlyName = ""
                URLVecozoMachtigingenAddress = ""
                ' Production reads the plain value names and test reads the names ending in
                ' "Test". An absent or blank address falls back to the matching constant, and an
                ' empty or "False" certificate name falls back to a fixed default name for that
                ' environment.
                If IsProduction Then
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("x509CertificateIssuerName") IsNot Nothing Then
                        X509CertificateFriendlyName = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("x509CertificateIssuerName").ToString()

                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("VecozoMachtigingenAddress_Azure") IsNot Nothing Then
                        URLVecozoMachtigingenAddress = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("VecozoMachtigingenAddress_Azure").ToString()

                    End If

                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("OpenInSeparateWindow2") IsNot Nothing Then
                        ' CBool accepts "True", "False" or a numeric string. Any other text
                        ' throws, which jumps to the Catch below and skips the help-file lookup in
                        ' this block.
                        OpenInSeparateWindow = CBool(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("OpenInSeparateWindow2").ToString())
                    End If

                    If URLVecozoMachtigingenAddress.Trim() = "" Then 'Add 22 - 08 - 2023
                        URLVecozoMachtigingenAddress = URL_VecozoMachtigingen_Productie
                    End If
                    If X509CertificateFriendlyName.Trim() = "" Then
                        X509CertificateFriendlyName = "VECOZO - G4"
                    ElseIf X509CertificateFriendlyName.Trim() = "False" Then
                        X509CertificateFriendlyName = "VECOZO - G4"
                    End If
                Else
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("x509CertificateIssuerNameTest") IsNot Nothing Then
                        X509CertificateFriendlyName = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("x509CertificateIssuerNameTest").ToString()
                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("VecozoMachtigingenAddressTest_Azure") IsNot Nothing Then
                        URLVecozoMachtigingenAddress = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("VecozoMachtigingenAddressTest_Azure").ToString()
                    End If

                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("OpenInSeparateWindowTest2") IsNot Nothing Then
                        OpenInSeparateWindow = CBool(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "VecozoMachtigingen").GetValue("OpenInSeparateWindowTest2").ToString())
                    End If

                    If URLVecozoMachtigingenAddress.Trim() = "" Then 'Add 22 - 08 - 2023
                        URLVecozoMachtigingenAddress = URL_VecozoMachtigingen_Test
                    End If
                    If X509CertificateFriendlyName.Trim() = "" Then
                        X509CertificateFriendlyName = "VECOZO TEST - G4"
                    ElseIf X509CertificateFriendlyName.Trim() = "False" Then
                        X509CertificateFriendlyName = "VECOZO TEST - G4"
                    End If

                End If
            Else
                MsgBox("Het certificaat voor VecozoMachtigingen is niet ingesteld.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
            End If

            Dim regTest As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath)
            Dim strExe_Directory As String = String.Empty
            If regTest IsNot Nothing Then
                If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("Exe_Directory") IsNot Nothing Then
                    strExe_Directory = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("Exe_Directory").ToString() & "MeldaVikHelpDutch.chm"
                End If
            End If
            ' The help file is accepted only when Dir finds it, and the file name is appended to
            ' Exe_Directory directly, so that value must end with a path separator.
            If Dir(strExe_Directory) <> "" Then
                m_strPathHelpFile = strExe_Directory
            Else
                MsgBox("Het pad van MeldaVik kan niet worden gevonden.", vbQuestion + vbMsgBoxSetForeground, "MeldaVik")
            End If


        Catch ex As Exception
            MsgBox("MainWindow_Loaded fout:" & Environment.NewLine & Environment.NewLine & ex.Message, vbInformation + vbMsgBoxSetForeground, "MeldaVik")
        Finally
            m_bIsLoading = False
        End Try

        '   Grep the Help file
        Try
            ' The help file is looked up again in a Try of its own with an empty Catch, so even
            ' when the first block ends early this lookup can still set m_strPathHelpFile.
            Dim regTest As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath)
            Dim strExe_Directory As String = String.Empty
            If regTest IsNot Nothing Then
                If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("Exe_Directory") IsNot Nothing Then
                    strExe_Directory = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("Exe_Directory").ToString() & "MeldaVikHelpDutch.chm"
                End If
            End If
            If Dir(strExe_Directory) <> "" Then
                m_strPathHelpFile = strExe_Directory
            Else
                MsgBox("Het pad van het MeldaVik helpbestand kan niet worden gevonden.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
            End If

        Catch ex As Exception

        End Try

        Try
            ' This is the only place con is created. Before this runs, con is Nothing, and
            ' GetCurrentVersionMeldaVik would fail on con.State.
            con = New OleDbConnection(CurrentConnection)

            ' The new connection starts closed, so it is opened right away; a wrong connection
            ' string or unreachable database is reported here at startup rather than at the first
            ' query.
            If (con.State And ConnectionState.Open) = 0 Then : con.Open() : End If     'Add 16 October 2008

        Catch ex As OleDbException
            MsgBox("De verbinding met de MeldaVik database is niet gelukt bij het opstarten:" & Environment.NewLine & Environment.NewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        Catch ex As Exception
            MsgBox("InitilizeAll Fout:" & Environment.NewLine & Environment.NewLine & ex.Message, vbInformation + vbMsgBoxSetForeground, "MeldaVik")
        End Try

        ' The temp and photo folders are derived by swapping the letters-folder segment of the
        ' current path. If CurrentPath returned a path without that segment, both stay equal to
        ' it.
        m_strUserProfile_AppData_Directory_Temp = Replace(m_strCurrentPath, "\MeldaVikLetters\", "\Temp\")
        m_strCurrentPath_Photos = Replace(m_strCurrentPath, "\MeldaVikLetters\", "\MeldaVikPhotos\")

    End Sub

End Module
