Partial Public Class ctlThoughtIndexCardDeck

End Class
