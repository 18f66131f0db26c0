''' <summary>
''' Reads style rows (back colour, fore colour, font) from CTRL_IMAGING where the control name is
''' null or empty, and applies each row to every control on a form of the type the row names.
''' RepaintForm fills the shared DsRead field. For each row it walks the form's top-level controls
''' plus two levels of GroupBox-in-GroupBox or Panel-in-Panel nesting, passing each match and the
''' row index to BrushControl. BrushControl reads DsRead directly, so it only works after
''' RepaintForm has loaded it. GetImageCount lets the Label pass skip containers holding exactly two
''' PictureBoxes, and a "Form" row styles the form itself.
''' </summary>
Public Module CtrlImaging

    ''' <summary>
    ''' Module-level loop index used by RepaintForm; BrushControl gets its value as a parameter
    ''' instead of reading this field.
    ''' </summary>
    Private i As Int32
    ''' <summary>
    ''' Holds the rows loaded by the latest RepaintForm call and is replaced on each call;
    ''' BrushControl indexes into table 0 of it by row number, so it must be filled first.
    ''' </summary>
    Private DsRead As DataSet

    Public Sub RepaintForm(ByRef frm As Form)
        ' ISNULL turns a null name into '', so rows with either a null or an empty Ctrl_Name
        ' match; each row therefore targets a whole control type rather than one named control.
        Mysql = "SELECT Ctrl_typ, Ctrl_Name, Back_color, Fore_Color, Font_Name, Font_Size, Font_Style " & _
                "        FROM CTRL_IMAGING " & _
                "        WHERE Isnull(ctrl_name,'') ='' "
        ' Every later lookup, in RepaintForm and in BrushControl, reads table 0 of this result.
        DsRead = F2Help.GetDataset(Mysql, Databases.Hospital)

        ' Rows are applied in the order the query returns them, with no ORDER BY. If two rows name
        ' the same type, the later row repaints the same controls and wins. A CTRL_TYP value
        ' matching no Case, for example "button" under the default binary string comparison, is
        ' skipped.
        For i = 0 To DsRead.Tables(0).Rows.Count - 1
            Select Case DsRead.Tables(0).Rows(i).Item("CTRL_TYP").ToString
                Case "Button"
                    Dim Ctrl As Control
                    ' Search depth: the form's own controls, then GroupBox children and
                    ' GroupBox-in-GroupBox children, or Panel children and Panel-in-Panel
                    ' children. A Button in a Panel that sits inside a GroupBox is never reached,
                    ' because the GroupBox branch only descends into GroupBoxes.
                    For Each Ctrl In frm.Controls
                        ' TypeOf ... Is also matches subclasses, so controls derived from Button
                        ' are styled by a "Button" row too.
                        If TypeOf Ctrl Is Button Then
                            BrushControl(i, Ctrl)
                        ElseIf TypeOf Ctrl Is GroupBox Then
                            Dim CtrlG As Control
                            For Each CtrlG In Ctrl.Controls
                                If TypeOf CtrlG Is Button Then
                                    BrushControl(i, CtrlG)
                                ElseIf TypeOf CtrlG Is GroupBox Then
                                    Dim CtrlGG As Control
                                    For Each CtrlGG In CtrlG.Controls
                                        If TypeOf CtrlGG Is Button Then
                                            BrushControl(i, CtrlGG)
                                        End If
                                    Next
                                End If
                            Next
                        ElseIf TypeOf Ctrl Is Panel Then
                            Dim CtrlG As Control
                            For Each CtrlG In Ctrl.Controls
                                If TypeOf CtrlG Is Button Then
                                    BrushControl(i, CtrlG)
                                ElseIf TypeOf CtrlG Is Panel Then
                                    Dim CtrlGG As Control
                                    For Each CtrlGG In CtrlG.Controls
                                        If TypeOf CtrlGG Is Button Then
                                            BrushControl(i, CtrlGG)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                ' Same three-level walk as the Button case, matching TextBox; the fully qualified
                ' type names here mean the same types as the short names above.
                Case "TextBox"
                    Dim Ctrl As Control
                    For Each Ctrl In frm.Controls
                        If TypeOf Ctrl Is TextBox Then
                            BrushControl(i, Ctrl)
                        ElseIf TypeOf Ctrl Is GroupBox Then
                            Dim CtrlG As Control
                            For Each CtrlG In Ctrl.Controls
                                If TypeOf CtrlG Is TextBox Then
                                    BrushControl(i, CtrlG)
                                ElseIf TypeOf CtrlG Is GroupBox Then
                                    Dim CtrlGG As Control
                                    For Each CtrlGG In CtrlG.Controls
                                        If TypeOf CtrlGG Is TextBox Then
                                            BrushControl(i, CtrlGG)
                                        End If
                                    Next
                                End If
                            Next
                        ElseIf TypeOf Ctrl Is System.Windows.Forms.Panel Then
                            Dim CtrlG As Control
                            For Each CtrlG In Ctrl.Controls
                                If TypeOf CtrlG Is System.Windows.Forms.TextBox Then
                                    BrushControl(i, CtrlG)
                                ElseIf TypeOf CtrlG Is System.Windows.Forms.Panel Then
                                    Dim CtrlGG As Control
                                    For Each CtrlGG In CtrlG.Controls
                                        If TypeOf CtrlGG Is System.Windows.Forms.TextBox Then
                                            BrushControl(i, CtrlGG)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                Case "Label"
                    Dim Ctrl As Control
                    For Each Ctrl In frm.Controls
                        If TypeOf Ctrl Is System.Windows.Forms.Label Then
                            BrushControl(i, Ctrl)
                        ElseIf TypeOf Ctrl Is System.Windows.Forms.GroupBox Then
                            ' The Label pass skips any GroupBox with exactly two direct PictureBox
                            ' children, along with everything nested in it. A group with two
                            ' PictureBoxes and three Labels gets no Labels styled; with one or
                            ' three PictureBoxes its Labels are styled.
                            If GetImageCount(Ctrl) = 2 Then
                            Else
                                Dim CtrlG As Control
                                For Each CtrlG In Ctrl.Controls
                                    If TypeOf CtrlG Is System.Windows.Forms.Label Then
                                        BrushControl(i, CtrlG)
                                    ElseIf TypeOf CtrlG Is System.Windows.Forms.GroupBox Then
                                        Dim CtrlGG As Control
                                        For Each CtrlGG In CtrlG.Controls
                                            If TypeOf CtrlGG Is System.Windows.Forms.Label Then
                                                BrushControl(i, CtrlGG)
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        ElseIf TypeOf Ctrl Is System.Windows.Forms.Panel Then
                            ' Same two-PictureBox exclusion for Panels; nested Panels inside an
                            ' excluded Panel are skipped with it.
                            If GetImageCount(Ctrl) = 2 Then
                            Else
                                Dim CtrlG As Control
                                For Each CtrlG In Ctrl.Controls
                                    If TypeOf CtrlG Is System.Windows.Forms.Label Then
                                        BrushControl(i, CtrlG)
                                    ElseIf TypeOf CtrlG Is System.Windows.Forms.Panel Then
                                        Dim CtrlGG As Control
                                        For Each CtrlGG In CtrlG.Controls
                                            If TypeOf CtrlGG Is System.Windows.Forms.Label Then
                                                BrushControl(i, CtrlGG)
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Next
                ' Same walk as the Button case, matching CheckBox; CheckBox and RadioButton are
                ' separate rows, so each can carry its own style.
                Case "CheckBox"
                    Dim Ctrl As Control
                    For Each Ctrl In frm.Controls
                        If TypeOf Ctrl Is System.Windows.Forms.CheckBox Then
                            BrushControl(i, Ctrl)
                        ElseIf TypeOf Ctrl Is System.Windows.Forms.GroupBox Then
                            Dim CtrlG As Control
                            For Each CtrlG In Ctrl.Controls
                                If TypeOf CtrlG Is System.Windows.Forms.CheckBox Then
                                    BrushControl(i, CtrlG)
                                ElseIf TypeOf CtrlG Is System.Windows.Forms.GroupBox Then
                                    Dim CtrlGG As Control
                                    For Each CtrlGG In CtrlG.Controls
                                        If TypeOf CtrlGG Is System.Windows.Forms.CheckBox Then
                                            BrushControl(i, CtrlGG)
                                        End If
                                    Next
                                End If
                            Next
                        ElseIf TypeOf Ctrl Is System.Windows.Forms.Panel Then
                            Dim CtrlG As Control
                            For Each CtrlG In Ctrl.Controls
                                If TypeOf CtrlG Is System.Windows.Forms.CheckBox Then
                                    BrushControl(i, CtrlG)
                                ElseIf TypeOf CtrlG Is System.Windows.Forms.Panel Then
                                    Dim CtrlGG As Control
                                    For Each CtrlGG In CtrlG.Controls
                                        If TypeOf CtrlGG Is System.Windows.Forms.CheckBox Then
                                            BrushControl(i, CtrlGG)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                ' RadioButtons commonly sit inside GroupBoxes, which is why the GroupBox branch
                ' matters most here; RadioButtons in a Panel inside a GroupBox are still not
                ' reached.
                Case "RadioButton"
                    Dim Ctrl As Control
                    For Each Ctrl In frm.Controls
                        If TypeOf Ctrl Is System.Windows.Forms.RadioButton Then
                            BrushControl(i, Ctrl)
                        ElseIf TypeOf Ctrl Is System.Windows.Forms.GroupBox Then
                            Dim CtrlG As Control
                            For Each CtrlG In Ctrl.Controls
                                If TypeOf CtrlG Is System.Windows.Forms.RadioButton Then
                                    BrushControl(i, CtrlG)
                                ElseIf TypeOf CtrlG Is System.Windows.Forms.GroupBox Then
                                    Dim CtrlGG As Control
                                    For Each CtrlGG In CtrlG.Controls
                                        If TypeOf CtrlGG Is System.Windows.Forms.RadioButton Then
                                            BrushControl(i, CtrlGG)
                                        End If
                                    Next
                                End If
                            Next
                        ElseIf TypeOf Ctrl Is System.Windows.Forms.Panel Then
                            Dim CtrlG As Control
                            For Each CtrlG In Ctrl.Controls
                                If TypeOf CtrlG Is System.Windows.Forms.RadioButton Then
                                    BrushControl(i, CtrlG)
                                ElseIf TypeOf CtrlG Is System.Windows.Forms.Panel Then
                                    Dim CtrlGG As Control
                                    For Each CtrlGG In CtrlG.Controls
                                        If TypeOf CtrlGG Is System.Windows.Forms.RadioButton Then
                                            BrushControl(i, CtrlGG)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                ' Same walk again for ComboBox; a ComboBox inside a container type other than
                ' GroupBox or Panel is not styled.
                Case "ComboBox"
                    Dim Ctrl As Control
                    For Each Ctrl In frm.Controls
                        If TypeOf Ctrl Is System.Windows.Forms.ComboBox Then
                            BrushControl(i, Ctrl)
                        ElseIf TypeOf Ctrl Is System.Windows.Forms.GroupBox Then
                            Dim CtrlG As Control
                            For Each CtrlG In Ctrl.Controls
                                If TypeOf CtrlG Is System.Windows.Forms.ComboBox Then
                                    BrushControl(i, CtrlG)
                                ElseIf TypeOf CtrlG Is System.Windows.Forms.GroupBox Then
                                    Dim CtrlGG As Control
                                    For Each CtrlGG In CtrlG.Controls
                                        If TypeOf CtrlGG Is System.Windows.Forms.ComboBox Then
                                            BrushControl(i, CtrlGG)
                                        End If
                                    Next
                                End If
                            Next
                        ElseIf TypeOf Ctrl Is System.Windows.Forms.Panel Then
                            Dim CtrlG As Control
                            For Each CtrlG In Ctrl.Controls
                                If TypeOf CtrlG Is System.Windows.Forms.ComboBox Then
                                    BrushControl(i, CtrlG)
                                ElseIf TypeOf CtrlG Is System.Windows.Forms.Panel Then
                                    Dim CtrlGG As Control
                                    For Each CtrlGG In CtrlG.Controls
                                        If TypeOf CtrlGG Is System.Windows.Forms.ComboBox Then
                                            BrushControl(i, CtrlGG)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next

                ' Styles top-level GroupBoxes and GroupBoxes directly inside them. Labels are
                ' styled only when they sit in the second-level GroupBox, not directly in the
                ' top-level one. GroupBoxes inside Panels are not reached.
                Case "GroupBox"
                    Dim Ctrl As Control
                    For Each Ctrl In frm.Controls
                        If TypeOf Ctrl Is System.Windows.Forms.GroupBox Then
                            ' Windows Forms passes a container's Font and colours on to children
                            ' that have not set their own, so styling a GroupBox can also change
                            ' the look of controls this walk does not visit.
                            BrushControl(i, Ctrl)
                            Dim CtrlG As Control
                            For Each CtrlG In Ctrl.Controls
                                If TypeOf CtrlG Is System.Windows.Forms.GroupBox Then
                                    BrushControl(i, CtrlG)
                                    Dim CtrlGG As Control
                                    For Each CtrlGG In CtrlG.Controls
                                        ' Only Labels are handled at this depth; the outer loop
                                        ' does not style Labels placed directly in the top-level
                                        ' GroupBox.
                                        If TypeOf CtrlGG Is System.Windows.Forms.Label Then
                                            BrushControl(i, CtrlGG)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                ' The form is styled here directly rather than through BrushControl, so the "@"
                ' Tag opt-out does not apply to the form itself.
                Case "Form"
                    ' Back_color holds a colour name resolved by Color.FromName, for example
                    ' "Control" or "LightBlue"; the Object item is converted to String implicitly.
                    frm.BackColor = System.Drawing.Color.FromName(DsRead.Tables(0).Rows(i).Item("Back_color"))
                    ' font_size is a point size converted to Single, and font_style is a FontStyle
                    ' flag value, for example 1 is Bold and 3 is Bold plus Italic; the final 0 is
                    ' the GDI character set argument.
                    frm.Font = New System.Drawing.Font(DsRead.Tables(0).Rows(i).Item("font_name").ToString(), _
                                    CType(DsRead.Tables(0).Rows(i).Item("font_size"), Single), _
                                    CType(DsRead.Tables(0).Rows(i).Item("font_style"), System.Drawing.FontStyle), _
                                    System.Drawing.GraphicsUnit.Point, _
                                    CType(0, System.Byte))
                    ' Fore colour is set after the font, so all three properties come from the
                    ' same row.
                    frm.ForeColor = System.Drawing.Color.FromName(DsRead.Tables(0).Rows(i).Item("fore_color"))
            End Select

        Next
    End Sub
    ''' <summary>
    ''' Counts only direct PictureBox children, not ones nested deeper; it returns 0 for a container
    ''' with no children. The Label pass compares the result with exactly 2.
    ''' </summary>
    Private Function GetImageCount(ByRef Ctrlpanel As Control) As Int16
        Dim Ctrl As Control
        Dim Count As Int16
        For Each Ctrl In Ctrlpanel.Controls
            If TypeOf Ctrl Is PictureBox Then
                Count += 1
            End If
        Next
        Return Count
    End Function
    ''' <summary>
    ''' Applies one DsRead row to one control and depends on the module-level DsRead set by
    ''' RepaintForm. Setting a control's Tag to "@" excludes it from every style row.
    ''' </summary>
    Private Sub BrushControl(ByVal RowNum As Integer, ByRef ctrl As Control)
        ' Tag is an Object compared as a string, so an unset Tag (Nothing) compares equal to ""
        ' rather than "@", and untagged controls are painted.
        If (ctrl.Tag = "@") Then
            Exit Sub
        Else
            ' Colours and font come from the same row index RepaintForm is iterating, so a control
            ' gets all three values from one row.
            ctrl.BackColor = System.Drawing.Color.FromName(DsRead.Tables(0).Rows(RowNum).Item("Back_color"))
            ' A new Font instance is created for every control painted, even when many controls
            ' share one row.
            ctrl.Font = New System.Drawing.Font(DsRead.Tables(0).Rows(RowNum).Item("font_name").ToString(), _
                     CType(DsRead.Tables(0).Rows(RowNum).Item("font_size"), Single), _
                     CType(DsRead.Tables(0).Rows(RowNum).Item("font_style"), System.Drawing.FontStyle), _
                     System.Drawing.GraphicsUnit.Point, _
                     CType(0, System.Byte))
            ' The fore colour, like the back colour, is a colour name resolved by Color.FromName.
            ctrl.ForeColor = System.Drawing.Color.FromName(DsRead.Tables(0).Rows(RowNum).Item("fore_color"))
        End If
    End Sub

End Module
