Imports System.Collections.Generic

Namespace Request
''' <summary>
''' A treatment of the patient, the twin of Begroting, with its items.
''' </summary>
Public Class Behandeling
    Public Property IsChecked As Boolean
    Public Property TreatmentID As Long
    Public Property TreatmentDate As Date
    Public Property Operator_LastName As String
    Public Property BehandelingsItem As New List(Of BehandelingsItem)

End Class

''' <summary>
''' One line of a treatment, with the members of BegrotingItem.
''' </summary>
Public Class BehandelingsItem
    Inherits BegrotingItem

End Class

''' <summary>
''' An operator of the practice who can apply for an authorisation.
''' </summary>
Public Class Behandelaar
    Public Property Id As Integer
    Public Property OperatorFirstAndLastName As String
    Public Property Profession As String
    Public Property EMail As String
    Public Property AgbOperator As String
    Public Property AgbPraktijk As String

End Class

End Namespace
