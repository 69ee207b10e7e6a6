Imports System.Printing

Public Class clsPrintQueue
    Public Name As String
    Public Queue As PrintQueue
    ''' <summary>
    ''' This returns Name, so list controls that show these objects display the queue name.
    ''' </summary>
    Public Overloads Overrides Function ToString() As String
        Return Name
    End Function
    Public Sub New(ByVal szName As String, ByVal objQueue As PrintQueue)
        Name = szName
        Queue = objQueue
    End Sub
End Class
