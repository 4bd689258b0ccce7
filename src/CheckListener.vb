' Polls the TEMP folder every half second for ".lti" link files carrying the current user's
' prefix, a four-character type tag and a 32-digit GUID, and opens the matching contact, company,
' group or opportunity. StartIt must run first: it deletes leftover link files and creates the
' timer that StopIt later stops. Each tick stops the timer, runs Check and restarts it, so checks
' never overlap. Check deletes each file before acting on it, and ShowACT brings AM.App to the
' front around each action. Without a license, only records whose names begin with a vowel are
' opened.
Imports System.Windows.Forms

Public Class CheckListener

    Private AM As ActManager
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on T_Tick binds to whichever Timer InitTimer
    ''' assigns; it stays Nothing until StartIt runs.
    ''' </summary>
    Private WithEvents T As Timer
    ''' <summary>
    ''' File name prefix used by ClearFolder and Check. Check rebuilds the same string for its
    ''' search pattern, so the two must be changed together.
    ''' </summary>
    Private fb As String

    Public Sub New(ByVal ActManager As ActManager)
        AM = ActManager
        ' Strips the characters : . ! > < | ? from the user name; for a user name "a.b" the prefix
        ' becomes "linktoact_ab".
        fb = "linktoact_" & Environment.UserName.Replace(":", "").Replace(".", "").Replace("!", "").Replace(">", "").Replace("<", "").Replace("|", "").Replace("?", "")
    End Sub

    ''' <summary>
    ''' Deletes this user's leftover link files from TEMP so files written while nothing was polling
    ''' are not opened at start. Each file's failure is swallowed on its own, so one locked file
    ''' doesn't stop the rest.
    ''' </summary>
    Private Sub ClearFolder()
        Try
            For Each i As String In IO.Directory.GetFiles(Environment.GetEnvironmentVariable("TEMP"))
                Try
                    Dim fn As String = New System.IO.FileInfo(i).Name
                    ' The prefix picks out this user's files, and the suffix check leaves other
                    ' files that share the prefix alone.
                    If fn.StartsWith(fb) Then
                        If fn.EndsWith(".lti") Then
                            System.IO.File.Delete(i)
                        End If
                    End If
                Catch ex As Exception
                    ' Ignore
                End Try
            Next
        Catch ex As Exception
            ' Ignore
        End Try
    End Sub

    ''' <summary>
    ''' Clearing before the timer starts keeps the first tick from acting on stale files.
    ''' </summary>
    Public Sub StartIt()
        ClearFolder()
        InitTimer()
    End Sub

    Public Sub StopIt()
        ' Throws if StartIt has never run, because T is only created in InitTimer.
        T.Stop()
    End Sub

#Region "Timer"
    Private Sub InitTimer()
        T = New Timer
        ' Ticks every 500 ms. A Windows Forms timer raises Tick on the UI thread, so Check can
        ' work with AM.App and show message boxes directly.
        T.Interval = 500
        T.Enabled = True
        T.Start()
    End Sub

    Private Sub T_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles T.Tick
        ' MsgBox pumps messages while it is open, so a running timer would re-enter Check before
        ' the box closes; stopping it first prevents that.
        T.Stop()
        Try
            Check()
        Catch ex As Exception
        End Try
        ' Reached even when Check throws, because the exception is swallowed above, so polling
        ' keeps going.
        T.Start()
    End Sub
#End Region

    ''' <summary>
    ''' For each matching file, Check parses the name, deletes the file and brings AM.App forward.
    ''' It then looks up the record by tag and GUID and either shows it or shows a message in German
    ''' or English, depending on AM.GetLanguage.
    ''' </summary>
    Private Sub Check()
        Try
            ' One-element array reused for every file; each iteration overwrites mAr(0).
            Dim mAr(0) As Guid
            For Each el As String In IO.Directory.GetFiles(Environment.GetEnvironmentVariable("TEMP"), "linktoact_" & Environment.UserName.Replace(":", "").Replace(".", "").Replace("!", "").Replace(">", "").Replace("<", "").Replace("|", "").Replace("?", "") & "*.lti")
                Try
                    Dim Demo As Boolean = False
                    Dim fi As New System.IO.FileInfo(el)
                    ' For "linktoact_ab_con0123456789abcdef0123456789abcdef.lti", removing the
                    ' prefix and then the four-character extension leaves "_con" followed by 32
                    ' hex digits.
                    Dim FN As String = fi.Name.Replace(fb, "")
                    FN = FN.Substring(0, FN.Length - 4)
                    ' The 32 digits after the tag are split into 8-4-4-4-12 groups, giving
                    ' 01234567-89ab-cdef-0123-456789abcdef. A name too short for these substrings,
                    ' or digits that are not hex, throws before the delete below. Such a file
                    ' stays and is retried on every tick until the next StartIt clears it.
                    Dim sT As String = FN.Substring(4, 8) & "-" & FN.Substring(12, 4) & "-" & FN.Substring(16, 4) & "-" & FN.Substring(20, 4) & "-" & FN.Substring(24, 12)
                    mAr(0) = New System.Guid(sT)
                    ' Runs before any lookup, including missing records and demo refusals, so each
                    ' link file triggers at most one action. A file that can't be deleted yet, e.g.
                    ' still held by its writer, throws here and is handled at a later poll.
                    System.IO.File.Delete(el)
                    fi.Delete()
                    ' Runs before the lookup so that any message box below appears with AM.App
                    ' already in front.
                    ShowACT()

                    ' A type tag matching no case opens nothing, but the file is already deleted
                    ' above.
                    Select Case FN.Substring(0, 4)
                        Case "_con"
                            Dim C As Act.Framework.Contacts.Contact = AM.GetContactByID(mAr(0))
                            If C Is Nothing Then
                                If AM.GetLanguage = enumActVersion.German Then
                                    MsgBox("Kontakt existiert nicht in dieser Datenbank.", vbInformation + vbOKOnly, "Link to ACT!")
                                Else
                                    MsgBox("Contact does not exist in this database.", vbInformation + vbOKOnly, "Link to ACT!")
                                End If
                            Else
                                If AM.gLicenser.Licensed = False Then
                                    ' Without a license, a record opens only if its upper-cased
                                    ' name starts with a vowel. "acme" passes as "ACME", while
                                    ' "Bravo" and an empty name are refused.
                                    If Not (C.FullName.ToUpper.StartsWith("A") Or C.FullName.ToUpper.StartsWith("E") Or C.FullName.ToUpper.StartsWith("I") Or C.FullName.ToUpper.StartsWith("O") Or C.FullName.ToUpper.StartsWith("U")) Then
                                        Demo = True
                                    End If
                                End If

                                If Demo = False Then
                                    AM.App.UIContactManager.ShowContact(C)
                                    ' Repeated after showing the record so AM.App ends up in front
                                    ' once the record view has opened.
                                    ShowACT()
                                Else
                                    If AM.GetLanguage = enumActVersion.German Then
                                        MsgBox("DEMO Version verlinkt nur Datensätze die mit A, E, I, O oder U beginnen.", vbInformation + vbOKOnly, "Link to ACT!")
                                    Else
                                        MsgBox("DEMO version only links to records which starts with A, E, I, O or U.", vbInformation + vbOKOnly, "Link to ACT!")
                                    End If
                                End If
                            End If
                        ' Same flow as the contact case: lookup, not-found message, vowel rule for
                        ' unlicensed use, then show and bring forward.
                        Case "_com"
                            Dim C As Act.Framework.Companies.Company = AM.GetCompanyByID(mAr(0))
                            If C Is Nothing Then
                                If AM.GetLanguage = enumActVersion.German Then
                                    MsgBox("Firma existiert nicht in dieser Datenbank.", vbInformation + vbOKOnly, "Link to ACT!")
                                Else
                                    MsgBox("Company does not exist in this database.", vbInformation + vbOKOnly, "Link to ACT!")
                                End If
                            Else
                                If AM.gLicenser.Licensed = False Then
                                    If Not (C.Name.ToUpper.StartsWith("A") Or C.Name.ToUpper.StartsWith("E") Or C.Name.ToUpper.StartsWith("I") Or C.Name.ToUpper.StartsWith("O") Or C.Name.ToUpper.StartsWith("U")) Then
                                        Demo = True
                                    End If
                                End If

                                If Demo = False Then
                                    AM.App.UICompanyManager.ShowCompany(C)
                                    ShowACT()
                                Else
                                    If AM.GetLanguage = enumActVersion.German Then
                                        MsgBox("DEMO Version verlinkt nur Datensätze die mit A, E, I, O oder U beginnen.", vbInformation + vbOKOnly, "Link to ACT!")
                                    Else
                                        MsgBox("DEMO version only links to records which starts with A, E, I, O or U.", vbInformation + vbOKOnly, "Link to ACT!")
                                    End If
                                End If
                            End If
                        ' Same flow as the contact case, keyed on the group's Name.
                        Case "_grp"
                            Dim G As Act.Framework.Groups.Group = AM.GetGroupByID(mAr(0))
                            If G Is Nothing Then
                                If AM.GetLanguage = enumActVersion.German Then
                                    MsgBox("Gruppe existiert nicht in dieser Datenbank.", vbInformation + vbOKOnly, "Link to ACT!")
                                Else
                                    MsgBox("Group does not exist in this database.", vbInformation + vbOKOnly, "Link to ACT!")
                                End If
                            Else
                                If AM.gLicenser.Licensed = False Then
                                    If Not (G.Name.ToUpper.StartsWith("A") Or G.Name.ToUpper.StartsWith("E") Or G.Name.ToUpper.StartsWith("I") Or G.Name.ToUpper.StartsWith("O") Or G.Name.ToUpper.StartsWith("U")) Then
                                        Demo = True
                                    End If
                                End If

                                If Demo = False Then
                                    AM.App.UIGroupManager.ShowGroup(G)
                                    ShowACT()
                                Else
                                    If AM.GetLanguage = enumActVersion.German Then
                                        MsgBox("DEMO Version verlinkt nur Datensätze die mit A, E, I, O oder U beginnen.", vbInformation + vbOKOnly, "Link to ACT!")
                                    Else
                                        MsgBox("DEMO version only links to records which starts with A, E, I, O or U.", vbInformation + vbOKOnly, "Link to ACT!")
                                    End If
                                End If
                            End If
                        ' Same flow as the contact case, keyed on the opportunity's Name.
                        Case "_opp"
                            Dim O As Act.Framework.Opportunities.Opportunity = AM.GetOpportunityByID(mAr(0))
                            If O Is Nothing Then
                                If AM.GetLanguage = enumActVersion.German Then
                                    MsgBox("VK existiert nicht in dieser Datenbank.", vbInformation + vbOKOnly, "Link to ACT!")
                                Else
                                    MsgBox("Opportunity does not exist in this database.", vbInformation + vbOKOnly, "Link to ACT!")
                                End If
                            Else
                                If AM.gLicenser.Licensed = False Then
                                    If Not (O.Name.ToUpper.StartsWith("A") Or O.Name.ToUpper.StartsWith("E") Or O.Name.ToUpper.StartsWith("I") Or O.Name.ToUpper.StartsWith("O") Or O.Name.ToUpper.StartsWith("U")) Then
                                        Demo = True
                                    End If
                                End If

                                If Demo = False Then
                                    AM.App.UIOpportunityManager.ShowOpportunity(O)
                                    ShowACT()
                                Else
                                    If AM.GetLanguage = enumActVersion.German Then
                                        MsgBox("DEMO Version verlinkt nur Datensätze die mit A, E, I, O oder U beginnen.", vbInformation + vbOKOnly, "Link to ACT!")
                                    Else
                                        MsgBox("DEMO version only links to records which starts with A, E, I, O or U.", vbInformation + vbOKOnly, "Link to ACT!")
                                    End If
                                End If
                            End If
                    End Select
                Catch ex As Exception
                    ' Ignore
                End Try
            Next
        Catch ex As Exception
            ' Ignore
        End Try
    End Sub

    ''' <summary>
    ''' Forces AM.App to the foreground. Setting TopMost lifts it above other windows, and the
    ''' DoEvents calls let it process the pending show, select and focus messages. TopMost is then
    ''' cleared so it doesn't stay above every other window afterwards.
    ''' </summary>
    Private Sub ShowACT()
        AM.App.Activate()
        AM.App.Focus()
        AM.App.Show()
        AM.App.TopMost = True
        AM.App.Show()
        AM.App.Select()
        AM.App.Select()
        AM.App.Focus()
        Application.DoEvents()
        Application.DoEvents()
        AM.App.TopMost = False
    End Sub

End Class
