Imports System.Windows.Input
Imports RalleDor.DataModel

''' <summary>
''' A list row for one item with its icon, its name and its document's name. It only raises the
''' clicks it accepts; the owner decides what a click opens.
''' </summary>
Partial Public Class ctlListViewDetailItem

    Private m_objItem As UDObject
    Private m_eButtonClicks As eButtonClicks

    ''' <summary>
    ''' Right accepts only the right click; LeftAndRight accepts both.
    ''' </summary>
    Public Enum eButtonClicks
        LeftAndRight
        Right
    End Enum

    Public Enum eStyle
        Normal
    End Enum

    Public Event LeftMouseClick(ByVal objItem As UDObject)
    Public Event RightMouseClick(ByVal objItem As UDObject)

    Public Sub New(ByVal objItem As UDObject, ByVal eClicks As eButtonClicks, ByVal objStyle As eStyle)
        InitializeComponent()

        m_objItem = objItem
        m_eButtonClicks = eClicks

        txtTitle.Text = objItem.txtName
        txtDetail.Text = objItem.objDocument.txtName
        imgType.Source = objItem.imgTreeViewImage
    End Sub

    Private Sub ctlListViewDetailItem_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseLeftButtonUp
        If m_eButtonClicks <> eButtonClicks.LeftAndRight Then Exit Sub
        RaiseEvent LeftMouseClick(m_objItem)
        e.Handled = True
    End Sub

    Private Sub ctlListViewDetailItem_MouseRightButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseRightButtonUp
        RaiseEvent RightMouseClick(m_objItem)
        e.Handled = True
    End Sub

End Class
