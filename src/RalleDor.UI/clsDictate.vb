Imports System.Speech.Recognition

''' <summary>
''' Dictation through the computer's speech recognition. Prepare loads a dictation grammar into the
''' shared recogniser; while isEnabled is True every recognised phrase is raised as TextDetected.
''' </summary>
Public Class clsDictate
    Private WithEvents m_objRecognizer As SpeechRecognizer

    Public Event TextDetected(ByVal szText As String)

    Public ReadOnly Property isPrepared As Boolean
        Get
            Return m_objRecognizer IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns False when no recogniser could be started, e.g. no microphone or speech
    ''' recognition is not set up.
    ''' </summary>
    Public Function Prepare() As Boolean
        Try
            m_objRecognizer = New SpeechRecognizer()
            m_objRecognizer.LoadGrammar(New DictationGrammar())
            Return True
        Catch ex As Exception
            m_objRecognizer = Nothing
            Return False
        End Try
    End Function

    Public Property isEnabled As Boolean
        Get
            Return isPrepared AndAlso m_objRecognizer.Enabled
        End Get
        Set(ByVal value As Boolean)
            m_objRecognizer.Enabled = value
        End Set
    End Property

    Private Sub m_objRecognizer_SpeechRecognized(ByVal sender As Object, ByVal e As SpeechRecognizedEventArgs) Handles m_objRecognizer.SpeechRecognized
        RaiseEvent TextDetected(e.Result.Text)
    End Sub

End Class
