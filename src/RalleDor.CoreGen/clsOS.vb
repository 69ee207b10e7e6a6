Imports System.Environment

Public Class clsOS
    ''' <summary>
    ''' The type stays Other when the constructor finds no matching case, such as Windows reporting
    ''' 6.3 or 10.0, or an exception during detection.
    ''' </summary>
    Private m_Type As eType = eType.Other
    Public ReadOnly Property Type() As eType
        Get
            Return m_Type
        End Get
    End Property
    Public ReadOnly Property OSName() As String
        Get
            ' Only the "Win" text is rewritten: WinXP becomes "Windows XP" and WinNT3_5 becomes
            ' "Windows NT3_5". Vista, Unix and Other come back unchanged.
            Return m_Type.ToString.Replace("Win", "Windows ")
        End Get
    End Property
    Public ReadOnly Property IsVistaGroup() As Boolean
        Get
            ' This is True for the NT 6.x types set by the constructor, plus Win2008.
            If m_Type = eType.Win8 Or m_Type = eType.Win7 Or m_Type = eType.Vista Or m_Type = eType.Win2008 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property PlatformPrecision() As Integer
        Get
            Try
                ' A 32-bit process on a 64-bit system sees x86 here, and the system's own architecture
                ' in PROCESSOR_ARCHITEW6432.
                Dim prec As String = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432")
                If String.IsNullOrEmpty(prec) Then prec = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE")
                ' An empty value, or one starting with "x86" in any case, means 32; anything else,
                ' such as "AMD64", means 64. IIf returns an Object, which is converted to Integer.
                Return IIf(String.IsNullOrEmpty(prec) Or String.Compare(prec, 0, "x86", 0, 3, True) = 0, 32, 64)
            Catch ex As Exception
                ' 0 signals that the check failed, as distinct from 32 or 64.
                Return 0
            End Try
        End Get
    End Property
    ''' <summary>
    ''' This reports the bitness of the process, while PlatformPrecision reports the system's. A
    ''' 32-bit process on 64-bit Windows gets 64 there and 32 here.
    ''' </summary>
    Public ReadOnly Property RunningPrecision() As Integer
        Get
            Try
                '-- Get the size of an IntPtr. 
                '-- On 32 bit computers, IntPtr will be 4 bytes. 
                '-- On 64 bit computers, IntPtr will be 8 bytes. 
                If IntPtr.Size = 8 Then
                    '-- 64 bit
                    Return 64
                Else
                    '-- 32 bit
                    Return 32
                End If
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public Sub New()
        Try
            ' Environment.OSVersion is read only here, at construction, and m_Type is set nowhere
            ' else, so Type never changes afterwards.
            Select Case OSVersion.Platform
                Case PlatformID.Win32Windows
                    ' Windows 9x is told apart by minor version: 0 is 95, 10 is 98 and 90 is ME.
                    ' Any other minor version leaves Other.
                    Select Case OSVersion.Version.Minor
                        Case 0
                            m_Type = eType.Win95
                        Case 10
                            If OSVersion.Version.Revision.ToString = "2222A" Then
                                '98SE
                                m_Type = eType.Win98SE
                            Else
                                m_Type = eType.Win98
                            End If
                        Case 90
                            m_Type = eType.WinME
                    End Select
                Case PlatformID.Win32NT
                    ' NT is split by major and then minor version: 5.0 is 2000, 5.1 is XP and 5.2
                    ' is 2003, while 6.0 is Vista, 6.1 is 7 and 6.2 is 8.
                    Select Case OSVersion.Version.Major
                        Case 3
                            m_Type = eType.WinNT3_5
                        Case 4
                            m_Type = eType.WinNT4
                        Case 5
                            Select Case OSVersion.Version.Minor
                                Case 0
                                    m_Type = eType.Win2000
                                Case 1
                                    m_Type = eType.WinXP
                                Case 2
                                    m_Type = eType.Win2003
                            End Select
                        Case 6
                            Select Case OSVersion.Version.Minor
                                Case 0
                                    m_Type = eType.Vista
                                Case 1
                                    m_Type = eType.Win7
                                Case 2
                                    m_Type = eType.Win8
                            End Select
                    End Select
                Case PlatformID.WinCE
                    m_Type = eType.WinCE
                Case PlatformID.Unix
                    m_Type = eType.Unix
            End Select
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Other is the first member, so it is also the enum's default value, 0.
    ''' </summary>
    Public Enum eType
        Other
        Win95
        Win98
        Win98SE
        WinME
        WinNT3_5
        WinNT4
        Win2000
        WinXP
        Win2003
        Vista
        Win2008
        Win7
        Win8
        Unix
        MAC
        WinCE
    End Enum
End Class
