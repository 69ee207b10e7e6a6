Option Strict On
Option Explicit On
Option Infer On

Imports RalleDor.DataModel

Friend Module modBrowser
    Friend Function VerifyRepairURL(ByVal szURL As String) As String
        If BrowserIsValidURL(szURL) = False Then
            szURL = BrowserRepairURL(szURL)
        End If

        Return szURL
    End Function
    Friend Function BrowserIsValidURL(ByVal szURL As String) As Boolean
        ' Checking the length first keeps Substring in range for short strings.
        If szURL.Length < 7 Then Return False
        If UCase(szURL.Substring(0, 7)) = "HTTP://" Then Return True
        If szURL.Length >= 8 Then
            If UCase(szURL.Substring(0, 8)) = "HTTPS://" Then Return True
        End If

        Return False
    End Function
    Friend Function BrowserRepairURL(ByVal szURL As String) As String
        szURL = "http://" & szURL
        Return szURL
    End Function
    Friend Function BrowserGetDomainFromURL(ByVal szURL As String, Optional ByVal bSubDomain As Boolean = False) As String
        ' Repairing first means the string has a "://" for the pattern to anchor on.
        szURL = modBrowser.VerifyRepairURL(szURL)
        Dim regex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("://(?<host>([a-z\d][-a-z\d]*[a-z\d]\.)*[a-z][-a-z\d]+[a-z])", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If regex.IsMatch(szURL) Then
            szURL = regex.Match(szURL).Result("${host}")
            If bSubDomain Then
                Dim arrSplit() As String = Split(szURL, ".")
                If arrSplit.Length > 0 Then
                    Return arrSplit(0)
                End If
            End If
        End If
        szURL = Replace(szURL, "www.", "", Compare:=CompareMethod.Text)
        Return szURL
    End Function
End Module
