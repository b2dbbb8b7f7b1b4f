' Holds photo and X-ray records of a patient, each with a selection flag exposed through
' IObservable, and turns one record into a single self-closing XML element. Both classes follow
' the same pattern: integer identifiers are written as numbers, and text properties are escaped
' before they are placed in attributes. The byte-array properties travel with the object but are
' not written by ToXmlString.
Imports System.Xml.Serialization
Imports System.Text

Namespace Request
Public Class Photo
    Implements IObservable

    Public Property IsChecked As Boolean Implements IObservable.IsChecked
    Public Property Patient_ID As Integer
    Public Property Photo_Description As String
    Public Property Photo_URL As String
    Public Property Photo_URL_FullPath As String
    Public Property Photo_BinBytes As Byte()
    Public Property Photo_ID As Integer

    ''' <summary>
    ''' Leaves every property at its default: zero IDs, a False flag, and Nothing for strings and
    ''' bytes.
    ''' </summary>
    Sub New()
    End Sub


    Public Function ToXmlString() As String
        Dim s As New StringBuilder
        With s
            .Append("<photo")
            ' Integer IDs are appended as decimal text, string properties are escaped for the
            ' attribute, and one left as Nothing gives an empty attribute.
            .Append(" Patient_ID=").Append(""""c).Append(Me.Patient_ID).Append(""""c)
            ' Escape replaces the XML special characters, so a description such as A & B is
            ' written as A &amp; B, and a quote inside it cannot end the attribute early.
            .Append(" Photo_Description=").Append(""""c).Append(System.Security.SecurityElement.Escape(Me.Photo_Description)).Append(""""c)
            .Append(" Photo_URL=").Append(""""c).Append(System.Security.SecurityElement.Escape(Me.Photo_URL)).Append(""""c)
            .Append(" Photo_URL_FullPath=").Append(""""c).Append(System.Security.SecurityElement.Escape(Me.Photo_URL_FullPath)).Append(""""c)
            .Append(" Photo_ID=").Append(""""c).Append(Me.Photo_ID).Append(""""c)
            .Append(" />")
        End With
        Return s.ToString
    End Function

End Class

Public Class XRay
    Implements IObservable

    Public Property IsChecked As Boolean Implements IObservable.IsChecked
    Public Property Patient_ID As Integer
    Public Property XRay_Description As String
    Public Property XRay_URL As String
    Public Property XRay_URL_FullPath As String
    Public Property XRay_BinBytes As Byte()
    Public Property XRay_ID As Integer

    ''' <summary>
    ''' Produces the same layout as Photo.ToXmlString, but with an xray element and the XRay_
    ''' attribute names. The same escaping applies to the three text attributes.
    ''' </summary>
    Public Function ToXmlString() As String
        Dim s As New StringBuilder
        With s
            .Append("<xray")
            .Append(" Patient_ID=").Append(""""c).Append(Me.Patient_ID).Append(""""c)
            .Append(" XRay_Description=").Append(""""c).Append(System.Security.SecurityElement.Escape(Me.XRay_Description)).Append(""""c)
            .Append(" XRay_URL=").Append(""""c).Append(System.Security.SecurityElement.Escape(Me.XRay_URL)).Append(""""c)
            .Append(" XRay_URL_FullPath=").Append(""""c).Append(System.Security.SecurityElement.Escape(Me.XRay_URL_FullPath)).Append(""""c)
            .Append(" XRay_ID=").Append(""""c).Append(Me.XRay_ID).Append(""""c)
            .Append(" />")
        End With
        Return s.ToString
    End Function

End Class

End Namespace
