'''<summary>
'''ctlFindReplace
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
 Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class ctlFindReplace
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector
    
    Friend WithEvents cbAction As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents cbWhere As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents cbOptions As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents grdFindOnly As Global.System.Windows.Controls.Grid
    
    Friend WithEvents txtFind As Global.System.Windows.Controls.TextBox
    
    Friend WithEvents btFindLast As Global.RalleDor.UI.GelButton
    
    Friend WithEvents btFindNext As Global.RalleDor.UI.GelButton
    
    Friend WithEvents grdFindReplace As Global.System.Windows.Controls.Grid
    
    Friend WithEvents txtFindR As Global.System.Windows.Controls.TextBox
    
    Friend WithEvents txtReplace As Global.System.Windows.Controls.TextBox
    
    Friend WithEvents btReplaceAll As Global.RalleDor.UI.GelButton
    
    Friend WithEvents btReplace As Global.RalleDor.UI.GelButton
    
    Friend WithEvents btFindNextR As Global.RalleDor.UI.GelButton
    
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
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/RalleDor.UI;component/words/findreplace/ctlfindreplace.xaml", Global.System.UriKind.Relative)
        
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
            Me.cbAction = CType(target,Global.System.Windows.Controls.ComboBox)
            Return
        End If
        If (connectionId = 2) Then
            Me.cbWhere = CType(target,Global.System.Windows.Controls.ComboBox)
            Return
        End If
        If (connectionId = 3) Then
            Me.cbOptions = CType(target,Global.System.Windows.Controls.ComboBox)
            Return
        End If
        If (connectionId = 4) Then
            Me.grdFindOnly = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 5) Then
            Me.txtFind = CType(target,Global.System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.btFindLast = CType(target,Global.RalleDor.UI.GelButton)
            Return
        End If
        If (connectionId = 7) Then
            Me.btFindNext = CType(target,Global.RalleDor.UI.GelButton)
            Return
        End If
        If (connectionId = 8) Then
            Me.grdFindReplace = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 9) Then
            Me.txtFindR = CType(target,Global.System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 10) Then
            Me.txtReplace = CType(target,Global.System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 11) Then
            Me.btReplaceAll = CType(target,Global.RalleDor.UI.GelButton)
            Return
        End If
        If (connectionId = 12) Then
            Me.btReplace = CType(target,Global.RalleDor.UI.GelButton)
            Return
        End If
        If (connectionId = 13) Then
            Me.btFindNextR = CType(target,Global.RalleDor.UI.GelButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
