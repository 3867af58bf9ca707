''' <summary>
''' A DataGridView cell that holds a Date and edits it with a date picker.
''' </summary>
Public Class CalendarCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' The "d" format shows the short date of the current culture, which matches the picker's Short
    ''' format and the ToShortDateString text the editing control hands back.
    ''' </summary>
    Public Sub New()
        Me.Style.Format = "d"
    End Sub

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ' Mono's text box cell puts a text box of its own in the picker's place; there the grid itself
        ' sets the picker up.
        If Type.GetType("Mono.Runtime") Is Nothing Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        ' The grid hosts an instance of the EditType type, so this cast holds only while EditType
        ' returns CalendarEditingControl.
        Dim picker As CalendarEditingControl = CType(DataGridView.EditingControl, CalendarEditingControl)
        If TypeOf Value Is Date Then
            picker.Value = CDate(Value)
        Else
            ' A cell with no Date value, such as a new row or a DBNull, opens at
            ' DefaultNewRowValue, which is the current date and time.
            picker.Value = CDate(DefaultNewRowValue)
        End If
    End Sub

    Public Overrides ReadOnly Property EditType() As Type
        Get
            ' The grid creates this picker type as the cell's editor instead of a text box.
            Return GetType(CalendarEditingControl)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            ' With Date as the value type, the grid parses edited text back into a Date before it
            ' stores it.
            Return GetType(Date)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            ' Date.Now also holds the time of day, but the "d" format shows only the date.
            Return Date.Now
        End Get
    End Property
End Class

''' <summary>
''' The date picker that edits a CalendarCell.
''' </summary>
Public Class CalendarEditingControl
    Inherits DateTimePicker
    Implements IDataGridViewEditingControl

    ''' <summary>
    ''' These fields back the IDataGridViewEditingControl properties, and the grid sets and reads
    ''' them through those properties.
    ''' </summary>
    Private grid As DataGridView
    Private changed As Boolean
    Private row As Integer

    Public Sub New()
        Me.Format = DateTimePickerFormat.Short
    End Sub

    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Value.ToShortDateString()
        End Get
        Set(ByVal value As Object)
            ' Only strings are accepted, and other types are ignored; Date.Parse uses the current
            ' culture and throws on text it cannot read.
            If TypeOf value Is String Then Me.Value = Date.Parse(CStr(value))
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return EditingControlFormattedValue
    End Function

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        ' Only the font and the colours of the drop-down calendar follow the cell style.
        Font = dataGridViewCellStyle.Font
        CalendarForeColor = dataGridViewCellStyle.ForeColor
        CalendarMonthBackground = dataGridViewCellStyle.BackColor
    End Sub

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return row
        End Get
        Set(ByVal value As Integer)
            row = value
        End Set
    End Property

    Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Masking with KeyCode drops the modifier bits, so Shift+Left is also kept. The navigation
        ' keys always stay with the picker, and any other key goes to the picker only when the
        ' grid does not want it; for example, Tab is taken by the grid.
        Select Case key And Keys.KeyCode
            Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp
                Return True
            Case Else
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    ''' <summary>
    ''' Nothing is prepared here, and selectAll is ignored.
    ''' </summary>
    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' The grid keeps the control where it is when the value changes.
            Return False
        End Get
    End Property

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return grid
        End Get
        Set(ByVal value As DataGridView)
            grid = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return changed
        End Get
        Set(ByVal value As Boolean)
            ' OnValueChanged sets this to True, and the grid reads and clears it.
            changed = value
        End Set
    End Property

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    ''' <summary>
    ''' Tells the grid that the cell's value changed, so it is committed.
    ''' </summary>
    Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
        changed = True
        ' The grid can still be Nothing before the picker is hosted, so the check prevents a null
        ' call. Marking the cell dirty makes the grid commit the new date when editing ends.
        If grid IsNot Nothing Then grid.NotifyCurrentCellDirty(True)
        MyBase.OnValueChanged(eventargs)
    End Sub
End Class
