''' <summary>
''' These tests use the database opened in the constructor. SetListHeader gives the list view five
''' columns, and FillNstRequestListBox fills them with one row per request for the arguments 1 and
''' 9, selecting the first row. FillNstRequest returns the same fields joined by ||, or an empty
''' string when nothing matches. NstChrg, NstService and RemarkHelp add rows to a list box without
''' clearing it, so two RemarkHelp calls accumulate; the charges are compared after sorting.
''' </summary>
Public Class NursingTests
    Public Sub New()
        Database.Open()
    End Sub

    <Fact>
    Public Sub RequestsFillTheListView()
        Using frm As New Form, list As New ListView
            frm.Controls.Add(list)
            SetListHeader(list)
            Assert.Equal({"Request No", "Ip No", "Name", "Ward", "Request Date And Time"}, list.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray())
            FillNstRequestListBox(list, 1, 9)
            Assert.Equal({"71", "500", "Rao Anil K", "Ward A", "02-12-2026 14:45"}, list.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray())
            Assert.Equal(1, list.Items.Count)
            Assert.True(list.Items(0).Selected)
        End Using
        Assert.Equal("71||500||Rao Anil K||Ward A||02-12-2026 14:45", FillNstRequest(1, 9))
        Assert.Equal("", FillNstRequest(1, 77))
    End Sub

    <Fact>
    Public Sub PickListsGetEveryRow()
        Dim list As New ListBox
        NstChrg(500, 71, list)
        Assert.Equal({"Laboratory", "Radiology"}, list.Items.Cast(Of Object).Select(Function(i) CStr(i)).OrderBy(Function(s) s).ToArray())
        list.Items.Clear()
        NstService(8, 500, 71, list)
        Assert.Equal({"CBC", "ESR"}, list.Items.Cast(Of Object).Select(Function(i) CStr(i)).ToArray())
        list.Items.Clear()
        RemarkHelp(2, list, New TextBox, 0)
        RemarkHelp(1, list, New TextBox, 0, 2)
        Assert.Equal({"State Bank", "Ward A"}, list.Items.Cast(Of Object).Select(Function(i) CStr(i)).ToArray())
    End Sub
End Class
