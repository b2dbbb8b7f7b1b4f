' Builds the XML text of an authorization request by hand with StringBuilder. Each class holds
' plain properties and has a ToXmlString that writes its own element, placing each value between
' literal double-quote characters. VecozoMachtigingenRequest is the root: its ToXmlString writes
' the XML declaration and a request element that wraps the patient's Verzekerde element. Begroting
' nests the output of each of its BegrotingItem entries. Each item writes one or two
' AangevraagdePrestatie elements, depending on whether it carries a technique amount. Dates are
' written as yyyy-MM-dd and money as whole cents.
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports System.Text
Namespace Request
''' <summary>
'''         Vecozo Machtigingen Request
'''        Request Berichten verzenden van vervolgpraktijk specialist/eerstelijnspraktijk naar de tandprothetische praktijk/MKA
''' </summary>
Public Class VecozoMachtigingenRequest

    ''' <summary>
    ''' Creating Software, Patient and Historie here lets callers fill their properties straight
    ''' away without null checks. The two lists get their empty instances from their own property
    ''' initializers.
    ''' </summary>
    Public Sub New()
        Me.Software = New Software()
        Me.Patient = New Patient()
        Me.Historie = New Historie()
    End Sub

    ''' <summary>
    '''         Gegevens van de software waarin dit bericht wordt gebruikt
    ''' </summary>
    Public Property Software As Software

    ''' <summary>
    '''         Persoonsidentificatie verplicht
    ''' </summary>
    Public Property Patient As Patient

    ''' <summary>
    '''         Bevat eventuele verzekering selectie
    ''' </summary>
    Public Property Historie As Historie

    ''' <summary>
    ''' Starts as an empty list, so callers can Add insurances without creating the list first.
    ''' </summary>
    Public Property Verzekeringen As New List(Of Verzekering)

    Public Property Begrotingen As New List(Of Begroting)

    ''' <summary>
    ''' Returns the declaration line followed by a request element. The patient element inside it is
    ''' written only when Patient is not Nothing, so a request whose Patient was set to Nothing
    ''' gives an empty request element. Every part ends with the line break added by AppendLine.
    ''' </summary>
    Public Function ToXmlString() As String
        Dim s As New StringBuilder
        With s
            ' Each """"c appends one double-quote character, so this line produces <?xml
            ' version="1.0" encoding="utf-8"?>.
            .Append("<?xml version=").Append(""""c).Append("1.0").Append(""""c).Append(" encoding=").Append(""""c).Append("utf-8").Append(""""c).AppendLine("?>")
            .AppendLine("<request>")
            If Me.Patient IsNot Nothing Then
                .AppendLine(Me.Patient.ToXmlString)
            End If
            .AppendLine("</request>")
        End With
        Return s.ToString
    End Function

End Class

Public Class Software
    Public Property Leverancier As String
    Public Property Naam As String
    Public Property Versie As String
    Public Property VecozoMachtigingenInterface As String

    ''' <summary>
    ''' Writes one self-closing software element whose four attributes take the property values
    ''' unchanged. A property left as Nothing gives an empty attribute value, because appending
    ''' Nothing adds no text.
    ''' </summary>
    Public Function ToXmlString() As String
        Dim s As New StringBuilder
        With s
            .Append("<software")
            .Append(" leverancier=").Append(""""c).Append(Me.Leverancier).Append(""""c)
            .Append(" naam=").Append(""""c).Append(Me.Naam).Append(""""c)
            .Append(" versie=").Append(""""c).Append(Me.Versie).Append(""""c)
            .Append(" VecozoMachtigingenInterface=").Append(""""c).Append(Me.VecozoMachtigingenInterface).Append(""""c)
            .Append(" />")
        End With
        Return s.ToString
    End Function

End Class

Public Class Patient
    ''' <summary>
    ''' OZIS regelnummer verzekeraar patient
    ''' </summary>
    Public Property VerzekerdenNummer As String

    ''' <summary>
    ''' OZIS uzovi verzekeraar patient
    ''' </summary>
    Public Property UzoviVerzekeraar As String
    Public Property Patient_ID As Integer
    Public Property PatientNr As Integer
    Public Property BSN As String
    Public Property LastName As String
    Public Property GeboorteDatum As Date
    Public Property PdfPath As String

    ''' <summary>
    ''' Writes one self-closing Verzekerde element from the patient's properties, with no line
    ''' break, so the request adds its own.
    ''' </summary>
    Public Function ToXmlString() As String
        Dim s As New StringBuilder
        With s
            .Append("<Verzekerde")
            .Append(" BSN=").Append(""""c).Append(Me.BSN).Append(""""c)
            ' The custom format gives a fixed-width date, so 3 March 1980 becomes 1980-03-03. A
            ' Date that was never set is written as 0001-01-01.
            .Append(" Geboortedatum=").Append(""""c).Append(Me.GeboorteDatum.ToString("yyyy-MM-dd")).Append(""""c)
            ' PatientNr is an Integer, so an unset number is written as 0 rather than left empty.
            .Append(" Patientnummer=").Append(""""c).Append(Me.PatientNr.ToString).Append(""""c)
            .Append(" VerzekerdenNummer=").Append(""""c).Append(Me.VerzekerdenNummer).Append(""""c)
            .Append(" />")
        End With
        Return s.ToString
    End Function

End Class


Public Class Begroting
    Public Property IsChecked As Boolean
    Public Property TreatmentID As Long
    Public Property TreatmentDate As Date
    Public Property Operator_LastName As String
    ''' <summary>
    ''' Initialized empty so ToXmlString can loop over it without a null check. Replacing the list
    ''' with Nothing would make that loop throw.
    ''' </summary>
    Public Property BegrotingItem As New List(Of BegrotingItem)

    ''' <summary>
    ''' Writes the opening begroting tag with the treatment id, then each item's output on its own
    ''' line, then the closing tag with no trailing line break. With no items, the element holds
    ''' only the single line break after the opening tag.
    ''' </summary>
    Public Function ToXmlString() As String
        Dim s As New StringBuilder
        With s
            .Append("<begroting")
            .Append(" id=").Append(""""c).Append(Me.TreatmentID.ToString).Append(""""c)
            .AppendLine(">")
            For Each item As BegrotingItem In Me.BegrotingItem
                .AppendLine(item.ToXmlString)
            Next
            .Append("</begroting>")
        End With
        Return s.ToString
    End Function

End Class

Public Class BegrotingItem
    Public Property Machtiging As Boolean
    Public Property TreatmentID As Long
    Public Property AgbPraktijk As String
    Public Property AgbOperator As String
    ''' <summary>
    ''' E-Mailadres
    ''' </summary>
    Public Property EMail As String
    ''' <summary>
    ''' Uniforme prestatie tandheelkunde
    ''' </summary>
    Public Property UPT As String

    Public Property Element As String

    ''' <summary>
    '''  aantal
    ''' </summary>
    Public Property Aantal As Integer

    ''' <summary>
    '''  Honorarium
    ''' </summary>
    Public Property Honorarium As Double

    ''' <summary>
    '''  Techniekvergoeding
    ''' </summary>
    Public Property Techniek As Double
    Public Property TreatmentDate As Date
    Public Property Omschrijving As String
    Public Property IsWlz As Boolean

    ''' <summary>
    ''' Returns the XML for one budget line. It always writes an element with SoortPrestatie 01 for
    ''' the fee, preceded by an element with SoortPrestatie 02 when Techniek is non-zero. Both
    ''' elements share UPT and Aantal and are joined with no separator, so they end up on one line
    ''' inside the begroting.
    ''' </summary>
    Public Function ToXmlString() As String
        Dim s As New StringBuilder
        With s
            ' A Techniek of exactly zero skips the 02 element entirely, while a negative amount
            ' still writes it.
            If Me.Techniek <> 0 Then
                .Append("<AangevraagdePrestatie")
                .Append(" AanduidingPrestatieCodeLijst =").Append(""""c).Append("010").Append(""""c)
                .Append(" Prestatiecode=").Append(""""c).Append(Me.UPT).Append(""""c)
                .Append(" SoortPrestatie=").Append(""""c).Append("02").Append(""""c)
                .Append(" Declaratiecode =").Append(""""c).Append("").Append(""""c)
                .Append(" Aantal=").Append(""""c).Append(Me.Aantal.ToString).Append(""""c)
                ' Bedrag is the amount in whole cents, so Techniek 12.5 gives "1250".
                .Append(" Bedrag=").Append(""""c).Append(CLng(Me.Techniek * 100).ToString).Append(""""c)
                .Append(" Eenheid=").Append(""""c).Append("").Append(""""c)
                .Append(" Zorgtrajectnummer=").Append(""""c).Append("").Append(""""c)
                .Append(" BeoordelingscriteriaPrestatieXML=").Append(""""c).Append("").Append(""""c)
                .Append(" />")
            End If
            .Append("<AangevraagdePrestatie")
            .Append(" AanduidingPrestatieCodeLijst =").Append(""""c).Append("010").Append(""""c)
            .Append(" Prestatiecode=").Append(""""c).Append(Me.UPT).Append(""""c)
            .Append(" SoortPrestatie=").Append(""""c).Append("01").Append(""""c)
            .Append(" Declaratiecode =").Append(""""c).Append("").Append(""""c)
            .Append(" Aantal=").Append(""""c).Append(Me.Aantal.ToString).Append(""""c)
            ' Honorarium is converted to cents the same way. CLng rounds halves to even, so 0.125
            ' gives 12.5 cents and is written as 12. A value too large for Long throws an
            ' OverflowException.
            .Append(" Bedrag=").Append(""""c).Append(CLng(Me.Honorarium * 100).ToString).Append(""""c)
            .Append(" Eenheid=").Append(""""c).Append("").Append(""""c)
            .Append(" Zorgtrajectnummer=").Append(""""c).Append("").Append(""""c)
            .Append(" BeoordelingscriteriaPrestatieXML=").Append(""""c).Append("").Append(""""c)
            .Append(" />")

        End With
        Return s.ToString
    End Function
End Class

Public Class Verzekering
    Public Property Type As String
    Public Property Verzekeringsnummer As String
    Public Property PakketCode As String
    Public Property Uzovi As String
    Public Property StartDatum As Date
    Public Property EindDatum As Date

    ''' <summary>
    ''' Writes one self-closing verzekering element. Both dates use yyyy-MM-dd, so an EindDatum that
    ''' was never set appears as 0001-01-01.
    ''' </summary>
    Public Function ToXmlString() As String
        Dim s As New StringBuilder
        With s
            .Append("<verzekering")
            .Append(" type=").Append(""""c).Append(Me.Type).Append(""""c)
            .Append(" pakketCode=").Append(""""c).Append(Me.PakketCode).Append(""""c)
            .Append(" uzovi=").Append(""""c).Append(Me.Uzovi).Append(""""c)
            .Append(" startDatum=").Append(""""c).Append(Me.StartDatum.ToString("yyyy-MM-dd")).Append(""""c)
            .Append(" eindDatum=").Append(""""c).Append(Me.EindDatum.ToString("yyyy-MM-dd")).Append(""""c)
            .Append(" />")
        End With
        Return s.ToString
    End Function


End Class

End Namespace
