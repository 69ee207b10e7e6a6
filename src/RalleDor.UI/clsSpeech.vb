''' <summary>
''' Wraps a private _SpeechInterface that is created on the first Speak or GetInstalledVoiceNames
''' call, and passes its events on unchanged.
''' </summary>
Public Class clsSpeech
    WithEvents m_objSpeechInterface As _SpeechInterface
    Private m_szError As String

    Public Event ErrorAlert(ByVal szError As String)
    Public Event Finished()

    ''' <summary>
    ''' An event that will fire every time the speech engine starts to read a new word.
    ''' </summary>
    ''' <param name="szWord">The word that is about to be spoken.</param>
    ''' <param name="iCharPos">The character position of the word, e.g. in the line this is the word's offset from the starting char.</param>
    ''' <param name="iWordLength">The length of the word in characters.</param>
    Public Event ReadingWord(ByVal szWord As String, ByVal iCharPos As Integer, ByVal iWordLength As Integer)

    ''' <summary>
    ''' Start the speech thread and pass the given text to it
    ''' </summary>
    ''' <param name="szText">The text to vocalise.</param>
    Public Function Speak(ByVal szText As String, Optional ByVal iRate As Integer = -2, Optional ByVal bWaitToFinish As Boolean = False) As Boolean
        ' If creating the interface throws, the message goes only to SpeechError and no ErrorAlert
        ' is raised.
        If Not _Initialise() Then Return False

        m_objSpeechInterface.iRate = iRate
        ' True only means the speech thread was started. The end of speech is signalled by
        ' Finished.
        Return m_objSpeechInterface.Speak(szText, bWaitToFinish)

    End Function

    ''' <summary>
    ''' Immediately stops the speech synthesizer speaking.
    ''' </summary>
    Public Sub Halt()
        ' Before any Speak or voice query the interface does not exist yet, so Halt does nothing.
        If (Not m_objSpeechInterface Is Nothing) Then
            If (m_objSpeechInterface.isReading) Then
                m_objSpeechInterface.Halt()
            End If
        End If
    End Sub

    Public Function GetInstalledVoiceNames() As Collection
        If Not _Initialise() Then Return Nothing
        Return m_objSpeechInterface.GetInstalledVoiceNames()
    End Function

    Private Sub m_objSpeechInterface_Finished() Handles m_objSpeechInterface.Finished
        RaiseEvent Finished()
    End Sub

    Private Sub m_objSpeechInterface_ErrorAlert(ByVal szError As String) Handles m_objSpeechInterface.ErrorAlert
        RaiseEvent ErrorAlert(szError)
    End Sub

    Private Sub m_objSpeechInterface_ReadingWord(ByVal szWord As String, ByVal iCharPos As Integer, ByVal iWordLength As Integer) Handles m_objSpeechInterface.ReadingWord
        RaiseEvent ReadingWord(szWord, iCharPos, iWordLength)
    End Sub

    Private Function _Initialise() As Boolean
        ' Cleared on every call, so SpeechError holds only the latest failure.
        m_szError = ""

        Try

            If (m_objSpeechInterface Is Nothing) Then
                m_objSpeechInterface = New _SpeechInterface()
            End If

            Return True

        Catch ex As Exception
            m_szError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A second handler for the same ErrorAlert as the one that forwards it. Both run, so
    ''' SpeechError keeps the last message that was also raised.
    ''' </summary>
    Private Sub _ErrorEvent(ByVal szError As String) Handles m_objSpeechInterface.ErrorAlert
        m_szError = szError
    End Sub

    Public ReadOnly Property SpeechError() As String
        Get
            Return m_szError
        End Get
    End Property

    Public ReadOnly Property isReading() As Boolean
        Get
            If m_objSpeechInterface Is Nothing Then Return False
            Return m_objSpeechInterface.isReading
        End Get
    End Property

    ''' <summary>
    ''' One SpeechSynthesizer lives as long as this object, and every Speak call starts a new thread
    ''' that uses it.
    ''' </summary>
    Private Class _SpeechInterface
        WithEvents m_objSpeech As New System.Speech.Synthesis.SpeechSynthesizer()

        Public Event ErrorAlert(ByVal szError As String)
        Public Event Finished()

        ''' <summary>
        ''' An event that will fire every time the speech engine starts to read a new word.
        ''' </summary>
        ''' <param name="szWord">The word that is about to be spoken.</param>
        ''' <param name="iCharPos">The character position of the word, e.g. in the line this is the word's offset from the starting char.</param>
        ''' <param name="iWordLength">The length of the word in characters.</param>
        Public Event ReadingWord(ByVal szWord As String, ByVal iCharPos As Integer, ByVal iWordLength As Integer)

        Private m_threadSpeak As System.Threading.Thread
        Private m_szCurrentSpeech As String

        Private m_isSpeaking As Boolean = False

        ''' <summary>
        ''' Copied to SpeechSynthesizer.Rate, which accepts -10 to 10. clsSpeech.Speak overwrites it
        ''' before every call, with -2 by default.
        ''' </summary>
        Public iRate As Integer = -1

        Public ReadOnly Property isReading() As Boolean
            Get
                Return m_isSpeaking
            End Get
        End Property

        Public Function GetInstalledVoiceNames() As Collection
            Try
                Dim i As Integer
                Dim col As New Collection
                Dim col_ As System.Collections.ObjectModel.ReadOnlyCollection(Of System.Speech.Synthesis.InstalledVoice)
                col_ = m_objSpeech.GetInstalledVoices
                For i = 0 To col_.Count - 1
                    col.Add(col_.Item(i).VoiceInfo.Name)
                Next
                Return col
            Catch ex As Exception
                RaiseEvent ErrorAlert(ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Start the speech thread and pass the given text to it
        ''' </summary>
        ''' <param name="szText">The text to vocalise.</param>
        Public Function Speak(ByVal szText As String, Optional ByVal bWaitToFinish As Boolean = False) As Boolean
            Try

                ' An earlier speech thread is cancelled and allowed to end before the shared text
                ' and flag are reused.
                If (m_threadSpeak IsNot Nothing) Then
                    Do While m_threadSpeak.IsAlive
                        m_objSpeech.SpeakAsyncCancelAll()
                        m_threadSpeak.Join(100)
                    Loop
                End If

                m_szCurrentSpeech = szText

                m_threadSpeak = New System.Threading.Thread(AddressOf _SpeakThread)
                ' Set before Start, so isReading is already True when Speak returns, even if the
                ' thread has not run yet.
                m_isSpeaking = True

                m_threadSpeak.Start()
                If bWaitToFinish Then m_threadSpeak.Join()
                Return True

            Catch ex As Exception
                RaiseEvent ErrorAlert(ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Immediately stops the speech synthesizer speaking.
        ''' </summary>
        Public Sub Halt()
            m_objSpeech.SpeakAsyncCancelAll()
            m_isSpeaking = False

            ' Raised on the caller's thread, not on the speech thread.
            RaiseEvent Finished()
        End Sub

        Private Sub _SpeakThread()
            Try
                ' Drops anything still queued from earlier speech before the rate and voice are
                ' changed.
                m_objSpeech.SpeakAsyncCancelAll()
                m_objSpeech.Rate = iRate
                m_objSpeech.Volume = 100

                m_isSpeaking = True

                'Set to the default tts voice in the settings.
                Dim szVoice As String = My.Settings.txtTTSVoice

                'If this is the first time we've run then set the voice to be the first we find.
                If szVoice = "" Then
                    Dim col As System.Collections.ObjectModel.ReadOnlyCollection(Of System.Speech.Synthesis.InstalledVoice)
                    col = m_objSpeech.GetInstalledVoices
                    For Each _voice As System.Speech.Synthesis.InstalledVoice In col
                        If _voice.Enabled Then
                            szVoice = _voice.VoiceInfo.Name
                            My.Settings.txtTTSVoice = szVoice
                            Exit For
                        End If
                    Next
                End If

                ' Still empty only when no installed voice is enabled.
                If szVoice = "" Then
                    ProductMessageBox("The speech engine failed to start with no valid voices installed. Please check your text to speech settings in your control panel, ease of access settings.", MsgBoxStyle.OkOnly, "RalleDor")
                    ' Finished is raised so that listeners do not wait for speech that never
                    ' starts.
                    m_isSpeaking = False
                    RaiseEvent Finished()
                    Exit Sub
                End If

                m_objSpeech.SelectVoice(szVoice)

                ' This Speak blocks until the whole text is spoken, which is why it runs on a
                ' worker thread rather than the caller's.
                m_objSpeech.Speak(m_szCurrentSpeech)

                m_isSpeaking = False

                ' Raised on the worker thread, so WPF handlers must go through the dispatcher
                ' before touching controls.
                RaiseEvent Finished()

            Catch ex As Exception
                ' A cancelled speech arrives here as an OperationCanceledException and is not
                ' reported to the user as a failure. Halt raises Finished itself.
                If (Not TypeOf ex Is OperationCanceledException) Then
                    ProductMessageBox("The speech engine failed to start. Please check your text to speech settings in your control panel, ease of access settings.", MsgBoxStyle.OkOnly, "RalleDor")
                    m_isSpeaking = False
                    RaiseEvent Finished()
                End If
            End Try
        End Sub
    End Class
End Class
