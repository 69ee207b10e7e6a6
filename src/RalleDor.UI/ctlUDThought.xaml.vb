' Hosts a single thought: setting objItem returns to the first tab and hands the thought to the
' embedded objThoughts editor. Edits in the editor mark the thought as changed. When the thought
' raises GiveMeYourDataRequest, the editor syncs its content back into it. Tab changes are
' reported through AddToHistory, except for the help tab, which loads its content only once.
' Redirect requests from the editor are passed on as ThoughtSelected.
Imports RalleDor.DataModel

Public Class ctlUDThought
  'Basics
  Inherits System.Windows.Controls.UserControl

#Region "Class Variables"
  Private WithEvents m_objItem As UDThought
  Public Event AddToHistory(objItem As UDObject, TabIndex As Short)

  Dim m_bHelpLoaded As Boolean = False
#End Region

  Public Property objItem As UDObject
    Get
      Return m_objItem
    End Get
    Set(ByVal value As UDObject)
      m_objItem = value
      BindControls()
    End Set
  End Property

  Private Sub BindControls()
    If tbMain.SelectedIndex <> 0 Then
      ' Changing the index raises SelectionChanged, which reports the history entry itself, so the
      ' event is raised directly only when tab 0 is already selected.
      SetTabIndex(0)
    Else
      RaiseEvent AddToHistory(m_objItem, 0)
    End If

    objThoughts.objThought = m_objItem
    objThoughts.Restricted = bRestricted
  End Sub

  Private Sub objThoughts_HasChanged() Handles objThoughts.HasChanged
    m_objItem.SetChanged()
  End Sub

  Friend Sub PushToObject() Handles m_objItem.GiveMeYourDataRequest
    objThoughts.SyncToThoughtObject()
  End Sub

  Private Sub tbMain_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles tbMain.SelectionChanged
    If m_objItem Is Nothing Or Not e.Source Is tbMain Then Return

    If tbMain.SelectedItem Is tabHelp Then  'Load the help
      If m_bHelpLoaded Then Return
      m_bHelpLoaded = True
      objHelp.Navigate(System.Windows.Application.Current.MainWindow, False, "", "")
    Else
      RaiseEvent AddToHistory(m_objItem, CType(tbMain.SelectedIndex, Int16))
    End If
  End Sub

  Public Sub SetTabIndex(ByVal TabIndex As Int16)
    tbMain.SelectedIndex = TabIndex
  End Sub

  ''' <summary>
  ''' The thought's canvas is on the first tab.
  ''' </summary>
  Public Sub ShowThoughtTab()
    SetTabIndex(0)
  End Sub

  Public Event ThoughtSelected(objThought As UDObject)

  Private Sub objThoughts_ThoughtRedirectRequest(objThought As UDThought) Handles objThoughts.ThoughtRedirectRequest
    RaiseEvent ThoughtSelected(objThought)
  End Sub

End Class
