Imports System.Reflection

''' <summary>
''' Reads and answers the message boxes a call shows: a Windows Forms timer ticks inside the
''' box's modal loop, records title, text and buttons, and closes it with the next answer.
''' </summary>
Public Module Dialogs
    ' The child program prints each box as it comes, since its process may end inside the call.
    Public Echo As Boolean

    Public Class Box
        Public Title As String
        Public Text As String
        Public Buttons As MessageBoxButtons
    End Class

    Public Function Answer(ByVal action As Action, ByVal ParamArray answers() As DialogResult) As List(Of Box)
        Dim seen As New List(Of Box)
        Dim queue As New Queue(Of DialogResult)(answers)
        Dim timer As New Timer With {.Interval = 20}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
                    If f.GetType().Name <> "MessageBoxForm" OrElse Not f.Visible Then Continue For
                    Dim field = Function(n As String) f.GetType().GetField(n, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                    seen.Add(New Box With {.Title = f.Text, .Text = CStr(field("msgbox_text")), .Buttons = CType(field("msgbox_buttons"), MessageBoxButtons)})
                    If Echo Then Console.WriteLine("BOX " & f.Text & ": " & seen.Last.Text)
                    f.DialogResult = If(queue.Count > 0, queue.Dequeue(), DialogResult.OK)
                    f.Close()
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return seen
    End Function
End Module
