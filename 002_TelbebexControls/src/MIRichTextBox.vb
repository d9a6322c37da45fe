' A RichTextBox that follows the shared skin colours and can export its formatted text as HTML.
' The constructor registers the control with its container, takes the skin colours and subscribes
' to SkinChanged. Dispose removes that handler so the shared event keeps no reference to a
' disposed box. Both export methods walk the text one character at a time, selecting each
' character to read its font and colour, and start a new span whenever those change. SetFont and
' SetFontDecoration build the span and the bold, italic and underline tags. Exporting moves the
' selection: GetHtml leaves it on the last character it read, and ConvertToHtml leaves an empty
' selection at the start.
Imports System.Text
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class MIRichTextBox
    Inherits RichTextBox
    Public Sub New(ByVal Container As IContainer)
        Container.Add(Me)
        If SkinManager.ApplySkin Then
            BackColor = SkinManager.TextBoxBackColor
            ForeColor = SkinManager.TextBoxForeColor
        End If
        AddHandler SkinManager.SkinChanged, AddressOf RepaintControl
    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler SkinManager.SkinChanged, AddressOf RepaintControl
        End If
        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' Runs on each SkinChanged; when skinning is off it falls back to black on white rather than
    ''' keeping the previous skin colours.
    ''' </summary>
    Private Sub RepaintControl(ByVal sender As Object, ByVal e As EventArgs)
        If SkinManager.ApplySkin Then
            BackColor = SkinManager.TextBoxBackColor
            ForeColor = SkinManager.TextBoxForeColor
        Else
            BackColor = Color.White
            ForeColor = Color.Black
        End If
        Invalidate()
    End Sub


    ''' <summary>
    ''' Emits tags for the bold, italic and underline flags in the order b, em, u; closing tags come
    ''' out reversed (u, em, b) so they nest inside the matching opening tags, and a plain font
    ''' yields an empty string.
    ''' </summary>
    Private Function SetFontDecoration(ByVal font As Font, ByVal isEndTag As Boolean) As String
        Dim decos As List(Of String) = New List(Of String)()
        Dim [mod] As String = String.Empty
        If isEndTag Then
            [mod] = "/"
        End If
        If font.Bold Then
            decos.Add(String.Format("<{0}b>", [mod]))
        End If
        If font.Italic Then
            decos.Add(String.Format("<{0}em>", [mod]))
        End If
        If font.Underline Then
            decos.Add(String.Format("<{0}u>", [mod]))
        End If
        If isEndTag Then
            decos.Reverse()
        End If
        Return String.Join("", decos.ToArray())
    End Function


    ''' <summary>
    ''' The alpha channel is dropped, and the size is written from Font.Size, which is in the font's
    ''' own unit.
    ''' </summary>
    Private Function SetFont(ByVal font As Font, ByVal color As Color) As String
        Return String.Format("<span style=""font-size:{0}pt; color:rgb({1},{2},{3}); font-family:{4}"">", font.Size.ToString(), color.R.ToString(), color.G.ToString(), color.B.ToString(), font.Name)
    End Function
    ''' <summary>
    ''' Builds one div per line, each holding one or more spans; every line opens its own span at
    ''' its first character and the end of the line closes it, so no span crosses a div.
    ''' </summary>
    Public Function GetHtml() As String
        Dim lineStart As Integer = 0
        Dim currentFont As Font
        Dim currentColor As Color
        Dim s As String = Text
        Dim strHtml As String = "<html><head></head><body>"
        currentFont = Me.SelectionFont
        ' lineStart counts characters of earlier lines with their breaks, so it is both the index
        ' into s and the selection start of the line's first character.
        For Each lineText As String In Lines
            strHtml += "<div>"
            ' An empty line still gets a span and a <br> so its div keeps a height.
            ' The empty line after a final line break has no character of its own, so it takes the
            ' break's formatting.
            If lineText.Length = 0 Then
                Me.SelectionStart = Math.Min(lineStart, s.Length - 1)
                Me.SelectionLength = 1
                currentFont = Me.SelectionFont
                currentColor = Me.SelectionColor
                strHtml += SetFont(currentFont, currentColor) + SetFontDecoration(currentFont, False) + "<br>"
            End If
            For i As Integer = lineStart To lineStart + lineText.Length - 1
                Me.SelectionStart = i
                SelectionLength = 1
                ' Only the very first character of the text opens a span here; later lines open
                ' theirs through the lineStart checks below.
                If i = 0 Then
                    currentFont = Me.SelectionFont
                    currentColor = Me.SelectionColor
                    strHtml += vbCrLf + SetFont(currentFont, currentColor) + SetFontDecoration(currentFont, False)
                End If
                ' A change of font or colour starts a new span, except on a space: spaces stay in
                ' the current span, so a change that begins at a space takes effect at the next
                ' non-space character. For example, with bold "ab" followed by plain " cd", the
                ' space is written inside the bold span, and that span closes just before c.
                If (Not currentFont.Equals(Me.SelectionFont)) OrElse _
                   (Not currentColor = Me.SelectionColor) Then
                    If (Not s(i) = " ") Then
                        ' At a line start the previous span was already closed along with its div,
                        ' so only a change in mid-line closes one.
                        If (Not (i = lineStart)) Then
                            strHtml += SetFontDecoration(currentFont, True) + "</span>"
                        End If
                        currentFont = Me.SelectionFont
                        currentColor = Me.SelectionColor
                        strHtml += vbCrLf + SetFont(currentFont, currentColor) + SetFontDecoration(currentFont, False) + Net.WebUtility.HtmlEncode(s(i))
                    Else
                        ' A space that begins a later line still needs that line's opening span.
                        If (i = lineStart) AndAlso (i > 0) Then
                            currentFont = Me.SelectionFont
                            currentColor = Me.SelectionColor
                            strHtml += vbCrLf + SetFont(currentFont, currentColor) + SetFontDecoration(currentFont, False)
                        End If
                        strHtml += Net.WebUtility.HtmlEncode(s(i))
                    End If
                Else
                    ' Unchanged formatting at the start of a later line still opens a span,
                    ' because the previous line's span was closed with its div.
                    If (i = lineStart) AndAlso (i > 0) Then
                        currentFont = Me.SelectionFont
                        currentColor = Me.SelectionColor
                        strHtml += vbCrLf + SetFont(currentFont, currentColor) + SetFontDecoration(currentFont, False)
                    End If
                    strHtml += Net.WebUtility.HtmlEncode(s(i))
                End If
            Next
            strHtml += SetFontDecoration(currentFont, True) + "</span></div>"
            ' The +1 steps over the single line-break character between lines in Text.
            lineStart += lineText.Length + 1
        Next lineText
        strHtml += "</body></html>"
        Return strHtml
    End Function


    ''' <summary>
    ''' Writes all text into one div, with &lt;br /&gt; for line breaks; unlike GetHtml, spaces get
    ''' no special treatment, colour goes through ColorTranslator.ToHtml and size through
    ''' SizeInPoints. Spans are not closed at a break, so one run of formatting can span several
    ''' lines.
    ''' </summary>
    Public Function ConvertToHtml() As String
        Dim html As StringBuilder = New StringBuilder()
        Dim index As Integer = 0

        html.AppendLine("<html><body><div>")

        Call SelectAll()
        ' Selecting the first character supplies the formatting for the opening span; on an empty
        ' box nothing is selected, so the formatting at the caret is used.
        Call Me.Select(0, 1)

        Dim lastFont As Font = SelectionFont
        Dim lastColor As Color = SelectionColor

        html.Append("<span style=""color:" + ColorTranslator.ToHtml(lastColor) + "; font-family: " + lastFont.FontFamily.Name + "; font-size: " + CStr(lastFont.SizeInPoints) + "pt;"">")

        If lastFont.Bold = True Then html.Append("<b>")
        If lastFont.Italic = True Then html.Append("<em>")
        If lastFont.Underline = True Then html.Append("<u>")

        Do While index < Me.TextLength

            Me.Select(index, 1)

            Dim currentFont As Font = SelectionFont
            Dim currentColor As Color = SelectionColor

            ' Line breaks neither compare nor change formatting, so a change at the start of a
            ' line is caught on its first other character.
            If Text(index) <> vbLf Then

                If currentFont.Equals(lastFont) = False OrElse currentColor.Equals(lastColor) = False Then

                    ' Closing tags go in the reverse of the opening order so they nest correctly.
                    If lastFont.Underline = True Then html.Append("</u>")
                    If lastFont.Italic = True Then html.Append("</em>")
                    If lastFont.Bold = True Then html.Append("</b>")

                    html.Append("</span>")

                    html.Append("<span style=""color:" + ColorTranslator.ToHtml(currentColor) + "; font-family: " + currentFont.FontFamily.Name + "; font-size: " + CStr(currentFont.SizeInPoints) + "pt;"">")

                    If currentFont.Bold = True Then html.Append("<b>")
                    If currentFont.Italic = True Then html.Append("<em>")
                    If currentFont.Underline = True Then html.Append("<u>")

                    lastFont = currentFont
                    lastColor = currentColor

                End If

                html.Append(Net.WebUtility.HtmlEncode(Text(index)))

            Else
                html.AppendLine("<br />")
            End If

            index = index + 1

        Loop

        ' SetFontDecoration closes the last run in the same u, em, b order.
        html.Append(SetFontDecoration(lastFont, True) + "</span>") ' end last span
        html.AppendLine("</div></body></html>")

        Call Me.Select(0, 0)

        Return html.ToString()

    End Function


End Class 'MIRichTextBox
