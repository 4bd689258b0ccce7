' Wraps the host application object handed to the plugin, which is the Act framework in plain use
' here. It reads the install language from the registry, resolves workgroup folders, loads records
' by Guid, finds toolbars by localized caption, and adds or removes toolbar buttons while tracking
' them in one list. It also builds database connection strings by reading a private field of the
' session manager through reflection. ActManager creates its Config during field initialization
' and passes itself in. Config later reaches the current database through ActManager.AppFramework,
' so ReadConfig only picks a per-database INI file once the framework is usable.
Imports Act.UI

Public Enum enumActElementType
    Notes
    Histories
    Activities
    Opportunities
    Contacts
    Groups
    Companies
    SecondaryContacts
    Documents
End Enum

Public Class ActManager
    ''' <summary>
    ''' Declared WithEvents so that Handles clauses in this class can subscribe to the host
    ''' application's events.
    ''' </summary>
    Private WithEvents _App As ActApplication
    Public _lg As enumActVersion
    ''' <summary>
    ''' Log appends to this file in the PlugIns folder under the host executable's startup
    ''' directory.
    ''' </summary>
    Private _LogFileName As String = Application.StartupPath & "\PlugIns\LinkToACT.log"
    ''' <summary>
    ''' Built during field initialization, before the constructor body runs. Config only stores the
    ''' reference here and touches AppFramework later, in ReadConfig.
    ''' </summary>
    Public Config As New Config(Me, Application.StartupPath & "\PlugIns\LinkToACT.ini")
    Public IsLicensed As Boolean = False
    Private InitMenuOK As Boolean = False
    Public ActVersion As Integer

    ''' <summary>
    ''' Created with the license file path in the same PlugIns folder.
    ''' </summary>
    Public gLicenser As New Licenser(58, Application.StartupPath & "\PlugIns\linktoact.lic")

    ''' <summary>
    ''' Holds the buttons added by AddButton and any button ButtonExists finds on a toolbar.
    ''' RemoveButton takes entries out again.
    ''' </summary>
    Public PluginCommandBarControls As New ArrayList

    Public Sub New(ByVal App As ActApplication)
        _App = App
        Try
            ' Late binding through CObj reads Productversion by name at run time. Val keeps only
            ' the leading number: "12.0.409" gives 12.0, which is stored as 12. Any failure leaves
            ' ActVersion at 0.
            ActVersion = Val(CObj(App).Productversion)
        Catch ex As Exception

        End Try
        Dim RK As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Act\Install")
        ' NZ turns a missing value into "". Trim and ToUpper make " de" match DE. Every code other
        ' than DE, NL or FR, including a missing one, falls through to US.
        Dim l As String = CStr(NZ(RK.GetValue("Language"), "")).Trim.ToUpper
        If l = "DE" Then
            _lg = enumActVersion.German
        ElseIf l = "NL" Then
            _lg = enumActVersion.Dutch
        ElseIf l = "FR" Then
            _lg = enumActVersion.French
        Else
            _lg = enumActVersion.US
        End If
        RK.Close()
    End Sub

    Public ReadOnly Property GetLanguage() As enumActVersion
        Get
            Return _lg
        End Get
    End Property

    Public ReadOnly Property App() As ActApplication
        Get
            Return _App
        End Get
    End Property

    Public ReadOnly Property AppFramework() As Act.Framework.ActFramework
        Get
            Return _App.ActFramework
        End Get
    End Property

    Public ReadOnly Property AppState() As ActApplicationState
        Get
            Return _App.ApplicationState
        End Get
    End Property

    Default Public ReadOnly Property Version(ByVal WithPrefix As Boolean) As String
        Get
            Dim CurVersion As System.Version = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version
            If WithPrefix Then
                Return "v." & CurVersion.ToString
            Else
                Return CurVersion.ToString
            End If
        End Get
    End Property

    ''' <summary>
    ''' Every folder except InstallPath is built from the workgroup path with a trailing backslash.
    ''' For example, C:\Db-files with Reports gives C:\Db-files\Reports\. InstallPath comes straight
    ''' from the registry with nothing appended. Any enum value not listed returns Nothing, the
    ''' default for a String function.
    ''' </summary>
    Public Function GetActPath(ByVal PathType As enumPath) As String
        Dim _path As String = _App.ActFramework.SupplementalFileManager.Workgroup.Path
        Select Case PathType
            Case enumPath.Attachments : Return _path & "\Attachments\"
            Case enumPath.Backup : Return _path & "\Backup\"
            Case enumPath.Layouts : Return _path & "\Layouts\"
            Case enumPath.PAD : Return _path & "\"
            Case enumPath.Queries : Return _path & "\Queries\"
            Case enumPath.Reports : Return _path & "\Reports\"
            Case enumPath.Templates : Return _path & "\Templates\"
            Case enumPath.InstallPath
                Dim RK As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Act\Install")
                _path = RK.GetValue("InstallPath")
                RK.Close()
                Return _path
        End Select
    End Function

    Public Sub Log(ByVal Message As String)
        Try
            ' The file is opened in append mode and closed for each message, so entries are
            ' written out at once. Any I/O error is swallowed, so logging never interrupts the
            ' caller.
            Dim sw As New System.IO.StreamWriter(_LogFileName, True, System.Text.Encoding.UTF8)
            sw.WriteLine(Now.ToString & " : " & Message)
            sw.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Treats both Nothing and DBNull as missing and returns ReplaceValue for either. Any other
    ''' value, including "", is returned as is.
    ''' </summary>
    Public Function NZ(ByVal Value As Object, ByVal ReplaceValue As Object) As Object
        If Value Is Nothing Then Return ReplaceValue
        If Value.GetType Is GetType(DBNull) Then
            Return ReplaceValue
        Else
            Return Value
        End If
    End Function
    Public Function IsNull(ByVal Value As Object) As Boolean
        ' True only for DBNull.Value.
        If Value.GetType Is GetType(DBNull) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Empty means Nothing, DBNull or a zero-length string. A string of spaces counts as not empty.
    ''' </summary>
    Public Function IsEmpty(ByVal Value As Object) As Boolean
        If Value Is Nothing Then Return True
        If Value.GetType Is GetType(DBNull) Then Return True
        If Value.GetType Is GetType(String) Then
            If Value = "" Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' For toolbar values, the code lists every known caption across language editions and returns
    ''' the one actually present in the running UI. This lets one enum value work in any edition. If
    ''' none is present it returns "". View values return fixed interface type names. Enum values
    ''' not listed return Nothing.
    ''' </summary>
    Public ReadOnly Property ActNames(ByVal Names As enumNames) As String
        Get
            Dim AL As New ArrayList
            Select Case Names
                Case enumNames.ContactDetailToolBar
                    AL.Add("Symboll. Kontaktdetail") 'German
                    AL.Add("Kontaktdetail-Symb.") 'German
                    AL.Add("Symbolleiste Kontaktdetail") ' German(de.at)
                    AL.Add("Contact Detail Toolbar") 'US
                    AL.Add("Balk Contactpersonen") 'Dutch
                    AL.Add("Knoppenbalk Contactpersonen") 'Dutch
                    AL.Add("Barre d'outils Détails du contact") 'French
                    AL.Add("Barra de herramientas de detalle del contacto") 'Spanish
                    Return GetCommandBar(AL)
                Case enumNames.GroupDetailToolBar
                    AL.Add("Gruppendetail Symbolleiste") 'German
                    AL.Add("Group Detail Toolbar") 'US
                    AL.Add("Barra de herramientas Detalles del grupo") 'Spanish
                    AL.Add("Barre d'outils Détails du groupe") 'French
                    Return GetCommandBar(AL)
                Case enumNames.CompanyDetailToolBar
                    AL.Add("Firmendetails - Symbolleiste") 'German
                    AL.Add("Firmenlistedetail Symbolleiste") 'German
                    AL.Add("Company Detail Toolbar") 'US
                    AL.Add("Barra de herramientas Detalles de empresa") 'Spanish
                    AL.Add("Barre d'outils détails de la Société") 'French
                    Return GetCommandBar(AL)
                Case enumNames.ContactListToolBar
                    AL.Add("Symbolleiste Kontaktliste") 'German
                    AL.Add("Contact List Toolbar") 'US
                    AL.Add("Barra de herramientas de lista de contactos") 'Spanish
                    AL.Add("Barre d'outils de liste des contacts") ' French
                    Return GetCommandBar(AL)
                Case enumNames.GroupListToolBar
                    AL.Add("Gruppenliste Symbolleiste") 'German
                    AL.Add("Group List Toolbar") 'US
                    AL.Add("Barre d'outils liste des groupes") ' French
                    Return GetCommandBar(AL)
                Case enumNames.CompanyListToolBar
                    AL.Add("Firmenliste - Symbolleiste") 'German
                    AL.Add("Firmenliste Toolbar") 'German
                    AL.Add("Company List Toolbar") 'US
                    AL.Add("Knoppenbalk Bedrijvenlijst") 'Dutch
                    AL.Add("Barra de herramientas Lista de empresas") 'Spanish
                    AL.Add("Barre d'outils liste des Sociétés") ' French
                    Return GetCommandBar(AL)
                Case enumNames.OpportunityToolBar
                    AL.Add("Symboll. Verk.chance") 'German
                    AL.Add("Verk.chancen-Symb.") 'German
                    AL.Add("Symbol. pot. Aufträge") 'German
                    AL.Add("Opportunity List Toolbar") 'US
                    AL.Add("Barra de herramientas Lista de oportunidades") ' Spanish
                    AL.Add("Outils Liste d'opportunités") ' French
                    Return GetCommandBar(AL)
                Case enumNames.OpportunityDetailToolBar
                    AL.Add("Opportunity Detail Toolbar") 'US
                    AL.Add("Symbolleiste ""Verkaufschancendetails""") 'German
                    AL.Add("Barre d'outils des détails des opportunités") ' French
                    Return GetCommandBar(AL)
                Case enumNames.TaskToolBar
                    AL.Add("Symbol. Aufgabenliste") 'German
                    AL.Add("Barre d'outils liste des tâches") ' French
                    Return GetCommandBar(AL)
                Case enumNames.CompanyDetailView : Return "Act.UI.ICompanyDetailView"
                Case enumNames.CompanyListView : Return "Act.UI.ICompanyListView"
                Case enumNames.ContactDetailView : Return "Act.UI.IContactDetailView"
                Case enumNames.ContactListView : Return "Act.UI.IContactListView"
                Case enumNames.GroupDetailView : Return "Act.UI.IGroupDetailView"
                Case enumNames.GroupListView : Return "Act.UI.IGroupListView"
                Case enumNames.CalendarView : Return "Act.UI.ICalendarView"
                Case enumNames.OpportunityView : Return "Act.UI.IOpportunityView"
                Case enumNames.TaskView : Return "Act.UI.ITaskView"
            End Select
        End Get
    End Property
    Private Function GetCommandBar(ByVal CommandBarNames As ArrayList) As String
        ' Returns the first bar in collection order whose name is in the list. ArrayList.Contains
        ' compares with String.Equals, so the match is exact and case-sensitive.
        For Each CB As Act.UI.Core.CommandBar In App.Explorer.CommandBarCollection
            If CommandBarNames.Contains(CB.Name) Then
                Return CB.Name
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Copies the entries into a Guid array. Each entry must unbox to Guid, or the assignment
    ''' throws. An empty list yields a zero-length array, because IDs(-1) declares no elements.
    ''' Unlike the single-record helpers, errors are not caught here.
    ''' </summary>
    Public Function GetContactsByID(ByVal ContactIDs As ArrayList) As Act.Framework.Contacts.ContactList
        Dim i As Integer
        Dim IDs(ContactIDs.Count - 1) As Guid
        For i = 0 To ContactIDs.Count - 1
            IDs(i) = ContactIDs(i)
        Next
        Return AppFramework.Contacts.GetContactsByID(Nothing, IDs)
    End Function
    Public Function GetContactByID(ByVal ContactID As Guid) As Act.Framework.Contacts.Contact
        ' A one-element array reuses the list API. Any exception, including reading Item(0) of an
        ' empty result for an unknown ID, returns Nothing.
        Dim IDs(0) As Guid
        IDs(0) = ContactID
        Try
            Return AppFramework.Contacts.GetContactsByID(Nothing, IDs).Item(0)
        Catch
            Return Nothing
        End Try
    End Function

    Public Function GetGroupsByID(ByVal GroupIDs As ArrayList) As Act.Framework.Groups.GroupList
        Dim i As Integer
        ' Same conversion as GetContactsByID, applied to group IDs.
        Dim IDs(GroupIDs.Count - 1) As Guid
        For i = 0 To GroupIDs.Count - 1
            IDs(i) = GroupIDs(i)
        Next
        Return AppFramework.Groups.GetGroupsByID(Nothing, IDs)
    End Function
    Public Function GetGroupByID(ByVal GroupID As Guid) As Act.Framework.Groups.Group
        Dim IDs(0) As Guid
        IDs(0) = GroupID
        Try
            Return AppFramework.Groups.GetGroupsByID(Nothing, IDs).Item(0)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same conversion as GetContactsByID, applied to company IDs.
    ''' </summary>
    Public Function GetCompaniesByID(ByVal CompanyIDs As ArrayList) As Act.Framework.Companies.CompanyList
        Dim i As Integer
        Dim IDs(CompanyIDs.Count - 1) As Guid
        For i = 0 To CompanyIDs.Count - 1
            IDs(i) = CompanyIDs(i)
        Next
        Return AppFramework.Companies.GetCompaniesByID(Nothing, IDs)
    End Function
    Public Function GetCompanyByID(ByVal CompanyID As Guid) As Act.Framework.Companies.Company
        Dim IDs(0) As Guid
        IDs(0) = CompanyID
        Try
            Return AppFramework.Companies.GetCompaniesByID(Nothing, IDs).Item(0)
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The opportunity API takes the ID array as its first argument and Nothing second, the reverse
    ''' of the contact, group and company calls.
    ''' </summary>
    Public Function GetOpportunitiesByID(ByVal OpportunityIDs As ArrayList) As Act.Framework.Opportunities.OpportunityList
        Dim i As Integer
        Dim IDs(OpportunityIDs.Count - 1) As Guid
        For i = 0 To OpportunityIDs.Count - 1
            IDs(i) = OpportunityIDs(i)
        Next
        Return AppFramework.Opportunities.GetOpportunities(IDs, Nothing)
    End Function
    Public Function GetOpportunityByID(ByVal OpportunityID As Guid) As Act.Framework.Opportunities.Opportunity
        Dim IDs(0) As Guid
        IDs(0) = OpportunityID
        Try
            Return AppFramework.Opportunities.GetOpportunities(IDs, Nothing).Item(0)
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Tries three ways in order. First it clicks the refresh menu command found by its URN. If no
    ''' such command exists and the application is deactivated, it calls the view's own RefreshView.
    ''' Otherwise it sends Ctrl+F5 as keystrokes, which reach whatever window is active, which is
    ''' why that path is used only while the application is active. All errors are swallowed.
    ''' </summary>
    Public Sub RefreshCurrentView()
        Try
            Dim F As Act.UI.Core.CommandBarControl = GetUICommandItem("act-ui://com.act/application/menu/view/refresh")
            If Not F Is Nothing Then
                Log("------------ RefreshView URN")
                ' DNBBaseItem is reached late-bound through CObj, and RaiseClick runs the command
                ' as if the user had clicked it.
                CObj(F).DNBBaseItem.RaiseClick()
            Else
                If Act.UI.ActApplication.isAppDeactivated Then
                    Log("------------ Refresh SDK")
                    _App.CurrentView.RefreshView()
                Else
                    Log("------------ Refresh F5")
                    ' The parentheses group the keys, and ^ is Ctrl, so this sends Ctrl+F5 and
                    ' waits until it is processed.
                    SendKeys.SendWait("(^{F5})")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Depth-first search over every command bar and, through the array overload, every nested
    ''' submenu. The first control whose Command equals the URN exactly wins, and the result is
    ''' Nothing if none matches.
    ''' </summary>
    Private Function GetUICommandItem(ByVal URN As String) As Act.UI.Core.CommandBarControl
        For Each CB As Act.UI.Core.CommandBar In App.Explorer.CommandBarCollection
            For Each AC As Act.UI.Core.CommandBarControl In CB.ControlCollection
                If AC.Command = URN Then Return AC
                If AC.SubItems.GetLength(0) > 0 Then
                    Dim _AC As Act.UI.Core.CommandBarControl = GetUICommandItem(AC.SubItems, URN)
                    If Not _AC Is Nothing Then Return _AC
                End If
            Next
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Recursive half of the search, applied to a control's SubItems array at any depth.
    ''' </summary>
    Private Function GetUICommandItem(ByVal ACs() As Act.UI.Core.CommandBarControl, ByVal URN As String) As Act.UI.Core.CommandBarControl
        For Each AC As Act.UI.Core.CommandBarControl In ACs
            If AC.Command = URN Then Return AC
            If AC.SubItems.GetLength(0) > 0 Then
                Dim _AC As Act.UI.Core.CommandBarControl = GetUICommandItem(AC.SubItems, URN)
                If Not _AC Is Nothing Then Return _AC
            End If
        Next
        Return Nothing
    End Function
#Region "Setup Buttons"
    ''' <summary>
    ''' Any existing button with the same UniqueName is removed first, so calling this twice
    ''' replaces the button rather than duplicating it. The same UniqueName is given to the button
    ''' and to RegisterCommand, which links the button to ButtonClick. Any exception is swallowed,
    ''' for example when the toolbar name is not in the collection.
    ''' </summary>
    Public Sub AddButton(ByVal ToolBar As String, ByVal UniqueName As String, ByVal Caption As String, ByVal ToolTip As String, ByVal Icon As System.Drawing.Icon, ByVal ButtonClick As Act.UI.CommandHandler)
        Try
            If Me.ButtonExists(ToolBar, UniqueName) Then Me.RemoveButton(ToolBar, UniqueName)
            Dim newButton As New Act.UI.Core.CommandBarButton(Caption, ToolTip, Nothing, UniqueName, Icon)
            newButton.DisplayStyle = Act.UI.Core.CommandBarControl.ItemDisplayStyle.ImageAndText
            _App.RegisterCommand(UniqueName, ButtonClick)
            _App.Explorer.CommandBarCollection(ToolBar).ControlCollection.Add(newButton)
            PluginCommandBarControls.Add(newButton)
        Catch ex As Exception
        End Try
    End Sub
    Public Sub AddButton(ByVal ToolBar As String, ByVal UniqueName As String, ByVal Caption As String, ByVal ToolTip As String, ByVal Image As System.Drawing.Image, ByVal ButtonClick As Act.UI.CommandHandler)
        Try
            If Me.ButtonExists(ToolBar, UniqueName) Then Me.RemoveButton(ToolBar, UniqueName)
            ' Same as the Icon overload, except the single image is passed for both image
            ' arguments of the button.
            Dim newButton As New Act.UI.Core.CommandBarButton(Caption, ToolTip, Nothing, UniqueName, Image, Image)
            newButton.DisplayStyle = Act.UI.Core.CommandBarControl.ItemDisplayStyle.ImageAndText
            _App.RegisterCommand(UniqueName, ButtonClick)
            _App.Explorer.CommandBarCollection(ToolBar).ControlCollection.Add(newButton)
            PluginCommandBarControls.Add(newButton)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Loads an embedded resource named after the assembly, for example assembly LinkToACT with
    ''' IconName "add.ico" reads "LinkToACT.add.ico".
    ''' </summary>
    Public Function GetIconFromRessource(ByVal IconName As String) As System.Drawing.Icon
        Return New System.Drawing.Icon(GetFromRessource(IconName))
    End Function
    Public Function GetImageFromRessource(ByVal ImageName As String) As System.Drawing.Image
        Return System.Drawing.Image.FromStream(GetFromRessource(ImageName))
    End Function
    ''' <summary>
    ''' GetManifestResourceStream returns Nothing when no resource has that name, so both callers
    ''' then fail in their constructors.
    ''' </summary>
    Private Function GetFromRessource(ByVal Name As String) As System.IO.Stream
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Return asm.GetManifestResourceStream(asm.GetName.Name & "." & Name)
    End Function
    ''' <summary>
    ''' Does nothing unless ButtonExists finds the button. Otherwise it revokes the command first,
    ''' then removes the control from the toolbar and from the tracking list.
    ''' </summary>
    Public Sub RemoveButton(ByVal ToolBar As String, ByVal UniqueName As String)
        Try
            If Me.ButtonExists(ToolBar, UniqueName) = False Then Exit Sub
            _App.RevokeCommand(UniqueName)
            Dim F As Act.UI.Core.CommandBarControl = _App.Explorer.CommandBarCollection(ToolBar).ControlCollection(UniqueName)
            _App.Explorer.CommandBarCollection(ToolBar).ControlCollection.Remove(F)
            PluginCommandBarControls.Remove(F)
        Catch ex As Exception
        End Try
    End Sub
    Public Function ButtonExists(ByVal ToolBar As String, ByVal UniqueName As String) As Boolean
        Try
            ' The cast to CommandBarButton throws if the control with that name is not a button.
            ' Like a missing toolbar, that lands in the Catch and returns False.
            Dim CI As Act.UI.Core.CommandBarButton = _App.Explorer.CommandBarCollection(ToolBar).ControlCollection(UniqueName)
            If CI Is Nothing Then Return False
            ' Adds a found button to the tracking list even if this instance did not create it, so
            ' it is tracked either way.
            If PluginCommandBarControls.Contains(CI) = False Then PluginCommandBarControls.Add(CI)
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function
#End Region

    Public Function GetConnectionString() As String
        ' Strips the exact lowercase-keyed "provider=Sql;" substring, leaving only the keywords
        ' after it. For example, "provider=Sql;Data Source=S;..." becomes "Data Source=S;...". An
        ' empty result stays empty.
        Return GetConnectionString(AppFramework).Replace("provider=Sql;", "")
    End Function
    ''' <summary>
    ''' Asserts reflection permission, then scans the session manager's non-public instance fields.
    ''' It returns the ConnectionString of the first field whose value is a CommandLoader. With no
    ''' such field, or on any exception, it returns "".
    ''' </summary>
    Private Function GetConnectionString(ByVal AF As Act.Framework.ActFramework) As String
        Try
            Dim RPerm As New System.Security.Permissions.ReflectionPermission(Security.Permissions.ReflectionPermissionFlag.AllFlags)
            RPerm.Assert()
            Dim fis() As Reflection.FieldInfo = AF.SessionManager.GetType.GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            For Each fi As Reflection.FieldInfo In fis
                If TypeOf fi.GetValue(AF.SessionManager) Is Act.Data.CommandLoader Then
                    Return CType(fi.GetValue(AF.SessionManager), Act.Data.CommandLoader).ConnectionString
                End If
            Next
        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Uses the same field scan as GetConnectionString but composes an OLE DB string from the
    ''' loader's parts. Server SRV\A and database Sales give "Provider=sqloledb;Data
    ''' Source=SRV\A;Initial Catalog=Sales;User Id=...;Password=...;". The values are inserted
    ''' verbatim, and "" is returned on failure.
    ''' </summary>
    Public Function GetOLEDBConnectionString() As String
        Try
            Dim RPerm As New System.Security.Permissions.ReflectionPermission(Security.Permissions.ReflectionPermissionFlag.AllFlags)
            RPerm.Assert()
            Dim fis() As Reflection.FieldInfo = AppFramework.SessionManager.GetType.GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            For Each fi As Reflection.FieldInfo In fis
                If TypeOf fi.GetValue(AppFramework.SessionManager) Is Act.Data.CommandLoader Then
                    Dim L As New System.Text.StringBuilder
                    L.Append("Provider=sqloledb;")
                    L.Append("Data Source=" & CType(fi.GetValue(AppFramework.SessionManager), Act.Data.CommandLoader).DataSource & ";")
                    L.Append("Initial Catalog=" & CType(fi.GetValue(AppFramework.SessionManager), Act.Data.CommandLoader).InitialCatalog & ";")
                    L.Append("User Id=" & CType(fi.GetValue(AppFramework.SessionManager), Act.Data.CommandLoader).UserId & ";")
                    L.Append("Password=" & CType(fi.GetValue(AppFramework.SessionManager), Act.Data.CommandLoader).Password & ";")
                    Return L.ToString
                End If
            Next
        Catch ex As Exception
        End Try
        Return ""
    End Function
End Class

''' <summary>
''' Holds three flags that are loaded from and saved to an INI file, preferring a per-database copy
''' when one exists.
''' </summary>
Public Class Config
    Private AM As ActManager
    ''' <summary>
    ''' INIFile is the file currently read and written, and ReMap can repoint it. SharedINIFile
    ''' keeps the constructor's path and never changes.
    ''' </summary>
    Private INIFile As String
    Private SharedINIFile As String

    Public Sub New(ByVal ActManager As ActManager, ByVal IniFileName As String)
        AM = ActManager
        INIFile = IniFileName
        SharedINIFile = IniFileName

    End Sub

#Region " Config Verzeichnis"
    ''' <summary>
    ''' Drops the last four characters (".ini") and appends the database name. For example,
    ''' LinkToACT.ini with database Sales gives LinkToACT_Sales.ini. It switches only if that file
    ''' exists; otherwise the shared file is used. Each call starts from the shared file's name.
    ''' </summary>
    Private Sub ReMap()
        Try
            Dim T As String = SharedINIFile.Substring(0, SharedINIFile.Length - 4)
            ' CurrentDatabase comes through ActManager. If this throws, or the name is shorter
            ' than four characters so Substring fails, INIFile keeps its previous value.
            T &= "_" & AM.AppFramework.CurrentDatabase & ".ini"
            If System.IO.File.Exists(T) Then
                INIFile = T
            Else
                INIFile = SharedINIFile
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' ReMap runs first so the reads come from the per-database file when present. Only the exact
    ''' text "1" gives True. A missing key defaults to "1", so an absent file leaves all three flags
    ''' True.
    ''' </summary>
    Public Sub ReadConfig()
        ReMap()
        HLContactCompany = IIf(INIRead("Config", "HLContactCompany", "1") = "1", True, False)
        SCContactCompany = IIf(INIRead("Config", "SCContactCompany", "1") = "1", True, False)
        SCName = IIf(INIRead("Config", "SCName", "1") = "1", True, False)
    End Sub
    ''' <summary>
    ''' Writes to whichever file the last ReMap chose. Before any ReadConfig that is the shared
    ''' file, so call ReadConfig first to save per database.
    ''' </summary>
    Public Sub WriteConfig()
        INIWrite("Config", "HLContactCompany", IIf(HLContactCompany, "1", "0"))
        INIWrite("Config", "SCContactCompany", IIf(SCContactCompany, "1", "0"))
        INIWrite("Config", "SCName", IIf(SCName, "1", "0"))
    End Sub
    Private Function INIRead(ByVal Section As String, ByVal Title As String, ByVal Standard As String) As String
        Dim RetVal As String
        Dim Groesse As Integer
        ' GetPrivateProfileString returns the count of characters copied, excluding the
        ' terminator. Substring therefore drops the space padding, and values longer than the
        ' buffer come back truncated.
        RetVal = Space(1024)
        Groesse = GetPrivateProfileString(Section, Title, Standard, RetVal, 1024, INIFile)
        INIRead = RetVal.Substring(0, Groesse)
    End Function
    Private Sub INIWrite(ByVal Section As String, ByVal Title As String, ByVal Value As String)
        WritePrivateProfileString(Section, Title, Value, INIFile)
    End Sub

    ''' <summary>
    ''' These are filled only by ReadConfig and saved by WriteConfig as "1" or "0".
    ''' </summary>
    Public HLContactCompany As Boolean
    Public SCContactCompany As Boolean
    Public SCName As Boolean

#Region " Ini Datei und Registry"
    ''' <summary>
    ''' Declare without Unicode or Auto marshals strings as ANSI, which matches the A entry points
    ''' named in the aliases.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Like INIRead but with a caller-chosen file and length. The buffer holds Laenge+1 characters
    ''' while nSize is Laenge, so at most Laenge-1 characters are returned.
    ''' </summary>
    Public Function IniReadString(ByVal Sektion As String, ByVal Titel As String, ByVal Vorgabe As String, ByVal Laenge As Short, ByVal Datei As String) As String
        Dim str As String, Groesse As Integer
        str = Space(Laenge + 1)
        Groesse = GetPrivateProfileString(Sektion, Titel, Vorgabe, str, Laenge, Datei)
        IniReadString = str.Substring(0, Groesse)
    End Function
    ''' <summary>
    ''' Passes through the API's integer result, which is nonzero on success.
    ''' </summary>
    Public Function IniWriteString(ByVal Sektion As String, ByVal Titel As String, ByVal Inhalt As String, ByVal Datei As String) As Integer
        IniWriteString = WritePrivateProfileString(Sektion, Titel, Inhalt, Datei)
    End Function
#End Region
#End Region
End Class

#Region "Licence"
''' <summary>
''' Plain value type, so assigning it copies all ten fields.
''' </summary>
Public Structure LicKeyData   ' Daten aus Lizenzkey
    Dim Name1 As String
    Dim Name2 As String
    Dim Name3 As String
    Dim OrgName3 As String
    Dim Key As String
    Dim ProductID As Integer
    Dim Licenses As Integer
    Dim Serial As Integer
    Dim VersionMajor As Integer
    Dim VersionMinor As Integer
End Structure
#End Region
