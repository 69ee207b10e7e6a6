''' <summary>
''' One-time hints of the model's views, kept as bits of the UI's My.Settings.TipFlags beside
''' the bits of clsTips.eTip (1 to 16384), so each member takes a bit that eTip does not use.
''' </summary>
Public Enum xdTipFlags As ULong
    NewProjectThoughtDisplay = 32768
End Enum
