' Extends the Windows Forms DataGrid so chosen text columns act as lookups into other tables, and
' so row events of the bound table reach callers as the grid's own events. Setting Selections
' hooks each lookup column's edit box to Col_KeyUp. While a cell is edited, Col_KeyUp fills it
' from the lookup table or lets the user pick in FrmSelection, then writes the matching value into
' the column to its right. TableDisplayStyle and Selections both read the DataSource, so they work
' only after binding. Delete on a bound row goes to SIMAccess instead of the base grid, and moving
' onto a column of width 0 sends focus past it.
Imports System.Drawing
Imports System.Drawing.Color
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data

''' <summary>
''' Wherever a table is needed, the DataSource is narrowed to a DataTable: the DataTable itself, the
''' first table of a DataSet, or a DataView's underlying table.
''' </summary>
Public Class DRALAVOGrid
    Inherits DataGrid

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Public Properties "

    Private _AddNew As Boolean = False
    Property AddNew() As Boolean
        Get
            Return _AddNew
        End Get
        Set(ByVal Value As Boolean)
            _AddNew = Value
        End Set
    End Property

    Private _AllowNew As Boolean = False
    Property AllowNew() As Boolean
        Get
            Return _AllowNew
        End Get
        Set(ByVal AllowNew As Boolean)
            _AllowNew = AllowNew
        End Set
    End Property


    Private _Style As DataGridTableStyle
    Property TableDisplayStyle() As DataGridTableStyle
        Get
            Return _Style
        End Get
        Set(ByVal Value As DataGridTableStyle)
            Dim Tbl As DataTable
            ' With no DataSource and no binding the new style is dropped and the previous one
            ' kept.
            If DataBindings.Count = 0 And DataSource Is Nothing Then Exit Property

            _Style = Value  ' store the value of the datagrid tablestyle

            ' Clearing first leaves the given style as the only one, which
            ' DRALAVOGrid_CurrentCellChanged relies on when it reads TableStyles(0).
            Me.TableStyles.Clear()
            Me.TableStyles.Add(_Style)

            If TypeOf DataSource Is DataTable Then
                Tbl = DataSource
            ElseIf TypeOf DataSource Is DataSet Then
                Tbl = DataSource.tables(0)
            ElseIf TypeOf DataSource Is DataView Then
                Tbl = DataSource.table
            End If

            ' A style set again on the same table forwards each row event once.
            RemoveHandler Tbl.RowChanged, AddressOf Row_Changed
            RemoveHandler Tbl.RowDeleting, AddressOf Row_RowDeleting
            RemoveHandler Tbl.RowDeleted, AddressOf Row_RowDeleted
            AddHandler Tbl.RowChanged, AddressOf Row_Changed
            AddHandler Tbl.RowDeleting, AddressOf Row_RowDeleting
            AddHandler Tbl.RowDeleted, AddressOf Row_RowDeleted
        End Set
    End Property

    ''' <summary>
    ''' Passed on to FrmSelection and SIMAccess.SaveFunction; while it is Nothing, ProcessCmdKey
    ''' leaves Delete to the base grid.
    ''' </summary>
    Public RefName As String
    ''' <summary>
    ''' Raised by ProcessCmdKey after a Delete was handed to SIMAccess, with the grid as sender and
    ''' empty arguments.
    ''' </summary>
    Public Event DeletedRow(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event RowDeleted(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
    Public Event RowDeleting(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
    Public Event RowChanged(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)

    ''' <summary>
    ''' Each forwarder re-raises the table event unchanged, so subscribers get the DataTable as
    ''' sender, not the grid.
    ''' </summary>
    Private Sub Row_Changed(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
        RaiseEvent RowChanged(sender, e)
    End Sub

    Private Sub Row_RowDeleting(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
        RaiseEvent RowDeleting(sender, e)
    End Sub

    Private Sub Row_RowDeleted(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
        RaiseEvent RowDeleted(sender, e)
    End Sub

    ReadOnly Property ColumnOrdinal(ByVal ColumnHeading As String) As Integer
        Get
            Dim Tbl As DataTable
            If TypeOf DataSource Is DataTable Then
                Tbl = DataSource
            ElseIf TypeOf DataSource Is DataSet Then
                Tbl = DataSource.tables(0)
            ElseIf TypeOf DataSource Is DataView Then
                Tbl = DataSource.table
            End If
            ' A heading that names no column makes Columns return Nothing, and reading Ordinal
            ' then throws.
            Return Tbl.Columns(ColumnHeading).Ordinal
        End Get
    End Property


    Private _Selections() As SelectionDefinitions.SelectionDef
    ''' <summary>
    ''' Maps each lookup column's DisplayMember to its SelectionDef; the edit box gets the same
    ''' name, so the key handlers find the definition through sender.name.
    ''' </summary>
    Dim SelectionHash As New Collections.Hashtable


    Public WriteOnly Property Selections() As SelectionDefinitions.SelectionDef()
        Set(ByVal Value As SelectionDefinitions.SelectionDef())
            _Selections = Value
            Dim Tbl As DataTable

            ' Without a style set earlier, a new one is mapped by the table's name so the grid
            ' applies it to that table.
            If _Style Is Nothing Then
                If TypeOf DataSource Is DataTable Then
                    Tbl = DataSource
                ElseIf TypeOf DataSource Is DataSet Then
                    Tbl = DataSource.tables(0)
                ElseIf TypeOf DataSource Is DataView Then
                    Tbl = DataSource.table
                End If

                ' create the table style if it was not created yet
                _Style = New DataGridTableStyle
                _Style.MappingName = Tbl.TableName

                Me.TableStyles.Add(_Style)
            End If

            If TypeOf DataSource Is DataTable Then
                Tbl = DataSource
            ElseIf TypeOf DataSource Is DataSet Then
                Tbl = DataSource.tables(0)
            ElseIf TypeOf DataSource Is DataView Then
                Tbl = DataSource.table
            End If

            SelectionHash.Clear()
            For Each selobj As SelectionDefinitions.SelectionDef In _Selections

                Dim ColMap As DataGridTextBoxColumn
                Dim txt As DataGridTextBox

                ' Each DisplayMember must name a column style of _Style that is a
                ' DataGridTextBoxColumn, or the cast or the TextBox access fails.
                ColMap = CType(_Style.GridColumnStyles(selobj.DisplayMember), DataGridTextBoxColumn)
                txt = CType(ColMap.TextBox, DataGridTextBox)
                ' Selections set again look each key up once.
                RemoveHandler txt.KeyUp, AddressOf Col_KeyUp
                RemoveHandler txt.KeyPress, AddressOf Col_KeyPress
                AddHandler txt.KeyUp, AddressOf Col_KeyUp
                ' Mono's DataGridTextBox raises no KeyUp while a cell is edited: there the lookup
                ' follows each typed character once it stands in the box.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then AddHandler txt.KeyPress, AddressOf Col_KeyPress
                Try
                    AddHandler Tbl.ColumnChanged, AddressOf ColumnChanged
                Catch e As Exception
                    MsgBox(e.ToString())
                End Try

                ' Naming the box after DisplayMember is what links Col_KeyUp back to
                ' SelectionHash.
                txt.Name = selobj.DisplayMember
                ' Hashtable.Add throws on a repeated key, so two selections sharing a
                ' DisplayMember fail here.
                SelectionHash.Add(selobj.DisplayMember, selobj)
            Next
        End Set
    End Property

    Private _cancelled As Boolean
    ''' <summary>
    ''' Set by Col_KeyUp: True when writing a value chosen in the dialog threw, False after a
    ''' successful pick; the single-match path leaves it as it was.
    ''' </summary>
    Property Cancelled() As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal value As Boolean)
            _cancelled = value
        End Set
    End Property

    Sub ColumnChanged(ByVal Sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

    End Sub


    Private _clr As Color
    Property ScrollBar_Color() As Color
        Get
            Return _clr
        End Get
        Set(ByVal Value As Color)
            _clr = Value
            ' The colour is kept in _clr for the getter and applied at once to both of the
            ' DataGrid's scrollbars.
            HorizScrollBar.BackColor = value
            VertScrollBar.BackColor = value
        End Set
    End Property
#End Region

#Region " Key Event Handling "

    Delegate Sub ValueChangedEventHandler(ByVal SenderId As Object, ByVal Value As Object)
    ''' <summary>
    ''' SenderId carries the edited column's number, not a control; Value is the display text after
    ''' a dialog pick but the ValueMember after a single match.
    ''' </summary>
    Public Event ValueChanged As ValueChangedEventHandler
    Private Sub Col_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Tab only moves between cells, so it starts no lookup.
        If e.KeyCode = System.Windows.Forms.Keys.Tab Then Exit Sub

        Dim DisplayValue As String
        ' DBNull reads as an empty string so it can be compared with the box; the lookup runs only
        ' when the grid is editable and the typed text differs from the stored value, e.g. cell
        ' "AB", box "ABC".
        DisplayValue = IIf(IsDBNull(Me(Me.CurrentCell.RowNumber, Me.CurrentCell.ColumnNumber)), "", Me(Me.CurrentCell.RowNumber, Me.CurrentCell.ColumnNumber))
        If (Me.ReadOnly = False) And (sender.text <> DisplayValue) Then
            ' The selection's datatbl is narrowed the same way as the DataSource.
            Dim SearchBy As Object = SelectionHash(sender.name).datatbl
            Dim res As DataTable
            If TypeOf SearchBy Is DataTable Then
                res = SearchBy
            ElseIf TypeOf SearchBy Is DataSet Then
                res = SearchBy.tables(0)
            ElseIf TypeOf SearchBy Is DataView Then
                res = SearchBy.table
            End If


            ' The branch rests on how many rows the lookup table holds, and the typed text filters
            ' nothing here: two or more rows open the dialog, exactly one is taken directly, none
            ' leaves the cell alone.
            If res.Rows.Count > 1 Then
                ' if the user typed something that may have different results 
                ' display the form selection to choose between the results
                Dim frm As New FrmSelection
                frm.RefName = RefName
                frm.Source = Me.SelectionHash(sender.name)
                frm.DisplayValue = sender.Text
                frm.TxtValue.Text = sender.text
                If frm.ShowDialog() = DialogResult.OK Then
                    ' if the user choose a value set that value in the grid
                    ' otherwise return the previous one
                    Dim sel_val As Object = frm.SelectedValue
                    Try
                        sender.Text = frm.DisplayValue
                        Me(Me.CurrentCell.RowNumber, Me.CurrentCell.ColumnNumber) = frm.DisplayValue
                        ' The value goes one column right of the display column: editing column 2
                        ' writes the display text into column 2 and SelectedValue into column 3.
                        Me(Me.CurrentCell.RowNumber, Me.CurrentCell.ColumnNumber + 1) = sel_val
                        RaiseEvent ValueChanged(CurrentCell.ColumnNumber, frm.DisplayValue)
                        Cancelled = False
                    Catch ex As Exception
                        ' A failed write marks the edit cancelled and leaves before AcceptChanges
                        ' runs.
                        Cancelled = True
                        frm.Dispose()
                        Exit Sub
                    End Try

                Else
                    ' A dismissed dialog restores the text from before the edit, the cell's value (Mono's
                    ' Undo takes back only the typed character).
                    sender.Text = DisplayValue
                End If
                frm.Dispose()
            ElseIf res.Rows.Count = 1 Then
                ' select the only available value 
                If sender.text <> res.Rows(0).Item(Me.SelectionHash(sender.name).displaymember) Then
                    sender.Text = res.Rows(0).Item(Me.SelectionHash(sender.name).displaymember)

                    Me(Me.CurrentCell.RowNumber, Me.CurrentCell.ColumnNumber + 1) = res.Rows(0).Item(Me.SelectionHash(sender.name).valuemember)
                    RaiseEvent ValueChanged(CurrentCell.ColumnNumber, res.Rows(0).Item(Me.SelectionHash(sender.name).valuemember))
                End If
            End If
            ' Commits pending changes in the lookup table, not in the grid's own table.
            res.AcceptChanges()
        End If
    End Sub
    Private Sub Col_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' BeginInvoke queues the lookup until this KeyPress is finished and the character is in
        ' the box; Keys.None keeps the Tab test in Col_KeyUp from skipping it.
        BeginInvoke(New KeyEventHandler(AddressOf Col_KeyUp), sender, New KeyEventArgs(Keys.None))
    End Sub
    Private Sub col_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
#End Region

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Delete removes the current entry (not the new row) from the grid's SIM list, before the base
        ' grid would delete the row from its view.
        If keyData = Keys.Delete AndAlso RefName IsNot Nothing AndAlso CurrentRowIndex >= 0 _
            AndAlso CurrentRowIndex < BindingContext(DataSource, DataMember).Count Then
            ' The row's SimId column names the entry; the index test keeps out the new row, e.g.
            ' with 3 rows indices 0 to 2 pass and index 3 does not.
            SIMAccess.SaveFunction(Saving.SaveType.Delete, BindingContext(DataSource, DataMember).Current("SimId"), "", RefName, 0)
            RaiseEvent DeletedRow(Me, EventArgs.Empty)
            ' Returning True consumes the key, so MyBase.ProcessCmdKey never sees it.
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' DataGridCell is a structure compared by row and column; it starts as (0,0), so a first
    ''' report of cell (0,0) is also suppressed.
    ''' </summary>
    Private LastCell As DataGridCell
    Protected Overrides Sub OnCurrentCellChanged(ByVal e As System.EventArgs)
        ' Mono raises CurrentCellChanged whenever its list resets, also when the cell stays where it was.
        If CurrentCell.Equals(LastCell) Then Exit Sub
        LastCell = CurrentCell
        ' Only real moves reach the base method, which raises the CurrentCellChanged event handled
        ' below.
        MyBase.OnCurrentCellChanged(e)
    End Sub

    Private Sub DRALAVOGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.CurrentCellChanged
        ' Any failure, such as a missing style or column, is swallowed and then no column is
        ' skipped.
        Try
            Dim Tbl As DataTable
            If TypeOf DataSource Is DataTable Then
                Tbl = DataSource
            ElseIf TypeOf DataSource Is DataSet Then
                Tbl = DataSource.tables(0)
            ElseIf TypeOf DataSource Is DataView Then
                Tbl = DataSource.table
            End If
            If Me.CurrentCell.ColumnNumber = 0 Then PrevColumn = 0 : Exit Sub
            ' A column whose style width is 0 counts as hidden. Focus is moved on with Tab, or
            ' with Shift+Tab when moving left of PrevColumn, the column before. Column 0 is never
            ' skipped and resets PrevColumn.
            If Me.TableStyles(0).GridColumnStyles(Tbl.Columns(Me.CurrentCell.ColumnNumber).ColumnName).Width = 0 Then
                If Me.CurrentCell.ColumnNumber > PrevColumn Then
                    SendKeys.Send("{TAB}")
                Else
                    SendKeys.Send("+{TAB}")
                End If
            End If
            ' Recording the hidden column too means the next arrival compares against it, so
            ' column 3 counts as moving right.
            Me.PrevColumn = Me.CurrentCell.ColumnNumber
        Catch Exc As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Last column reached; read and written only by DRALAVOGrid_CurrentCellChanged.
    ''' </summary>
    Dim PrevColumn As Short
End Class
