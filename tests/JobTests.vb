Imports Act.UI
Imports Microsoft.Win32

''' <summary>One test a job of the plug-in, run as a user runs it in the host stand-in.</summary>
Public Class JobTests
    Inherits HostTest

    ''' <summary>
    ''' Names the toolbar used by every test here that opens the contact dialog.
    ''' </summary>
    Private Const Contacts As String = "Contact Detail Toolbar"
    ''' <summary>
    ''' Lists the four detail toolbars; the button tests expect each of them to carry exactly one
    ''' plug-in button.
    ''' </summary>
    Private Shared ReadOnly Toolbars() As String = {"Contact Detail Toolbar", "Company Detail Toolbar", "Group Detail Toolbar", "Opportunity Detail Toolbar"}

    ''' <summary>
    ''' Start("DE") selects German, so the German caption of chkSCName proves the language was read.
    ''' The single-plug-in check and the assembly location check together require exactly one loaded
    ''' plug-in, and that it came from the PlugIns folder.
    ''' </summary>
    <Fact> Public Sub Load_FindsThePluginInPlugInsAndReadsTheLanguage()
        Start("DE")
        Assert.IsType(Of Plugin)(Assert.Single(App.PlugIns))
        Assert.Equal(IO.Path.Combine(PlugInsFolder, "LinkToACT.dll"), GetType(Plugin).Assembly.Location)
        WithDialog(Contacts, "link_to_act_contact", Sub(d) Assert.Equal("Inklusive Name", Field(d, "chkSCName")))
    End Sub

    ''' <summary>
    ''' The ini written first sets HLContactCompany to 0, so the unchecked box at the end proves the
    ''' file was read at logon. The .lti file built from LinkPrefix, the "con" tag and an id must be
    ''' gone once Start returns.
    ''' </summary>
    <Fact> Public Sub LogOn_ReadsTheIniRegistersTheLinkAndClearsStaleLinkFiles()
        IO.File.WriteAllText(IO.Path.Combine(PlugInsFolder, "LinkToACT.ini"), "[Config]" & vbCrLf & "HLContactCompany=0" & vbCrLf)
        Dim stale As String = IO.Path.Combine(Temp, LinkPrefix & "con" & EvaId & ".lti")
        IO.File.Create(stale).Close()
        Start()
        Assert.False(IO.File.Exists(stale))
        ' The protocol command must quote both the executable path under Plugins and the %1
        ' argument. The .lta extension must map to the same linktoact class, so links and shortcut
        ' files reach one handler.
        Assert.Equal("""" & Application.StartupPath & "\Plugins\linktoact.exe"" ""%1""", Registry.ClassesRoot.OpenSubKey("linktoact\shell\open\command").GetValue(""))
        Assert.Equal("linktoact", Registry.ClassesRoot.OpenSubKey(".lta").GetValue(""))
        WithDialog(Contacts, "link_to_act_contact", Sub(d) Assert.False(CType(d.Controls("chkHLContactCompany"), CheckBox).Checked))
    End Sub

    <Fact> Public Sub CurrentViewChanged_AddsOneButtonToEachDetailToolbar()
        Start()
        ' A contact is shown first, because the buttons are expected only after the view changes.
        ' Assert.Single then fails on a missing or duplicated button on any of the four toolbars.
        App.UIContactManager.ShowContact(App.ActFramework.Contacts.All(1))
        For Each bar As String In Toolbars
            Dim buttons = App.Explorer.CommandBarCollection(bar).ToolStrip.Items.OfType(Of ToolStripButton).ToList
            Assert.Equal("Link to ACT!", Assert.Single(buttons).Text)
            Assert.NotNull(buttons(0).Image)
        Next
    End Sub

    <Fact> Public Sub Button_OpensTheLinkDialogForTheCurrentContact()
        Start()
        ' With default options the display adds the company in brackets with its trailing period,
        ' while the shortcut name drops that period. For example, "Acme Tools Inc." becomes "Acme
        ' Tools Inc" before "_con" and the id. Without a licence file the NFR label stays hidden.
        WithDialog(Contacts, "link_to_act_contact",
                   Sub(d)
                       Assert.Equal("Link to ACT! 1.04 - (DEMO)", d.Text)
                       Assert.Equal("Display :", Field(d, "lblDisplay"))
                       Assert.Equal("linktoact://con" & AnnaId, Field(d, "txtLink"))
                       Assert.Equal("Anna Adams [Acme Tools Inc.]", Field(d, "txtDisplay"))
                       Assert.Equal("<a href=""linktoact://con" & AnnaId & """>Anna Adams [Acme Tools Inc.]</a>", Field(d, "txtHyperlink"))
                       Assert.Equal("Anna Adams [Acme Tools Inc]_con" & AnnaId & ".lta", Field(d, "txtShortcut"))
                       Assert.False(d.Controls("lblNFR").Visible)
                   End Sub)
    End Sub

    ''' <summary>
    ''' Each checkbox change must update the fields at once. Clearing chkSCName leaves only tag, id
    ''' and extension in the shortcut, and clearing chkHLContactCompany drops the bracketed company
    ''' from the display. The ini must then hold both changes, with SCContactCompany still 1, and
    ''' the shortened shortcut must come back after LogOff and LogOn.
    ''' </summary>
    <Fact> Public Sub Options_RefreshAtOnceAndAreReadBackAtTheNextLogon()
        Start()
        WithDialog(Contacts, "link_to_act_contact",
                   Sub(d)
                       Check(d, "chkSCName", False)
                       Assert.Equal("con" & AnnaId & ".lta", Field(d, "txtShortcut"))
                       Check(d, "chkHLContactCompany", False)
                       Assert.Equal("Anna Adams", Field(d, "txtDisplay"))
                   End Sub)
        Dim ini As String = IO.File.ReadAllText(IO.Path.Combine(PlugInsFolder, "LinkToACT.ini"))
        Assert.Contains("HLContactCompany=0", ini)
        Assert.Contains("SCContactCompany=1", ini)
        Assert.Contains("SCName=0", ini)
        App.LogOff()
        App.LogOn()
        WithDialog(Contacts, "link_to_act_contact", Sub(d) Assert.Equal("con" & AnnaId & ".lta", Field(d, "txtShortcut")))
    End Sub

    ''' <summary>
    ''' Each copy icon is clicked in turn and the clipboard is compared with that icon's own field,
    ''' so an icon cannot pass on text copied by an earlier one.
    ''' </summary>
    <Fact> Public Sub CopyIcons_PutTheTextOnTheClipboard()
        Start()
        WithDialog(Contacts, "link_to_act_contact",
                   Sub(d)
                       For Each name As String In {"txtLink", "txtDisplay", "txtHyperlink"}
                           ClickIcon(d, name)
                           Assert.Equal(Field(d, name), Clipboard.GetText())
                       Next
                   End Sub)
    End Sub

    <Fact> Public Sub ShortcutIcon_SavesAnEmptyFileUnderTheProposedName()
        ' The folder is deleted and recreated so the length check at the end sees only the file
        ' this test saves.
        Dim folder As String = IO.Path.Combine(Temp, "shortcuts")
        If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        IO.Directory.CreateDirectory(folder)
        Dim proposed As String = Nothing
        Start()
        WithDialog(Contacts, "link_to_act_contact",
                   Sub(d)
                       ' WithModal runs the click and then works on the save dialog it opens. The
                       ' file-name combo box is found by its .lta ending, and its proposed name is
                       ' kept for the assertion and replaced by a full path. The Save button is
                       ' found with its mnemonic ampersand removed.
                       WithModal(Sub() ClickIcon(d, "txtShortcut"),
                                 Sub(save)
                                     Dim name As ComboBox = AllControls(save).OfType(Of ComboBox).First(Function(c) c.Text.EndsWith(".lta"))
                                     proposed = name.Text
                                     name.Text = IO.Path.Combine(folder, proposed)
                                     AllControls(save).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
                                 End Sub)
                   End Sub)
        Assert.Equal("Anna Adams [Acme Tools Inc]_con" & AnnaId & ".lta", proposed)
        ' A length of 0 means the shortcut file carries no content, so everything the handler
        ' needs must come from the file name.
        Assert.Equal(0, New IO.FileInfo(IO.Path.Combine(folder, proposed)).Length)
    End Sub

    <Fact> Public Sub Handler_WritesTheLinkFileForALinkOrAShortcut()
        ' Runs without Start. A link, even one with a trailing slash, and a shortcut path must
        ' each make the handler return 0 and leave a LinkPrefix file in Temp named from the tag
        ' and id. For the shortcut, the name before the underscore does not appear in that file
        ' name.
        Assert.Equal(0, RunHandler("linktoact://com0a1b2c3d4e5f46078899aabbccddeeff/"))
        Assert.True(IO.File.Exists(IO.Path.Combine(Temp, LinkPrefix & "com0a1b2c3d4e5f46078899aabbccddeeff.lti")))
        Assert.Equal(0, RunHandler(IO.Path.Combine(Temp, "Anna Adams [Acme Tools Inc]_con" & AnnaId & ".lta")))
        Assert.True(IO.File.Exists(IO.Path.Combine(Temp, LinkPrefix & "con" & AnnaId & ".lti")))
    End Sub

    <Fact> Public Sub OpenedLinkOrShortcut_ShowsTheRecordInTheHost()
        Start()
        ' With the host running, the written link file must be picked up and deleted. WaitFor on
        ' NoLinkFileLeft waits for this before the current contact, and later the current group,
        ' is checked.
        Assert.Equal(0, RunHandler("linktoact://con" & EvaId & "/"))
        Assert.True(WaitFor(AddressOf NoLinkFileLeft))
        Assert.Equal("Eva Ernst", App.ApplicationState.CurrentContact.FullName)
        Assert.Equal(0, RunHandler(IO.Path.Combine(Temp, "Order Team_grp11112222333344445555666677778888.lta")))
        Assert.True(WaitFor(AddressOf NoLinkFileLeft))
        Assert.Equal("Order Team", App.ApplicationState.CurrentGroup.Name)
    End Sub

    <Fact> Public Sub LogOff_RemovesTheButtonsAndStopsPolling()
        Start()
        ' After LogOff no button may remain on any detail toolbar. A link file created afterwards
        ' must still exist after 1200 ms of pumping, which shows nothing consumes it any more.
        App.LogOff()
        For Each bar As String In Toolbars
            Assert.Empty(App.Explorer.CommandBarCollection(bar).ToolStrip.Items.OfType(Of ToolStripButton))
        Next
        Dim file As String = IO.Path.Combine(Temp, LinkPrefix & "con" & EvaId & ".lti")
        IO.File.Create(file).Close()
        Pump(1200)
        Assert.True(IO.File.Exists(file))
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first, yielding each child before its own descendants, so
    ''' controls nested inside containers of the save dialog are found too.
    ''' </summary>
    Private Shared Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function
End Class
