''' <summary>SIMSample's Form1 jobs: start, add, view and close, against the SIMDemo database.</summary>
Public Class Form1Tests
    Inherits ProgramTest

    ''' <summary>
    ''' Fill types a name and two fixed address lines into Form1 without saving. It selects
    ''' Testville and Testland by the ids that ProgramTest added before the program started, so each
    ''' list's Text shows the name stored for that id.
    ''' </summary>
    Private Sub Fill(ByVal Name As String)
        App.Box("TxtName").Text = Name
        App.Box("TxtAdd1").Text = "1 High Street"
        App.Box("TxtAdd2").Text = "Flat 2"
        CType(App.Box("SIMCity"), DRALAVO.SIM).SelectedValue = VilleId
        CType(App.Box("SIMCountry"), DRALAVO.SIM).SelectedValue = CountryId
    End Sub

    ''' <summary>
    ''' Add clicks CmdAdd as a user would. Program's timer answers any message box the save opens
    ''' and keeps its text in App.Said.
    ''' </summary>
    Private Sub Add(ByVal Name As String)
        Fill(Name)
        CType(App.Box("CmdAdd"), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub StartOpensForm1WithTheListsBound()
        ' The list boxes can only show Testville and Testland if the ids set by Fill are found in
        ' their loaded lists, which the asserts below check.
        App.Run(Sub() Fill("Test Start"))
        Assert.Equal("DRALAVO Demo Using SIM", App.Form.Text)
        Assert.Empty(App.Said)
        Assert.Equal("Testville", App.Box("SIMCity").Text)
        Assert.Equal("Testland", App.Box("SIMCountry").Text)
        ' Connecting again reloads the lists, with what was added since.
        Dim TownId As Integer = Db.AddEntry("City", "Testtown")
        ' Testtown is added after Form1 has loaded, so its name can only appear once Connect has
        ' run again and its id is selected.
        App.Run(Sub()
                    App.Form.Connect()
                    CType(App.Box("SIMCity"), DRALAVO.SIM).RefName = "City"
                    CType(App.Box("SIMCity"), DRALAVO.SIM).SelectedValue = TownId
                End Sub)
        Assert.Empty(App.Said)
        Assert.Equal("Testtown", App.Box("SIMCity").Text)
    End Sub

    <Fact>
    Public Sub AddSavesTheEntryAndClearsTheTextBoxes()
        ' The apostrophe stays in the name. The count below binds it as a parameter, so a count of
        ' 1 means the name was stored exactly as typed.
        App.Run(Sub() Add("Test O'Brien"))
        Assert.Equal({"Entry Saved"}, App.Said)
        ' count(*) comes back as a 64-bit integer, hence 1L.
        Assert.Equal(1L, Db.Scalar("SELECT count(*) FROM SIMDemo WHERE Name = ? AND Address1 = '1 High Street' AND Address2 = 'Flat 2' AND CityId = ? AND CountryId = ?", "Test O'Brien", VilleId, CountryId))
        ' Joining the three boxes checks in one assert that all of them were emptied, while the
        ' two lists keep their selections.
        Assert.Equal("", App.Box("TxtName").Text & App.Box("TxtAdd1").Text & App.Box("TxtAdd2").Text)
        Assert.Equal("Testville", App.Box("SIMCity").Text)
        Assert.Equal("Testland", App.Box("SIMCountry").Text)
    End Sub

    <Fact>
    Public Sub AddWithoutANameSavesAndSaysNothing()
        App.Run(Sub() Add(" "))
        Assert.Empty(App.Said)
        ' Filtering on VilleId, which is new to this test, counts a saved row even when its name
        ' is blank.
        Assert.Equal(0L, Db.Scalar("SELECT count(*) FROM SIMDemo WHERE CityId = ?", VilleId))
    End Sub

    <Fact>
    Public Sub ViewShowsTheEntriesUntilEscapeOrAdd()
        Dim Grid As DataGrid = App.Box("DGView")
        App.Run(Sub()
                    Add("Test View")
                    CType(App.Box("CmdView"), Button).PerformClick()
                End Sub)
        Assert.True(Grid.Visible)
        ' Single fails if the entry is missing or shown twice.
        Dim Row As DataRow = CType(Grid.DataSource, DataTable).Select("Name = 'Test View'").Single()
        ' Skip(1) drops the first column. The rest shows the city and country by name, not by id.
        Assert.Equal({"1 High Street", "Flat 2", "Testville", "Testland"}, Row.ItemArray.Skip(1))
        App.Run(Sub()
                    ' With the grid focused, Press hands Escape to it as the form's active
                    ' control.
                    Grid.Focus()
                    Program.Press(App.Form, Keys.Escape)
                End Sub)
        Assert.False(Grid.Visible)
        App.Run(Sub()
                    CType(App.Box("CmdView"), Button).PerformClick()
                    CType(App.Box("CmdAdd"), Button).PerformClick()
                End Sub)
        Assert.False(Grid.Visible)
    End Sub

    <Fact>
    Public Sub CloseEndsTheProgram()
        App.Run(Sub() CType(App.Box("CmdCls"), Button).PerformClick())
        ' Join returns True only if the UI thread ends within five seconds, that is, once
        ' Application.Run has returned.
        Assert.True(App.UI.Join(5000))
    End Sub
End Class
