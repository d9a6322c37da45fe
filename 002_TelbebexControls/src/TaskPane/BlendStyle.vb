' Lists four blend directions: horizontal, vertical, forward diagonal and backward diagonal.
Namespace TaskPane
Public Enum BlendStyle
    Horizontal
    Vertical
    ForwardDiagonal
    BackwardDiagonal
End Enum
End Namespace
