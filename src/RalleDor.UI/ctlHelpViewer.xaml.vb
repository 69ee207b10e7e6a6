' Wraps a help viewer with a title header. ResourceFile is passed straight through to the inner
' viewer, and the header's image and text are exposed as properties.
Imports System.Windows
Imports System.Windows.Media

Public Class ctlHelpViewer

    Public Property ResourceFile As String
        Get
            Return objHV.ResourceFile
        End Get
        Set(ByVal szFilename As String)

            objHV.ResourceFile = szFilename

        End Set
    End Property

    Public Property TitleImage As ImageSource
        Get
            Return imgTitleImage.Source
        End Get
        Set(ByVal Value As ImageSource)
            Me.imgTitleImage.Source = Value
        End Set
    End Property


    Public Property TitleText As String
        Get
            Return tbTitleText.Text
        End Get
        Set(ByVal Value As String)
            tbTitleText.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting True collapses the header row to zero height and hides its canvas. Setting False
    ''' does nothing, so this property cannot bring the header back.
    ''' </summary>
    Public WriteOnly Property HideHeader As Boolean
        Set(ByVal bValue As Boolean)

            If bValue = True Then

                Me.grdMain.RowDefinitions(0).Height = New GridLength(0)
                modMain.SetVisibility(cnvHeader, False, True)

            End If

        End Set
    End Property

End Class
