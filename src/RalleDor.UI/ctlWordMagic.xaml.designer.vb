'''<summary>
'''ctlWordMagic
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
 Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class ctlWordMagic
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector
    
    Friend WithEvents TextBlock1 As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents txtLookup As Global.System.Windows.Controls.TextBox
    
    Friend WithEvents btLookup As Global.RalleDor.UI.GelButton
    
    Friend WithEvents spResults As Global.System.Windows.Controls.StackPanel
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/RalleDor.UI;component/words/wordmagic/ctlwordmagic.xaml", Global.System.UriKind.Relative)
        
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Function _CreateDelegate(ByVal delegateType As Global.System.Type, ByVal handler As String) As Global.System.Delegate Implements Global.System.Windows.Markup.IComponentConnector._CreateDelegate
        Return Global.System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.TextBlock1 = CType(target,Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 2) Then
            Me.txtLookup = CType(target,Global.System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 3) Then
            Me.btLookup = CType(target, Global.RalleDor.UI.GelButton)
            Return
        End If
        If (connectionId = 4) Then
            Me.spResults = CType(target,Global.System.Windows.Controls.StackPanel)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
