Namespace Request
''' <summary>
''' Behandelhistorie of the patient. The request carries it but does not write it.
''' </summary>
Public Class Historie

End Class

End Namespace
