' Stand-in for the host's UI SDK (Act.UI) and for the host window itself: the records of the open
' database in a list, the four detail toolbars, and the log on/off events. Not the real host.
Imports Act.Framework.Contacts
Imports Act.Framework.Companies
Imports Act.Framework.Groups
Imports Act.Framework.Opportunities

Namespace UI
    Public Delegate Sub CommandHandler(ByVal command As String)

    Public Interface IPlugin
        Sub OnLoad(ByVal actApp As ActApplication)
        Sub OnUnLoad()
    End Interface

    Public Class ActApplicationState
        Public Property CurrentContact As Contact
        Public Property CurrentCompany As Company
        Public Property CurrentGroup As Group
        Public Property CurrentOpportunity As Opportunity
    End Class

    Public Class ActView
        Private ReadOnly _app As ActApplication
        Friend Sub New(ByVal app As ActApplication)
            _app = app
        End Sub
        Public Sub RefreshView()
            _app.ShowRecords()
        End Sub
    End Class

    ''' <summary>Showing a record makes it the current one of its type.</summary>
    Public MustInherit Class UIManager
        Friend App As ActApplication
    End Class

    Public Class ContactUIManager
        Inherits UIManager
        Public Sub ShowContact(ByVal contact As Contact)
            App.ShowRecord(contact)
        End Sub
    End Class

    Public Class CompanyUIManager
        Inherits UIManager
        Public Sub ShowCompany(ByVal company As Company)
            App.ShowRecord(company)
        End Sub
    End Class

    Public Class GroupUIManager
        Inherits UIManager
        Public Sub ShowGroup(ByVal group As Group)
            App.ShowRecord(group)
        End Sub
    End Class

    Public Class OpportunityUIManager
        Inherits UIManager
        Public Sub ShowOpportunity(ByVal opportunity As Opportunity)
            App.ShowRecord(opportunity)
        End Sub
    End Class

    Public Class ActApplication
        Inherits Form

        Public Shared isAppDeactivated As Boolean
        Public Event AfterLogon As EventHandler
        Public Event BeforeLogoff As EventHandler
        Public Event CurrentViewChanged As EventHandler

        Public ReadOnly Property ActFramework As New Global.Act.Framework.ActFramework
        Public ReadOnly Property ApplicationState As New ActApplicationState
        Public ReadOnly Property Explorer As New Core.Explorer
        Public ReadOnly Property CurrentView As ActView
        Public ReadOnly Property UIContactManager As New ContactUIManager With {.App = Me}
        Public ReadOnly Property UICompanyManager As New CompanyUIManager With {.App = Me}
        Public ReadOnly Property UIGroupManager As New GroupUIManager With {.App = Me}
        Public ReadOnly Property UIOpportunityManager As New OpportunityUIManager With {.App = Me}
        ''' <summary>The plug-ins that LoadPlugIns created.</summary>
        Public ReadOnly Property PlugIns As New List(Of IPlugin)
        Public ReadOnly Property LoggedOn As Boolean

        Private ReadOnly _commands As New Dictionary(Of String, CommandHandler)
        Private ReadOnly _records As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False, .MultiSelect = False}
        Private ReadOnly _current As New Label With {.Dock = DockStyle.Bottom, .Height = 40, .Name = "lblCurrent"}
        Private ReadOnly _logOn As New ToolStripMenuItem("Log on", Nothing, Sub() LogOn())
        Private ReadOnly _logOff As New ToolStripMenuItem("Log off", Nothing, Sub() LogOff())

        Public Sub New()
            CurrentView = New ActView(Me)
            Text = "CRM host stand-in"
            Size = New Size(900, 500)
            KeyPreview = True
            _records.Columns.Add("Type", 100)
            _records.Columns.Add("Name", 250)
            _records.Columns.Add("Company", 200)
            _records.Columns.Add("ID", 300)
            AddHandler _records.SelectedIndexChanged, Sub()
                                                          If _records.SelectedItems.Count = 1 Then ShowRecord(_records.SelectedItems(0).Tag)
                                                      End Sub
            Controls.Add(_records)
            Controls.Add(_current)
            For Each name As String In New String() {"Opportunity Detail Toolbar", "Group Detail Toolbar", "Company Detail Toolbar", "Contact Detail Toolbar"}
                Dim bar As New Core.CommandBar(name, Me)
                Explorer.CommandBarCollection.Add(bar)
                Controls.Add(bar.ToolStrip)
            Next
            Dim menu As New MenuStrip
            menu.Items.Add(New ToolStripMenuItem("File", Nothing, _logOff, _logOn))
            Controls.Add(menu)
            MainMenuStrip = menu
        End Sub

        ''' <summary>
        ''' Opens the database file and makes the first record of each type the current one.
        ''' </summary>
        Public Sub Open(ByVal databaseFile As String)
            ActFramework.Open(databaseFile)
            ApplicationState.CurrentContact = ActFramework.Contacts.All.FirstOrDefault
            ApplicationState.CurrentCompany = ActFramework.Companies.All.FirstOrDefault
            ApplicationState.CurrentGroup = ActFramework.Groups.All.FirstOrDefault
            ApplicationState.CurrentOpportunity = ActFramework.Opportunities.All.FirstOrDefault
            Text = "CRM host stand-in - " & ActFramework.CurrentDatabase
            ShowRecords()
        End Sub

        ''' <summary>
        ''' Loads every assembly in the folder and creates each public class that implements
        ''' IPlugin, calling its OnLoad. Files that are not .NET assemblies are passed over.
        ''' </summary>
        Public Sub LoadPlugIns(ByVal folder As String)
            If Not IO.Directory.Exists(folder) Then Return
            For Each file As String In IO.Directory.GetFiles(folder, "*.dll")
                Dim types() As Type
                Try
                    types = Reflection.Assembly.LoadFrom(file).GetExportedTypes()
                Catch ex As Exception
                    Continue For
                End Try
                For Each t As Type In types
                    If t.IsClass AndAlso Not t.IsAbstract AndAlso GetType(IPlugin).IsAssignableFrom(t) Then
                        Dim plugin As IPlugin = CType(Activator.CreateInstance(t), IPlugin)
                        PlugIns.Add(plugin)
                        plugin.OnLoad(Me)
                    End If
                Next
            Next
        End Sub

        Public Sub LogOn()
            If LoggedOn Then Return
            _LoggedOn = True
            _logOn.Enabled = False
            _logOff.Enabled = True
            RaiseEvent AfterLogon(Me, EventArgs.Empty)
            RaiseEvent CurrentViewChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub LogOff()
            If Not LoggedOn Then Return
            RaiseEvent BeforeLogoff(Me, EventArgs.Empty)
            _LoggedOn = False
            _logOn.Enabled = True
            _logOff.Enabled = False
        End Sub

        Public Sub RegisterCommand(ByVal name As String, ByVal handler As CommandHandler)
            _commands(name) = handler
        End Sub

        Public Sub RevokeCommand(ByVal name As String)
            _commands.Remove(name)
        End Sub

        Friend Sub RunCommand(ByVal name As String)
            Dim handler As CommandHandler = Nothing
            If _commands.TryGetValue(name, handler) Then handler(name)
        End Sub

        ''' <summary>
        ''' Makes the record the current one of its type and raises CurrentViewChanged.
        ''' </summary>
        Friend Sub ShowRecord(ByVal record As Object)
            If TypeOf record Is Contact Then ApplicationState.CurrentContact = CType(record, Contact)
            If TypeOf record Is Company Then ApplicationState.CurrentCompany = CType(record, Company)
            If TypeOf record Is Group Then ApplicationState.CurrentGroup = CType(record, Group)
            If TypeOf record Is Opportunity Then ApplicationState.CurrentOpportunity = CType(record, Opportunity)
            ShowCurrent()
            RaiseEvent CurrentViewChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub ShowRecords()
            _records.Items.Clear()
            For Each c As Contact In ActFramework.Contacts.All
                _records.Items.Add(New ListViewItem(New String() {"Contact", c.FullName, c.Company, c.ID.ToString}) With {.Tag = c})
            Next
            For Each c As Company In ActFramework.Companies.All
                _records.Items.Add(New ListViewItem(New String() {"Company", c.Name, "", c.ID.ToString}) With {.Tag = c})
            Next
            For Each g As Group In ActFramework.Groups.All
                _records.Items.Add(New ListViewItem(New String() {"Group", g.Name, "", g.ID.ToString}) With {.Tag = g})
            Next
            For Each o As Opportunity In ActFramework.Opportunities.All
                _records.Items.Add(New ListViewItem(New String() {"Opportunity", o.Name, "", o.ID.ToString}) With {.Tag = o})
            Next
            ShowCurrent()
        End Sub

        Private Sub ShowCurrent()
            Dim s As ActApplicationState = ApplicationState
            _current.Text = "Current contact: " & If(s.CurrentContact Is Nothing, "-", s.CurrentContact.FullName) &
                "    company: " & If(s.CurrentCompany Is Nothing, "-", s.CurrentCompany.Name) & vbCrLf &
                "Current group: " & If(s.CurrentGroup Is Nothing, "-", s.CurrentGroup.Name) &
                "    opportunity: " & If(s.CurrentOpportunity Is Nothing, "-", s.CurrentOpportunity.Name)
        End Sub

        Protected Overrides Sub OnActivated(ByVal e As EventArgs)
            isAppDeactivated = False
            MyBase.OnActivated(e)
        End Sub

        Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
            isAppDeactivated = True
            MyBase.OnDeactivate(e)
        End Sub

        ''' <summary>
        ''' Ctrl+F5 refreshes the view. Mono's SendKeys sends F5's key code, 116, as the character
        ''' "t", so a plug-in's SendKeys "^{F5}" arrives as Ctrl+T; that refreshes too.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If e.KeyData = (Keys.Control Or Keys.F5) OrElse e.KeyData = (Keys.Control Or Keys.T) Then CurrentView.RefreshView()
            MyBase.OnKeyDown(e)
        End Sub

        ''' <summary>Closing logs off first, then unloads the plug-ins.</summary>
        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            LogOff()
            For Each plugin As IPlugin In PlugIns
                plugin.OnUnLoad()
            Next
            MyBase.OnFormClosing(e)
        End Sub
    End Class
End Namespace
