' Stand-in for the spread-sheet grid control that CommonModule's Spd* helpers drive late bound (the
' control is not to be had here). It is a DataGridView, addressed as the spread is: Col and Row pick
' the cell the next setting applies to, -1 meaning every column or row; row 0 and column 0 are the
' headers, so data starts at 1 and MaxRows counts the rows below the header row.
Imports System.Drawing

Public Class SpreadGrid
    Inherits DataGridView

    ''' <summary>
    ''' The settings of one cell that the grid itself has no place for.
    ''' </summary>
    Public Class CellSettings
        Public CellType As Integer
        Public MultiLine As Boolean
        Public FloatSeparator As Boolean
        Public FloatSepChar As Integer
        Public FloatMax As String
        Public FloatMin As String
        Public IntegerMin As String
        Public BorderType As Integer
        Public BorderStyle As Integer
        Public BorderColor As Integer
    End Class

    Public Property Col As Integer
    Public Property Row As Integer
    Public Property OperationMode As Integer
    Public Property EditModePermanent As Boolean
    Public Property EditEnterAction As Integer
    Public Shadows Property EditMode As Boolean
    Public Property LockBackColor As Integer
    Public Property AllowUserFormulas As Boolean
    Public Property RefStyle As Integer
    Public Property CellBorderType As Integer
    Public Shadows Property CellBorderStyle As Integer
    Public Property CellBorderColor As Integer
    Private _foreColor, _backColor As Integer

    Public Sub New()
        AllowUserToAddRows = False
    End Sub

    ''' <summary>
    ''' The cells that Col and Row pick.
    ''' </summary>
    Private Iterator Function Picked() As IEnumerable(Of DataGridViewCell)
        For r As Integer = If(Row = -1, 0, Row) To If(Row = -1, RowCount - 1, Row)
            For c As Integer = If(Col = -1, 0, Col) To If(Col = -1, ColumnCount - 1, Col)
                Yield Rows(r).Cells(c)
            Next
        Next
    End Function

    Public Function Settings(ByVal column As Integer, ByVal rowIndex As Integer) As CellSettings
        Dim cell As DataGridViewCell = Rows(rowIndex).Cells(column)
        If cell.Tag Is Nothing Then cell.Tag = New CellSettings
        Return CType(cell.Tag, CellSettings)
    End Function

    Private Sub Apply(ByVal change As Action(Of DataGridViewCell, CellSettings))
        For Each cell As DataGridViewCell In Picked()
            change(cell, Settings(cell.ColumnIndex, cell.RowIndex))
        Next
    End Sub

    Public Property MaxRows As Integer
        Get
            Return RowCount - 1
        End Get
        Set(ByVal value As Integer)
            RowCount = value + 1
        End Set
    End Property

    Public Property DisplayRowHeaders As Boolean
        Get
            Return RowHeadersVisible
        End Get
        Set(ByVal value As Boolean)
            RowHeadersVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Colours are OLE colours, as RGB and QBColor give them.
    ''' </summary>
    Public Shadows Property ForeColor As Integer
        Get
            Return _foreColor
        End Get
        Set(ByVal value As Integer)
            _foreColor = value
            Apply(Sub(cell, s) cell.Style.ForeColor = ColorTranslator.FromOle(value))
        End Set
    End Property

    Public Shadows Property BackColor As Integer
        Get
            Return _backColor
        End Get
        Set(ByVal value As Integer)
            _backColor = value
            Apply(Sub(cell, s) cell.Style.BackColor = ColorTranslator.FromOle(value))
        End Set
    End Property

    Public WriteOnly Property CellType As Integer
        Set(ByVal value As Integer)
            Apply(Sub(cell, s) s.CellType = value)
        End Set
    End Property

    Public WriteOnly Property TypeTextWordWrap As Boolean
        Set(ByVal value As Boolean)
            Apply(Sub(cell, s) cell.Style.WrapMode = If(value, DataGridViewTriState.True, DataGridViewTriState.False))
        End Set
    End Property

    Public WriteOnly Property TypeEditMultiLine As Boolean
        Set(ByVal value As Boolean)
            Apply(Sub(cell, s) s.MultiLine = value)
        End Set
    End Property

    Public WriteOnly Property TypeFloatSeparator As Boolean
        Set(ByVal value As Boolean)
            Apply(Sub(cell, s) s.FloatSeparator = value)
        End Set
    End Property

    Public WriteOnly Property TypeFloatSepChar As Integer
        Set(ByVal value As Integer)
            Apply(Sub(cell, s) s.FloatSepChar = value)
        End Set
    End Property

    Public WriteOnly Property TypeFloatMax As String
        Set(ByVal value As String)
            Apply(Sub(cell, s) s.FloatMax = value)
        End Set
    End Property

    Public WriteOnly Property TypeFloatMin As String
        Set(ByVal value As String)
            Apply(Sub(cell, s) s.FloatMin = value)
        End Set
    End Property

    Public WriteOnly Property TypeIntegerMin As String
        Set(ByVal value As String)
            Apply(Sub(cell, s) s.IntegerMin = value)
        End Set
    End Property

    ''' <summary>
    ''' Action 16 sets the border of the picked cells from CellBorderType, Style and Color.
    ''' </summary>
    Public WriteOnly Property Action As Integer
        Set(ByVal value As Integer)
            If value = 16 Then Apply(Sub(cell, s)
                                         s.BorderType = CellBorderType
                                         s.BorderStyle = CellBorderStyle
                                         s.BorderColor = CellBorderColor
                                     End Sub)
        End Set
    End Property

    Public Property ColWidth(ByVal column As Integer) As Integer
        Get
            Return Columns(column).Width
        End Get
        Set(ByVal value As Integer)
            Columns(column).Width = value
        End Set
    End Property

    Public Property RowHeight(ByVal rowIndex As Integer) As Integer
        Get
            Return Rows(rowIndex).Height
        End Get
        Set(ByVal value As Integer)
            Rows(rowIndex).Height = value
        End Set
    End Property

    ''' <summary>
    ''' The height the text of the cell at Col and Row needs, wrapped to its column's width.
    ''' </summary>
    Public ReadOnly Property MaxTextCellHeight As Integer
        Get
            Dim text As String = Convert.ToString(Rows(Row).Cells(Col).Value)
            Return TextRenderer.MeasureText(text, Font, New Size(Columns(Col).Width, 0), TextFormatFlags.WordBreak).Height + 4
        End Get
    End Property

    Public Sub SetRefStyle(ByVal style As Integer)
        RefStyle = style
    End Sub

    Public Sub GetText(ByVal column As Integer, ByVal rowIndex As Integer, ByRef value As Object)
        value = Rows(rowIndex).Cells(column).Value
    End Sub
End Class
