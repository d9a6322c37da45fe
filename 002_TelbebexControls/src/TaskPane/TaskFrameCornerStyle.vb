' Offers three corner choices: rounded, squared, or the system default.
Namespace TaskPane
Public Enum TaskFrameCornerStyle
    Rounded
    Squared
    SystemDefault
End Enum
End Namespace
