' A WPF rich text box that spell-checks against a personal dictionary and rebuilds its right-click
' menu every time it opens. If the caret is on a spelling error, the menu shows suggestions and
' ignore/add options; otherwise it shows edit commands, Lookup and, outside notes mode, crop
' commands. Lookup and crop do not act directly; they raise events for the host, and crop waits
' for the host's answer through a ByRef flag. All word-at-caret helpers read only the text run
' under the caret, scanning outward until they meet a separator or punctuation character.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Documents

Public Class clsPersonalDictionaryRichTextBox
    Inherits RichTextBox

    Private m_objPersonalDictionary As clsPersonalDictionary

    Public Sub New()
        MyBase.New()
        m_objPersonalDictionary = New clsPersonalDictionary
        m_bNotesMode = False
        Me.ContextMenu = Nothing ''DO NOT delete this. Replacing the default context menu with our own.
    End Sub

    Private Sub clsPersonalDictionaryRichTextBox_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Registering the dictionary file URI here lets the framework's spell checker treat its
        ' words as correct.
        Me.SpellCheck.CustomDictionaries.Add(New Uri(m_objPersonalDictionary.txtDictionaryName))
        Me.ContextMenu = GetStandardContextMenu()
    End Sub

    Private Sub clsPersonalDictionaryRichTextBox_ContextMenuOpening(sender As Object, e As System.Windows.Controls.ContextMenuEventArgs) Handles Me.ContextMenuOpening
        ' The inherited GetSpellingError returns Nothing when the caret is not inside a flagged
        ' word, which selects the standard menu below.
        Dim objSE As SpellingError = GetSpellingError(Me.CaretPosition)

        If Not objSE Is Nothing Then
            Me.ContextMenu = GetSpellingContextMenu(objSE)
        Else
            Me.ContextMenu = GetStandardContextMenu()
        End If

        ' The menu is swapped during the opening event, so it is opened explicitly to show the new
        ' instance.
        Me.ContextMenu.IsOpen = True
    End Sub

    Private Function GetStandardContextMenu() As ContextMenu
        Dim objCM As New ContextMenu
        objCM.Items.Add(NewMenuItem("Undo", ApplicationCommands.Undo, False))
        objCM.Items.Add(NewMenuItem("Redo", ApplicationCommands.Redo, False))
        objCM.Items.Add(New Separator)
        objCM.Items.Add(NewMenuItem("Cut", ApplicationCommands.Cut, True))
        objCM.Items.Add(NewMenuItem("Copy", ApplicationCommands.Copy, True))
        objCM.Items.Add(NewMenuItem("Paste", ApplicationCommands.Paste, True))
        objCM.Items.Add(New Separator)
        objCM.Items.Add(NewMenuItem("Lookup", AddressOf LookupCommand, Not bRestricted))
        ' NotesMode is read only here, so setting it affects the next menu built rather than one
        ' already showing.
        If Not m_bNotesMode Then
            objCM.Items.Add(New Separator)
            objCM.Items.Add(NewMenuItem("Crop to new section", AddressOf CropToSectionCommand))
            objCM.Items.Add(NewMenuItem("Crop to new sub section", AddressOf CropToSubSectionCommand))
        End If
        Return objCM
    End Function

    Public Event LookupRequest(szWord As String)

    ''' <summary>
    ''' The word around the caret becomes the visible selection before its text is handed to
    ''' listeners.
    ''' </summary>
    Sub LookupCommand() 'Handles Lookup word
        RaiseEvent LookupRequest(SelectWordAtCaret())
    End Sub

    Sub CropToSectionCommand() 'Handles packaging your content as a new section
        CropToCommand(False)
    End Sub

    Sub CropToSubSectionCommand() 'Handles packaging your content as a new sub section
        CropToCommand(True)
    End Sub

    Public Event CropCreateSectionRequest(objFD As FlowDocument, bSubsection As Boolean, ByRef bCompleted As Boolean)

    ''' <summary>
    ''' Round-trips the selection through XAML into a throwaway editor to get a standalone
    ''' FlowDocument. A handler must set bCompleted to True for the selected content to be removed
    ''' here; otherwise the document stays unchanged.
    ''' </summary>
    Private Sub CropToCommand(bSubsection As Boolean)
        Dim objMS As New MemoryStream
        Me.Selection.Save(objMS, DataFormats.Xaml)
        ' Save leaves the stream at its end, so without rewinding, Load would read nothing.
        objMS.Position = 0

        Dim objRTB As New System.Windows.Controls.RichTextBox
        objRTB.Selection.Load(objMS, DataFormats.Xaml)

        Dim bCompleted As Boolean = False

        Dim objFD As FlowDocument = modMain.CloneFlowDocumentObject(objRTB.Document)

        objRTB = Nothing

        RaiseEvent CropCreateSectionRequest(objFD, bSubsection, bCompleted)

        If bCompleted Then
            'Remove content from current document
            Me.Selection.Text = ""
        End If
    End Sub

    Private Function GetSpellingContextMenu(objSE As SpellingError) As ContextMenu
        Dim objCM As New ContextMenu
        If objSE.Suggestions.Count > 0 Then
            For Each objSuggestion As String In objSE.Suggestions
                ' Each suggestion is its own CommandParameter, and CorrectSpellingError replaces
                ' the flagged word with that string.
                objCM.Items.Add(NewMenuItem(objSuggestion, EditingCommands.CorrectSpellingError, True))
            Next
        Else
            Dim objNone As New MenuItem
            objNone.Header = "No Suggestions"
            objNone.IsEnabled = False
            objCM.Items.Add(objNone)
        End If
        objCM.Items.Add(New Separator)
        objCM.Items.Add(NewMenuItem("Ignore for now", EditingCommands.IgnoreSpellingError, True))
        objCM.Items.Add(NewMenuItem("Add to Dictionary", AddressOf AddToDictionaryCommand, True))
        Return objCM
    End Function

    Public Sub AddToDictionaryCommand() 'Handles adding your current word to the dictionary
        Dim szWordAtCaret As String = GetWordFromCaretPos()
        ' Ignoring the word clears its underline in this editor at once, while the dictionary call
        ' below records it for later use.
        EditingCommands.IgnoreSpellingError.Execute(szWordAtCaret, Me)
        m_objPersonalDictionary.AddToDictionary(szWordAtCaret)
    End Sub

    ''' <summary>
    ''' Used for methods taking no arguments; Visual Basic relaxes them to the RoutedEventHandler
    ''' signature.
    ''' </summary>
    Private Function NewMenuItem(header As String, fnHandler As RoutedEventHandler, Optional bEnabled As Boolean = True _
                                 ) As MenuItem
        Dim objMI As New MenuItem
        objMI.Header = header
        objMI.IsEnabled = bEnabled
        AddHandler objMI.Click, fnHandler
        Return objMI
    End Function

    ''' <summary>
    ''' When bUseHeaderAsParam is True, the header text is also sent as the command's parameter.
    ''' </summary>
    Private Function NewMenuItem(header As String, command As ICommand, Optional bUseHeaderAsParam As Boolean = True _
                                 ) As MenuItem
        Dim objMI As New MenuItem
        objMI.Header = header
        objMI.Command = command
        If bUseHeaderAsParam Then
            objMI.CommandParameter = header
        End If
        Return objMI
    End Function

    Public Overloads Function GetWordFromCaretPos() As String
        Dim szReturn As String = String.Empty
        ' Joining with an empty separator simply concatenates both halves; with the caret in
        ' "wo|rd," the parts are "wo" and "rd", giving "word".
        Return String.Join(szReturn, GetWordCharactersBefore(Me.CaretPosition), GetWordCharactersAfter(Me.CaretPosition))
    End Function

    Public Overloads Sub ReplaceWordAtCaretPos(szWord As String)
        ' A negative count deletes backward from the caret, so the two deletions remove the whole
        ' word before the insert.
        Me.CaretPosition.DeleteTextInRun(-GetWordCharactersBefore(Me.CaretPosition).Length)
        Me.CaretPosition.DeleteTextInRun(GetWordCharactersAfter(Me.CaretPosition).Length)
        Me.CaretPosition.InsertTextInRun(szWord)
    End Sub

    Private Function GetWordCharactersBefore(objTP As TextPointer)
        Dim szTotal As String = objTP.GetTextInRun(System.Windows.Documents.LogicalDirection.Backward)
        ' The backward text is reversed, so the scan starts next to the caret, and then restored
        ' to reading order; for "Oh, wor" the reversed run "row ,hO" stops at the space, giving
        ' "wor".
        Return New String(Enumerable.Reverse(Enumerable.TakeWhile(Enumerable.Reverse(szTotal), _
                           Function(c) Not (Char.IsSeparator(c) OrElse Char.IsPunctuation(c)))).ToArray())
    End Function

    Private Function GetWordCharactersAfter(objTP As TextPointer)
        Dim szTotal As String = objTP.GetTextInRun(System.Windows.Documents.LogicalDirection.Forward)
        ' Stops at the first separator or punctuation character; if none occurs, the rest of the
        ' run is taken.
        Return New String(Enumerable.TakeWhile(szTotal, _
                           Function(c) Not (Char.IsSeparator(c) OrElse Char.IsPunctuation(c))).ToArray())
    End Function

    Private Function SelectWordAtCaret() As String
        ' Offsets are counted from the caret using the lengths the scans found inside the current
        ' run, so the range spans exactly that word.
        Dim objTPStart As TextPointer = Me.CaretPosition.GetPositionAtOffset(0 - GetWordCharactersBefore(Me.CaretPosition).Length)
        Dim objTPEnd As TextPointer = Me.CaretPosition.GetPositionAtOffset(GetWordCharactersAfter(Me.CaretPosition).Length)
        Me.Selection.Select(objTPStart, objTPEnd)
        Return New System.Windows.Documents.TextRange(objTPStart, objTPEnd).Text
    End Function

    Public WriteOnly Property NotesMode As Boolean
        Set(value As Boolean)
            m_bNotesMode = value
        End Set
    End Property
    Private m_bNotesMode As Boolean
End Class
