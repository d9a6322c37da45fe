''' <summary>
''' Handler signature for events that pass the sender and an MIToolBarSizeEventArgs.
''' </summary>
Public Delegate Sub SizeChangedFromCustomizeEventHandler(ByVal sender As Object, ByVal e As MIToolBarSizeEventArgs)
