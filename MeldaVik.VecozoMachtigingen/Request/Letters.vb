Namespace Request
''' <summary>
''' A letter of the patient in MeldaVik's letters folder, with its bytes for the request.
''' </summary>
Public Class Letter
    Implements IObservable

    Public Property IsChecked As Boolean Implements IObservable.IsChecked
    Public Property Patient_ID As Integer
    Public Property Letter_URL As String
    Public Property Letter_URL_FullPath As String
    Public Property Letter_URL_ImagePath As String
    Public Property Letter_BinBytes As Byte()
    Public Property Letter_ID As Integer

End Class

''' <summary>
''' Any other file added to the request, such as the PDF of the treatment history.
''' </summary>
Public Class Bestand
    Implements IObservable

    Public Property IsChecked As Boolean Implements IObservable.IsChecked
    Public Property Patient_ID As Integer
    Public Property Bestand_URL As String
    Public Property Bestand_URL_FullPath As String
    Public Property Bestand_URL_ImagePath As String
    Public Property Bestand_BinBytes As Byte()
    Public Property Bestand_ID As Integer

End Class

End Namespace
