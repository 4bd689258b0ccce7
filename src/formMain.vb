Imports System.ComponentModel

Public Class formMain
    Inherits System.Windows.Forms.Form

    'Main Class
    Private AM As ActManager
    ''' <summary>
    ''' Chooses the con/com/grp/opp branch in every link builder, and whether the company checkboxes
    ''' are enabled.
    ''' </summary>
    Private ET As enumActElementType

    Public Sub New(ByVal ActManager As ActManager, ByVal ActElementType As enumActElementType)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Both fields must be set here, because Load and every builder read them and Load runs
        ' only once the form is shown.
        AM = ActManager
        ET = ActElementType

    End Sub

    Private Sub formMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim x As Exception

        ' Any language other than German gets English label captions; German keeps the captions
        ' the labels already have.
        If AM.GetLanguage <> enumActVersion.German Then
            lblClipboard.Text = "Click icon to copy link to clipboard."
            lblShortcut.Text = "Click icon to save shortcut file."
            lblDisplay.Text = "Display :"
            chkHLContactCompany.Text = "Append with companyname"
            chkSCContactCompany.Text = "Append with companyname"
            chkSCName.Text = "Including name"
            lblSC.Text = "Shortcut-file :"
        End If


        Try
            ' Example: a licensed key with Licenses = 3 appends " - [Name1] - 3 Seats", and
            ' Licenses = 1 appends "Seat". With Licenses of 0 or less the caption stays unchanged.
            ' The empty Catch swallows any failure, so a failure partway through can leave a
            ' partly extended caption.
            If AM.gLicenser.Licensed = True Then
                If AM.gLicenser.KeyData.Licenses > 0 Then
                    Me.Text = Me.Text & " - [" & AM.gLicenser.KeyData.Name1 & "] - " & AM.gLicenser.KeyData.Licenses

                    If AM.gLicenser.KeyData.Licenses > 1 Then
                        If AM.GetLanguage = enumActVersion.German Then
                            Me.Text = Me.Text & " Plätze"
                        Else
                            Me.Text = Me.Text & " Seats"
                        End If
                    Else
                        If AM.GetLanguage = enumActVersion.German Then
                            Me.Text = Me.Text & " Platz"
                        Else
                            Me.Text = Me.Text & " Seat"
                        End If
                    End If
                End If
            Else
                Me.Text = Me.Text & " - (DEMO)"
            End If
        Catch x

        End Try

        Try
            ' ToUpper makes the "NFR" search case-insensitive. If Name1 is Nothing, ToUpper
            ' throws, the Catch swallows it and the label stays hidden.
            If AM.gLicenser.KeyData.Name1.ToUpper.IndexOf("NFR") <> -1 Then
                If AM.GetLanguage <> enumActVersion.German Then
                    lblNFR.Text = "NFR - License is not for resale"
                End If
                lblNFR.Visible = True
            End If
        Catch x

        End Try

        ' Company suffixes only exist for contacts, so these boxes are disabled for other types.
        ' Their saved checked state is still loaded below and written back on Closing.
        chkHLContactCompany.Enabled = (ET = enumActElementType.Contacts)
        chkSCContactCompany.Enabled = (ET = enumActElementType.Contacts)

        chkHLContactCompany.Checked = AM.Config.HLContactCompany
        chkSCContactCompany.Checked = AM.Config.SCContactCompany
        chkSCName.Checked = AM.Config.SCName

        ' Called explicitly because assigning Checked raises CheckedChanged only when the value
        ' actually changes, so the fields could otherwise stay empty.
        RefreshLinks()

    End Sub

    Private Sub RefreshLinks()
        txtHyperlink.Text = GetHyperlink()
        txtLink.Text = GetLink()
        txtDisplay.Text = GetDisplay()
        txtShortcut.Text = GetShortcut()

    End Sub


    Private Function GetLink() As String
        Dim X As String = ""

        X = "linktoact://"

        If ET = enumActElementType.Contacts Then
            X = X & "con" & AM.AppState.CurrentContact.ID.ToString.Replace("-", "")
        ElseIf ET = enumActElementType.Companies Then
            X = X & "com" & AM.AppState.CurrentCompany.ID.ToString.Replace("-", "")
        ElseIf ET = enumActElementType.Groups Then
            X = X & "grp" & AM.AppState.CurrentGroup.ID.ToString.Replace("-", "")
        ElseIf ET = enumActElementType.Opportunities Then
            ' The cast to Object makes CurrentOpportunity late-bound, so the member is resolved
            ' only at run time; this needs Option Strict Off.
            X = X & "opp" & CType(AM.AppState, Object).CurrentOpportunity.ID.ToString.Replace("-", "")
        End If

        Return X
    End Function

    ''' <summary>
    ''' Builds the same text that GetHyperlink puts between the anchor tags, under the same
    ''' checkbox, so the two fields stay consistent.
    ''' </summary>
    Private Function GetDisplay() As String
        Dim s As String = ""

        If ET = enumActElementType.Contacts Then
            s = ReplaceHyperlink(GetContactName(AM.AppState.CurrentContact))
            If chkHLContactCompany.Checked = True Then
                If ReplaceHyperlink(GetContactCompanyName(AM.AppState.CurrentContact)) <> "" Then
                    s = s & " [" & ReplaceHyperlink(GetContactCompanyName(AM.AppState.CurrentContact)) & "]"
                End If
            End If
            ' Trim removes the leading space when the contact name is empty, so "" plus " [Acme]"
            ' becomes "[Acme]".
            s = s.Trim
        ElseIf ET = enumActElementType.Companies Then
            s = ReplaceHyperlink(GetCompanyName(AM.AppState.CurrentCompany))
        ElseIf ET = enumActElementType.Groups Then
            s = ReplaceHyperlink(GetGroupName(AM.AppState.CurrentGroup))
        ElseIf ET = enumActElementType.Opportunities Then
            s = ReplaceHyperlink(GetOpportunityName(CType(AM.AppState, Object).CurrentOpportunity))
        End If

        Return s
    End Function

    Private Function GetHyperlink() As String
        Dim s As String
        Dim X As String = ""

        s = ""
        ' The href value's quote is opened here and closed by the """> appended in each branch. An
        ' unmatched ET yields an anchor without the closing "> and with empty text.
        X = "<a href=""linktoact://"

        If ET = enumActElementType.Contacts Then
            X = X & "con" & AM.AppState.CurrentContact.ID.ToString.Replace("-", "") & """>"
            s = ReplaceHyperlink(GetContactName(AM.AppState.CurrentContact))
            If chkHLContactCompany.Checked = True Then
                If ReplaceHyperlink(GetContactCompanyName(AM.AppState.CurrentContact)) <> "" Then
                    s = s & " [" & ReplaceHyperlink(GetContactCompanyName(AM.AppState.CurrentContact)) & "]"
                End If
            End If
            s = s.Trim
        ElseIf ET = enumActElementType.Companies Then
            X = X & "com" & AM.AppState.CurrentCompany.ID.ToString.Replace("-", "") & """>"
            s = ReplaceHyperlink(GetCompanyName(AM.AppState.CurrentCompany))
        ElseIf ET = enumActElementType.Groups Then
            X = X & "grp" & AM.AppState.CurrentGroup.ID.ToString.Replace("-", "") & """>"
            s = ReplaceHyperlink(GetGroupName(AM.AppState.CurrentGroup))
        ElseIf ET = enumActElementType.Opportunities Then
            X = X & "opp" & CType(AM.AppState, Object).CurrentOpportunity.ID.ToString.Replace("-", "") & """>"
            s = ReplaceHyperlink(GetOpportunityName(CType(AM.AppState, Object).CurrentOpportunity))
        End If

        X = X & s & "</a>"

        Return X
    End Function

    ''' <summary>
    ''' Every name getter returns "" for a Nothing argument or any exception, so the builders never
    ''' need their own null checks.
    ''' </summary>
    Function GetContactName(ByVal Contact As Act.Framework.Contacts.Contact) As String
        Try
            If Contact Is Nothing Then Return ("")
            Return AM.NZ(Contact.FullName, "").ToString.Trim

        Catch x As Exception
            Return ("")
        End Try
    End Function

    Function GetContactCompanyName(ByVal Contact As Act.Framework.Contacts.Contact) As String
        Try
            If Contact Is Nothing Then Return ("")
            If Contact.Company Is Nothing Then Return ("")
            Return AM.NZ(Contact.Company, "").ToString.Trim

        Catch x As Exception
            Return ("")
        End Try
    End Function

    Function GetCompanyName(ByVal Company As Act.Framework.Companies.Company) As String
        Try
            If Company Is Nothing Then Return ("")
            Return AM.NZ(Company.Name, "").ToString.Trim

        Catch x As Exception
            Return ("")
        End Try
    End Function

    Function GetGroupName(ByVal Group As Act.Framework.Groups.Group) As String
        Try
            If Group Is Nothing Then Return ("")
            Return AM.NZ(Group.Name, "").ToString.Trim

        Catch x As Exception
            Return ("")
        End Try
    End Function

    Function GetOpportunityName(ByVal Opportunity As Act.Framework.Opportunities.Opportunity) As String
        Try
            If Opportunity Is Nothing Then Return ("")
            Return AM.NZ(Opportunity.Name, "").ToString.Trim

        Catch x As Exception
            Return ("")
        End Try
    End Function


    ''' <summary>
    ''' Removing &lt; and &gt; keeps a record name from inserting its own tags into the anchor
    ''' markup built by GetHyperlink.
    ''' </summary>
    Private Function ReplaceHyperlink(ByVal X As String) As String
        X = X.Replace("<", "").Replace(">", "")
        Return X
    End Function

    Private Function GetShortcut() As String
        Dim N As String
        Dim X As String = ""

        ' N stays empty unless chkSCName is checked, and in that case the result is just the
        ' prefix, the ID and ".lta".
        N = ""
        X = ""

        If ET = enumActElementType.Contacts Then
            X = X & "con" & AM.AppState.CurrentContact.ID.ToString.Replace("-", "")
            If chkSCName.Checked = True Then
                N = ReplaceShortcut(GetContactName(AM.AppState.CurrentContact))
                ' The company suffix is only considered inside the name branch, so
                ' chkSCContactCompany has no effect while chkSCName is unchecked.
                If chkSCContactCompany.Checked = True Then
                    If ReplaceShortcut(GetContactCompanyName(AM.AppState.CurrentContact)) <> "" Then
                        N = N & " [" & ReplaceShortcut(GetContactCompanyName(AM.AppState.CurrentContact)) & "]"
                    End If
                End If
                ' If the name is empty the trailing underscore is still added, giving
                ' "_con0a1b2c3d.lta".
                N = N.Trim & "_"
            End If
        ElseIf ET = enumActElementType.Companies Then
            X = X & "com" & AM.AppState.CurrentCompany.ID.ToString.Replace("-", "")
            If chkSCName.Checked = True Then
                N = ReplaceShortcut(GetCompanyName(AM.AppState.CurrentCompany)) & "_"
            End If
        ElseIf ET = enumActElementType.Groups Then
            X = X & "grp" & AM.AppState.CurrentGroup.ID.ToString.Replace("-", "")
            If chkSCName.Checked = True Then
                N = ReplaceShortcut(GetGroupName(AM.AppState.CurrentGroup)) & "_"
            End If
        ElseIf ET = enumActElementType.Opportunities Then
            X = X & "opp" & CType(AM.AppState, Object).CurrentOpportunity.ID.ToString.Replace("-", "")
            If chkSCName.Checked = True Then
                N = ReplaceShortcut(GetOpportunityName(CType(AM.AppState, Object).CurrentOpportunity)) & "_"
            End If
        End If

        ' Example: contact "Jane Doe" at company "A/B Co." with both boxes checked gives "Jane Doe
        ' [AB Co]_con0a1b2c3d.lta", because ReplaceShortcut drops the "/" and ".".
        X = N & X & ".lta"

        Return X
    End Function

    Private Function ReplaceShortcut(ByVal X As String) As String
        ' Removes angle brackets, ?, ., !, :, \, /, *, the double quote and |. Spaces and square
        ' brackets are kept.
        X = X.Replace("<", "").Replace(">", "").Replace("?", "").Replace(".", "").Replace("!", "").Replace(":", "").Replace("\", "").Replace("/", "").Replace("*", "").Replace("""", "").Replace("|", "")
        Return X
    End Function

    ''' <summary>
    ''' The three checkbox handlers rebuild every field, not only the one the box affects.
    ''' </summary>
    Private Sub chkHLContactCompany_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHLContactCompany.CheckedChanged
        RefreshLinks()
    End Sub

    Private Sub chkSCContactCompany_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSCContactCompany.CheckedChanged
        RefreshLinks()
    End Sub

    Private Sub chkSCName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSCName.CheckedChanged
        RefreshLinks()
    End Sub

    ''' <summary>
    ''' Saves the checkbox states even when the company boxes were disabled, so a contact-only
    ''' setting survives sessions for other types.
    ''' </summary>
    Private Sub formMain_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        AM.Config.HLContactCompany = chkHLContactCompany.Checked
        AM.Config.SCContactCompany = chkSCContactCompany.Checked
        AM.Config.SCName = chkSCName.Checked
        AM.Config.WriteConfig()
    End Sub


    Private Sub txtHyperlink_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHyperlink.ButtonClick
        ' Copies exactly the text currently shown, which the checkboxes may have changed since the
        ' form loaded.
        System.Windows.Forms.Clipboard.SetDataObject(txtHyperlink.Text)
    End Sub

    Private Sub txtDisplay_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDisplay.ButtonClick
        System.Windows.Forms.Clipboard.SetDataObject(txtDisplay.Text)
    End Sub

    Private Sub txtLink_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLink.ButtonClick
        System.Windows.Forms.Clipboard.SetDataObject(txtLink.Text)
    End Sub

    Private Sub txtShortcut_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShortcut.ButtonClick
        If AM.GetLanguage = enumActVersion.German Then
            SaveFileDialog.Title = "ACT! Verknüpfung speichern"
        Else
            SaveFileDialog.Title = "Save ACT! shortcut"
        End If
        ' Proposes the name built by GetShortcut; the user may change it in the dialog.
        SaveFileDialog.FileName = txtShortcut.Text

        If SaveFileDialog.ShowDialog = DialogResult.OK Then
            ' File.Create makes a zero-length file and overwrites any existing one at that path.
            ' Only the file name carries the element prefix and ID.
            Dim f As System.IO.FileStream = System.IO.File.Create(SaveFileDialog.FileName)
            f.Close()
        End If
    End Sub

End Class
