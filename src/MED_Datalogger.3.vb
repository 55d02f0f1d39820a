' Prints the rows of TransparentDataGridView1 as a table split over pages, handling one PrintPage
' event per page. On the first page it scales each grid column's width to the margin width, stores
' the column positions, draws a logo and letterhead from the settings, and starts the table 100
' units lower. Every page then gets a title line, a timestamp, a page number and a shaded header
' row, followed by as many bordered rows as fit. Form fields (the row cursor iRow, the page count,
' the first-page and new-page flags and the column lists) keep their values between events, so
' each page resumes at the first row not yet printed. Columns with index 20 to 23 are never
' printed.
Imports System.Drawing.Printing

Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    Private Sub PrintDocument1_PrintPage(sender As Object, e As PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Try
            ' Mono's printing places text in points but shapes in hundredths of an inch, and keeps
            ' one Graphics for all pages: in points scaled by 0.72, both are in hundredths of an inch.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then e.Graphics.PageUnit = GraphicsUnit.Point : e.Graphics.Transform = New Drawing2D.Matrix(0.72F, 0, 0, 0.72F, 0, 0)
            ' iLeftMargin builds up the left edge of each printed column on the first page.
            ' iTopMargin is the running vertical position on this page.
            Dim iLeftMargin As Integer = e.MarginBounds.Left
            Dim iTopMargin As Integer = e.MarginBounds.Top
            Dim bMorePagesToPrint As Boolean = False
            ' Column layout and letterhead are worked out only on the first page. Later pages
            ' reuse arrColumnLefts and arrColumnWidths unchanged.
            If bFirstPage Then
                For Each oColumn As DataGridViewColumn In TransparentDataGridView1.Columns
                    ' The expression comes down to width × margin width / total width, rounded
                    ' down. For example, a 100-wide column with a total of 800 and a margin width
                    ' of 600 gives 75, and the next line raises it to 84.
                    iTmpWidth = Math.Floor(oColumn.Width / iTotalWidth * iTotalWidth * (e.MarginBounds.Width) / iTotalWidth)
                    ' Each column gets 9 units beyond its proportional share, so the printed
                    ' widths add up to more than the proportional total.
                    iTmpWidth += 9
                    ' This is overwritten for every column, so the header row height comes from
                    ' the last column measured. The header cell's style gives the font and colour;
                    ' under Mono a column's own inherited style has neither.
                    iHeaderHeight = CInt(e.Graphics.MeasureString(oColumn.HeaderText, oColumn.HeaderCell.InheritedStyle.Font, iTmpWidth).Height) + 11
                    ' Entries are added in column order only on the first page, for the columns
                    ' actually drawn, and read back by a running count of those columns.
                    If Not oColumn.Index = 20 And Not oColumn.Index = 21 And Not oColumn.Index = 22 And Not oColumn.Index = 23 Then
                        arrColumnLefts.Add(iLeftMargin)
                        arrColumnWidths.Add(iTmpWidth)
                        iLeftMargin += iTmpWidth
                    End If

                    ' If the logo cannot be loaded from the path in the settings, the error is
                    ' swallowed and printing goes on without a logo.
                    Try
                        Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(My.Settings.Logo)
                        ' The logo is squeezed into a fixed 152 × 37 box, 5 units above the
                        ' top-left corner of the margin area.
                        e.Graphics.DrawImage(img, e.MarginBounds.Left, e.MarginBounds.Top - 5, 152, 37)
                        img.Dispose()
                    Catch ex As Exception

                    End Try
                    ' The letterhead lines sit 170 units right of the margin, clear of the logo.
                    ' Each line's y is the margin top minus the height of a fixed sample string,
                    ' plus 0, 13, 26, 39 or 52, so the lines are spaced 13 units apart. Only the
                    ' height of the sample is used, not the text drawn.
                    e.Graphics.DrawString(My.Settings.Kopf1, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + 170, e.MarginBounds.Top - e.Graphics.MeasureString("Example Tools GmbH & Co. KG", New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height + 0)
                    e.Graphics.DrawString(My.Settings.Kopf2, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + 170, e.MarginBounds.Top - e.Graphics.MeasureString("Musterstraße 1", New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height + 13)
                    e.Graphics.DrawString(My.Settings.Kopf3, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + 170, e.MarginBounds.Top - e.Graphics.MeasureString("12345 Musterstadt, Deutschland", New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height + 26)
                    e.Graphics.DrawString(My.Settings.Kopf4, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + 170, e.MarginBounds.Top - e.Graphics.MeasureString("www.tools.example, info@tools.example", New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height + 39)
                    e.Graphics.DrawString(My.Settings.Kopf5, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + 170, e.MarginBounds.Top - e.Graphics.MeasureString("Tel.: +49 00000 / 000-0", New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height + 52)
                    ' The two text boxes are drawn joined directly, but the measurement includes a
                    ' " - " separator. Only its height feeds the y position, 90 units down.
                    e.Graphics.DrawString(RichTextBox1.Text & RichTextBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Regular), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - e.Graphics.MeasureString(RichTextBox1.Text & " - " & RichTextBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Regular), e.MarginBounds.Width).Height + 90)
                Next
            End If
            ' iRow is a form field, so this loop continues from where the previous page stopped.
            While iRow <= TransparentDataGridView1.Rows.Count - 1
                Dim oRow As DataGridViewRow = TransparentDataGridView1.Rows(iRow)
                ' The 5 extra units give each printed row some padding above the grid's own row
                ' height.
                iCellHeight = oRow.Height + 5
                Dim iCount As Integer = 0
                Dim oHeaderFont1 As New Font("Arial", 5)
                ' The limit is 30 units above the bottom of the margin area. With a top of 100 and
                ' a height of 900, a row reaching 970 ends the page. iRow is not advanced, so that
                ' row prints first on the next page.
                If iTopMargin + iCellHeight >= e.MarginBounds.Height - 30 + e.MarginBounds.Top Then
                    bNewPage = True
                    iPage += 1
                    bFirstPage = False
                    bMorePagesToPrint = True
                    Exit While
                End If
                ' The page header is drawn only while bNewPage is set. The page break above sets
                ' it for each following page.
                If bNewPage Then

                    ' Draw Header
                    If DeutschToolStripMenuItem.Checked Then
                        If bFirstPage Then
                            ' On the first page the title line sits 77 units down, below the
                            ' letterhead. Later pages put it 13 units above the margin top.
                            e.Graphics.DrawString("Geräte-Nr.: " & ComboBox1.Text & ", Dateiname: " & ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - e.Graphics.MeasureString("Geräte-Nr.: " & ComboBox1.Text & ", Dateiname: " & ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height + 77)
                        Else
                            e.Graphics.DrawString("Geräte-Nr.: " & ComboBox1.Text & ", Dateiname: " & ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - e.Graphics.MeasureString("Geräte-Nr.: " & ComboBox1.Text & ", Dateiname: " & ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height - 13)
                        End If

                    End If
                    ' The language checks are independent, so if both menu items are checked, both
                    ' titles are drawn.
                    If EnglischToolStripMenuItem.Checked Then
                        If bFirstPage Then
                            ' The measured text differs from the drawn text, but only its height
                            ' is used for placement.
                            e.Graphics.DrawString("Tool: " & ComboBox1.Text & ", File: " & ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - e.Graphics.MeasureString("Serial-No.: " & ComboBox1.Text & ", File: " & ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height + 77)
                        Else
                            e.Graphics.DrawString("Tool: " & ComboBox1.Text & ", File: " & ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - e.Graphics.MeasureString("Serial-No.: " & ComboBox1.Text & ", File: " & ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height - 13)
                        End If

                    End If
                    ' The timestamp is taken when each page is rendered, so pages of one job can
                    ' show different times.
                    Dim szNow As String = DateTime.Now.ToLongDateString & " " & DateTime.Now.ToShortTimeString
                    If DeutschToolStripMenuItem.Checked Then
                        If bFirstPage Then
                            ' Right-aligned: x is the margin left plus the margin width minus the
                            ' text width. A 650-wide margin and a 200-wide string give left + 450.
                            e.Graphics.DrawString(szNow, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(szNow, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Width), e.MarginBounds.Top - e.Graphics.MeasureString(ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height + 77)
                            ' The page number goes at the bottom edge of the margin area, outside
                            ' the table's area.
                            e.Graphics.DrawString("Seite " & iPage.ToString, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
                        Else
                            e.Graphics.DrawString(szNow, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(szNow, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Width), e.MarginBounds.Top - e.Graphics.MeasureString(ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height - 13)
                            e.Graphics.DrawString("Seite " & iPage.ToString, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
                        End If
                    End If
                    If EnglischToolStripMenuItem.Checked Then
                        If bFirstPage Then
                            e.Graphics.DrawString(szNow, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(szNow, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Width), e.MarginBounds.Top - e.Graphics.MeasureString(ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height + 77)
                            e.Graphics.DrawString("Page " & iPage.ToString, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
                        Else
                            e.Graphics.DrawString(szNow, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(szNow, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Width), e.MarginBounds.Top - e.Graphics.MeasureString(ComboBox2.Text, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), e.MarginBounds.Width).Height - 13)
                            e.Graphics.DrawString("Page " & iPage.ToString, New System.Drawing.Font(TransparentDataGridView1.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)

                        End If
                    End If

                    ' The 100-unit drop on the first page leaves room for the letterhead and title
                    ' line drawn above.
                    If bFirstPage Then
                        iTopMargin = e.MarginBounds.Top + 100
                    Else
                        iTopMargin = e.MarginBounds.Top

                    End If
                    For Each oColumn As DataGridViewColumn In TransparentDataGridView1.Columns
                        ' This uses the same column filter as the layout pass, so iCount indexes
                        ' the stored positions in step with the columns drawn.
                        If Not oColumn.Index = 20 And Not oColumn.Index = 21 And Not oColumn.Index = 22 And Not oColumn.Index = 23 Then
                            e.Graphics.FillRectangle(New SolidBrush(Drawing.Color.LightBlue), New Rectangle(CType(arrColumnLefts(iCount), Integer), iTopMargin, CType(arrColumnWidths(iCount), Integer), iHeaderHeight))
                            e.Graphics.DrawRectangle(Pens.Black, New Rectangle(CType(arrColumnLefts(iCount), Integer), iTopMargin, CType(arrColumnWidths(iCount), Integer), iHeaderHeight))
                            ' Header text uses the 5-point Arial font, while the header height was
                            ' measured with the header cell's own font.
                            e.Graphics.DrawString(oColumn.HeaderText, oHeaderFont1, New SolidBrush(oColumn.HeaderCell.InheritedStyle.ForeColor), New RectangleF(CType(arrColumnLefts(iCount), Integer), iTopMargin, CType(arrColumnWidths(iCount), Integer), iHeaderHeight), strFormat)
                            iCount += 1
                        End If
                    Next
                End If
                bNewPage = False
                ' This runs for every row, not only after a header. The subtraction at the end of
                ' the loop balances it, so a page's rows sit at top + header height + n × cell
                ' height.
                iTopMargin += iHeaderHeight
                ' iCount restarts so each row's cells take the stored column positions from the
                ' first entry.
                iCount = 0
                ' Draw Columns
                For Each oCell As DataGridViewCell In oRow.Cells
                    If Not oCell.ColumnIndex = 20 And Not oCell.ColumnIndex = 21 And Not oCell.ColumnIndex = 22 And Not oCell.ColumnIndex = 23 Then
                        ' A nonzero Mod 2 counts as True, so odd rows are shaded. The fill comes
                        ' before the text and border so it stays underneath.
                        If iRow Mod 2 Then
                            e.Graphics.FillRectangle(New SolidBrush(Drawing.Color.LightGray), New Rectangle(CType(arrColumnLefts(iCount), Integer), iTopMargin, CType(arrColumnWidths(iCount), Integer), iCellHeight))
                        End If
                        ' A cell whose Value is Nothing prints empty.
                        e.Graphics.DrawString(Convert.ToString(oCell.Value), oHeaderFont1, New SolidBrush(oCell.InheritedStyle.ForeColor), New RectangleF(CType(arrColumnLefts(iCount), Integer), iTopMargin, CType(arrColumnWidths(iCount), Integer), iCellHeight), strFormat)
                        ' The border is drawn after the text so its outline is not covered.
                        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(CType(arrColumnLefts(iCount), Integer), iTopMargin, CType(arrColumnWidths(iCount), Integer), iCellHeight))
                        iCount += 1
                    End If
                Next
                ' iRow moves on only after a row is fully drawn, which is what lets a page break
                ' resume at the right row.
                iRow += 1
                ' The next row starts one cell height further down; the loop adds the header
                ' height again.
                iTopMargin += iCellHeight - iHeaderHeight

            End While
            ' True makes the print document raise PrintPage again for another page. False, reached
            ' when the rows run out, ends the job.
            If bMorePagesToPrint Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
        Catch ex As Exception
            ' An exception shows its message and skips the HasMorePages assignment for this page.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
