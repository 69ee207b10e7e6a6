' Lists every section of the container's writing as a tickable item so the user can choose what to
' include. Assigning objUDC rebuilds the list from scratch, and the All and None buttons tick or
' untick every item. The mouse wheel anywhere over the control steps the zoom slider within its
' range.
Imports System.Windows
Imports System.Windows.Media
Imports RalleDor.DataModel

''' <summary>
''' Interaction logic for ctlPublishIncludes.xaml
''' </summary>
Partial Public Class ctlPublishIncludes
    Private m_objUDoc As UDContainer
    Public Property objUDC() As UDContainer
        Set(ByVal value As UDContainer)
            m_objUDoc = value
            Me.Populate()
        End Set
        Get
            Return m_objUDoc
        End Get
    End Property

    ''' <summary>
    ''' Clears old items first so reassigning the container never duplicates entries. It then adds
    ''' one item per section in collection order. m_objUDoc must not be Nothing here.
    ''' </summary>
    Private Sub Populate()
        spWriting.Children.Clear()

        Dim objWrt = m_objUDoc.objWriting

        For Each objSect In objWrt.objSections
            Dim objLVItem As New ctlSectionListViewItemTicked(objSect)
            objLVItem.Foreground = New SolidColorBrush(Media.Colors.Black)
            spWriting.Children.Add(objLVItem)
        Next
    End Sub

    Private Sub btIncludeNone_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btIncludeNone.Click
        ' The typed loop casts every child, which works because Populate adds only
        ' ctlSectionListViewItemTicked items.
        For Each objLVItem As ctlSectionListViewItemTicked In spWriting.Children
            objLVItem.CheckAll(False)
        Next
    End Sub

    Private Sub btIncludeAll_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btIncludeAll.Click
        For Each objLVItem As ctlSectionListViewItemTicked In spWriting.Children
            objLVItem.CheckAll(True)
        Next
    End Sub

    Private Sub Me_MouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles Me.MouseWheel
        ' Each wheel event moves the slider by a fixed 0.05 whatever the size of Delta, and a
        ' Delta of 0 counts as a decrease. For example, at 1.98 with Maximum 2.0, 2.03 is not
        ' below the maximum, so the value is clamped to 2.0.
        Dim iInc As Double = 0.05
        If e.Delta > 0 Then
            If sldZoom.Value + iInc < sldZoom.Maximum Then
                sldZoom.Value = sldZoom.Value + iInc
            Else
                sldZoom.Value = sldZoom.Maximum
            End If
        Else
            If sldZoom.Value - iInc > sldZoom.Minimum Then
                sldZoom.Value = sldZoom.Value - iInc
            Else
                sldZoom.Value = sldZoom.Minimum
            End If
        End If
        ' Handling the event keeps ancestors such as scroll viewers from also reacting to the
        ' wheel.
        e.Handled = True
    End Sub
End Class
