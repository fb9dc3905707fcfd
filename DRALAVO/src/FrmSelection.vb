Public Class FrmSelection
    Private StrQry As String
    Dim SIMobj As New SIM
    Public FilterIds As String = ""
    Dim _Value As Object
    Private _refName As String
    Private _ValueView As DataView
    Private _ValueTbl As DataTable
    Private _Source As SelectionDefinitions.SelectionDef
    Private _AllowNew As Boolean = False
    Private NotAccept As Boolean = False
    Dim PreValue As String = ""
    Public ConnectionString As String = ""

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ' Set before the window exists: under Mono, setting it on a shown form makes a new window and
        ' leaves the old one to be painted after the form is disposed.
        ShowInTaskbar = False

    End Sub

#Region "Properties"
    Public Property DisplayValue() As String
        Get
            Return TxtValue.Text
        End Get
        Set(ByVal Value As String)
            TxtValue.Text = Value
            ' Source must be set first, or the filter fails and shows the message.
            RowFilter(Value)
        End Set
    End Property

    Public Property SelectedValue() As Object
        Get
            Return _Value
        End Get
        Set(ByVal Value As Object)
            _Value = Value
        End Set
    End Property

    Public Property RefName() As String
        Get
            Return _refName
        End Get
        Set(ByVal Value As String)
            _refName = Value
            DGValues.RefName = Value
        End Set
    End Property

    Public Property Source() As SelectionDefinitions.SelectionDef
        Get
            Return _Source
        End Get
        Set(ByVal Value As SelectionDefinitions.SelectionDef)
            _Source = Value
            ' DataTbl may be a DataTable or a DataView. A given view is used as it is, with its
            ' own sort. Any other type leaves the earlier table and view in place.
            If TypeOf (Value.DataTbl) Is DataTable Then
                _ValueTbl = CType(Value.DataTbl, DataTable)
                _ValueView = _ValueTbl.DefaultView
            ElseIf TypeOf (Value.DataTbl) Is DataView Then
                _ValueTbl = CType(Value.DataTbl.table, DataTable)
                _ValueView = CType(Value.DataTbl, DataView)
            End If

            'Filling Data Grid(Like with the help of CurrencyManager Object Or Dataview)
            DGValues.DataBindings.Clear()
            DGValues.DataSource = _ValueView
            ' FilterIds is a comma list inserted raw into the in clause. Set it before Source so
            ' the first binding already applies it.
            If FilterIds <> "" Then _ValueView.RowFilter = "SimId in (" & FilterIds & ")"
            Dim DGTblStyle As New DataGridTableStyle
            ' The style takes effect only when the bound table is named Sim.
            DGTblStyle.MappingName = "Sim"

            DGTblStyle.HeaderFont = New Font("Arial", 8.5, FontStyle.Bold)
            DGTblStyle.AlternatingBackColor = Color.White
            DGTblStyle.GridLineColor = Color.Gray
            DGTblStyle.ForeColor = Color.Black

            DGTblStyle.GridColumnStyles.Add(GetColumn(Value.DisplayMember, Value.DisplayMember, 210))
            ' Width 0 hides the value column but keeps it bound, so the id stays readable from the
            ' grid.
            DGTblStyle.GridColumnStyles.Add(GetColumn(Value.ValueMember, Value.ValueMember, 0))
            DGTblStyle.ColumnHeadersVisible = False
            DGValues.TableStyles.Clear()
            DGValues.TableStyles.Add(DGTblStyle)
            DGValues.ColumnHeadersVisible = False
        End Set
    End Property

    Public Property AllowNew() As Boolean
        Get
            Return _AllowNew
        End Get
        Set(ByVal Value As Boolean)
            _AllowNew = Value
        End Set
    End Property
#End Region

    Public Function GetColumn(ByVal MappingName As String, ByVal HeaderText As String, ByVal Width As Integer) As DataGridTextBoxColumn
        Dim TextCol As New DataGridTextBoxColumn
        TextCol.MappingName = MappingName
        TextCol.HeaderText = HeaderText
        TextCol.Width = Width
        TextCol.ReadOnly = True
        Return TextCol
    End Function

    Public Sub RowFilter(ByVal Filter As String)
        Try
            ' Builds a DataView filter on the display column. * % [ ] are put in brackets and single
            ' quotes doubled, so they can be typed (Replace gives Nothing for an empty box, which
            ' the concatenation takes as empty). For example, with display column Name,
            ' anywhere-mode on and input O'Ne, it gives Name like '*O''Ne*'. Any failure,
            ' including a missing SIMHash entry, is reported as an invalid reference name.
            ' Mono's DataGrid keeps its old row count until it is bound anew and takes the focus when
            ' its list resets: after the filter, the grid is bound anew and the focus given back.
            Dim Typing As Boolean = TxtValue.Focused
            _ValueView.RowFilter = _Source.DisplayMember & " like '" & IIf(SIMHash(RefName.ToUpper).SearchDirAll, "*", "") & Replace(System.Text.RegularExpressions.Regex.Replace(Filter, "[\[\]*%]", "[$0]"), "'", "''") & "*'" & IIf(FilterIds = "", "", " and SimId in (" & FilterIds & ")")
            DGValues.DataSource = Nothing
            DGValues.DataSource = _ValueView
            If Typing Then TxtValue.Focus()
        Catch ex As Exception
            MsgBox("FormName - " & Me.Text & " , Exception - " & "Invalid Reference Name")
        End Try
    End Sub

    Private Sub FrmSelection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ShowInTaskbar = False
        'Setting Form Title
        If InStr(UCase(TxtValue.Text), "NULL") > 0 Then TxtValue.Text = ""
        Me.Text = RefName & " - " & "Selection"
        Try
            ' SIMHash is keyed by the upper-cased RefName; a failed lookup shows a message instead
            ' of stopping the load.
            If SIMHash(RefName.ToUpper).SearchDirAll Then
                CmdAll.Visible = True
                CmdStart.Visible = False
            End If
            Me.Focus()
        Catch
            MsgBox("Invalid Reference Name", MsgBoxStyle.Information, "TCTSIM")
        End Try
    End Sub

    Private Sub TxtValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtValue.TextChanged
        ' NotAccept is set while grid handlers copy the chosen name into the box, so that copy
        ' does not re-filter the rows under the current cell.
        If NotAccept Then Exit Sub
        If PreValue.Length > TxtValue.Text.Length Then Exit Sub
        ' Filtering runs only while CmdOk is visible. Edit mode hides it, so typing the new name
        ' cannot filter away the row being edited.
        If Not _ValueView Is Nothing And CmdOk.Visible = True Then
            RowFilter(TxtValue.Text)
        End If
        CmdOk.Enabled = False
    End Sub

    Private Sub TxtValue_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtValue.KeyDown
        If e.KeyCode = Keys.Down Then
            If DGValues.VisibleRowCount > 0 Then   'there are some filtered rows
                DGValues.Select(0)         'select 1st row
                ' Shift+Space selects the whole first row before focus moves to the grid.
                System.Windows.Forms.SendKeys.Send("+ ")
                DGValues.Focus()
            End If
        ElseIf e.KeyCode = Keys.Enter Then
            If Trim(TxtValue.Text).Length = 0 Then Exit Sub
            'Adding Entry
            If SIMAccess.GetValue(RefName, Trim(TxtValue.Text)) = -1 And SIMobj.Add = True Then
                If MsgBox("Add This Entry To " & RefName & " Master ?", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                    Try
                        SIMAccess.SaveFunction(Saving.SaveType.Add, _Value, Trim(TxtValue.Text), RefName, 0)    'calling Saving module
                        ' Reassigning Source rebinds the grid and resets the view filter to
                        ' FilterIds only, so the typed-text filter is applied again after it.
                        Source = SIMAccess.GetSelectionSource(RefName)
                        RowFilter(TxtValue.Text)
                        DGValues.Focus()
                        If DGValues.VisibleRowCount > -1 Then         'there are some filtered rows
                            DGValues.Select(0)         'select 1st row
                            DGValues.Focus()
                        End If
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                End If
            Else
                ' This is reached with -1 when adding is not allowed; the dialog then stays open.
                If SIMAccess.GetValue(RefName, Trim(TxtValue.Text)) = -1 Then Exit Sub     'No matching data
                _Value = SIMAccess.GetValue(RefName, Trim(TxtValue.Text))
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    Private Sub DGValues_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGValues.CurrentCellChanged
        Try
            'To Get Value 
            Dim intIndex As Integer = _ValueTbl.Columns(_Source.ValueMember).Ordinal
            ' Ordinals come from _ValueTbl and index the view's row (the grid's columns follow its
            ' style), so _ValueView must be a view over that same table, as the Source setter ensures.
            _Value = _ValueView(DGValues.CurrentCell.RowNumber)(intIndex)
            intIndex = _ValueTbl.Columns(_Source.DisplayMember).Ordinal
            NotAccept = True
            TxtValue.Text = _ValueView(DGValues.CurrentCell.RowNumber)(intIndex)
            NotAccept = False
            ' A row taken from the grid can be edited again.
            CmdOk.Enabled = True
        Catch ex As Exception
            ' A null cell or a missing current row ends up here.
            NotAccept = False
            MsgBox("Null Values not allowed")
        End Try
        ' Shift+Space selects the whole current row, so the highlight follows the current cell.
        System.Windows.Forms.SendKeys.Send("+ ")
    End Sub

    Private Sub DGValues_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DGValues.DoubleClick
        ' An empty grid has nothing to accept.
        If DGValues.VisibleRowCount = 0 Then Exit Sub
        Try
            Dim intIndex As Integer = _ValueTbl.Columns(_Source.ValueMember).Ordinal
            _Value = _ValueView(DGValues.CurrentCell.RowNumber)(intIndex)

            intIndex = _ValueTbl.Columns(_Source.DisplayMember).Ordinal
            NotAccept = True
            TxtValue.Text = _ValueView(DGValues.CurrentCell.RowNumber)(intIndex)
            NotAccept = False

            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            NotAccept = False
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub DGValues_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DGValues.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter reuses the double-click accept path.
            DGValues_DoubleClick(sender, New System.EventArgs)
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Mono's DataGrid takes Enter and Escape for itself before its KeyDown is raised, so they are
        ' handed on here.
        If DGValues.ContainsFocus AndAlso (keyData = Keys.Enter OrElse keyData = Keys.Escape) Then
            DGValues_KeyDown(DGValues, New KeyEventArgs(keyData))
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub FrmSelection_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyPreview is on, so Escape closes the dialog from any control.
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub CmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        ' Edit mode disables the grid so _Value, the id that CmdRight saves, cannot change
        ' mid-edit.
        If SIMobj.Edit = True Then
            CmdOk.Visible = False
            CmdRight.Visible = True
            CmdWrong.Visible = True
            DGValues.Enabled = False

        End If
    End Sub

    Private Sub CmdRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdRight.Click
        'Update data
        Try
            ' Saves the typed name against _Value, the id of the row last taken from the grid.
            SIMAccess.SaveFunction(Saving.SaveType.Edit, _Value, Trim(TxtValue.Text), RefName, 0)    'calling Saving module
            'Refresh DataGrid.
            Source = SIMAccess.GetSelectionSource(RefName)
            TxtValue.Text = ""
            SIMAccess.ReBind(RefName)
            DGValues.Focus()
            If DGValues.VisibleRowCount > -1 Then         'there are some filtered rows
                DGValues.Select(0)         'select 1st row
                DGValues.Focus()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        CmdOk.Visible = True
        CmdRight.Visible = False
        CmdWrong.Visible = False
        DGValues.Enabled = True
    End Sub

    Private Sub CmdWrong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdWrong.Click
        CmdOk.Visible = True
        CmdRight.Visible = False
        CmdWrong.Visible = False
        DGValues.Enabled = True
    End Sub

    Private Sub DGValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DGValues.Click
        If DGValues.VisibleRowCount > 0 And SIMobj.Edit = True Then   'there are some filtered rows
            Try
                Dim intIndex As Integer = _ValueTbl.Columns(_Source.ValueMember).Ordinal
                _Value = _ValueView(DGValues.CurrentCell.RowNumber)(intIndex)

                intIndex = _ValueTbl.Columns(_Source.DisplayMember).Ordinal
                NotAccept = True
                TxtValue.Text = _ValueView(DGValues.CurrentCell.RowNumber)(intIndex)
                NotAccept = False
                CmdOk.Enabled = True

            Catch ex As Exception
                NotAccept = False
                MsgBox(ex.Message)
            End Try
        End If

    End Sub

    Private Sub dgvalues_DeletedRow(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGValues.DeletedRow
        ' After a row is deleted, the source is fetched again and the current text filter is
        ' reapplied.
        Source = SIMAccess.GetSelectionSource(RefName)
        RowFilter(TxtValue.Text)
        DGValues.Focus()
        Try
            If DGValues.VisibleRowCount > -1 Then         'there are some filtered rows
                DGValues.Select(0)         'select 1st row
                DGValues.Focus()
            End If
        Catch
        End Try

    End Sub

    Private Sub CmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAll.Click
        ' The mode lives in the SIMHash entry, not on this form, and the current text is not
        ' re-filtered until the next keystroke.
        SIMHash(RefName.ToUpper).SearchDirAll = False
        CmdAll.Visible = False
        CmdStart.Visible = True
    End Sub

    Private Sub CmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdStart.Click
        SIMHash(RefName.ToUpper).SearchDirAll = True
        CmdAll.Visible = True
        CmdStart.Visible = False
    End Sub

    Public Sub FormColorScheme(ByVal Clr As Color)
        Me.BackColor = Clr
        Label1.ForeColor = Color.Black
        Label1.BackColor = Clr
        TxtValue.BackColor = SystemColors.Window
        TxtValue.ForeColor = Color.Black
    End Sub

    Public Sub ButtonColorScheme(ByVal Clr As Color)
        CmdStart.BackColor = Clr
        ' Only the Control system colour gets black text; any other back colour gets white.
        If Clr.ToString = SystemColors.Control.ToString Then
            CmdStart.ForeColor = Color.Black
        Else
            CmdStart.ForeColor = Color.White
        End If
        CmdStart.FlatStyle = FlatStyle.Flat

        CmdOk.BackColor = Clr
        If Clr.ToString = SystemColors.Control.ToString Then
            CmdOk.ForeColor = Color.Black
        Else
            CmdOk.ForeColor = Color.White
        End If
        CmdOk.FlatStyle = FlatStyle.Flat

        CmdAll.BackColor = Clr
        If Clr.ToString = SystemColors.Control.ToString Then
            CmdAll.ForeColor = Color.Black
        Else
            CmdAll.ForeColor = Color.White
        End If
        CmdAll.FlatStyle = FlatStyle.Flat
    End Sub

    Public Sub DGColorScheme(ByVal Clr As Color)
        DGValues.BackColor = Clr
        DGValues.AlternatingBackColor = Color.SeaShell
        DGValues.ForeColor = Color.Black
        DGValues.HeaderBackColor = Clr
        DGValues.HeaderForeColor = Color.White
    End Sub

End Class
