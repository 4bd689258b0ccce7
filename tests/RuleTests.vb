Imports Act.UI

''' <summary>The rules, branches and error paths that the jobs rest on.</summary>
Public Class RuleTests
    Inherits HostTest

    ''' <summary>
    ''' Each record type puts its own tag in the link and the shortcut: com for a company, grp for a
    ''' group, opp for an opportunity. In the company dialog both options for appending a company
    ''' are disabled. Clearing chkSCName there still leaves tag, id and .lta.
    ''' </summary>
    <Fact> Public Sub Links_FollowTheRecordTypeAndStripWhatNamesCannotHold()
        Start()
        WithDialog("Company Detail Toolbar", "link_to_act_company",
                   Sub(d)
                       Assert.Equal("linktoact://com0a1b2c3d4e5f46078899aabbccddeeff", Field(d, "txtLink"))
                       Assert.Equal("<a href=""linktoact://com0a1b2c3d4e5f46078899aabbccddeeff"">Acme Tools Inc.</a>", Field(d, "txtHyperlink"))
                       Assert.Equal("Acme Tools Inc_com0a1b2c3d4e5f46078899aabbccddeeff.lta", Field(d, "txtShortcut"))
                       Assert.False(d.Controls("chkHLContactCompany").Enabled)
                       Assert.False(d.Controls("chkSCContactCompany").Enabled)
                       Check(d, "chkSCName", False)
                       Assert.Equal("com0a1b2c3d4e5f46078899aabbccddeeff.lta", Field(d, "txtShortcut"))
                   End Sub)
        WithDialog("Group Detail Toolbar", "link_to_act_group",
                   Sub(d)
                       ' Setting chkSCName to True keeps the name in the shortcut. The group
                       ' display is the bare group name with no brackets.
                       Check(d, "chkSCName", True)
                       Assert.Equal("Sales North", Field(d, "txtDisplay"))
                       Assert.Equal("Sales North_grp99990000aaaa4bbb8cccddddeeeeffff.lta", Field(d, "txtShortcut"))
                   End Sub)
        WithDialog("Opportunity Detail Toolbar", "link_to_act_opportunity",
                   Sub(d)
                       ' The opportunity id follows "opp" unchanged in both the link and the
                       ' shortcut name.
                       Assert.Equal("linktoact://oppfedcba98765443218fedcba987654321", Field(d, "txtLink"))
                       Assert.Equal("Service contract_oppfedcba98765443218fedcba987654321.lta", Field(d, "txtShortcut"))
                   End Sub)
    End Sub

    ''' <summary>
    ''' For the first contact, clearing chkSCContactCompany keeps the name but drops the bracketed
    ''' company from the shortcut. The contact at index 2 gets no brackets in either display or
    ''' shortcut even with the option set, which matches the rule that the company is appended only
    ''' where one exists.
    ''' </summary>
    <Fact> Public Sub ContactLinks_AppendTheCompanyOnlyWhereThereIsOne()
        Start()
        WithDialog("Contact Detail Toolbar", "link_to_act_contact",
                   Sub(d)
                       Check(d, "chkSCContactCompany", False)
                       Assert.Equal("Anna Adams_con" & AnnaId & ".lta", Field(d, "txtShortcut"))
                   End Sub)
        App.UIContactManager.ShowContact(App.ActFramework.Contacts.All(2))
        WithDialog("Contact Detail Toolbar", "link_to_act_contact",
                   Sub(d)
                       Check(d, "chkSCContactCompany", True)
                       Assert.Equal("Eva Ernst", Field(d, "txtDisplay"))
                       Assert.Equal("Eva Ernst_con" & EvaId & ".lta", Field(d, "txtShortcut"))
                   End Sub)
    End Sub

    ''' <summary>
    ''' German covers the dialog label and the handler messages, while the dialog title is the same
    ''' as in English. The first link uses an id that matches no contact and the second uses
    ''' BerndId, so each run gives exactly one message.
    ''' </summary>
    <Fact> Public Sub German_DialogAndMessagesAreInGerman()
        Start("DE")
        WithDialog("Contact Detail Toolbar", "link_to_act_contact",
                   Sub(d)
                       Assert.Equal("Link to ACT! 1.04 - (DEMO)", d.Text)
                       Assert.Equal("Anzeige :", Field(d, "lblDisplay"))
                   End Sub)
        RunHandler("linktoact://con00000000000000000000000000000001")
        Assert.Equal({"Kontakt existiert nicht in dieser Datenbank."}, PollMessages())
        RunHandler("linktoact://con" & BerndId)
        Assert.Equal({"DEMO Version verlinkt nur Datensätze die mit A, E, I, O oder U beginnen."}, PollMessages())
    End Sub

    <Fact> Public Sub Demo_OpensOnlyRecordsStartingWithAVowel_EachLinkOnItsOwn()
        Start()
        ' Seven links are handled in one batch, and exactly four messages must come back, one per
        ' refused link. The later accepted records still become current, so a refused link does
        ' not stop the ones after it.
        For Each link As String In {"con" & BerndId, "comf0e1d2c3b4a546978877665544332211", "grp99990000aaaa4bbb8cccddddeeeeffff", "oppfedcba98765443218fedcba987654321",
                                    "con" & EvaId, "grp11112222333344445555666677778888", "opp1234567890ab4cde8f01234567890abc"}
            RunHandler("linktoact://" & link)
        Next
        Dim messages As List(Of String) = PollMessages()
        Assert.Equal(4, messages.Count)
        Assert.All(messages, Sub(m) Assert.Equal("DEMO version only links to records which starts with A, E, I, O or U.", m))
        Assert.Equal("Eva Ernst", App.ApplicationState.CurrentContact.FullName)
        Assert.Equal("Order Team", App.ApplicationState.CurrentGroup.Name)
        Assert.Equal("Upgrade 2027", App.ApplicationState.CurrentOpportunity.Name)
    End Sub

    <Fact> Public Sub MissingRecord_GivesAMessageAndTheFileIsDeleted()
        Start()
        ' A missing opportunity gives one English message, and its link file is still deleted, so
        ' a failed lookup leaves nothing to be polled again.
        RunHandler("linktoact://opp00000000000000000000000000000001")
        Assert.Equal({"Opportunity does not exist in this database."}, PollMessages())
        Assert.True(NoLinkFileLeft())
    End Sub

    ''' <summary>
    ''' A file whose id part is not a valid id stays in Temp even after 600 ms more of pumping. A
    ''' file with an unknown tag in front of a valid id is deleted. Neither one changes the current
    ''' contact from Anna Adams.
    ''' </summary>
    <Fact> Public Sub LinkFiles_ThatDoNotParseStayAndUnknownTagsAreDeleted()
        Start()
        Dim bad As String = IO.Path.Combine(Temp, LinkPrefix & "conXYZ.lti")
        Dim unknownTag As String = IO.Path.Combine(Temp, LinkPrefix & "xyz" & EvaId & ".lti")
        IO.File.Create(bad).Close()
        IO.File.Create(unknownTag).Close()
        Assert.True(WaitFor(Function() Not IO.File.Exists(unknownTag)))
        Pump(600)
        Assert.True(IO.File.Exists(bad))
        Assert.Equal("Anna Adams", App.ApplicationState.CurrentContact.FullName)
    End Sub

    <Fact> Public Sub Handler_WritesNothingForAnArgumentWithoutALink()
        ' An id that is too short, or an argument that is neither a link nor a .lta file, makes
        ' the handler return 1. No file matching linktoact_* may be left in Temp afterwards.
        Assert.Equal(1, RunHandler("linktoact://con1234"))
        Assert.Equal(1, RunHandler("/tmp/notes.txt"))
        Assert.Empty(IO.Directory.GetFiles(Temp, "linktoact_*"))
    End Sub

    ''' <summary>
    ''' Text that is not XML, and XML whose regkey is not valid, both keep the DEMO title. App.Close
    ''' between the two runs lets the second Start read the rewritten licence. Only the second case
    ''' must show the NFR label with its text.
    ''' </summary>
    <Fact> Public Sub Licence_MalformedOrNotValid_RunsAsDemoAndShowsAnNfrName()
        Dim licence As String = IO.Path.Combine(PlugInsFolder, "linktoact.lic")
        IO.File.WriteAllText(licence, "not a licence")
        Start()
        WithDialog("Contact Detail Toolbar", "link_to_act_contact", Sub(d) Assert.Equal("Link to ACT! 1.04 - (DEMO)", d.Text))
        App.Close()
        IO.File.WriteAllText(licence, "<license><name1>NFR Partner</name1><name2></name2><name3></name3><regkey>invalid</regkey></license>")
        Start()
        WithDialog("Contact Detail Toolbar", "link_to_act_contact",
                   Sub(d)
                       Assert.Equal("Link to ACT! 1.04 - (DEMO)", d.Text)
                       Assert.True(d.Controls("lblNFR").Visible)
                       Assert.Equal("NFR - License is not for resale", Field(d, "lblNFR"))
                   End Sub)
    End Sub

    ''' <summary>
    ''' Copying the sample database as Sales.db makes LinkToACT_Sales.ini its settings file. Its
    ''' SCName=0 shortens the shortcut at once, a change in the dialog is written back there, and
    ''' the shared LinkToACT.ini must not appear. Other.db has no file of its own, so after
    ''' reopening the shortcut again carries name and company.
    ''' </summary>
    <Fact> Public Sub Ini_OfTheDatabaseIsUsedWhereItExists()
        Dim folder As String = IO.Path.Combine(Temp, "workgroup")
        IO.Directory.CreateDirectory(folder)
        Dim database As String = IO.Path.Combine(folder, "Sales.db")
        IO.File.Copy(SampleDb, database, True)
        Dim salesIni As String = IO.Path.Combine(PlugInsFolder, "LinkToACT_Sales.ini")
        IO.File.WriteAllText(salesIni, "[Config]" & vbCrLf & "SCName=0" & vbCrLf)
        Start(database:=database)
        WithDialog("Contact Detail Toolbar", "link_to_act_contact",
                   Sub(d)
                       Assert.Equal("con" & AnnaId & ".lta", Field(d, "txtShortcut"))
                       Check(d, "chkHLContactCompany", False)
                   End Sub)
        Assert.Contains("HLContactCompany=0", IO.File.ReadAllText(salesIni))
        Assert.False(IO.File.Exists(IO.Path.Combine(PlugInsFolder, "LinkToACT.ini")))
        ' Another database without a file of its own goes back to the shared file.
        IO.File.Copy(SampleDb, IO.Path.Combine(folder, "Other.db"), True)
        App.LogOff()
        App.Open(IO.Path.Combine(folder, "Other.db"))
        App.LogOn()
        WithDialog("Contact Detail Toolbar", "link_to_act_contact", Sub(d) Assert.Equal("Anna Adams [Acme Tools Inc]_con" & AnnaId & ".lta", Field(d, "txtShortcut")))
    End Sub
End Class
