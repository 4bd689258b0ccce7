Imports Act.UI

''' <summary>
''' Starts the host stand-in as a user does, with the plug-in loaded from its PlugIns folder, and
''' drives its windows. The plug-in's files in PlugIns and its link files in TEMP are cleared first.
''' </summary>
Public MustInherit Class HostTest
    Implements IDisposable

    Protected Shared ReadOnly PlugInsFolder As String = IO.Path.Combine(Application.StartupPath, "PlugIns")
    Protected Shared ReadOnly Temp As String = Environment.GetEnvironmentVariable("TEMP")
    Protected Shared ReadOnly SampleDb As String = IO.Path.Combine(Application.StartupPath, "sample.db")
    Protected Shared ReadOnly LinkPrefix As String = "linktoact_" & Environment.UserName.Replace(":", "").Replace(".", "").Replace("!", "").Replace(">", "").Replace("<", "").Replace("|", "").Replace("?", "") & "_"
    Protected Const AnnaId As String = "3f2504e04f8911d39a0c0305e82c3301"
    Protected Const BerndId As String = "8d0e6a1c2b4f4c3e9f1a7b6c5d4e3f21"
    Protected Const EvaId As String = "c1a2b3c4d5e64f708192a3b4c5d6e7f8"
    Protected App As ActApplication

    Protected Sub New()
        For Each f As String In IO.Directory.GetFiles(PlugInsFolder)
            If f.EndsWith(".ini") OrElse f.EndsWith(".lic") Then IO.File.Delete(f)
        Next
        For Each f As String In IO.Directory.GetFiles(Temp, "linktoact_*")
            IO.File.Delete(f)
        Next
    End Sub

    Protected Sub Start(Optional ByVal language As String = "US", Optional ByVal database As String = Nothing)
        App = Host.Start(If(database, SampleDb), language)
        App.Show()
        Pump(100)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If App IsNot Nothing Then
            App.Close()
            App.Dispose()
        End If
    End Sub

    Protected Shared Sub Pump(ByVal milliseconds As Integer)
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Now < until
    End Sub

    ''' <summary>Pumps messages until the condition holds, at most five seconds.</summary>
    Protected Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim until As Date = Now.AddSeconds(5)
        Do Until condition() OrElse Now > until
            Pump(20)
        Loop
        Return condition()
    End Function

    Protected Function ToolbarButton(ByVal toolbar As String, ByVal name As String) As ToolStripItem
        Return App.Explorer.CommandBarCollection(toolbar).ToolStrip.Items(name)
    End Function

    ''' <summary>
    ''' Runs the action that opens a modal window; once the window shows, hands it to onShown and
    ''' closes it. Returns the window's type name.
    ''' </summary>
    Protected Shared Function WithModal(ByVal opens As Action, ByVal onShown As Action(Of Form)) As String
        Dim shownType As String = Nothing
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) Not TypeOf o Is ActApplication)
                               If f Is Nothing OrElse Not f.Visible Then Return
                               t.Stop()
                               shownType = f.GetType.Name
                               Try
                                   onShown(f)
                               Finally
                                   f.Close()
                               End Try
                           End Sub
        t.Start()
        opens()
        t.Stop()
        Return shownType
    End Function

    ''' <summary>Clicks the toolbar button and hands the link dialog to onShown.</summary>
    Protected Sub WithDialog(ByVal toolbar As String, ByVal button As String, ByVal onShown As Action(Of Form))
        Assert.Equal("formMain", WithModal(Sub() ToolbarButton(toolbar, button).PerformClick(), onShown))
    End Sub

    Protected Shared Function Field(ByVal dialog As Form, ByVal name As String) As String
        Return dialog.Controls(name).Text
    End Function

    Protected Shared Sub Check(ByVal dialog As Form, ByVal name As String, ByVal value As Boolean)
        CType(dialog.Controls(name), CheckBox).Checked = value
    End Sub

    ''' <summary>Clicks the icon button of an edit field of the dialog.</summary>
    Protected Shared Sub ClickIcon(ByVal dialog As Form, ByVal name As String)
        CType(dialog.Controls(name).Controls("Button"), Button).PerformClick()
    End Sub

    ''' <summary>The text of Mono's message box.</summary>
    Protected Shared Function MessageText(ByVal box As Form) As String
        Return CStr(box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
    End Function

    ''' <summary>Runs the link handler as the registered command would, and returns its exit code.</summary>
    Protected Shared Function RunHandler(ByVal argument As String) As Integer
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(PlugInsFolder, "linktoact.exe") & """ """ & argument & """") With {.UseShellExecute = False})
        p.WaitForExit()
        Return p.ExitCode
    End Function

    ''' <summary>
    ''' Pumps while the listener polls, closing each message box it shows, until the condition holds
    ''' (by default: no link file is left); returns the boxes' texts.
    ''' </summary>
    Protected Shared Function NoLinkFileLeft() As Boolean
        Return IO.Directory.GetFiles(Temp, LinkPrefix & "*").Length = 0
    End Function

    Protected Function PollMessages(Optional ByVal handled As Func(Of Boolean) = Nothing) As List(Of String)
        Dim texts As New List(Of String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f.GetType.Name = "MessageBoxForm").ToList
                                   texts.Add(MessageText(box))
                                   box.Close()
                               Next
                           End Sub
        t.Start()
        WaitFor(If(handled, AddressOf NoLinkFileLeft))
        t.Stop()
        Return texts
    End Function
End Class
