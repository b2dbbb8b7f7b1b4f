Namespace Request
''' <summary>
''' An attachment or row that the user can tick in a list.
''' </summary>
Public Interface IObservable
    Property IsChecked As Boolean
End Interface

End Namespace
