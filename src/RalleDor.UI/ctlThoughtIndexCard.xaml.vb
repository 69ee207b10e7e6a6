Partial Public Class ctlThoughtIndexCard

End Class
