Imports RalleDor.DataModel
Imports RalleDor.UI
Imports Xunit

Public Class TipsTests

    ''' <summary>
    ''' Settings > Tips Off and Tips On set and clear the tip bits; the new-novel wizard reads its
    ''' first-thought tip from the same flags (ctlNewNovelWizard.TestForFirstThoughtTip).
    ''' </summary>
    <Fact>
    Public Sub TipsOffAndOnReachTheWizardsFirstThoughtTip()
        Dim objTips As New clsTips
        objTips.SetAllOff()
        Assert.True(CBool(MySettings.Default.TipFlags And xdTipFlags.NewProjectThoughtDisplay))
        objTips.SetAllOn()
        Assert.False(CBool(MySettings.Default.TipFlags And xdTipFlags.NewProjectThoughtDisplay))
    End Sub

End Class
