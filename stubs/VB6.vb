' Stand-in for the members of the VB6 compatibility library that CommonModule calls (that
' library is not on these machines). Formatting is handed on to Microsoft.VisualBasic's Format.
Imports System.Text

Namespace Microsoft.VisualBasic.Compatibility
    Public NotInheritable Class VB6

        ''' <summary>
        ''' VB6 formatting: text that reads as a number or a date is formatted as one, and in a
        ''' date format "m"/"mm" is the month unless it follows an hour or precedes seconds,
        ''' "hh" is 24-hour unless the format holds AM/PM.
        ''' </summary>
        Public Shared Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If TypeOf Expression Is String Then
                If IsNumeric(Expression) Then
                    Expression = CDbl(Expression)
                ElseIf IsDate(Expression) Then
                    Expression = CDate(Expression)
                End If
            End If
            If TypeOf Expression Is Date Then Style = DateStyle(Style)
            Return Strings.Format(Expression, Style)
        End Function

        Private Shared Function DateStyle(ByVal Style As String) As String
            Dim twelveHour As Boolean = Style.ToUpper.Contains("AM/PM")
            Dim result As New StringBuilder
            Dim lastPart As Char = " "c
            Dim i As Integer = 0
            While i < Style.Length
                Dim c As Char = Style(i)
                Dim run As Integer = 1
                While i + run < Style.Length AndAlso Char.ToLower(Style(i + run)) = Char.ToLower(c)
                    run += 1
                End While
                Dim part As String = Style.Substring(i, run)
                Select Case Char.ToLower(c)
                    Case "a"c
                        If String.Compare(Style.Substring(i, Math.Min(5, Style.Length - i)), "AM/PM", True) = 0 Then
                            result.Append("tt") : i += 5 : Continue While
                        End If
                        result.Append(part)
                    Case "h"c
                        result.Append(If(twelveHour, New String("h"c, run), New String("H"c, run)))
                        lastPart = "h"c
                    Case "m"c
                        If run <= 2 AndAlso (lastPart = "h"c OrElse NextPart(Style, i + run) = "s"c) Then
                            result.Append(New String("m"c, run))
                        Else
                            result.Append(New String("M"c, run))
                        End If
                        lastPart = "m"c
                    Case "n"c
                        result.Append(New String("m"c, run))
                        lastPart = "m"c
                    Case "d"c, "y"c, "s"c
                        result.Append(part.ToLower)
                        lastPart = Char.ToLower(c)
                    Case Else
                        result.Append(part)
                End Select
                i += run
            End While
            Return result.ToString
        End Function

        Private Shared Function NextPart(ByVal Style As String, ByVal start As Integer) As Char
            For j As Integer = start To Style.Length - 1
                If Char.IsLetter(Style(j)) Then Return Char.ToLower(Style(j))
            Next
            Return " "c
        End Function

        ''' <summary>
        ''' The active control of the active form: the form holding the focus when no window
        ''' manager has made one active.
        ''' </summary>
        Public Shared Function GetActiveControl() As Control
            Dim active As Form = Form.ActiveForm
            If active Is Nothing Then active = Application.OpenForms.Cast(Of Form)().First(Function(f) f.ContainsFocus)
            Return active.ActiveControl
        End Function
    End Class
End Namespace
