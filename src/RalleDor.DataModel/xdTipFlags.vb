''' <summary>
''' One-time hints of the model's views, kept as bits of the UI's My.Settings.TipFlags. Each
''' shares the bit that clsTips.eTip keeps for the same tip, so Tips On and Tips Off reach it too.
''' </summary>
Public Enum xdTipFlags As ULong
    NewProjectThoughtDisplay = 8192
End Enum
