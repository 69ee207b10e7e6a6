''' <summary>
''' Supplies random character names from three embedded lists of male first, female first and last
''' names. The lists load lazily through _CheckLoadData on the first request, or through Load, which
''' rebuilds them on every call. GetRandomName picks by eNameType and reports the 1-based positions
''' it used, so callers can refer back to the exact entries.
''' </summary>
Public Class clsCharacterNameDictionary
    Public Enum eNameType
        Any
        FemaleComplete
        MaleComplete
        FemaleName
        MaleName
        LastName
    End Enum

    ''' <summary>
    ''' VB Collection objects are 1-based, and _GetRandomName's index range depends on that.
    ''' </summary>
    Private m_objFemaleFirstNames As Collection = New Collection
    Private m_objMaleFirstNames As Collection = New Collection
    Private m_objLastNames As Collection = New Collection
    Private m_objRand As Random = New Random
    Private m_isLoaded As Boolean = False

    Public ReadOnly Property isLoaded() As Boolean
        Get
            Return m_isLoaded
        End Get
    End Property

    Public Function Load() As Boolean
        If _LoadPersonFile("PersonMaleNames.txt", m_objMaleFirstNames) = False Then Return False
        If _LoadPersonFile("PersonFemaleNames.txt", m_objFemaleFirstNames) = False Then Return False
        If _LoadPersonFile("PersonLastNames.txt", m_objLastNames) = False Then Return False
        m_isLoaded = True
        Return True
    End Function

    Public Function GetRandomName(ByVal eNameType As eNameType) As String
        Dim id As Long
        ' The same variable receives both positions and is then discarded.
        Return GetRandomName(eNameType, id, id)
    End Function

    ''' <summary>
    ''' Only the positions for the parts used are written: LastName leaves idFirst untouched.
    ''' </summary>
    Public Function GetRandomName(ByVal eNameType As RalleDor.Dictionary.clsCharacterNameDictionary.eNameType, ByRef idFirst As Long, ByRef idLast As Long) As String
        Select Case eNameType
            Case eNameType.MaleName
                Return _GetRandomName(m_objMaleFirstNames, idFirst)

            Case eNameType.FemaleName
                Return _GetRandomName(m_objFemaleFirstNames, idFirst)

            Case eNameType.LastName
                Return _GetRandomName(m_objLastNames, idLast)

            Case eNameType.MaleComplete
                Return _GetRandomName(m_objMaleFirstNames, idFirst) & " " & _GetRandomName(m_objLastNames, idLast)

            Case eNameType.FemaleComplete
                Return _GetRandomName(m_objFemaleFirstNames, idFirst) & " " & _GetRandomName(m_objLastNames, idLast)

            Case eNameType.Any
                ' Next(0, 5) returns 0 to 4, so each of the five kinds has an equal chance. Case
                ' Else covers 4.
                Select Case m_objRand.Next(0, 5)
                    Case 0
                        Return _GetRandomName(m_objMaleFirstNames, idFirst)
                    Case 1
                        Return _GetRandomName(m_objFemaleFirstNames, idFirst)
                    Case 2
                        Return _GetRandomName(m_objLastNames, idLast)
                    Case 3
                        Return _GetRandomName(m_objMaleFirstNames, idFirst) & " " & _GetRandomName(m_objLastNames, idLast)
                    Case Else
                        Return _GetRandomName(m_objFemaleFirstNames, idFirst) & " " & _GetRandomName(m_objLastNames, idLast)
                End Select

        End Select
        Return ""
    End Function

    Private Function _CheckLoadData() As Boolean
        If m_isLoaded Then Return True
        Return Load()
    End Function

    Private Function _GetRandomName(ByVal col As Collection, ByRef id As Long) As String
        If (_CheckLoadData = False) Then Return ""
        Dim szName As String = ""
        Try
            ' Gives 1 to Count, matching the 1-based index. For an empty collection id becomes 1,
            ' indexing throws, and the name comes back empty.
            id = m_objRand.Next(1, col.Count + 1)
            szName = col(id)
        Catch ex As Exception

        End Try
        Return szName
    End Function

    Private Function _LoadPersonFile(ByVal szFile As String, ByRef objCollection As Collection) As Boolean
        Try
            Dim szLine As String
            objCollection.Clear()

            Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim szAsm As String = assembly.GetName.Name
            Dim stream As System.IO.Stream = assembly.GetManifestResourceStream(szAsm & "." & szFile)
            If stream IsNot Nothing Then
                ' With no encoding given, the reader uses its default of UTF-8 and detects
                ' byte-order marks.
                Using objReader As System.IO.StreamReader = New System.IO.StreamReader(stream)

                    While objReader.EndOfStream() = False
                        szLine = objReader.ReadLine()
                        szLine = Trim(szLine)
                        szLine = LCase(szLine)
                        szLine = UCase(szLine.Substring(0, 1)) & szLine.Substring(1)
                        objCollection.Add(szLine)
                    End While
                End Using

                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function
End Class
