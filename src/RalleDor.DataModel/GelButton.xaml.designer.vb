Partial Public Class GelButton
    Inherits System.Windows.Controls.UserControl
    
    Friend WithEvents btMain As System.Windows.Controls.Button
    
End Class
