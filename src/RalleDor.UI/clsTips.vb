' Shows a help dialog once per feature and records in the user settings which tips the user has
' confirmed. Each tip is one bit in the TipFlags setting. ShowTip tests that bit, asks
' GetTipContents for the text, shows the dialog and sets the bit when the dialog's answer says so.
' SetAllOn and SetAllOff overwrite the flags so that every tip shows again or none does.
Imports RalleDor.CoreGen

Public Class clsTips
    ''' <summary>
    ''' Each tip except All and None is a distinct power of two, so tips combine as bits in
    ''' TipFlags. All is zero, with no bit set. None is 32767, the sum of the fifteen tip bits from
    ''' 1 through 16384, so it marks every tip as seen; a tip at 32768 would fall outside it.
    ''' </summary>
    Enum eTip As ULong
        All = 0
        FileImport = 1
        Readback = 2
        Dictate = 4
        ThoughtLabel = 8
        ThoughtSticky = 16
        ThoughtIndexCard = 32
        ThoughtCardDeck = 64
        ThoughtImage = 128
        ThoughtWebpage = 256
        ThoughtFileLink = 512
        ThoughtFolderLink = 1024
        ThoughtThoughtLink = 2048
        Snapshot = 4096
        FirstThought = 8192
        ThoughtElementCard = 16384

        None = 32767
    End Enum


    ''' <summary>
    ''' Example: with TipFlags at 8 (label tip seen), ShowTip(ThoughtSticky) computes 8 And 16 = 0
    ''' and shows the dialog. If the user confirms, TipFlags becomes 8 Or 16 = 24, and later calls
    ''' for either tip return at once.
    ''' </summary>
    Public Sub ShowTip(Tip As eTip)
        If (My.Settings.TipFlags And Tip) <> 0 Then Exit Sub 'already seen this one
        Dim szTitle As String = ""
        Dim szbody As String = ""
        ' Tips with no text, such as All, return here before any dialog appears; All always passes
        ' the bit test above, since any value And 0 is 0.
        If GetTipContents(Tip, szTitle, szbody) = False Then Exit Sub
        Dim ntp As New NewUserTip(szTitle, szbody)
        ' ShowDialog blocks until the dialog closes, so its Tag is read only after the user has
        ' answered.
        ntp.ShowDialog()

        ' Only a Tag of True marks the tip as seen; any other answer leaves the bit clear, so the
        ' tip appears again next time. The settings are saved either way.
        If ntp.Tag = True Then My.Settings.TipFlags = My.Settings.TipFlags Or Tip
        My.Settings.Save()
    End Sub


    ''' <summary>
    ''' Clears every bit, so each tip is shown again on its next ShowTip call.
    ''' </summary>
    Public Sub SetAllOn()
        My.Settings.TipFlags = eTip.All
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Sets all fifteen tip bits, so ShowTip returns at once for every tip.
    ''' </summary>
    Public Sub SetAllOff()
        My.Settings.TipFlags = eTip.None
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Fills the title and body through the ByRef parameters and returns True only for a tip that
    ''' has text. The Select matches single values, so a combined flag value falls to Case Else and
    ''' returns False.
    ''' </summary>
    Private Function GetTipContents(Tip As eTip, ByRef szTitle As String, ByRef szBody As String) As Boolean


        ' Each case assigns the first body paragraph and then appends the rest with &; two vbCrLf
        ' pairs put a blank line between paragraphs.
        Select Case Tip
            Case eTip.FileImport
                szTitle = "Importing a file of another format"
                szBody = "When RalleDor imports a file of another format it does not change the original file in any way. It simply takes a copy and converts it to a RalleDor Extended Writing format (FED/*.fed) file, which can then be saved separately."
                szBody = szBody & vbCrLf & vbCrLf & "The FED format is required to save the extra parts of your document (like thoughts) which are not supported by the format of the imported file. "
            Case eTip.Readback
                szTitle = "Computer readback of your text"
                szBody = "RalleDor can use your computers speech synthesis to read back all the text in your editor. If you highlight just part of the text, it will just read that."
                szBody = szBody & vbCrLf & vbCrLf & "Readback is really useful to help you identify typos etc; especially if you are planning to self publish and not use a human editor/proof reader."
            Case eTip.Dictate
                szTitle = "Dictate your text"
                szBody = "RalleDor can use your computers speech recognition services so you can speak your text rather than type it. Make sure you have your microphone enabled on your computer and just start talking"
                szBody = szBody & vbCrLf & vbCrLf & "You can improve the speech recogition for your voice by going to the Speech Recoginition section of your control panel and selecting the 'Train your computer...' option."
            Case eTip.ThoughtLabel
                szTitle = "Using a Label"
                szBody = "You are about to use a Label."
                szBody = szBody & vbCrLf & vbCrLf & "Labels are the simplest things for thoughts and notes. The idea is that you use them to provide a title to a group of items. This really helps when you have added quite a few items to your canvas and want to group them."
            Case eTip.ThoughtSticky
                szTitle = "Using a Sticky Note"
                szBody = "You are about to use a Sticky Note."
                szBody = szBody & vbCrLf & vbCrLf & "Stickies are the most versatile things for thoughts and notes. Simply enter a quick note for your thought. Don't worry too much about the detail, keep it short but with enough so when you come back, you will know what you meant."
                ' This sentence continues the previous paragraph after a space instead of starting
                ' a new one.
                szBody = szBody & " Try and break down your overall thought into its parts, if you can, and use a different sticky for each one."
            Case eTip.ThoughtIndexCard
                szTitle = "Using an Index Card"
                szBody = "You are about to use an Index Card."
                szBody = szBody & vbCrLf & vbCrLf & "Index cards allow you to add categorized notes to your thoughts. You can give them a title and change their colors to fit the way you want to categorize them. "
                szBody = szBody & vbCrLf & vbCrLf & "The biggest benefit they provide is to allow you to build up a sequential order of notes, in a card holder, which you can then use when you are writing."
            Case eTip.ThoughtElementCard
                szTitle = "Using an Element Card"
                szBody = "You are about to use an Element Card."
                szBody = szBody & vbCrLf & vbCrLf & "Element cards allow you to involve your elements in your thoughts. You can change their colors to fit the role the element is playing. "
                szBody = szBody & vbCrLf & vbCrLf & "They work in a similar way to a normal index card but are customized to the element. You can also use them in a card holder which you can then use when you are writing."
            Case eTip.ThoughtCardDeck
                szTitle = "Using a Card Deck"
                szBody = "You are about to use a Card Deck."
                szBody = szBody & vbCrLf & vbCrLf & "Card decks are simply holders for a series of Index cards and are here to save space on your thoughts canvas."
                szBody = szBody & vbCrLf & vbCrLf & "Once you have created your deck, you can drag and drop Index cards into it. To navigate through your cards use the controls at the bottom of the deck."
            Case eTip.ThoughtImage
                szTitle = "Using an Image"
                szBody = "You are about to use an Image."
                szBody = szBody & vbCrLf & vbCrLf & "You can put an image on your canvas to help visualize things."
                szBody = szBody & vbCrLf & vbCrLf & "The image file needs to be on your computer somewhere and all you need to do is select the file, add a few details about it and then size it."
            Case eTip.ThoughtWebpage
                szTitle = "Using a Webpage Link"
                szBody = "You are about to use a Webpage Link."
                szBody = szBody & vbCrLf & vbCrLf & "Weblinks are hypelinks to pages on the web and opens up the Internet to your thoughts canvas."
                szBody = szBody & vbCrLf & vbCrLf & "On creating a new Weblink, the RalleDor browser will open on a search page. When you find the page your want to use for the link, simply select use."
            Case eTip.ThoughtFileLink
                szTitle = "Using a File Link"
                szBody = "You are about to use a File Link."
                szBody = szBody & vbCrLf & vbCrLf & "File links are just shortcuts to files on your computer."
                szBody = szBody & vbCrLf & vbCrLf & "Once you have setup your link, you can open the file at any time by double clicking on the icon."
            Case eTip.ThoughtFolderLink
                szTitle = "Using a Folder Link"
                szBody = "You are about to use a Folder Link."
                szBody = szBody & vbCrLf & vbCrLf & "Folder links are just shortcuts to folders on your computer."
                szBody = szBody & vbCrLf & vbCrLf & "Once you have setup your link, you can open the folder at any time by double clicking on the icon and then select the file you want to open."
            Case eTip.ThoughtThoughtLink
                szTitle = "Using a Thought Link"
                szBody = "You are about to use a Thought Link."
                szBody = szBody & vbCrLf & vbCrLf & "Thought links allow you to add links to other thoughts within your document. Once setup you just need to double click on the icon to go to that thought"
                szBody = szBody & vbCrLf & vbCrLf & "The great thing about thought links is you can build an overall thought map made up of a network of links."
            Case eTip.Snapshot
                szTitle = "Using Snapshots"
                szBody = "You are about to take a Snapshot."
                szBody = szBody & vbCrLf & vbCrLf & "Sometimes when you may want to rewrite something but not lose what you already have, thats when you use a Snapshot."
                szBody = szBody & vbCrLf & vbCrLf & "A Snapshot is a copy of the complete section you are writing but does not include sub sections. Once you have taken one, it will appear in your document tree."
            ' All, None, combined values and any tip without a case of its own end here, so
            ' ShowTip shows nothing for them.
            Case Else
                Return False

        End Select

        Return True
    End Function

End Class
