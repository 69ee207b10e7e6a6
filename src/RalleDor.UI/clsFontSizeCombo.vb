' Font-size combo box prefilled with the integers 6 through 120 inclusive, one item each.
Imports System.Windows.Controls
Public Class clsFontSizeCombo
    Inherits Controls.ComboBox


    Public Sub New()
        MyBase.new()


        Dim X As Integer = 6
        Do While X <= 120

            Me.Items.Add(X)
            X = X + 1
        Loop

    End Sub


End Class
