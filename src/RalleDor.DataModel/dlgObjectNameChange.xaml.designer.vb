Partial Public Class dlgObjectNameChange
    Inherits System.Windows.Window
    
    Friend WithEvents txtName As System.Windows.Controls.TextBox
    
    Friend WithEvents btCancel As RalleDor.DataModel.GelButton
    
    Friend WithEvents btOK As RalleDor.DataModel.GelButton
    
End Class
