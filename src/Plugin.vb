Imports Act.UI
Imports Act.Framework

''' <summary>
''' The ACT host loads this plugin. It keeps toolbar buttons on the four detail views that open
''' formMain for that record type, starts CheckListener after logon, and stops it and removes the
''' buttons before logoff.
''' </summary>
Public Class Plugin
    Implements IPlugin

    Private WithEvents _App As Act.UI.ActApplication
    Dim AM As ActManager
    ''' <summary>
    ''' This forces the buttons to be added on the first view change, even if ButtonExists already
    ''' reports them.
    ''' </summary>
    Dim FirstTime As Boolean = True

    Dim CL As CheckListener

    ''' <summary>
    ''' The handlers below use AM and CL, so they rely on OnLoad having run first.
    ''' </summary>
    Public Sub OnLoad(ByVal actApp As Act.UI.ActApplication) Implements Act.UI.IPlugin.OnLoad
        _App = actApp
        AM = New ActManager(actApp)
        CL = New CheckListener(AM)
    End Sub

    Public Sub OnUnLoad() Implements Act.UI.IPlugin.OnUnLoad
    End Sub
    Private Sub _App_AfterLogon(ByVal sender As Object, ByVal e As System.EventArgs) Handles _App.AfterLogon
        ' Configuration is read before registration and listener start. Registry errors are
        ' swallowed, so the listener still starts.
        AM.Config.ReadConfig()
        Try
            InsertRegistry()
        Catch ex As Exception

        End Try

        CL.StartIt()

    End Sub

    Public Sub ButtonClick_Contact(ByVal Text As String)
        ' Each button handler opens a modal formMain for its element type, sharing the same
        ' ActManager.
        Dim frmb As New formMain(AM, enumActElementType.Contacts)
        frmb.ShowDialog()
    End Sub
    Public Sub ButtonClick_Company(ByVal Text As String)
        Dim frmb As New formMain(AM, enumActElementType.Companies)
        frmb.ShowDialog()
    End Sub
    Public Sub ButtonClick_Group(ByVal Text As String)
        Dim frmb As New formMain(AM, enumActElementType.Groups)
        frmb.ShowDialog()
    End Sub
    Public Sub ButtonClick_Opportunity(ByVal Text As String)
        Dim frmb As New formMain(AM, enumActElementType.Opportunities)
        frmb.ShowDialog()
    End Sub

    Private Sub _App_BeforeLogoff(ByVal sender As Object, ByVal e As System.EventArgs) Handles _App.BeforeLogoff
        ' The listener stops first. The buttons are then removed by the same IDs that
        ' CurrentViewChanged adds.
        CL.StopIt()

        AM.RemoveButton(AM.ActNames(enumNames.ContactDetailToolBar), "link_to_act_contact")
        AM.RemoveButton(AM.ActNames(enumNames.CompanyDetailToolBar), "link_to_act_company")
        AM.RemoveButton(AM.ActNames(enumNames.GroupDetailToolBar), "link_to_act_group")
        AM.RemoveButton(AM.ActNames(enumNames.OpportunityDetailToolBar), "link_to_act_opportunity")

    End Sub

    Private Sub _App_CurrentViewChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _App.CurrentViewChanged
        ' An exception skips the remaining buttons and leaves FirstTime True, so the next view
        ' change retries all four.
        Try

            If (Not AM.ButtonExists(AM.ActNames(enumNames.ContactDetailToolBar), "link_to_act_contact")) Or FirstTime Then
                AM.AddButton(AM.ActNames(enumNames.ContactDetailToolBar), "link_to_act_contact", "Link to ACT!", "Link to ACT!", AM.GetIconFromRessource("step.ico"), AddressOf ButtonClick_Contact)
            End If
            If (Not AM.ButtonExists(AM.ActNames(enumNames.CompanyDetailToolBar), "link_to_act_company")) Or FirstTime Then
                AM.AddButton(AM.ActNames(enumNames.CompanyDetailToolBar), "link_to_act_company", "Link to ACT!", "Link to ACT!", AM.GetIconFromRessource("step.ico"), AddressOf ButtonClick_Company)
            End If
            If (Not AM.ButtonExists(AM.ActNames(enumNames.GroupDetailToolBar), "link_to_act_group")) Or FirstTime Then
                AM.AddButton(AM.ActNames(enumNames.GroupDetailToolBar), "link_to_act_group", "Link to ACT!", "Link to ACT!", AM.GetIconFromRessource("step.ico"), AddressOf ButtonClick_Group)
            End If
            If (Not AM.ButtonExists(AM.ActNames(enumNames.OpportunityDetailToolBar), "link_to_act_opportunity")) Or FirstTime Then
                AM.AddButton(AM.ActNames(enumNames.OpportunityDetailToolBar), "link_to_act_opportunity", "Link to ACT!", "Link to ACT!", AM.GetIconFromRessource("step.ico"), AddressOf ButtonClick_Opportunity)
            End If
            FirstTime = False
        Catch ex As Exception

        End Try
    End Sub
End Class
