''' <summary>
''' Handler signature for events that pass the sender and an MITooltipEnabledChangedEventArgs.
''' </summary>
Public Delegate Sub TooltipEnableChangedFromCustomizeEventHandler(ByVal sender As Object, ByVal e As MITooltipEnabledChangedEventArgs)
