Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports Act.UI
Imports System.Xml


''' <summary>
''' Reads a license XML file when constructed, decodes product ID, licence count, serial and version
''' from the hex key, and accepts the key only when its product ID matches the one passed in and its
''' first 15 characters match a key rebuilt from the names and those decoded fields.
''' </summary>
Public Class Licenser
    Private _ProductID As Integer
    Private _KeyFileName As String
    Private _Licensed As Boolean = False
    Private _KeyData As LicKeyData
    ''' <summary>
    ''' Year 1900 means "no trial limit"; IsTrialLimited checks only the year, so any parsed limit
    ''' date counts as a limit.
    ''' </summary>
    Private _TrialLimitDate As Date = New Date(1900, 1, 1)

    Public KeyNotValid As Boolean = False

    Public ReadOnly Property KeyData() As LicKeyData
        Get
            Return _KeyData
        End Get
    End Property

    Public ReadOnly Property IsTrialLimited() As Boolean
        Get
            Return Not (_TrialLimitDate.Year = 1900)
        End Get
    End Property

    Public ReadOnly Property IsTrialOver() As Boolean
        Get
            ' The limit day itself still counts: the trial ends at midnight after that day,
            ' because AddDays(1) is compared against the current time.
            Return IsTrialLimited AndAlso (Now >= _TrialLimitDate.AddDays(1))
        End Get
    End Property

    Public Property Licensed() As Boolean
        Get


            ' Before a fixed cutoff, an unlicensed state still reports True. After it, a
            ' trial-limited key is accepted only while the trial runs and the key validated;
            ' otherwise the stored flag is returned as is.
            If Not _Licensed And Now < New Date(2009, 9, 15) Then
                Return True
            End If
            If IsTrialLimited Then
                If Not IsTrialOver And _Licensed Then
                    Return True
                Else
                    Return False
                End If
            End If
            Return _Licensed
        End Get
        Set(ByVal value As Boolean)
            _Licensed = value
        End Set
    End Property

    ''' <summary>
    ''' Validate runs at once, so the licence state is settled when the constructor returns. With an
    ''' empty file name the XML load fails inside Load's catch, and decoding runs on whatever key
    ''' data is present.
    ''' </summary>
    Public Sub New(ByVal ProductID As Integer)
        _ProductID = ProductID
        _KeyFileName = ""
        Validate()
    End Sub
    Public Sub New(ByVal ProductID As Integer, ByVal KeyFileName As String)
        _ProductID = ProductID
        _KeyFileName = KeyFileName
        Validate()
    End Sub

    ''' <summary>
    ''' Load turns a "Full Demo until : dd.mm.yyyy" name3 into "dd.mm.yyyy----time-limited----".
    ''' Stripping the marker leaves ten characters, with the year at 6-9, the month at 3-4 and the
    ''' day at 0-1. A parse error is swallowed and keeps the 1900 value, which means no limit.
    ''' </summary>
    Private Sub Validate()
        Load(_KeyFileName)

        Try
            If _KeyData.Name3.Trim.EndsWith("----time-limited----") Then
                Dim dateString As String = _KeyData.Name3.Trim.Replace("----time-limited----", "")
                ' Any other length leaves the key without a trial limit.
                If dateString.Length = 10 Then
                    ' dd.mm.yyyy
                    _TrialLimitDate = New Date(CType(dateString.Substring(6, 4), Int32), _
                                               CType(dateString.Substring(3, 2), Integer), _
                                               CType(dateString.Substring(0, 2), Integer))
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub

    Private Function Load(ByVal strFileName As String) As Boolean
        Dim retVal As Boolean = True
        Dim objChild As XmlNode
        Dim objMainNode As XmlNode
        Dim impDoc As New XmlDocument
        ' With no resolver, external DTDs or entities in the license file are not fetched.
        impDoc.XmlResolver = Nothing

        Try

            impDoc.Load(strFileName)
            ' read main noes
            For Each objMainNode In impDoc.ChildNodes
                If objMainNode.NodeType = XmlNodeType.Element Then

                    ' for <license>
                    If objMainNode.Name.Equals("license") Then
                        ' read sub elements
                        For Each objChild In objMainNode.ChildNodes
                            If objChild.NodeType = XmlNodeType.Element Then
                                If objChild.Name.Equals("name1") Then
                                    _KeyData.Name1 = objChild.InnerText
                                ElseIf objChild.Name.Equals("name2") Then
                                    _KeyData.Name2 = objChild.InnerText
                                ElseIf objChild.Name.Equals("name3") Then
                                    _KeyData.Name3 = objChild.InnerText
                                    ' OrgName3 keeps the raw text because Name3 may be rewritten
                                    ' below. The rewritten form is the one CalcNameHash hashes.
                                    _KeyData.OrgName3 = _KeyData.Name3
                                    'For Time Limited Key
                                    If _KeyData.Name3.StartsWith("Full Demo until : ") Then
                                        _KeyData.Name3 = _KeyData.Name3.Replace("Full Demo until : ", "").Trim() & "----time-limited----"
                                    End If
                                ElseIf objChild.Name.Equals("regkey") Then
                                    _KeyData.Key = objChild.InnerText
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        Catch e As Exception
            ' A failed load only sets the return value. Decoding and validation still run, and
            ' Validate ignores the result.
            retVal = False
        End Try

        ' GetDataFromKey must run first, because ValidateKey rebuilds the key from the fields it
        ' decodes.
        GetDataFromKey()
        ValidateKey()
        Return retVal
    End Function

    Private Sub ValidateKey()
        _Licensed = False
        Try
            ' The comparison is case-insensitive and covers at most 15 characters (hash, product
            ' and serial), so the version part is not compared. Any exception, such as a missing
            ' key, leaves the key unlicensed.
            If (_KeyData.ProductID = _ProductID) AndAlso (String.Compare(GetKeyFromData(), 0, _KeyData.Key, 0, 15, True) = 0) Then
                _Licensed = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub GetDataFromKey()
        Dim KeyText As String
        Try
            ' Characters 5-6 are the product ID in hex. Any bad or short key falls back to 0 in
            ' each block.
            KeyText = _KeyData.Key.Substring(5, 2)
            _KeyData.ProductID = Convert.ToInt32(KeyText, 16)
        Catch ex As Exception
            _KeyData.ProductID = 0
        End Try
        Try
            ' Characters 7-8 and 10-13 skip the dash at 9. For example, the hex digits for 300042
            ' yield 3 licences and serial 42.
            KeyText = _KeyData.Key.Substring(7, 2) & _KeyData.Key.Substring(10, 4)
            _KeyData.Licenses = Convert.ToInt32(KeyText, 16)
        Catch ex As Exception
            _KeyData.Licenses = 0
        End Try
        _KeyData.Serial = _KeyData.Licenses Mod 100000
        _KeyData.Licenses = _KeyData.Licenses \ 100000

        Try
            KeyText = _KeyData.Key.Substring(15, 4)
            _KeyData.VersionMajor = Convert.ToInt32(KeyText, 16)
        Catch ex As Exception
            _KeyData.VersionMajor = 0
        End Try
        ' A four-digit hex version of 2005 splits into major 2, minor 5.
        _KeyData.VersionMinor = _KeyData.VersionMajor Mod 1000
        _KeyData.VersionMajor = _KeyData.VersionMajor \ 1000
    End Sub

    Private Function GetKeyFromData() As String
        Dim serial As Integer
        Dim version As Integer
        Dim keyoffset As String

        Dim KeyText As String

        serial = _KeyData.Licenses * 100000 + _KeyData.Serial
        version = _KeyData.VersionMajor * 1000 + _KeyData.VersionMinor

        keyoffset = CalcNameHash()
        ' The result is the 4-digit hash, then "-" at index 4, the product at 5-6 and six serial
        ' digits at 7-12. The insert at 9 splits the serial, and the version follows after another
        ' dash at 14, mirroring the layout GetDataFromKey reads.
        KeyText = keyoffset + "-" + _KeyData.ProductID.ToString("X2") + serial.ToString("X6")

        Return KeyText.Insert(9, "-") + "-" + version.ToString("X4")
    End Function

    Private Function CalcNameHash() As String
        Dim tmp As Integer
        Dim hashvar As Integer
        Dim hashname As String
        Dim i As Integer

        ' The seed mixes product ID, serial divided by (licences + 10), and the combined version
        ' divided by 10.
        hashvar = _KeyData.ProductID Xor (_KeyData.Serial \ (_KeyData.Licenses + 10)) _
                  Xor ((_KeyData.VersionMajor * 1000 + _KeyData.VersionMinor) \ 10)

        ' Name1 is padded to 90 characters, with Name2 inserted at 30 and Name3 at 60. Inserts
        ' lengthen the string, so the loop's 45 character pairs cover only its first 90
        ' characters; a Name1 over 30 characters gets Name2 spliced into it.
        hashname = _KeyData.Name1.PadRight(90, " "c)
        hashname = hashname.Insert(30, _KeyData.Name2)
        hashname = hashname.Insert(60, _KeyData.Name3)
        i = 0
        Do
            tmp = Convert.ToInt32(hashname.Chars(2 * i))
            ' Only the low byte of each character counts, and each pair's byte product is XORed
            ' into the hash.
            tmp = tmp And &HFF
            hashvar = hashvar Xor (tmp * (Convert.ToInt32(hashname.Chars(2 * i + 1)) And &HFF))
            i += 1
        Loop While i < 45
        Return hashvar.ToString("X4")
    End Function


End Class
