''' <summary>
''' Handler signature for events that pass the sender and an MIToolBarHoverEventArgs.
''' </summary>
Public Delegate Sub ButtonHoverEventHandler(ByVal sender As Object, ByVal e As MIToolBarHoverEventArgs)
