' Prints the rows of one DataGridView, or of two in turn, as bordered table pages, taking cell
' values from the DataView the grid is bound to. OnBeginPrint resets the position counters and
' orders columns by display position. Each OnPrintPage draws a title line, an optional filter
' block, a header band, as many rows as fit and a footer, then sets CurRow, CurCol and
' NextFirstCol for the next page. Visible columns that overflow the page are split into bands, and
' each band runs over all rows before the next starts. With a second grid, Init swaps it in after
' the first, in the same job.
Imports System
Imports System.Text
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Drawing.Text

Imports Telbebex.Common
Imports Telbebex.Resources


Public Class MIPrintDataGridView
    Inherits PrintDocument

    Private printFont As Font
    Private headerFont As Font
    Private m_Datagrid As DataGridView
    Private m_DatagridFirst As DataGridView
    Private m_DatagridSec As DataGridView
    Private m_Datatable As DataTable
    Private m_DataView As DataView
    Private m_CM As CurrencyManager
    ''' <summary>
    ''' Page number within the current job: reset in OnBeginPrint, raised at the start of each page
    ''' and printed in the title.
    ''' </summary>
    Private npp As Integer
    ''' <summary>
    ''' Index into m_DataView of the first row the next page prints; it goes back to 0 when a new
    ''' column band or the second grid starts.
    ''' </summary>
    Private CurRow As Integer
    Private CurCol As Integer
    ''' <summary>
    ''' Where the next column band starts; it is left at 0 when the current band reaches the last
    ''' column, so 0 means no more bands.
    ''' </summary>
    Private NextFirstCol As Integer
    Private m_Caption As String
    ''' <summary>
    ''' Set by Init when the grid's DataSource is Nothing; the print handlers then draw nothing and
    ''' request no further pages.
    ''' </summary>
    Private Cancel_print As Boolean = False
    ''' <summary>
    ''' True once output has moved to the second grid; it adds the title suffix, prevents a second
    ''' switch, and makes the next OnBeginPrint go back to the first grid.
    ''' </summary>
    Private SecondPrint As Boolean = False

    ''' <summary>
    ''' Grid columns in on-screen order, hidden ones included; the page loops skip hidden columns
    ''' and those 15 pixels wide or less.
    ''' </summary>
    Private columnsByDisplayIndex As List(Of DataGridViewColumn)
    Private m_filterTable As DataTable

    Private _landscapeOrientation As Boolean

    Public Sub New(ByVal dgPrint As DataGridView, ByVal m_CM As CurrencyManager)
        MyBase.New()
        Init(dgPrint)
        m_CM = m_CM
        m_Caption = ""
        ' The standard controller prints without the progress dialog that the default controller
        ' would show.
        PrintController = New StandardPrintController()
        m_filterTable = Nothing
    End Sub

    Public Sub New(ByVal dgPrint As DataGridView, ByVal CM As CurrencyManager, ByVal docCaption As String)
        MyBase.New()
        Init(dgPrint)
        m_CM = CM
        m_Caption = docCaption
        PrintController = New StandardPrintController()
        m_filterTable = Nothing
    End Sub

    ''' <summary>
    ''' Two-grid document: the first grid prints, then the second follows in the same job;
    ''' m_DatagridFirst is kept so that a repeat print can start over.
    ''' </summary>
    Public Sub New(ByVal dgPrint1 As DataGridView, ByVal dgPrint2 As DataGridView, ByVal CM As CurrencyManager, ByVal docCaption As String)
        MyBase.New()
        Init(dgPrint1)
        m_DatagridFirst = dgPrint1
        m_DatagridSec = dgPrint2
        m_CM = CM
        m_Caption = docCaption
        PrintController = New StandardPrintController()
        m_filterTable = Nothing
    End Sub

    ''' <summary>
    ''' Disposes the header font along with the current grid, the second grid, and the table, view
    ''' and filter table it holds, so callers should not use those objects afterwards.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            'Dispose any managed objects here. printFont is the shared Control.DefaultFont and stays.
            If Not IsNothing(headerFont) Then
                headerFont.Dispose()
            End If
            If Not IsNothing(m_Datagrid) Then
                m_Datagrid.Dispose()
            End If
            If Not IsNothing(m_DatagridSec) Then
                m_DatagridSec.Dispose()
            End If
            If Not IsNothing(m_Datatable) Then
                m_Datatable.Dispose()
            End If
            If Not IsNothing(m_DataView) Then
                m_DataView.Dispose()
            End If
            If Not IsNothing(m_filterTable) Then
                m_filterTable.Dispose()
            End If

        End If

        MyBase.Dispose(disposing)
    End Sub
    Public ReadOnly Property DataTable() As System.Data.DataTable
        Get
            Return m_Datatable
        End Get
    End Property
    Public Property DocumentCaption() As String
        Get
            Return m_Caption
        End Get
        Set(ByVal Value As String)
            m_Caption = Value
        End Set
    End Property
    Public Property LandscapeOrientation() As Boolean
        Get
            Return _landscapeOrientation
        End Get
        Set(ByVal Value As Boolean)
            'Value=True - Landscape; False - Portrait
            _landscapeOrientation = Value
            ' PageBounds, which all page layout is measured against, follows this setting, so more
            ' columns fit per band in landscape.
            Me.DefaultPageSettings.Landscape = _landscapeOrientation
        End Set
    End Property


    Public Property FilterTable() As System.Data.DataTable
        Get
            Return m_filterTable
        End Get
        Set(ByVal Value As System.Data.DataTable)
            m_filterTable = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs once per print job before the first page and sets up fonts and column order for
    ''' whichever grid Init last selected.
    ''' </summary>
    Protected Overrides Sub OnBeginPrint(ByVal ev As PrintEventArgs)
        MyBase.OnBeginPrint(ev)
        ' A document printed again (after its preview, say) starts over from the first grid.
        If SecondPrint Then Init(m_DatagridFirst) : SecondPrint = False

        If Not Cancel_print Then
            CurRow = 0
            CurCol = 0
            NextFirstCol = 0

            npp = 0
            ' Header text uses a bold version of the grid's header font; body text uses the
            ' default control font.
            headerFont = New Font(m_Datagrid.ColumnHeadersDefaultCellStyle.Font, FontStyle.Bold)
            printFont = System.Windows.Forms.Control.DefaultFont

            'Fix bug when Coulmn visible = False
            'Fix bug Bind n column after m (wrong order)
            columnsByDisplayIndex = New List(Of DataGridViewColumn)
            ' DisplayIndex values are unique within a grid, so each column gets its own key and
            ' the sorted values come out in on-screen order.
            Dim sl As New SortedList(m_Datagrid.Columns.GetColumnCount(DataGridViewElementStates.None))

            For Each col As DataGridViewColumn In m_Datagrid.Columns
                sl.Add(col.DisplayIndex, col)
            Next

            columnsByDisplayIndex.Clear()
            For Each dgc As DataGridViewColumn In sl.Values
                columnsByDisplayIndex.Add(dgc)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Draws one page for the current band, starting at CurRow, then decides whether another page
    ''' follows and where it starts.
    ''' </summary>
    Protected Overrides Sub OnPrintPage(ByVal ev As PrintPageEventArgs)
        MyBase.OnPrintPage(ev)

        If Not Cancel_print Then
            NextFirstCol = 0
            npp += 1

            ' Left and top margins are 50 pixels, the right limit is PageBounds.Right - 50, and
            ' rows stop 100 pixels above the page height.
            Dim X0 As Single = 50
            Dim Y0 As Single = 50

            Dim CountRow As Integer = m_Datagrid.Rows.Count

            Dim StrX As Integer = CInt(X0)
            Dim StrY As Integer
            Dim rowHeigth As Integer
            Dim i As Integer
            Dim s_width As Integer


            ' This first pass only measures: rowHeigth becomes the tallest wrapped header text
            ' plus 3, so a header 14 pixels high gives 17.
            For i = CurCol To columnsByDisplayIndex.Count - 1
                If columnsByDisplayIndex(i).Visible AndAlso columnsByDisplayIndex(i).Width > 15 Then
                    ' A column that would cross the right limit ends the band. The band's first
                    ' column is the exception and is always kept, so a band is never empty.
                    If StrX + columnsByDisplayIndex(i).Width >= ev.PageBounds.Right - 50 And i <> CurCol Then Exit For

                    StrX += columnsByDisplayIndex(i).Width
                    s_width = CInt(GraphicsHelper.MeasureString(columnsByDisplayIndex(i).HeaderText, headerFont, columnsByDisplayIndex(i).Width).Height)

                    If s_width + 3 > rowHeigth Then
                        rowHeigth = s_width + 3
                    End If
                End If
            Next

            Dim rowsToPrint As Single = (ev.PageBounds.Height - 100) / printFont.GetHeight(ev.Graphics)

            StrY = CInt(Y0)
            StrX = CInt(X0)
            Dim curbrush As New SolidBrush(m_Datagrid.ColumnHeadersDefaultCellStyle.BackColor)
            Dim ForeBrush As New SolidBrush(m_Datagrid.ColumnHeadersDefaultCellStyle.ForeColor)
            Dim j As Integer
            PrintTitlePage(npp.ToString, StrX, StrY, ev)
            ' The gap below the title is one and a half template rows, for example 33 pixels for a
            ' 22-pixel row; the same gap follows the filter block.
            StrY += CInt(1.5 * m_Datagrid.RowTemplate.Height)

            'print Filter Table
            If Not m_filterTable Is Nothing Then
                StrY += PrintFilterTable(npp.ToString, StrX, StrY, ev) + CInt(1.5 * m_Datagrid.RowTemplate.Height)
            End If

            For i = CurCol To columnsByDisplayIndex.Count - 1
                If columnsByDisplayIndex(i).Visible AndAlso columnsByDisplayIndex(i).Width > 15 Then
                    s_width = columnsByDisplayIndex(i).Width
                    If StrX + s_width >= ev.PageBounds.Right - 50 Then

                        If i <> CurCol Then
                            NextFirstCol = i
                            Exit For
                        End If

                        ' Only the band's first column can be clipped: with the right limit at 800
                        ' and StrX at 50, a 900-pixel column is cut to 750, and anything cut to 5
                        ' pixels or less is not drawn.
                        s_width = ev.PageBounds.Right - 50 - StrX
                    End If
                    If s_width > 5 Then
                        Dim rectHeader As New Rectangle(StrX, StrY, s_width, rowHeigth)
                        Dim rectfHeader As New RectangleF(StrX, StrY, rectHeader.Width, rectHeader.Height)
                        ev.Graphics.FillRectangle(curbrush, rectHeader)
                        ev.Graphics.DrawRectangle(Pens.Black, rectHeader)

                        Dim sfHeader As StringFormat = New StringFormat()
                        sfHeader.Alignment = StringAlignment.Center

                        ev.Graphics.DrawString(columnsByDisplayIndex(i).HeaderText, headerFont, ForeBrush, rectfHeader, sfHeader)
                        StrX += s_width
                    End If
                End If
            Next

            StrY += rowHeigth

            ' Rows come from the DataView, so the view's sort and filter decide what prints. The
            ' loop stops at the end of the view or once the position reaches the bottom limit; a
            ' row started just above that limit can extend past it.
            For j = CurRow To CountRow - 1
                If j >= m_DataView.Count Then
                    Exit For
                End If

                If StrY >= ev.PageBounds.Height - 100 Then
                    Exit For
                End If

                StrX = CInt(X0)
                Dim CurCellHeight As Integer = 0
                ' Each row is sized in its own pass before drawing: the tallest wrapped value,
                ' measured at its column width in the body font one point smaller, plus 3, with
                ' the template row height when no column qualifies.
                rowHeigth = 0
                For i = CurCol To columnsByDisplayIndex.Count - 1
                    If columnsByDisplayIndex(i).Visible AndAlso StrX + columnsByDisplayIndex(i).Width >= ev.PageBounds.Right - 50 And i <> CurCol Then Exit For

                    If columnsByDisplayIndex(i).Visible AndAlso columnsByDisplayIndex(i).Width > 15 Then
                        StrX += columnsByDisplayIndex(i).Width

                        Dim DataPropertyName As String = columnsByDisplayIndex(i).DataPropertyName
                        Dim Displayed_value As String = " "

                        ' Null values print as a single space. A column format string is applied
                        ' only when the table column is not a String, so format N2 on a Decimal
                        ' gives two decimal places.
                        If Not IsDBNull(m_DataView(j)(DataPropertyName)) Then
                            Displayed_value = CType(m_DataView(j)(DataPropertyName), String)

                            Dim d_format As String = columnsByDisplayIndex(i).DefaultCellStyle.Format
                            If d_format <> "" AndAlso m_DataView.Table.Columns(DataPropertyName).DataType.Name <> "String" Then
                                Displayed_value = Format(m_DataView(j)(DataPropertyName), d_format)
                            End If
                        End If

                        CurCellHeight = CInt(GraphicsHelper.MeasureString(Displayed_value, New Font(printFont.Name, printFont.Size - 1, FontStyle.Regular), columnsByDisplayIndex(i).Width).Height())
                        If CurCellHeight + 3 > rowHeigth Then
                            rowHeigth = CurCellHeight + 3
                        End If
                    End If
                Next
                If rowHeigth = 0 Then rowHeigth = m_Datagrid.RowTemplate.Height
                StrX = CInt(X0)
                For i = CurCol To columnsByDisplayIndex.Count - 1
                    If columnsByDisplayIndex(i).Visible AndAlso columnsByDisplayIndex(i).Width > 15 Then
                        Dim DataPropertyName As String = columnsByDisplayIndex(i).DataPropertyName
                        s_width = columnsByDisplayIndex(i).Width
                        Dim StrFormat As StringFormat = New StringFormat()
                        ' Only the three middle alignments are mapped; any other alignment keeps
                        ' the StringFormat default and draws left-aligned.
                        Select Case columnsByDisplayIndex(i).DefaultCellStyle.Alignment
                            Case DataGridViewContentAlignment.MiddleLeft : StrFormat.Alignment = StringAlignment.Near
                            Case DataGridViewContentAlignment.MiddleRight : StrFormat.Alignment = StringAlignment.Far
                            Case DataGridViewContentAlignment.MiddleCenter : StrFormat.Alignment = StringAlignment.Center
                        End Select

                        If StrX + s_width >= ev.PageBounds.Right - 50 Then
                            If i <> CurCol Then Exit For
                            s_width = ev.PageBounds.Right - 50 - StrX
                        End If

                        If (s_width > 5) Then
                            Dim aRect As New Rectangle(StrX, StrY, s_width, rowHeigth)
                            Dim aRectf As New RectangleF(StrX, StrY, aRect.Width, aRect.Height)
                            ' Total rows get a gray fill and bold full-size text shifted 2 pixels
                            ' left; other rows use the smaller regular font.
                            If IsTotalRow(j) Then ev.Graphics.FillRectangle(Brushes.Gainsboro, aRect)
                            ev.Graphics.DrawRectangle(Pens.Black, aRect)

                            Dim Displayed_value As String = " "
                            If Not IsDBNull(m_DataView(j)(DataPropertyName)) Then
                                Displayed_value = CType(m_DataView(j)(DataPropertyName), String)

                                Dim d_format As String = columnsByDisplayIndex(i).DefaultCellStyle.Format
                                If d_format <> "" AndAlso m_DataView.Table.Columns(DataPropertyName).DataType.Name <> "String" Then
                                    Displayed_value = Format(m_DataView(j)(DataPropertyName), d_format)
                                End If
                            End If

                            If IsTotalRow(j) Then
                                aRectf.X -= 2
                                ev.Graphics.DrawString(Displayed_value, New Font(printFont.Name, printFont.Size, FontStyle.Bold), Brushes.Black, aRectf, StrFormat)
                            Else
                                ev.Graphics.DrawString(Displayed_value, New Font(printFont.Name, printFont.Size - 1, FontStyle.Regular), Brushes.Black, aRectf, StrFormat)
                            End If

                            StrX += s_width

                        End If
                    End If

                Next
                StrY += rowHeigth
            Next

            StrX = CInt(X0)
            PrintPageFooter(StrX, StrY, ev)

            ' After the loop, j is the first row not printed, or CountRow when the loop ran to its
            ' end.
            CurRow = j
            ' Pages go down before across: leftover rows continue the same band. When the rows are
            ' done, a nonzero NextFirstCol restarts at row 0 with the next band, so a band of
            ' columns 0 to 3 is followed by one starting at column 4.
            If (CurRow < m_DataView.Count) Then 'row out of datagrid
                ev.HasMorePages = True
            ElseIf NextFirstCol = 0 Then 'col out of datagrid
                ev.HasMorePages = False
            Else
                CurRow = 0
                CurCol = NextFirstCol
                ev.HasMorePages = True 'not Complited vsrtical yet       
            End If

            ' Only when the first grid has nothing left does a second grid, if one was given,
            ' start on a fresh page; SecondPrint keeps this from happening twice.
            If ev.HasMorePages = False AndAlso Not m_DatagridSec Is Nothing AndAlso SecondPrint = False Then
                ev.HasMorePages = True
                Init(m_DatagridSec)

                CurRow = 0
                CurCol = 0
                NextFirstCol = 0

                ' Columns and fonts are rebuilt from the second grid.
                columnsByDisplayIndex = m_Datagrid.Columns.Cast(Of DataGridViewColumn)().OrderBy(Function(c) c.DisplayIndex).ToList()
                headerFont = New Font(m_Datagrid.ColumnHeadersDefaultCellStyle.Font, FontStyle.Bold)
                printFont = System.Windows.Forms.Control.DefaultFont
                SecondPrint = True
            End If

            curbrush.Dispose()
            ForeBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Makes the given grid current and takes its DataView and table; DocumentName, the job name
    ''' the print system shows, becomes the table name.
    ''' </summary>
    Private Sub Init(ByVal dgPrint As DataGridView)
        m_Datagrid = dgPrint
        m_DataView = CType(m_Datagrid.DataSource, DataView)
        If Not m_DataView Is Nothing Then
            m_Datatable = m_DataView.Table
        Else
            Cancel_print = True
        End If
        If Not m_Datatable Is Nothing Then
            DocumentName = m_Datatable.TableName
        End If
    End Sub

    ''' <summary>
    ''' Draws one header line holding the date, the upper-cased title and the page label, padded
    ''' with spaces until it is at least the page width less 120 pixels.
    ''' </summary>
    Private Sub PrintTitlePage(ByVal PageNo As String, ByVal x As Integer, ByVal y As Integer, ByVal xEv As System.Drawing.Printing.PrintPageEventArgs)
        Dim s As New Text.StringBuilder()
        Dim szPrinted As SizeF = New SizeF()
        Dim szTemplage As SizeF = New SizeF()
        Dim sDate As String
        Dim sPage As String
        Dim sTitle As String = m_Datatable.TableName.ToUpperInvariant
        If m_Caption <> "" Then
            sTitle = m_Caption.ToUpperInvariant
        End If
        ' When the caption matches the strCashBook resource, ignoring case, pages of the second
        ' grid get the strMonthAcct resource text appended to the title.
        If Dictionary.GetResource("strCashBook").ToUpperInvariant = m_Caption.ToUpperInvariant And SecondPrint Then
            sTitle &= " - " & Dictionary.GetResource("strMonthAcct").ToUpperInvariant
        End If

        sDate = Dictionary.GetResource("strDate")
        sPage = Dictionary.GetResource("strPageLabel")

        s.Append(sDate & ":")
        s.Append(Now().ToString("dd.MM.yyyy"))
        s.Append("      " & sTitle & "              ")
        s.Append(sPage & " ")
        s.Append(PageNo)

        szPrinted = GraphicsHelper.MeasureString(s.ToString(), headerFont)
        szTemplage.Width = xEv.PageBounds.Width - 120
        While Not szPrinted.Width >= szTemplage.Width
            ' Each pass adds a space at index 17 and another one before the page label. With a
            ' four-character date label, index 17 falls in the six spaces before the title; for a
            ' one-digit page number, the second space lands two characters before the label.
            ' Together these push the title toward the middle and the page label to the right
            ' edge.
            s.Insert(17, " ", 1)
            s.Insert(s.Length - sPage.Length - 4, " ", 1)
            szPrinted = GraphicsHelper.MeasureString(s.ToString(), headerFont)
        End While

        xEv.Graphics.DrawString(s.ToString(), headerFont, Brushes.Black, x, y)
    End Sub

    ''' <summary>
    ''' Draws the footer resource text in 9-point italic Times New Roman, 3 pixels below the last
    ''' row; the font is created and disposed on every page.
    ''' </summary>
    Private Sub PrintPageFooter(ByVal x As Integer, ByVal y As Integer, ByVal xEv As System.Drawing.Printing.PrintPageEventArgs)
        Dim _footerFont As New Font("Times New Roman", 9, FontStyle.Italic)
        xEv.Graphics.DrawString(Dictionary.GetResource("strFooter"), _footerFont, Brushes.Black, x, y + 3)

        _footerFont.Dispose()
    End Sub

    Private Function GetColumnWidth(ByVal gcStyle As System.Windows.Forms.GridColumnStylesCollection, ByVal xCol As Integer, ByVal xEv As System.Drawing.Printing.PrintPageEventArgs) As Integer
        Return gcStyle.Item(xCol).Width()
    End Function

    ''' <summary>
    ''' Decides by table name, ignoring case: Report tables mark totals with an integer IsTotal of
    ''' 1, total tables treat the view's last row as the total, and other tables have none.
    ''' </summary>
    Private Function IsTotalRow(ByVal RowNum As Integer) As Boolean
        Try
            Select Case m_Datatable.TableName.ToUpperInvariant
                Case "Report".ToUpperInvariant
                    If CInt(m_DataView(RowNum)("IsTotal")) = 1 Then 'This column added in Report view and SP
                        Return True
                    Else
                        Return False
                    End If
                Case "total".ToUpperInvariant
                    If m_DataView.Count - 1 = RowNum Then 'Check if is the last row
                        Return True
                    Else
                        Return False
                    End If
                Case Else

                    Return False
            End Select
        Catch ex As Exception
            ' Any failure, such as a missing IsTotal column, is shown to the user, and the row is
            ' then treated as ordinary.
            ErrorReport.ShowError(ex, "MIPrintDocument.IsTotalRow ", "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Draws the filter block as fixed-size boxes and returns its height so the caller can move the
    ''' table down: 20 pixels per row, so 3 rows return 60 and an empty table returns 0.
    ''' </summary>
    Private Function PrintFilterTable(ByVal PageNo As String, ByVal x As Integer, ByVal y As Integer, ByVal xEv As System.Drawing.Printing.PrintPageEventArgs) As Integer
        Dim r As Integer = 0

        If Not m_filterTable Is Nothing Then
            For Each row As DataRow In m_filterTable.Rows
                'Name - 170
                'Value1 - 100
                'Value2 - 100
                'Height = 20

                xEv.Graphics.DrawRectangle(Pens.Black, New Rectangle(x, y + r, 170, 20))
                xEv.Graphics.DrawString(CStr(row("Name")), printFont, Brushes.Black, x + 3, y + r + 2)
                ' An empty Value1 merges both value boxes into one 200-pixel box showing Value2;
                ' otherwise Value1 and Value2 each get 100 pixels.
                If CStr(row("Value1")) = String.Empty Then
                    xEv.Graphics.DrawRectangle(Pens.Black, New Rectangle(x + 170, y + r, 200, 20))
                    xEv.Graphics.DrawString(CStr(row("Value2")), printFont, Brushes.Black, x + 173, y + r + 2)
                Else
                    xEv.Graphics.DrawRectangle(Pens.Black, New Rectangle(x + 170, y + r, 100, 20))
                    xEv.Graphics.DrawString(CStr(row("Value1")), printFont, Brushes.Black, x + 173, y + r + 2)
                    xEv.Graphics.DrawRectangle(Pens.Black, New Rectangle(x + 270, y + r, 100, 20))
                    xEv.Graphics.DrawString(CStr(row("Value2")), printFont, Brushes.Black, x + 273, y + r + 2)

                End If

                r += 20
            Next
        End If

        Return r

    End Function


End Class
