''' <summary>
''' A heading row for a list, with its text fixed when the row is created.
''' </summary>
Public Class ctlListViewSeparator
    Public Sub New(szTitle As String)
        InitializeComponent()

        txtTitle.Text = szTitle
    End Sub

End Class
