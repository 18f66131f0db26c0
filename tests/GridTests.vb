Imports System.Drawing

Public Class GridTests
    ''' <summary>
    ''' A spread that is no DataGridView: text by column and row, and MaxRows.
    ''' </summary>
    Public Class Sheet
        ''' <summary>
        ''' Upper bounds 2 and 3 give columns 0 to 2 and rows 0 to 3, so row MaxRows (3) is in
        ''' range.
        ''' </summary>
        Public ReadOnly Cells(2, 3) As Object
        Public ReadOnly Property MaxRows As Integer = 3

        Public Sub GetText(ByVal col As Integer, ByVal row As Integer, ByRef value As Object)
            value = Cells(col, row)
        End Sub
    End Class

    ''' <summary>
    ''' New lets one helper build either a DataGridView or a SpreadGrid. With AllowUserToAddRows
    ''' off, RowCount equals rows exactly and no blank entry row is added.
    ''' </summary>
    Private Shared Function Grid(Of T As {DataGridView, New})(ByVal rows As Integer) As T
        Dim g As New T With {.AllowUserToAddRows = False, .ColumnCount = 3, .RowCount = rows}
        Return g
    End Function

    <Fact>
    Public Sub DataGridViewCellsAreReadAndWritten()
        Dim g As DataGridView = Grid(Of DataGridView)(2)
        SetText(g, 1, 0, "Paracetamol")
        Dim text As String = "x"
        GetText(g, 1, 0, text)
        Assert.Equal("Paracetamol", text)
        ' An empty cell still overwrites the ByRef text, turning the earlier value into an empty
        ' string rather than keeping it.
        GetText(g, 2, 1, text)
        Assert.Equal("", text)
        ' SpdGetValue takes its two indices in the other order from SetText and GetText yet reads
        ' the same cell. For an empty cell each field type gives its own empty form: an empty
        ' string, 0, a date with no time of day, and the text Null.
        Assert.Equal({"Paracetamol", "", "0", "", "Null"}, {SpdGetValue(g, 0, 1, modCommonFunction.FieldType.StringType), SpdGetValue(g, 1, 1, modCommonFunction.FieldType.StringType),
                     CStr(SpdGetValue(g, 1, 1, modCommonFunction.FieldType.IntegerType)), CStr(SpdGetValue(g, 1, 1, modCommonFunction.FieldType.DateType).TimeOfDay.TotalSeconds).Replace("0", ""),
                     SpdGetValue(g, 1, 1, modCommonFunction.FieldType.TableType)})
        ' With no field type the empty cell reads as DBNull.
        Assert.True(IsDBNull(SpdGetValue(g, 1, 1)))
    End Sub

    <Fact>
    Public Sub FirstColumnCellsGetTheIconAndTheirTextAsTip()
        ' The grid must sit on a shown form so that DrawToBitmap really paints it and raises
        ' CellPainting for its cells.
        Using frm As New Form, g As DataGridView = Grid(Of DataGridView)(1), icon As New Bitmap(16, 16)
            frm.Controls.Add(g)
            g.Rows(0).Cells(0).Value = "Admitted"
            Dim handled As Boolean
            AddHandler g.CellPainting, Sub(sender, e)
                                           SetDataGridViewCellIcon(g, icon, e)
                                           If e.RowIndex = 0 AndAlso e.ColumnIndex = 0 Then handled = e.Handled
                                       End Sub
            frm.Show()
            Using picture As New Bitmap(g.Width, g.Height)
                g.DrawToBitmap(picture, New Rectangle(0, 0, g.Width, g.Height))
            End Using
            Assert.True(handled)
            Assert.Equal("Admitted", g.Rows(0).Cells(0).ToolTipText)
            ' Only first-column cells get their text as a tip, so the second cell keeps an empty
            ' one.
            Assert.Equal("", g.Rows(0).Cells(1).ToolTipText)
        End Using
    End Sub

    <Fact>
    Public Sub SpreadGridIsSetUpAndFormatted()
        Dim spd As SpreadGrid = Grid(Of SpreadGrid)(4)
        spdInitialise(spd)
        ' spdInitialise resets MaxRows to 0 even though the grid was built with four rows, so
        ' MaxRows is set to 3 before the per-cell calls.
        Assert.Equal({0, 2, 2}, {spd.MaxRows, spd.RefStyle, spd.OperationMode})
        Assert.False(spd.DisplayRowHeaders)
        spd.MaxRows = 3
        SpdSetColWidth(spd, 1, 2, 90)
        SpdSetCellType(spd, 1, 1, 2)
        SpdSetMinValue(spd, 1, 1, 2, 5)
        SpdSetCellType(spd, 2, 2, 1)
        Dim amount As SpreadGrid.CellSettings = spd.Settings(1, 2)
        Assert.Equal("2 44 99999999999 5", amount.CellType & " " & amount.FloatSepChar & " " & amount.FloatMax & " " & amount.FloatMin)
        Assert.Equal("1 0", spd.Settings(2, 1).CellType & " " & spd.Settings(2, 1).IntegerMin)
        Assert.Equal({90, 90}, {spd.Columns(1).Width, spd.Columns(2).Width})
        ' With -1 row 2 stays white, while with 2 row 3 is tinted and its settings get border type
        ' 15.
        SpdCurRowSetting(spd, 2, -1)
        SpdCurRowSetting(spd, 3, 2)
        Assert.Equal({Color.White.ToArgb(), Color.FromArgb(252, 226, 234).ToArgb()}, {spd.Rows(2).Cells(1).Style.BackColor.ToArgb(), spd.Rows(3).Cells(2).Style.BackColor.ToArgb()})
        Assert.Equal(15, spd.Settings(1, 3).BorderType)
        spd.Rows(2).Cells(1).Value = "Take one tablet three times a day after food for five days"
        Dim before As Integer = spd.Rows(2).Height
        SetWordWrap(spd, 1, 2)
        Assert.Equal(DataGridViewTriState.True, spd.Rows(2).Cells(1).Style.WrapMode)
        Assert.True(spd.Rows(2).Height > before)
        spd.Rows(3).Cells(1).Value = spd.Rows(2).Cells(1).Value
        ' The run-time variant marks the cell multi-line and gives it the same height that
        ' SetWordWrap gave the same text.
        SetWordWrapRunTIme(spd, 1, 3)
        Assert.True(spd.Settings(1, 3).MultiLine)
        Assert.Equal(spd.Rows(2).Height, spd.Rows(3).Height)
    End Sub

    <Fact>
    Public Sub DuplicateKeysAcrossRows()
        Dim spd As SpreadGrid = Grid(Of SpreadGrid)(4)
        ' Rows 1 to 3 hold A, B, A in column 1 and 1, 0, 1 in column 2.
        For Each r In {1, 2, 3}
            spd.Rows(r).Cells(1).Value = If(r = 2, "B", "A")
            spd.Rows(r).Cells(2).Value = CStr(r Mod 2)
        Next
        ' Row 3 repeats row 1 on column 1 alone and also with column 2 as a second key, while row
        ' 2's B matches nothing either way.
        Assert.Equal({True, False, True, False}, {spdDuplicateColValue(spd, 1, 3), spdDuplicateColValue(spd, 1, 2), spdDuplicateColValue(spd, 1, 3, 2), spdDuplicateColValue(spd, 1, 2, 2)})
        spd.Rows(2).Cells(1).Value = Nothing
        ' An emptied cell is not a duplicate, even though row 0 is empty too.
        Assert.False(spdDuplicateColValue(spd, 1, 2))
        Dim sheet As New Sheet
        sheet.Cells(1, 1) = "A" : sheet.Cells(1, 3) = "A"
        ' The same check runs on the Sheet object through its GetText and MaxRows, where cells (1,
        ' 1) and (1, 3) both hold A.
        Assert.True(spdDuplicateColValue(sheet, 1, 3))
    End Sub
End Class
