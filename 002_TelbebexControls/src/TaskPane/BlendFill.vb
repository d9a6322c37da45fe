' Describes a two-color gradient by direction and end colors, all fixed at construction, and turns
' it into a LinearGradientBrush covering a given rectangle. GetLinearGradientBrush picks the brush
' angle through getAngle. When asked to reverse for right-to-left layout, it mirrors the gradient
' so the start color sits on the trailing side.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace TaskPane
Public Class BlendFill
  Private m_style As BlendStyle
  <System.ComponentModel.Category("Appearance")> Public ReadOnly Property Style() As BlendStyle
    Get
      Return m_style
    End Get
  End Property
  Private m_startColor As Color
  <System.ComponentModel.Category("Appearance")> Public ReadOnly Property StartColor() As Color
    Get
      Return m_startColor
    End Get
  End Property
  Private m_finishColor As Color
  <System.ComponentModel.Category("Appearance")> Public ReadOnly Property FinishColor() As Color
    Get
      Return m_finishColor
    End Get
  End Property
  Public Sub New(ByVal in_blendStyle As BlendStyle, ByVal in_startColor As Color, ByVal in_finishColor As Color)
    m_startColor = in_startColor
    m_finishColor = in_finishColor
    m_style = in_blendStyle
  End Sub

  <System.ComponentModel.Category("Appearance")> Public Function GetLinearGradientBrush(ByVal in_rect As Rectangle) As System.Drawing.Drawing2D.LinearGradientBrush

    Return GetLinearGradientBrush(in_rect, False)

  End Function

  ''' <summary>
  ''' With in_reverseForRTL set, a horizontal blend keeps angle 0 but swaps the colors, so the
  ''' finish color lands on the left edge and the start color on the right. Other styles keep the
  ''' color order and change only the angle.
  ''' </summary>
  <System.ComponentModel.Category("Appearance")> Public Function GetLinearGradientBrush(ByVal in_rect As Rectangle, ByVal in_reverseForRTL As Boolean) As Drawing2D.LinearGradientBrush

    If in_reverseForRTL And m_style = BlendStyle.Horizontal Then
      Return New System.Drawing.Drawing2D.LinearGradientBrush(in_rect, m_finishColor, m_startColor, 0)
    End If

    Return New System.Drawing.Drawing2D.LinearGradientBrush(in_rect, m_startColor, m_finishColor, getAngle(CInt(m_style), in_reverseForRTL))
  End Function

  ''' <summary>
  ''' Maps a style to a gradient angle in degrees. Vertical runs top to bottom at 90 in either
  ''' direction, the two diagonals swap 45 and 135 when reversed, and unknown values fall back to 0.
  ''' </summary>
  Private Shared Function getAngle(ByVal in_direction As Integer, ByVal in_reverseForRTL As Boolean) As Single

    Select Case in_direction
      Case BlendStyle.Horizontal
        If in_reverseForRTL Then
          Return 180
        Else
          Return 0
        End If
      Case BlendStyle.Vertical
        Return 90
      Case BlendStyle.ForwardDiagonal
        If in_reverseForRTL Then
          Return 135
        Else
          Return 45
        End If
      Case BlendStyle.BackwardDiagonal
        If in_reverseForRTL Then
          Return 45
        Else
          Return 135
        End If
      Case Else
        Return 0
    End Select
  End Function

End Class
End Namespace
