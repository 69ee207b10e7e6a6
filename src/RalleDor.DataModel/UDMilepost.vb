''' <summary>
''' A milepost node in the tree, built on UDObject rather than UDElement, so no type label is set
''' here. Its one menu entry deletes it through the inherited DeleteMe, and no rename is offered.
''' </summary>
Public Class UDMilepost
    Inherits UDObject

    Public Sub New()
        Me.txtTreeIcon = "/Classes/UDElements/UDProductivity/milepost48.png"
        Me.txtTreeIconSelected = "/Classes/UDElements/UDProductivity/milepost48.png"
    End Sub

    Public Sub New(ByVal szName As String, ByVal objParent As UDObject)
        Me.m_objParent = objParent
        Me.txtName = szName
        Me.txtTreeIcon = "/Classes/UDElements/UDProductivity/milepost48.png"
        Me.txtTreeIconSelected = "/Classes/UDElements/UDProductivity/milepost48.png"
    End Sub

    Public Overrides Function GetContextMenu() As System.Windows.Controls.ContextMenu
        Dim objContextMenu As New System.Windows.Controls.ContextMenu

        objContextMenu.Items.Add(modMain.NewContextMenuItem("Delete Milepost", AddressOf DeleteMe, True))

        Return objContextMenu
    End Function

End Class
