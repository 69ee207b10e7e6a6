Public Class ctlResources

   ''' <summary>
   ''' Loads the XAML layout, which declares no content, so the panel stays empty.
   ''' </summary>
   Public Sub New()

      ' This call is required by the designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.

   End Sub

End Class
