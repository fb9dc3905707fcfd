''' <summary>
''' The SIM lookup box and its FrmSelection dialog as Form1 joins them: typing into the City box opens
''' the dialog, whose steps each test gives as App.OnDialog.
''' </summary>
Public Class SIMTests
    Inherits ProgramTest

    Private ReadOnly Property City As DRALAVO.SIM
        Get
            Return App.Box("SIMCity")
        End Get
    End Property

    ''' <summary>The names that the dialog's grid lists, in order of name.</summary>
    Private Shared Function Listed(ByVal S As DRALAVO.FrmSelection) As String()
        ' The last visible row is left out, since the grid keeps an empty new row at the end. For
        ' example, 3 visible rows read indexes 0 and 1. Names are sorted so that tests do not
        ' depend on the grid's own row order.
        Return Enumerable.Range(0, S.DGValues.VisibleRowCount - 1).Select(Function(I) CStr(S.DGValues(I, 0))).OrderBy(Function(N) N).ToArray()
    End Function

    Private Shared Sub ClickRow(ByVal S As DRALAVO.FrmSelection, ByVal Row As Integer, Optional ByVal Handler As String = "OnClick")
        ' The current cell is set first so that the handler raised next acts on this row.
        S.DGValues.CurrentCell = New DataGridCell(Row, 0)
        Program.Click(S.DGValues, Handler)
    End Sub

    ''' <summary>
    ''' OnDialog has to be set before Run, because setting the text opens the dialog while Run is
    ''' still going; the steps then act on the open dialog.
    ''' </summary>
    Private Sub Type(ByVal Text As String, ByVal Steps As Action(Of DRALAVO.FrmSelection))
        App.OnDialog = Sub(F) Steps(F)
        App.Run(Sub() City.Text = Text)
    End Sub

    Private Function Names(ByVal Pattern As String) As Object
        ' The names come back joined by commas in sorted order, as in "Testburg,Testville", so one
        ' string comparison checks the whole matching set.
        Return Db.Scalar("SELECT group_concat(SimName ORDER BY SimName) FROM SIM JOIN SIMRef USING (RefId) WHERE RefName = 'City' AND SimName LIKE ?", Pattern)
    End Function

    <Fact>
    Public Sub PickPutsTheCityIntoTheBoxAndAddSavesIt()
        Dim Changed As Integer
        ' This counts item changes so the test can check that one pick raises exactly one change.
        AddHandler City.ItemChanged, Sub() Changed += 1
        Type("Test", Sub(S)
                         Assert.Equal("City - Selection", S.Text)
                         Assert.Equal("Test", S.TxtValue.Text)
                         Assert.Equal(City.ColorScheme, S.BackColor)
                         Assert.Equal(City.BtnColorScheme, S.CmdOk.BackColor)
                         Assert.Equal(City.GridColorScheme, S.DGValues.BackColor)
                         ' Before any narrowing, "Test" lists both seeded cities.
                         Assert.Equal({"Testburg", "Testville"}, Listed(S))
                         S.TxtValue.Focus()
                         S.TxtValue.Text = "Testv"
                         Assert.Equal("Testv", S.TxtValue.Text)
                         Assert.Equal({"Testville"}, Listed(S))
                         ' Down moves to the first listed row and Enter takes it, so the only row,
                         ' Testville, is picked.
                         Program.Press(S, Keys.Down)
                         Program.Press(S, Keys.Enter)
                     End Sub)
        Assert.Equal("Testville", City.Text)
        Assert.Equal(1, Changed)
        App.Run(Sub()
                    App.Box("TxtName").Text = "Test Pick"
                    ' A country is set as well before CmdAdd, and the saved record is then checked
                    ' for the picked city's id.
                    CType(App.Box("SIMCountry"), DRALAVO.SIM).SelectedValue = CountryId
                    CType(App.Box("CmdAdd"), Button).PerformClick()
                End Sub)
        Assert.Equal(VilleId, Db.Scalar("SELECT CityId FROM SIMDemo WHERE Name = 'Test Pick'"))
    End Sub

    <Fact>
    Public Sub EnterOnANameOrADoubleClickPicksIt()
        ' Spaces around a typed name are left out.
        Type(" Testburg", Sub(S) Program.Press(S, Keys.Enter))
        ' The leading space was dropped, so Enter matched Testburg exactly.
        Assert.Equal(BurgId, City.SelectedValue)
        Type("Testv", Sub(S) ClickRow(S, 0, "OnDoubleClick"))
        Assert.Equal(VilleId, City.SelectedValue)
    End Sub

    <Fact>
    Public Sub EscapeLeavesTheBoxAsBefore()
        ' A city is chosen first, so there is an earlier value for Escape to keep.
        App.Run(Sub() City.SelectedValue = VilleId)
        Dim Changed As Integer
        AddHandler City.ItemChanged, Sub() Changed += 1
        ' "Testvillex" matches nothing, and Escape closes the dialog without changing the box.
        Type("Testvillex", Sub(S) Program.Press(S, Keys.Escape))
        Assert.Equal("Testville", City.Text)
        Assert.Equal(0, Changed)
    End Sub

    <Fact>
    Public Sub SearchModeSwitchesBetweenAnywhereAndFromTheStart()
        Type("ville", Sub(S)
                          ' At first, "ville" lists nothing, because no city starts with it.
                          Assert.Empty(Listed(S))
                          ' After CmdStart, text from the middle of a name matches: "vill" finds
                          ' Testville.
                          CType(S.Controls("CmdStart"), Button).PerformClick()
                          S.TxtValue.Text = "vill"
                          Assert.Equal({"Testville"}, Listed(S))
                          ' After CmdAll, only the start of a name matches again, so "ville" lists
                          ' nothing.
                          CType(S.Controls("CmdAll"), Button).PerformClick()
                          S.TxtValue.Text = "ville"
                          Assert.Empty(Listed(S))
                          ' A cleared box lists the whole list again.
                          S.TxtValue.Text = ""
                          Assert.Contains("Testville", Listed(S))
                          S.Close()
                      End Sub)
        ' No message was shown at any point while switching modes.
        Assert.Empty(App.Said)
    End Sub

    <Fact>
    Public Sub FilterIdsLimitTheList()
        ' The filter holds one id as text, so only that entry can be listed.
        City.FilterIds = CStr(BurgId)
        Type("Test", Sub(S)
                         Assert.Equal({"Testburg"}, Listed(S))
                         S.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub EnterOnANewNameAsksAndAddsItAsTyped()
        ' Yes answers the question asked before a new name is added.
        App.Reply = DialogResult.Yes
        ' The apostrophe checks that the name is stored exactly as typed.
        Type("Test O'Brien", Sub(S)
                                 Program.Press(S, Keys.Enter)
                                 Assert.Contains("Test O'Brien", Listed(S))
                                 S.Close()
                             End Sub)
        Assert.Equal({"Add This Entry To City Master ?"}, App.Said)
        Assert.Equal("Test O'Brien", Names("Test O%"))
        ' A name added since the list was read is already in the database.
        Db.AddEntry("City", "Testtown")
        Type("Testtown", Sub(S)
                             Program.Press(S, Keys.Enter)
                             S.Close()
                         End Sub)
        Assert.Equal("Already Exists..", App.Said.Last())
        ' The second Enter adds no copy; the name is still stored once.
        Assert.Equal(1L, Db.Scalar("SELECT count(*) FROM SIM WHERE SimName = 'Testtown'"))
    End Sub

    <Fact>
    Public Sub EditSavesTheNewNameUnlessWrongOrTaken()
        Type("Testv", Sub(S)
                          ' CmdOk starts editing the clicked row, CmdWrong drops the edit and
                          ' CmdRight saves it.
                          ClickRow(S, 0)
                          S.CmdOk.PerformClick()
                          S.TxtValue.Text = "Testvale"
                          S.CmdWrong.PerformClick()
                          ' After CmdWrong, the stored names are unchanged.
                          Assert.Equal("Testburg,Testville", Names("Test%"))
                          ClickRow(S, 0)
                          S.CmdOk.PerformClick()
                          S.TxtValue.Text = "Testvale"
                          S.CmdRight.PerformClick()
                          Assert.Equal("Testburg,Testvale", Names("Test%"))
                          S.Close()
                      End Sub)
        Type("Testb", Sub(S)
                          ClickRow(S, 0)
                          S.CmdOk.PerformClick()
                          S.TxtValue.Text = "Testvale"
                          ' Renaming Testburg to the taken name Testvale is refused with "Already
                          ' Exists..", and both names stay as they were.
                          S.CmdRight.PerformClick()
                          S.Close()
                      End Sub)
        Assert.Equal({"Already Exists.."}, App.Said)
        Assert.Equal("Testburg,Testvale", Names("Test%"))
        ' A row taken with the keys can be edited too.
        Dim Picked As String = Nothing
        Type("Test", Sub(S)
                         ' The first Down takes row 0 and the second takes row 1. The text box
                         ' then shows that row's name, which is kept for the later check.
                         Program.Press(S, Keys.Down)
                         Program.Press(S, Keys.Down)
                         Picked = S.TxtValue.Text
                         S.CmdOk.PerformClick()
                         S.TxtValue.Text = Picked & "2"
                         S.CmdRight.PerformClick()
                         S.Close()
                     End Sub)
        ' The pattern Picked & "%" finds only the renamed entry.
        Assert.Equal(Picked & "2", Names(Picked & "%"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSelectedEntry()
        Type("Testb", Sub(S)
                          ' Down selects Testburg, the only listed row, and Delete removes it from
                          ' the list and the database.
                          Program.Press(S, Keys.Down)
                          Program.Press(S, Keys.Delete)
                          Assert.Empty(Listed(S))
                          ' Only the new row is left: nothing more to delete.
                          Program.Press(S, Keys.Delete)
                          Program.Press(S, Keys.Escape)
                      End Sub)
        ' Only Testville is left of the seeded test cities.
        Assert.Equal("Testville", Names("Test%"))
    End Sub

    <Fact>
    Public Sub GetFSIMSourceGivesTheEntriesThatMatchAPattern()
        Dim Found As DataTable = Nothing
        ' This is called inside Run, like the other calls into the program. "Test%ille" matches
        ' Testville but not Testburg.
        App.Run(Sub() Found = DRALAVO.SIMAccess.GetFSIMSource("City", "Test%ille"))
        Assert.Equal({"Testville"}, Found.Rows.Cast(Of DataRow).Select(Function(R) R("SimName")))
    End Sub
End Class
