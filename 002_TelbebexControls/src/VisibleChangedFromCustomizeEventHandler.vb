''' <summary>
''' Handler signature for events that pass the sender and an MIVisibleChangedEventArgs.
''' </summary>
Public Delegate Sub VisibleChangedFromCustomizeEventHandler(ByVal sender As Object, ByVal e As MIVisibleChangedEventArgs)
