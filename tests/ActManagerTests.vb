Imports Act.UI

''' <summary>ActManager's other public calls, against the host stand-in as the plug-in joins it.</summary>
Public Class ActManagerTests
    Inherits HostTest

    <Fact> Public Sub LooksUpRecordsNamesAndPaths()
        Start()
        Dim AM As New ActManager(App)
        Assert.Equal(IO.Path.GetDirectoryName(SampleDb) & "\Attachments\", AM.GetActPath(enumPath.Attachments))
        ' Host.Start writes Application.StartupPath as the InstallPath value of the install key,
        ' so the two are expected to match.
        Assert.Equal(Application.StartupPath, AM.GetActPath(enumPath.InstallPath))
        Assert.Equal("Contact Detail Toolbar", AM.ActNames(enumNames.ContactDetailToolBar))
        Assert.Equal("", AM.ActNames(enumNames.ContactListToolBar))
        Assert.Equal("Act.UI.IContactDetailView", AM.ActNames(enumNames.ContactDetailView))
        Dim ids As New ArrayList From {New Guid(EvaId), New Guid(BerndId)}
        Assert.Equal(2, AM.GetContactsByID(ids).Count)
        Assert.Equal("Acme <Tools> Inc.", AM.GetCompaniesByID(New ArrayList From {New Guid("0a1b2c3d4e5f46078899aabbccddeeff")})(0).Name)
        Assert.Equal("Sales North", AM.GetGroupsByID(New ArrayList From {New Guid("99990000aaaa4bbb8cccddddeeeeffff")})(0).Name)
        Assert.Equal("Upgrade 2027", AM.GetOpportunitiesByID(New ArrayList From {New Guid("1234567890ab4cde8f01234567890abc")})(0).Name)
        ' Guid.Empty matches no record of sample.db, so no company is expected.
        Assert.Null(AM.GetCompanyByID(Guid.Empty))
    End Sub

    <Fact> Public Sub NullAndEmptyRules()
        Start()
        Dim AM As New ActManager(App)
        ' A value of 0 is not treated as null and comes back unchanged. A space is expected to
        ' count as not empty, so IsEmpty does no trimming.
        Assert.Equal("x", AM.NZ(DBNull.Value, "x"))
        Assert.Equal("x", AM.NZ(Nothing, "x"))
        Assert.Equal(0, AM.NZ(0, "x"))
        Assert.True(AM.IsNull(DBNull.Value))
        Assert.False(AM.IsNull(""))
        Assert.True(AM.IsEmpty(""))
        Assert.True(AM.IsEmpty(Nothing))
        Assert.False(AM.IsEmpty(" "))
    End Sub

    <Fact> Public Sub AddsAnImageButtonThatRunsItsHandler()
        Start()
        Dim AM As New ActManager(App)
        Dim ran As String = Nothing
        AM.AddButton("Group Detail Toolbar", "extra", "Extra", "Extra", AM.GetImageFromRessource("step.ico"), Sub(text) ran = text)
        ToolbarButton("Group Detail Toolbar", "extra").PerformClick()
        Assert.Equal("extra", ran)
        AM.RemoveButton("Group Detail Toolbar", "extra")
        ' After removal, the ToolStrip holds no item of that name, so the lookup gives Nothing.
        Assert.Null(ToolbarButton("Group Detail Toolbar", "extra"))
    End Sub

    <Fact> Public Sub ConnectionStringsVersionAndLog()
        Start()
        Dim AM As New ActManager(App)
        Assert.Equal("Data Source=" & SampleDb & ";Initial Catalog=sample;User Id=" & Environment.UserName & ";Password=;", AM.GetConnectionString())
        Assert.Equal("Provider=sqloledb;Data Source=" & SampleDb & ";Initial Catalog=sample;User Id=" & Environment.UserName & ";Password=;", AM.GetOLEDBConnectionString())
        Assert.Equal("v." & GetType(ActManager).Assembly.GetName.Version.ToString, AM(True))
        AM.Log("logged line")
        Assert.Contains(" : logged line", IO.File.ReadAllText(IO.Path.Combine(PlugInsFolder, "LinkToACT.log")))
    End Sub

    <Fact> Public Sub RefreshCurrentView_ShowsNewRecords()
        Start()
        Dim AM As New ActManager(App)
        Dim records As ListView = App.Controls.OfType(Of ListView).Single
        Dim count As Integer = records.Items.Count
        App.ActFramework.Contacts.All.Add(New Act.Framework.Contacts.Contact With {.ID = Guid.NewGuid, .FullName = "Ida New"})
        ' The flag is set as OnDeactivate would set it, so the refresh is checked with the host
        ' window counted as inactive.
        ActApplication.isAppDeactivated = True
        AM.RefreshCurrentView()
        ' ShowRecords clears the list and adds one row for each record. The contact added to the
        ' framework's list therefore gives exactly one more row.
        Assert.Equal(count + 1, records.Items.Count)
    End Sub
End Class
