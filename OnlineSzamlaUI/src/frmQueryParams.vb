' A dialog that lets the user put together the conditions of an invoice query as question and
' answer rows in a grid. Setparams builds the list of offered parameters for the mode set by the
' radio buttons, binds it to the combo box, and seeds the grid with the parameters flagged
' Default. The user adds rows from the combo box and removes non-default ones. The first cell of
' each row holds the parameter's Name, which is the key used to find the Param again. On OK, the
' answer cell values are written back into the matching Param objects and collected into
' RetParams.
Imports System.Xml.Serialization
Imports OnlineSzamla

Public Class frmQueryParams
    ''' <summary>
    ''' Offered parameters for the current mode. Each Setparams call replaces them with fresh Param
    ''' objects, so values from an earlier mode are not kept.
    ''' </summary>
    Private params As New List(Of OnlineSzamla.Param)
    ''' <summary>
    ''' Filled only by Button3 with Param objects taken from params. Nothing in this class clears
    ''' it, so each Button3 click appends to it.
    ''' </summary>
    Private retparamsfield As New List(Of OnlineSzamla.Param)
    ''' <summary>
    ''' A hozzá adott visszatérési értékek
    ''' </summary>
    Public ReadOnly Property RetParams() As List(Of OnlineSzamla.Param)
        Get
            Return Me.retparamsfield
        End Get
    End Property

    ''' <summary>
    ''' A lekérdezés egyszerű vagy egy hívás?
    ''' </summary>
    Public ReadOnly Property simpleQuery() As Boolean
        Get
            ' Setparams tests RadioButton2 rather than this button. With RadioButton1 checked and
            ' RadioButton2 not, the invoice-number set is built.
            Return RadioButton1.Checked
        End Get
    End Property

    Private Sub frmQueryParams_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Builds the list and the grid once, for whichever radio button starts checked.
        Setparams()
    End Sub

    Private Sub Setparams()
        params.Clear()
        ' Filter mode offers paging, two issue-date bounds and many optional conditions. Only
        ' those first three are Default, so only they appear in the grid from the start.
        If RadioButton2.Checked Then
            params.Add(New OnlineSzamla.Param With {.Name = "A lekérdezett lap száma", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "page", .[Default] = True, .Value = 1})
            params.Add(New OnlineSzamla.Param With {.Name = "Számlakiállítás intervallum kezdete", .Type = OnlineSzamla.Emuns.AnswerType.datetime, .XMLname = "queryParams.invoiceIssueDateFrom", .[Default] = True})
            params.Add(New OnlineSzamla.Param With {.Name = "Számlakiállítás intervallum vége", .Type = OnlineSzamla.Emuns.AnswerType.datetime, .XMLname = "queryParams.invoiceIssueDateTo", .[Default] = True})
            ' SimpleType is read by CreateAnswerCell only when Type is enums. For integer and text
            ' entries it is passed along but unused.
            params.Add(New OnlineSzamla.Param With {.Name = "A vevő adószáma (törzsszám)", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "queryParams.customerTaxNumber", .SimpleType = "TaxpayerIdType"})
            params.Add(New OnlineSzamla.Param With {.Name = "A számla típusa", .Type = OnlineSzamla.Emuns.AnswerType.enums, .XMLname = "queryParams.invoiceCategory", .SimpleType = "data:InvoiceCategoryType"})
            params.Add(New OnlineSzamla.Param With {.Name = "A fizetés módja", .Type = OnlineSzamla.Emuns.AnswerType.enums, .XMLname = "queryParams.paymentMethod", .SimpleType = "data:PaymentMethodType"})
            params.Add(New OnlineSzamla.Param With {.Name = "A számla megjelenési formája", .Type = OnlineSzamla.Emuns.AnswerType.enums, .XMLname = "queryParams.invoiceAppearance", .SimpleType = "data:InvoiceAppearanceType"})
            params.Add(New OnlineSzamla.Param With {.Name = "Az adatszolgáltatás forrása", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "queryParams.source", .SimpleType = "SourceType"})
            params.Add(New OnlineSzamla.Param With {.Name = "A számlateljesítés intervallum kezdete", .Type = OnlineSzamla.Emuns.AnswerType.datetime, .XMLname = "queryParams.invoiceDeliveryGreaterThan"})
            params.Add(New OnlineSzamla.Param With {.Name = "A számlateljesítés intervallum vége", .Type = OnlineSzamla.Emuns.AnswerType.datetime, .XMLname = "queryParams.invoiceDeliveryLessThan"})
            params.Add(New OnlineSzamla.Param With {.Name = "A számla pénzneme", .Type = OnlineSzamla.Emuns.AnswerType.text, .XMLname = "queryParams.currency", .SimpleType = "data:CurrencyType"})
            params.Add(New OnlineSzamla.Param With {.Name = "Számla nettó összege nagyobb, mint", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "queryParams.invoiceNetAmountGreaterThan", .SimpleType = "data:MonetaryType"})
            params.Add(New OnlineSzamla.Param With {.Name = "Számla nettó összege kisebb, mint", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "queryParams.invoiceNetAmountLessThan", .SimpleType = "data:MonetaryType"})
            params.Add(New OnlineSzamla.Param With {.Name = "A számla forint alapú ÁFA összege nagyobb, mint", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "queryParams.invoiceVatAmountHUFGreaterThan", .SimpleType = "data:MonetaryType"})
            params.Add(New OnlineSzamla.Param With {.Name = "A számla forint alapú ÁFA összege kisebb, mint", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "queryParams.invoiceVatAmountHUFLessThan", .SimpleType = "data:MonetaryType"})
            params.Add(New OnlineSzamla.Param With {.Name = "A számla adatszolgáltatás tranzakció azonosítója", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "queryParams.transactionParams.transactionId", .SimpleType = "EntityIdType"})
            params.Add(New OnlineSzamla.Param With {.Name = "A számla adatszolgáltatás tranzakciójának indexe", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "queryParams.transactionParams.index", .SimpleType = "IndexType"})
            params.Add(New OnlineSzamla.Param With {.Name = "A számla adatszolgáltatás tranzakciós művelete", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "queryParams.transactionParams.operation", .SimpleType = "OperationType"})
        Else
            ' Single-invoice mode has three entries, all Default. The grid therefore starts with
            ' all three rows, and Button2 cannot remove any of them.
            params.Add(New OnlineSzamla.Param With {.Name = "A lekérdezett lap száma", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "page", .[Default] = True, .Value = 1})
            params.Add(New OnlineSzamla.Param With {.Name = "A lekérdezett számla sorszáma", .Type = OnlineSzamla.Emuns.AnswerType.integer, .XMLname = "invoiceQuery.invoiceNumber", .SimpleType = "data:SimpleText50NotBlankType", .[Default] = True})
            params.Add(New OnlineSzamla.Param With {.Name = "A számla összes módosításának kérése", .Type = OnlineSzamla.Emuns.AnswerType.boolean, .XMLname = "invoiceQuery.requestAllModification", .[Default] = True})
        End If
        'A lekérdezések feltételei:

        ComboBox1.DataSource = Nothing
        ' The data source must be detached first, because the Items collection cannot be changed
        ' while a data source is bound.
        ComboBox1.Items.Clear()
        ComboBox1.DataSource = params
        ComboBox1.DisplayMember = "Name"
        ComboBox1.ValueMember = "XMLname"
        ' Selects the page entry by matching its XMLname through ValueMember. Both modes contain
        ' this entry.
        ComboBox1.SelectedValue = "page"

        ' Every rebuild discards all existing rows, including rows the user added.
        DataGridView1.Rows.Clear()
        For Each p As Param In params
            If Not p.[Default] Then Continue For
            ' No SimpleType is passed here. That works because every Default entry is integer,
            ' datetime or boolean, and none of those types reads SimpleType.
            AddRow(p.Name, p.Type, p.Value)
        Next

    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        ' Runs when RadioButton1 becomes checked or unchecked, so switching modes rebuilds both
        ' the list and the grid.
        Setparams()
    End Sub

    ''' <summary>
    ''' Creates question cell
    ''' </summary>
    ''' <param name="question">Question to ask</param>
    ''' <returns>
    ''' DataGridViewCell object that defines 
    ''' a text box cell object with text on the form
    ''' from the question parameter
    ''' </returns>
    Private Function CreateQuestionCell(ByVal question As String) As DataGridViewCell
        ' construct a cell to display the question
        Dim questionCell As New DataGridViewTextBoxCell
        ' assign the question to the Value property
        questionCell.ValueType = GetType(String)
        questionCell.Value = question
        ' return the new question cell
        Return questionCell

    End Function

    ''' <summary>
    ''' Chooses the editor cell from the AnswerType. Only the text fallback uses answerValue, so
    ''' boolean cells start False and datetime cells start at the current time, whatever Value the
    ''' Param carries.
    ''' </summary>
    Private Function CreateAnswerCell(ByVal answerType As Emuns.AnswerType, ByVal answerValue As Object, Optional ByVal simpleType As String = Nothing) As DataGridViewCell
        Dim answerCell As DataGridViewCell
        Select Case answerType
            Case OnlineSzamla.Emuns.AnswerType.[boolean]
                Dim check As New DataGridViewCheckBoxCell ' check/uncheck
                check.ValueType = GetType(Boolean)
                check.Value = False
                answerCell = check
            Case OnlineSzamla.Emuns.AnswerType.button
                Dim b As New DataGridViewButtonCell
                b.ValueType = GetType(String)
                b.Value = "Load!"
                answerCell = b
            Case OnlineSzamla.Emuns.AnswerType.enums
                answerCell = New DataGridViewComboBoxCell
                ' The choices are the names of the core's enum that the param's SimpleType names:
                ' "data:PaymentMethodType" offers TRANSFER, CASH, CARD, VOUCHER and OTHER.
                DirectCast(answerCell, DataGridViewComboBoxCell).Items.AddRange([Enum].GetNames(GetType(OnlineSzamla.SourceType).Assembly.GetType("OnlineSzamla." & simpleType.Substring(simpleType.IndexOf(":") + 1))))
            Case OnlineSzamla.Emuns.AnswerType.datetime
                answerCell = New CalendarCell
                answerCell.ValueType = GetType(Date)
                ' A datetime row reaches Button3 with the moment the row was created unless the
                ' user edits it.
                answerCell.Value = DateTime.Now
            Case Else
                ' Integer and text answers share a text box cell. A missing Value becomes an empty
                ' string, while the page row starts with 1.
                If answerValue Is Nothing Then answerValue = ""
                answerCell = New DataGridViewTextBoxCell With {.ValueType = GetType(String), .Value = answerValue}
        End Select
        Return answerCell
    End Function

    ''' <summary>
    ''' Each element is cast to String by the loop, so the array must hold strings, such as the
    ''' result of Enum.GetNames.
    ''' </summary>
    Private Function Enum2StringArray(ByVal EnumArray As Array) As List(Of String)
        Dim temp As New List(Of String)
        For Each name As String In EnumArray
            temp.Add(name)
        Next
        Return temp

    End Function

    ''' <summary>
    ''' The question cell is the one the other handlers read through the column named feltetel. The
    ''' answer cell is the one read through ertek.
    ''' </summary>
    Private Sub AddRow(ByVal question As String, ByVal answerType As OnlineSzamla.Emuns.AnswerType, ByVal answerValue As Object, Optional ByVal simpleType As String = Nothing)
        ' construct a row to add to the DataGridView control
        Dim row As New DataGridViewRow
        ' create the question cell
        row.Cells.Add(CreateQuestionCell(question))
        ' create the answer cell
        row.Cells.Add(CreateAnswerCell(answerType, answerValue, simpleType))

        ' add the row to the DataGridView control
        DataGridView1.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Also wired to the combo box's SelectionChangeCommitted, so picking an entry adds its row at
    ''' once. The button re-adds the current selection.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click, ComboBox1.SelectionChangeCommitted
        For Each dgv As DataGridViewRow In DataGridView1.Rows
            ' Each parameter may appear only once. If any row's question already equals the
            ' selected Name, nothing is added.
            If dgv.Cells("feltetel").Value.ToString = CType(ComboBox1.SelectedItem, OnlineSzamla.Param).Name Then Exit Sub
        Next
        ' SimpleType is passed so that enums rows can fill their drop-down list.
        AddRow(CType(ComboBox1.SelectedItem, OnlineSzamla.Param).Name, CType(ComboBox1.SelectedItem, OnlineSzamla.Param).Type, CType(ComboBox1.SelectedItem, OnlineSzamla.Param).Value, CType(ComboBox1.SelectedItem, OnlineSzamla.Param).SimpleType)

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        If DataGridView1.SelectedRows.Count > 0 Then
            ' The grid row is mapped back to its Param by Name, the same way Button3 does it.
            Dim selectedParam As Param = params.Find(Function(ByVal p As Param) p.Name = DataGridView1.SelectedRows(0).Cells("feltetel").Value.ToString)
            ' Default parameters are kept, so the rows seeded by Setparams stay.
            If Not selectedParam.[Default] Then
                DataGridView1.Rows.RemoveAt(DataGridView1.CurrentRow.Index)
            End If
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        For Each q As DataGridViewRow In DataGridView1.Rows
            ' The lookup by Name works because names are distinct within each mode's list. For
            ' example, the page row finds index 0.
            Dim ind As Integer = params.FindIndex(Function(ByVal p As Param) p.Name = q.Cells("feltetel").Value.ToString)
            ' The answer cell's value, whether a Date, Boolean or String, overwrites the Param's
            ' Value before the Param object itself is added to RetParams.
            params(ind).Value = q.Cells("ertek").Value
            RetParams.Add(params(ind))
        Next
        ' Setting DialogResult closes a dialog shown with ShowDialog and reports OK to the caller.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Cancel closes the dialog and leaves RetParams as it was.
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


End Class
