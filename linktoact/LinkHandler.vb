''' <summary>
''' The link handler that modInsertRegistry registers for the linktoact URL protocol and the .lta
''' file type: linktoact.exe "%1". It hands the link to the plug-in by writing the empty file
''' %TEMP%\linktoact_[user]_[tag][32 hex].lti, which CheckListener polls for.
''' </summary>
Module LinkHandler
    ''' <summary>
    ''' The argument is a link (linktoact://con[32 hex], also com, grp or opp; a browser may add a
    ''' trailing "/") or the path of a shortcut file ([name]_con[32 hex].lta or con[32 hex].lta).
    ''' An argument that holds no such link writes nothing and returns 1.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then Return 1
        Dim m As Match = Regex.Match(args(0).Trim, "(con|com|grp|opp)([0-9a-f]{32})(/|\.lta)?$", RegexOptions.IgnoreCase)
        If Not m.Success Then Return 1
        ' The same seven characters that CheckListener strips from the user name.
        Dim user As String = Environment.UserName.Replace(":", "").Replace(".", "").Replace("!", "").Replace(">", "").Replace("<", "").Replace("|", "").Replace("?", "")
        Dim fileName As String = "linktoact_" & user & "_" & m.Groups(1).Value.ToLower & m.Groups(2).Value & ".lti"
        IO.File.Create(IO.Path.Combine(Environment.GetEnvironmentVariable("TEMP"), fileName)).Close()
        Return 0
    End Function
End Module
