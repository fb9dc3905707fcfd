''' <summary>
''' DRALAVOGrid on a caller's form: a grid bound to Entries (SimName, SimId, Note) whose SimName column
''' looks its value up in the City list.
''' </summary>
Public Class GridTests
    Inherits ProgramTest

    ''' <summary>
    ''' Entries has one row, Testburg with its id BurgId and an empty note. Its three columns match
    ''' the three column styles added in the constructor.
    ''' </summary>
    Private ReadOnly Entries As New DataTable("Entries")
    Private ReadOnly Host As New Form
    ''' <summary>
    ''' RefName "City" is what ProcessCmdKey passes to SIMAccess.SaveFunction when Delete is pressed
    ''' on a row.
    ''' </summary>
    Private ReadOnly Grid As New ProbeGrid With {.RefName = "City", .Dock = DockStyle.Fill}
    ''' <summary>
    ''' The mapping name equals the table's name, so the grid uses this style for Entries.
    ''' </summary>
    Private ReadOnly Style As New DataGridTableStyle With {.MappingName = "Entries"}

    ''' <summary>Shows the colours of the grid's scroll bars.</summary>
    Private Class ProbeGrid
        Inherits DRALAVO.DRALAVOGrid

        ''' <summary>
        ''' HorizScrollBar and VertScrollBar are protected, so only a subclass can read their
        ''' colours.
        ''' </summary>
        Public ReadOnly Property BarColours As Color()
            Get
                Return {HorizScrollBar.BackColor, VertScrollBar.BackColor}
            End Get
        End Property
    End Class

    Public Sub New()
        Entries.Columns.Add("SimName")
        Entries.Columns.Add("SimId", GetType(Integer))
        Entries.Columns.Add("Note")
        Entries.Rows.Add("Testburg", BurgId, "")
        Style.GridColumnStyles.Add(New DataGridTextBoxColumn With {.MappingName = "SimName"})
        ' Width 0 makes SimId a column that CurrentCellChanged skips with Tab. It sits directly
        ' after SimName because Col_KeyUp writes the chosen key at ColumnNumber + 1.
        Style.GridColumnStyles.Add(New DataGridTextBoxColumn With {.MappingName = "SimId", .Width = 0})
        Style.GridColumnStyles.Add(New DataGridTextBoxColumn With {.MappingName = "Note"})
        App.Run(Sub()
                    Host.Controls.Add(Grid)
                    Host.Show()
                    ' Closed with the program, so that no window is left on screen for the next test.
                    AddHandler App.Form.Disposed, Sub() Host.Dispose()
                    ' DataSource must be set first, because the TableDisplayStyle setter exits
                    ' without storing the style while the grid has neither a source nor bindings.
                    Grid.DataSource = Entries
                    Grid.TableDisplayStyle = Style
                End Sub)
    End Sub

    ''' <summary>The City list with its id column first in the table, its name first in the dialog's grid.</summary>
    Private Shared Function IdFirstCity() As DRALAVO.SelectionDefinitions.SelectionDef
        IdFirstCity = DRALAVO.SIMAccess.GetSelectionSource("City")
        ' Copy gives a new table, so moving SimId to ordinal 0 leaves the table that
        ' GetSelectionSource returned untouched.
        IdFirstCity.DataTbl = CType(IdFirstCity.DataTbl, DataTable).Copy()
        IdFirstCity.DataTbl.Columns("SimId").SetOrdinal(0)
    End Function

    ''' <summary>Types a character into the SimName cell of the first row and gives what ValueChanged said.</summary>
    Private Function TypeInto(ByVal Selection As DRALAVO.SelectionDefinitions.SelectionDef, ByVal Character As Char) As Object
        ' Said stays Nothing when ValueChanged is not raised, for example when a dialog is
        ' dismissed.
        Dim Said As Object = Nothing
        AddHandler Grid.ValueChanged, Sub(Column, Value) Said = Value
        App.Run(Sub()
                    ' Selections must be set before typing: it hooks the SimName edit box and
                    ' names it SimName, the key Col_KeyUp looks up.
                    Grid.Selections = {Selection}
                    Grid.CurrentCell = New DataGridCell(0, 0)
                    Program.Type(CType(Style.GridColumnStyles(0), DataGridTextBoxColumn).TextBox, Character)
                End Sub)
        ' Under Mono the lookup is posted with BeginInvoke from KeyPress, so Settle waits until
        ' that has run and no dialog is open.
        App.Settle()
        Return Said
    End Function

    <Fact>
    Public Sub TypingOpensTheFilteredSelectionAndOkFillsTheRow()
        ' The dialog opens holding the typed "T". Narrowing it to "Testv" leaves a single row,
        ' which Down and Enter then choose.
        App.OnDialog = Sub(F)
                           Dim S As DRALAVO.FrmSelection = F
                           Assert.Equal("T", S.TxtValue.Text)
                           S.TxtValue.Focus()
                           S.TxtValue.Text = "Testv"
                           Assert.Equal(1, CType(S.DGValues.DataSource, DataView).Count)
                           Program.Press(S, Keys.Down)
                           Program.Press(S, Keys.Enter)
                       End Sub
        ' On the dialog path, ValueChanged passes the display text.
        Assert.Equal("Testville", TypeInto(IdFirstCity(), "T"c))
        ' The chosen id lands in the hidden SimId column next to the name.
        Assert.Equal({"Testville", VilleId}, {Grid(0, 0), Grid(0, 1)})
    End Sub

    <Fact>
    Public Sub ADismissedSelectionRestoresTheCell()
        ' Escape dismisses the dialog, so ValueChanged never fires and the edit box gets back the
        ' stored Testburg.
        App.OnDialog = Sub(F) Program.Press(F, Keys.Escape)
        Assert.Null(TypeInto(DRALAVO.SIMAccess.GetSelectionSource("City"), "x"c))
        Assert.Equal("Testburg", CType(Style.GridColumnStyles(0), DataGridTextBoxColumn).TextBox.Text)
    End Sub

    <Fact>
    Public Sub DeleteInTheSelectionRemovesTheEntry()
        App.OnDialog = Sub(F)
                           Dim S As DRALAVO.FrmSelection = F
                           S.TxtValue.Text = "Testb"
                           S.DGValues.Focus()
                           Program.Press(S, Keys.Delete)
                           S.Close()
                       End Sub
        ' The typed character only opens the dialog; OnDialog sets its own filter.
        TypeInto(IdFirstCity(), "x"c)
        Assert.Equal(0L, Db.Scalar("SELECT count(*) FROM SIM WHERE SimName = 'Testburg'"))
    End Sub

    <Fact>
    Public Sub ASelectionOfOneRowFillsTheRowDirectly()
        Dim Country As DRALAVO.SelectionDefinitions.SelectionDef = DRALAVO.SIMAccess.GetSelectionSource("Country")
        ' Clone copies only the columns, and ImportRow then adds Testland alone, so the one-row
        ' path fills the row without a dialog.
        Dim One As DataTable = CType(Country.DataTbl, DataTable).Clone()
        One.ImportRow(CType(Country.DataTbl, DataTable).Select("SimName = 'Testland'")(0))
        Country.DataTbl = One
        ' On the one-row path, ValueChanged passes the key, not the name.
        Assert.Equal(CountryId, TypeInto(Country, "x"c))
        App.Run(Sub() Grid.CurrentCell = New DataGridCell(0, 2))
        Assert.Equal({"Testland", CountryId}, {Grid(0, 0), Grid(0, 1)})
    End Sub

    <Fact>
    Public Sub TableDisplayStyleForwardsTheRowEventsOfEachKindOfSource()
        Dim Data As New DataSet
        ' In a DataSet, Entries is reached a second way, as the DataSet's first table, and
        ' DefaultView gives the third, a DataView over it.
        Data.Tables.Add(Entries)
        For Each Source As Object In {Entries, Data, Entries.DefaultView}
            Dim Seen As New List(Of String)
            App.Run(Sub()
                        Dim Other As New DRALAVO.DRALAVOGrid With {.DataSource = Source}
                        AddHandler Other.RowChanged, Sub() Seen.Add("Changed")
                        AddHandler Other.RowDeleting, Sub() Seen.Add("Deleting")
                        AddHandler Other.RowDeleted, Sub() Seen.Add("Deleted")
                        Other.TableDisplayStyle = New DataGridTableStyle With {.MappingName = "Entries"}
                        ' The setter clears TableStyles before adding, so the new style is the
                        ' only one.
                        Assert.Same(Other.TableDisplayStyle, Other.TableStyles.Cast(Of DataGridTableStyle).Single())
                        ' Adding raises RowChanged once; deleting the just-added row raises
                        ' Deleting then Deleted and removes it, so Entries keeps its one row for
                        ' the next source.
                        Entries.Rows.Add("Testtown", 0, "").Delete()
                    End Sub)
            Assert.Equal({"Changed", "Deleting", "Deleted"}, Seen)
        Next
    End Sub

    <Fact>
    Public Sub ColumnOrdinalAndScrollBarColour()
        App.Run(Sub() Grid.ScrollBar_Color = Color.Teal)
        ' SimId is the second column of Entries, ordinal 1.
        Assert.Equal(1, Grid.ColumnOrdinal("SimId"))
        Assert.Equal({Color.Teal, Color.Teal}, Grid.BarColours)
    End Sub

    <Fact>
    Public Sub TabSkipsAColumnOfWidthZeroBothWays()
        ' SendKeys, which moves the grid on, types into the active window: a window manager makes it so.
        App.Run(Sub() Host.Activate())
        ' Each move is start, hidden column, expected end. Going 0 to 1 sends Tab to 2, and going
        ' 2 to 1 sends Shift+Tab to 0.
        For Each Move In {({0, 1, 2}), ({2, 1, 0})}
            App.Run(Sub()
                        ' The first cell sets PrevColumn, which decides the direction of the skip.
                        Grid.CurrentCell = New DataGridCell(0, Move(0))
                        Grid.CurrentCell = New DataGridCell(0, Move(1))
                    End Sub)
            Dim Column As Integer
            ' The keys sent by SendKeys are handled later by the message loop, so the column is
            ' polled up to 50 times, 100 ms apart.
            For Wait = 1 To 50
                App.Run(Sub() Column = Grid.CurrentCell.ColumnNumber)
                If Column = Move(2) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal(Move(2), Column)
        Next
    End Sub
End Class
