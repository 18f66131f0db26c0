Imports System.Drawing

Public Class FormTests
    ''' <summary>
    ''' The back colour expected on read-only and disabled text boxes.
    ''' </summary>
    Private Shared ReadOnly ReadOnlyColour As Color = Color.FromArgb(242, 242, 242)

    Public Sub New()
        Database.Open()
        ' The rights string sets the session values that setForm reads for the form title, and
        ' setting gv_submodcd later changes that title.
        Security.SetRights("nurse1|5|2|501|True|True|True|1|2026|1|1|1")
    End Sub

    <Fact>
    Public Sub FormTitleColoursAndCasingComeFromTheModuleAndItsSetup()
        Using frm As New Form With {.Name = "WardForm"}, panel As New Panel, name As New TextBox With {.Name = "txtName"}, fixed As New TextBox With {.ReadOnly = True, .Top = 30}, label As New Label
            panel.Controls.Add(name)
            frm.Controls.AddRange({panel, fixed})
            ' setForm shows no box, titles the form, makes named text boxes upper case even inside
            ' a panel, and colours each box by its read-only state.
            Assert.Empty(Dialogs.Answer(Sub() setForm(frm)))
            Assert.Equal("Nurse Station", frm.Text)
            Assert.Equal(CharacterCasing.Upper, name.CharacterCasing)
            Assert.Equal({Color.White, ReadOnlyColour}, {name.BackColor, fixed.BackColor})
            frm.Show()
            name.Focus()
            Application.DoEvents()
            ' A focused box gets the highlight colour and returns to white when focus leaves, and
            ' a box made editable is highlighted the same way.
            Assert.Equal(Color.FromArgb(251, 249, 172), name.BackColor)
            fixed.ReadOnly = False
            fixed.Focus()
            Application.DoEvents()
            Assert.Equal({Color.White, Color.FromArgb(251, 249, 172)}, {name.BackColor, fixed.BackColor})
            name.Enabled = False
            ' Disabling a box gives it the read-only colour at once.
            Assert.Equal(ReadOnlyColour, name.BackColor)
            ' When a label is passed, the title also goes to that label, right-aligned.
            setForm(frm, label)
            Assert.Equal("Nurse Station", label.Text)
            Assert.Equal(ContentAlignment.MiddleRight, label.TextAlign)
            gv_submodcd = 9
            ' With gv_submodcd set to 9, the title falls back to GV_PRODUCTNAME.
            setForm(frm)
            Assert.Equal(GV_PRODUCTNAME, frm.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ButtonsAndControlsGetTheHouseStyle()
        Using frm As New Form, save As New Button, title As New Label With {.Name = "Label1"}, other As New Label, box As New TextBox, footer As New Label
            frm.Controls.AddRange({save, title, other, box})
            setControls(frm)
            ' The label named Label1 becomes an 18-point bold heading, other labels 10-point
            ' regular, and text boxes 10-point bold.
            Assert.Equal({18.0F, 10.0F, 10.0F}, {title.Font.Size, other.Font.Size, box.Font.Size})
            Assert.True(box.Font.Bold AndAlso title.Font.Bold AndAlso Not other.Font.Bold)
            setButtons(frm, footer)
            Assert.True(save.Font.Bold)
            ' setButtons makes buttons bold and writes the footer, where the doubled ampersand
            ' shows as a single one on the label.
            Assert.Equal("Selraro Systems && Services Limited", footer.Text)
            Assert.Equal("Nurse Station", frm.Text)
            frm.WindowState = FormWindowState.Maximized
            ' setRes800 returns a maximised form to normal and sizes it to 800 by 600.
            setRes800(frm)
            Assert.Equal(FormWindowState.Normal, frm.WindowState)
            Assert.Equal(New Size(800, 600), frm.Size)
        End Using
        Dim first As New Label, last As New Label, middle As New Label
        GetPatientCaption(first, last, middle)
        ' The captions are filled in first, last, middle order.
        Assert.Equal("Surname Father/Husband Name", first.Text & " " & last.Text & " " & middle.Text)
    End Sub

    <Fact>
    Public Sub RepaintFormBrushesEachControlTypeButNotTaggedOnes()
        Using frm As New Form, outer As New GroupBox, inner As New GroupBox, panel As New Panel, logos As New Panel
            Dim save As New Button, keep As New Button With {.Tag = "@", .BackColor = Color.Pink}, box As New TextBox, check As New CheckBox, radio As New RadioButton, combo As New ComboBox
            Dim innerLabel As New Label, logoLabel As New Label, formLabel As New Label
            inner.Controls.AddRange({box, innerLabel})
            outer.Controls.AddRange({inner, check})
            panel.Controls.AddRange({save, radio})
            logos.Controls.AddRange({New PictureBox, New PictureBox, logoLabel})
            frm.Controls.AddRange({outer, panel, logos, keep, combo, formLabel})
            RepaintForm(frm)
            ' Each control type gets its own colour; group boxes at any depth and the labels
            ' inside them are Lavender, and labels placed directly on the form are Linen.
            Assert.Equal({"Ivory", "LightBlue", "Honeydew", "Wheat", "Khaki", "Azure", "Lavender", "Lavender", "Lavender", "Linen"},
                         {frm.BackColor.Name, save.BackColor.Name, box.BackColor.Name, check.BackColor.Name, radio.BackColor.Name, combo.BackColor.Name,
                          outer.BackColor.Name, inner.BackColor.Name, innerLabel.BackColor.Name, formLabel.BackColor.Name})
            Assert.Equal(10.0F, save.Font.Size)
            Assert.True(save.Font.Bold)
            ' A control tagged "@" keeps its own colour, and the label in the panel holding the
            ' two PictureBoxes is not painted Linen.
            Assert.Equal(Color.Pink, keep.BackColor)
            Assert.NotEqual("Linen", logoLabel.BackColor.Name)
        End Using
    End Sub
End Class
