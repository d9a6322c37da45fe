''' <summary>
''' Shared KeyPress handlers that filter keystrokes for text input. One lets through only digits and
''' control keys. The other also allows a single decimal separator, and maps both '.' and ',' to the
''' current culture's separator.
''' </summary>
Public Class InputHelper
    ''' <summary>
    ''' Captured once, from the thread culture in effect when the class is first used.
    ''' </summary>
    Private Shared m_DecimalSeparator As Char = System.Convert.ToChar(System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator)

    Public Shared Sub KeyPress_OnlyDigits(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Char.IsControl(e.KeyChar) = False AndAlso Char.IsDigit(e.KeyChar) = False Then
            e.Handled = True
        End If
    End Sub


    Public Shared Sub KeyPress_OnlyDigitsAndPoint(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = "."c OrElse e.KeyChar = ","c Then
            e.KeyChar = m_DecimalSeparator
        End If
        If Char.IsControl(e.KeyChar) = False AndAlso Char.IsDigit(e.KeyChar) = False AndAlso e.KeyChar <> m_DecimalSeparator Then
            e.Handled = True
        End If
        ' A second separator is rejected when the sender's text already holds one, so the sender
        ' must be a TextBox.
        If e.KeyChar = m_DecimalSeparator AndAlso TryCast(sender, TextBox).Text.IndexOf(m_DecimalSeparator) > -1 Then
            e.Handled = True
        End If
    End Sub

End Class
