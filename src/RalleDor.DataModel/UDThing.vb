''' <summary>
''' Represents one thing in the document tree. Both constructors give it the same icon for the
''' normal and selected tree states, and the two-argument form also sets its name and parent. Its
''' context menu offers rename and delete through handlers inherited from UDElement.
''' </summary>
Public Class UDThing
    Inherits UDElement

    Public Sub New()
        Me.txtTreeIcon = "/Classes/UDElements/UDThings/thing48.png"
        Me.txtTreeIconSelected = "/Classes/UDElements/UDThings/thing48.png"
    End Sub

    Public Sub New(ByVal szName As String, ByVal objParent As UDObject)
        Me.m_objParent = objParent
        Me.txtName = szName
        Me.txtTreeIcon = "/Classes/UDElements/UDThings/thing48.png"
        Me.txtTreeIconSelected = "/Classes/UDElements/UDThings/thing48.png"
    End Sub

    ''' <summary>
    ''' Fixed type label "Thing", returned in place of the UDElement base value whatever the item's
    ''' name is.
    ''' </summary>
    Public Overrides ReadOnly Property txtType() As String
        Get
            Return "Thing"
        End Get
    End Property


    Public Overrides Function GetContextMenu() As System.Windows.Controls.ContextMenu
        Dim objContextMenu As New System.Windows.Controls.ContextMenu

        objContextMenu.Items.Add(modMain.NewContextMenuItem("Rename Thing", AddressOf RenameMe, True))
        objContextMenu.Items.Add(New System.Windows.Controls.Separator)
        objContextMenu.Items.Add(modMain.NewContextMenuItem("Delete Thing", AddressOf DeleteMe, True))

        Return objContextMenu
    End Function

End Class
