Imports Microsoft.Win32
Imports System.Windows.Forms

''' <summary>
''' Registers the linktoact URL protocol and the .lta extension under HKEY_CLASSES_ROOT. Every
''' registry step catches its own errors and just skips the work.
''' </summary>
Public Module modInsertRegistry
    Public Sub InsertRegistry()
        RegHyperlink()
        RegShortcut()
    End Sub

    ''' <summary>
    ''' .lta is mapped to the linktoact class only when the key is absent; an existing key is left
    ''' alone whatever its value.
    ''' </summary>
    Private Sub RegShortcut()
        Dim Installed As Boolean = False
        Dim rKey As RegistryKey
        Try
            rKey = Registry.ClassesRoot.OpenSubKey(".lta")
            If Not (rKey Is Nothing) Then
                Installed = True
                rKey.Close()
            End If
        Catch ex As Exception
            ' no problem
        End Try
        If Not Installed Then
            Try
                rKey = Registry.ClassesRoot.CreateSubKey(".lta")
                rKey.SetValue("", "linktoact")
                rKey.Close()
            Catch ex As Exception
                ' couldn't insert key
            End Try
        End If

    End Sub

    Private Sub RegHyperlink()
        Dim ID As String = "linktoact"
        ' The handler path comes from the host's startup folder, so the entry depends on where the
        ' host runs.
        Dim Command As String = Application.StartupPath & "\Plugins\linktoact.exe"
        Dim Installed As Boolean = False
        Dim rKey As RegistryKey
        Dim rKeyRoot As RegistryKey
        Try
            rKey = Registry.ClassesRoot.OpenSubKey(ID & "\shell\open\command")
            If Not (rKey Is Nothing) Then
                ' Only an exact match of the quoted exe plus "%1" counts as installed. A moved
                ' host produces a mismatch and triggers re-registration.
                If rKey.GetValue("") = """" & Command & """" & " ""%1""" Then
                    Installed = True
                End If
                rKey.Close()
            End If
        Catch ex As Exception
            ' no problem
        End Try
        If Not Installed Then
            ' try to remove old entries
            Try
                rKey = Registry.ClassesRoot.OpenSubKey(ID)
                If Not (rKey Is Nothing) Then
                    rKey.Close()
                    ' The whole old tree is deleted so that no stale subkeys survive the rewrite
                    ' below.
                    Registry.ClassesRoot.DeleteSubKeyTree(ID)
                End If
            Catch ex As Exception
                ' no problem
            End Try
            Try
                Dim newrKey As RegistryKey
                rKeyRoot = Registry.ClassesRoot.CreateSubKey(ID)
                rKeyRoot.SetValue("", "URL: " & ID & " Protocol")
                ' An empty "URL Protocol" value is what makes Windows treat linktoact as a URL
                ' scheme.
                rKeyRoot.SetValue("URL Protocol", "")
                newrKey = rKeyRoot.CreateSubKey("shell\open\command")
                ' The shell replaces "%1" with the clicked URL, and the quotes keep paths with
                ' spaces intact.
                newrKey.SetValue("", """" & Command & """" & " ""%1""")
                newrKey.Close()
                rKeyRoot.Close()
            Catch ex As Exception
                ' couldn't insert key
            End Try
        End If

    End Sub

End Module
