Partial Public Class ctlUpgrade

   ''' <summary>
   ''' Builds the embedded browser objBB declared in the XAML.
   ''' </summary>
   Public Sub New()

      ' This call is required by the designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.

   End Sub

End Class
