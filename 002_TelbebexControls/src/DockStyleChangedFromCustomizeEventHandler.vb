''' <summary>
''' Handler signature for events that pass the sender and an MIDockStyleEventArgs.
''' </summary>
Public Delegate Sub DockStyleChangedFromCustomizeEventHandler(ByVal sender As Object, ByVal e As MIDockStyleEventArgs)
