''' <summary>
''' Represents one event in the document tree. Both constructors give it the same icon for the
''' normal and selected tree states, and the two-argument form also sets its name and parent. Its
''' context menu offers rename and delete through handlers inherited from UDElement.
''' </summary>
Public Class UDEvent
    Inherits UDElement

    Public Sub New()
        Me.txtTreeIcon = "/Classes/UDElements/UDEvents/event48.png"
        Me.txtTreeIconSelected = "/Classes/UDElements/UDEvents/event48.png"
    End Sub

    Public Sub New(ByVal szName As String, ByVal objParent As UDObject)
        Me.m_objParent = objParent
        Me.txtName = szName
        Me.txtTreeIcon = "/Classes/UDElements/UDEvents/event48.png"
        Me.txtTreeIconSelected = "/Classes/UDElements/UDEvents/event48.png"
    End Sub

    ''' <summary>
    ''' Fixed type label "Event", returned in place of the UDElement base value whatever the item's
    ''' name is.
    ''' </summary>
    Public Overrides ReadOnly Property txtType() As String
        Get
            Return "Event"
        End Get
    End Property


    Public Overrides Function GetContextMenu() As System.Windows.Controls.ContextMenu
        Dim objContextMenu As New System.Windows.Controls.ContextMenu

        objContextMenu.Items.Add(modMain.NewContextMenuItem("Rename Event", AddressOf RenameMe, True))
        objContextMenu.Items.Add(New System.Windows.Controls.Separator)
        objContextMenu.Items.Add(modMain.NewContextMenuItem("Delete Event", AddressOf DeleteMe, True))

        Return objContextMenu
    End Function

End Class
