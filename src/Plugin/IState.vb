' Callback type that reports one item identifier with its array of status identifiers.
Namespace Plugin
    Friend Delegate Sub StatusChangedDelegate(ByVal itemId As String, ByVal statusIds As String())
End Namespace
