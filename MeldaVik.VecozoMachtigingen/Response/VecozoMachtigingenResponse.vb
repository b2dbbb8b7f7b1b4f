' Turns an XML reply whose root is "response" into a VecozoMachtigingenResponse, copying the error
' count, the authorization-module URL and the return URL when their elements are present.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Response
Public Class VecozoMachtigingenResponse
    Public Property AantalFouten As Integer
    Public Property VecozoMachtigingenUrl As String
    Public Property RetourUrl As String

    ''' <summary>
    ''' Elements are matched by exact name and case, so "VecozoMachtigingenurl" must keep its
    ''' lowercase "url". Missing elements leave AantalFouten at 0 and the URLs at Nothing.
    ''' </summary>
    Public Shared Function FromXmlString(ByVal responseXml As String) As VecozoMachtigingenResponse

        Dim xmlDocument As New XmlDocument()
        ' Malformed XML makes LoadXml throw an XmlException, which is not caught here.
        xmlDocument.LoadXml(responseXml.ToString())

        ' On a document node the indexer returns the first child element with this name, which is
        ' the root element. Any other root name ends in the Return Nothing below.
        Dim responseElement As XmlElement = xmlDocument("response")
        If responseElement Is Nothing = False Then

            Dim vecozoMachtigingenResponse As New VecozoMachtigingenResponse()

            Dim foutenElement As XmlElement = responseElement("fouten")
            If foutenElement Is Nothing = False Then
                Dim foutenAttribute As XmlAttribute = foutenElement.Attributes("aantal")
                If foutenAttribute Is Nothing = False Then
                    ' Text that is not an integer makes Integer.Parse throw, and that exception
                    ' reaches the caller.
                    vecozoMachtigingenResponse.AantalFouten = Integer.Parse(foutenAttribute.InnerText)
                End If
            End If

            Dim VecozoMachtigingenurlElement As XmlElement = responseElement("VecozoMachtigingenurl")
            If VecozoMachtigingenurlElement Is Nothing = False Then
                vecozoMachtigingenResponse.VecozoMachtigingenUrl = VecozoMachtigingenurlElement.InnerText
            End If

            'Url waarheen door de Vecozo machtigingenmodule doorverwezen dient te worden
            Dim retoururlElement As XmlElement = responseElement("retoururl")
            If retoururlElement Is Nothing = False Then
                vecozoMachtigingenResponse.RetourUrl = retoururlElement.InnerText
            End If

            Return vecozoMachtigingenResponse

        End If
        Return Nothing
    End Function

End Class

End Namespace
