' Lists sections as tick boxes that choose what goes into publishing. Each row shows a section's
' name, tints its image by status, and builds child rows for its subsections when it loads.
' Ticking or unticking a row sets IsPublishIncluded on its own section only. CheckAll pushes one
' tick state through a row and all of its loaded children.
Imports System.ComponentModel
Imports System.Windows.Media
Imports RalleDor.DataModel
Imports System.Windows.Media.Effects

Partial Public Class ctlSectionListViewItemTicked
    Private m_objSection As UDSection
    Sub New(ByVal objSection As UDSection)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_objSection = objSection

    End Sub

    Private Sub ctlSectionListViewItemTicked_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.imgSection.ToolTip = m_objSection.txtName
        Me.txtTitle.Text = m_objSection.txtName
        ' Every row starts ticked when it loads, and the Checked handler marks its section as
        ' included for publishing when this changes the box.
        ckItem.IsChecked = True

        ' A status outside these three cases leaves the image without a shadow.
        Select Case m_objSection.Status
            Case UDObject.eStatus.Completed
                SetStatusAppearance(Colors.Red, 1.0, 2, 5)
            Case UDObject.eStatus.InProgess
                SetStatusAppearance(Colors.Yellow, 1.0, 2, 5)
            Case UDObject.eStatus.Draft
                SetStatusAppearance(Colors.GreenYellow, 1.0, 2, 5)
        End Select

        spSections.Children.Clear()

        'refresh list
        Dim objSection As UDSection
        Dim objItem As ctlSectionListViewItemTicked

        For Each objSection In m_objSection.objSections
            objItem = New ctlSectionListViewItemTicked(objSection)
            spSections.Children.Add(objItem)
        Next
    End Sub

    'Simple helper function to deal with status appearance
    Friend Overridable Sub SetStatusAppearance(objEffectColor As Color, _
                                        fEffectOpacity As Single, _
                                        iEffectShadowDepth As Integer, _
                                        iEffectBlurRadius As Integer, _
                                        Optional fOpacity As Single = 1.0)

        ' Under restriction, rows keep their default opacity and show no status colour.
        If bRestricted Then Exit Sub 'Ignore

        Me.Opacity = fOpacity

        Dim shadowEffect As DropShadowEffect = New DropShadowEffect()
        shadowEffect.Color = objEffectColor
        shadowEffect.BlurRadius = iEffectBlurRadius
        shadowEffect.Opacity = fEffectOpacity
        shadowEffect.ShadowDepth = iEffectShadowDepth

        imgSection.Effect = shadowEffect

    End Sub

    Private Sub ckItem_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ckItem.Checked
        m_objSection.IsPublishIncluded = True
    End Sub

    Private Sub ckItem_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ckItem.Unchecked
        m_objSection.IsPublishIncluded = False
    End Sub

    Public Sub CheckAll(bChecked As Boolean)
        ckItem.IsChecked = bChecked

        ' Only rows that have already loaded have children here, so a row that has not loaded yet
        ' sets only its own box. Each change reaches the section through the Checked or Unchecked
        ' handler.
        For Each objControl As ctlSectionListViewItemTicked In spSections.Children
            objControl.CheckAll(bChecked)
        Next
    End Sub
End Class
