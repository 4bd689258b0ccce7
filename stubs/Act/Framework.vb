' Stand-in for the host's data SDK (Act.Framework, Act.Data): the records of a plain text database
' file held in memory. Not the real host; only the members the plug-in calls, and the host's Open.
Namespace Framework
    Public Class ActFramework
        Public ReadOnly Property Contacts As New Global.Act.Framework.Contacts.ContactManager
        Public ReadOnly Property Companies As New Global.Act.Framework.Companies.CompanyManager
        Public ReadOnly Property Groups As New Global.Act.Framework.Groups.GroupManager
        Public ReadOnly Property Opportunities As New Global.Act.Framework.Opportunities.OpportunityManager
        Public ReadOnly Property SupplementalFileManager As New SupplementalFileManager
        Public ReadOnly Property SessionManager As New SessionManager
        Public Property CurrentDatabase As String = ""

        ''' <summary>
        ''' Reads the database file, one record a line, fields separated by "|":
        ''' contact|ID|full name|company name, company|ID|name, group|ID|name, opportunity|ID|name.
        ''' Blank lines and lines starting with # are skipped.
        ''' </summary>
        Public Sub Open(ByVal databaseFile As String)
            Dim fullPath As String = IO.Path.GetFullPath(databaseFile)
            For Each line As String In IO.File.ReadAllLines(fullPath)
                If line.Trim = "" OrElse line.StartsWith("#") Then Continue For
                Dim f() As String = line.Split("|"c)
                Dim id As New Guid(f(1).Trim)
                Select Case f(0).Trim.ToLower
                    Case "contact" : Contacts.All.Add(New Global.Act.Framework.Contacts.Contact With {.ID = id, .FullName = f(2), .Company = If(f.Length > 3, f(3), "")})
                    Case "company" : Companies.All.Add(New Global.Act.Framework.Companies.Company With {.ID = id, .Name = f(2)})
                    Case "group" : Groups.All.Add(New Global.Act.Framework.Groups.Group With {.ID = id, .Name = f(2)})
                    Case "opportunity" : Opportunities.All.Add(New Global.Act.Framework.Opportunities.Opportunity With {.ID = id, .Name = f(2)})
                    Case Else : Throw New FormatException("Unknown record type in line: " & line)
                End Select
            Next
            CurrentDatabase = IO.Path.GetFileNameWithoutExtension(fullPath)
            SupplementalFileManager.Workgroup.Path = IO.Path.GetDirectoryName(fullPath)
            SessionManager.Open(fullPath, CurrentDatabase)
        End Sub
    End Class

    Public Class SupplementalFileManager
        Public ReadOnly Property Workgroup As New Workgroup
    End Class

    Public Class Workgroup
        Public Property Path As String = ""
    End Class

    ''' <summary>
    ''' Keeps its database connection in a non-public field, as the plug-in expects.
    ''' </summary>
    Public Class SessionManager
        Private _loader As Global.Act.Data.CommandLoader

        Friend Sub Open(ByVal databaseFile As String, ByVal database As String)
            _loader = New Global.Act.Data.CommandLoader With {.DataSource = databaseFile, .InitialCatalog = database, .UserId = Environment.UserName, .Password = ""}
        End Sub
    End Class
End Namespace

Namespace Data
    Public Class CommandLoader
        Public Property DataSource As String
        Public Property InitialCatalog As String
        Public Property UserId As String
        Public Property Password As String

        Public ReadOnly Property ConnectionString As String
            Get
                Return "provider=Sql;Data Source=" & DataSource & ";Initial Catalog=" & InitialCatalog & ";User Id=" & UserId & ";Password=" & Password & ";"
            End Get
        End Property
    End Class
End Namespace

Namespace Framework
    Public MustInherit Class Record
        Public Property ID As Guid
    End Class

    ''' <summary>The records of one type. Find gives those with the IDs, in the records' order.</summary>
    Public MustInherit Class RecordManager(Of T As Record)
        Public ReadOnly All As New List(Of T)

        Protected Function Find(ByVal ids() As Guid) As List(Of T)
            Return All.FindAll(Function(r) Array.IndexOf(ids, r.ID) >= 0)
        End Function
    End Class
End Namespace

Namespace Framework.Contacts
    Public Class Contact
        Inherits Record
        Public Property FullName As String
        ''' <summary>The name of the contact's company.</summary>
        Public Property Company As String
    End Class

    Public Class ContactList
        Inherits ObjectModel.ReadOnlyCollection(Of Contact)
        Friend Sub New(ByVal items As IList(Of Contact))
            MyBase.New(items)
        End Sub
    End Class

    Public Class ContactManager
        Inherits RecordManager(Of Contact)
        ''' <summary>
        ''' The sort criteria argument is ignored in this stub, so the list comes back in the order
        ''' of the database file, while the host SDK's lookup orders its result by the criteria it
        ''' is given.
        ''' </summary>
        Public Function GetContactsByID(ByVal sortCriteria As Object, ByVal ids() As Guid) As ContactList
            Return New ContactList(Find(ids))
        End Function
    End Class
End Namespace

Namespace Framework.Companies
    Public Class Company
        Inherits Record
        Public Property Name As String
    End Class

    Public Class CompanyList
        Inherits ObjectModel.ReadOnlyCollection(Of Company)
        Friend Sub New(ByVal items As IList(Of Company))
            MyBase.New(items)
        End Sub
    End Class

    Public Class CompanyManager
        Inherits RecordManager(Of Company)
        Public Function GetCompaniesByID(ByVal sortCriteria As Object, ByVal ids() As Guid) As CompanyList
            Return New CompanyList(Find(ids))
        End Function
    End Class
End Namespace

Namespace Framework.Groups
    Public Class Group
        Inherits Record
        Public Property Name As String
    End Class

    Public Class GroupList
        Inherits ObjectModel.ReadOnlyCollection(Of Group)
        Friend Sub New(ByVal items As IList(Of Group))
            MyBase.New(items)
        End Sub
    End Class

    Public Class GroupManager
        Inherits RecordManager(Of Group)
        Public Function GetGroupsByID(ByVal sortCriteria As Object, ByVal ids() As Guid) As GroupList
            Return New GroupList(Find(ids))
        End Function
    End Class
End Namespace

Namespace Framework.Opportunities
    Public Class Opportunity
        Inherits Record
        Public Property Name As String
    End Class

    Public Class OpportunityList
        Inherits ObjectModel.ReadOnlyCollection(Of Opportunity)
        Friend Sub New(ByVal items As IList(Of Opportunity))
            MyBase.New(items)
        End Sub
    End Class

    Public Class OpportunityManager
        Inherits RecordManager(Of Opportunity)
        ''' <summary>Takes the IDs first, unlike the other lookups.</summary>
        Public Function GetOpportunities(ByVal ids() As Guid, ByVal sortCriteria As Object) As OpportunityList
            Return New OpportunityList(Find(ids))
        End Function
    End Class
End Namespace
