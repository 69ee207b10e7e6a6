' Helpers that inspect the WPF flow-document tree around a TextPointer. They climb from the
' pointer's parent to find an enclosing element, locate an InlineUIContainer and the Image it
' hosts, or compute a one-based line and column for a caret. The container search starts at the
' pointer's paragraph or sibling inlines and descends depth-first through nested Span elements,
' stopping at the first match. The line and column helpers depend on layout, stepping backwards
' until they can move no further.
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Controls

Friend Class clsEditorHelpers

    ''' <summary>
    ''' The climb starts at the pointer's own parent, so its immediate container can match; a parent
    ''' that is not a TextElement, such as a FlowDocument, ends the climb.
    ''' </summary>
    Friend Shared Function GetAncestor(position As TextPointer, ancestorType As Type) As TextElement
        Dim parent As TextElement = TryCast(position.Parent, TextElement)
        While parent IsNot Nothing

            ' Current scope matches a node of the requested type, return it.
            If ancestorType.IsAssignableFrom(parent.[GetType]()) Then
                Return parent
            End If

            ' Up one parent...
            parent = TryCast(parent.Parent, TextElement)
        End While

        ' If there is no parent of the requested type, just return null.
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the first InlineUIContainer inside the paragraph at the given position,
    ''' or among the sibling inlines of the inline at that position.
    ''' </summary>
    Friend Shared Function GetAncestorInline(position As TextPointer, ancestorType As Type) As InlineUIContainer
        Dim parent As TextElement = TryCast(position.Parent, TextElement)
        Dim res As InlineUIContainer = Nothing

        If TypeOf parent Is Paragraph Then
            Dim paragraph As Paragraph = TryCast(parent, Paragraph)

            Dim inline As Inline

            If paragraph IsNot Nothing Then
                For Each inline In paragraph.Inlines
                    If TypeOf inline Is InlineUIContainer Then
                        res = TryCast(inline, InlineUIContainer)
                        Exit For
                    Else
                        res = GetInlineUIContainerFromParent(TryCast(inline, Span))
                        If res IsNot Nothing Then Exit For
                    End If
                Next
            End If
        Else
            ' The position sits inside an inline rather than directly in a paragraph; its sibling
            ' collection is searched only when another inline follows it, otherwise Nothing is
            ' returned.
            Dim inline = TryCast(parent, Inline)
            If inline IsNot Nothing Then
                If inline.NextInline IsNot Nothing Then
                    res = GetInlineFromCollection(inline.SiblingInlines)
                End If
            End If
        End If

        Return res
    End Function

    Private Shared Function GetInlineFromCollection(collection As System.Windows.Documents.InlineCollection) As InlineUIContainer
        Dim res As InlineUIContainer = Nothing
        Dim inline0 As Inline
        For Each inline0 In collection
            res = TryCast(inline0, InlineUIContainer)
            If res Is Nothing Then res = GetInlineUIContainerFromParent(TryCast(inline0, Span))
            If res IsNot Nothing Then Exit For
        Next
        Return res
    End Function
    ''' <summary>
    ''' Depth-first search: TryCast gives Nothing for any inline that is not a Span, such as a Run,
    ''' which ends that branch, so the first container in document order wins.
    ''' </summary>
    Private Shared Function GetInlineUIContainerFromParent(parent As Span) As InlineUIContainer
        Dim res As InlineUIContainer = Nothing
        If parent IsNot Nothing Then
            Dim inline As Inline
            For Each inline In parent.Inlines

                If TypeOf inline Is InlineUIContainer Then
                    res = DirectCast(inline, InlineUIContainer)
                    Return res
                Else
                    res = GetInlineUIContainerFromParent(TryCast(inline, Span))
                    If res IsNot Nothing Then Exit For
                End If
            Next
        End If
        Return res
    End Function
    Friend Shared Function GetInlineUIContainerFromPosition(position As TextPointer) As InlineUIContainer

        Return GetAncestorInline(position, GetType(InlineUIContainer))

    End Function

    ''' <summary>
    ''' Matches only when the pointer's direct parent is the block container; no climbing is done.
    ''' </summary>
    Friend Shared Function GetBlockUIContainerFromPosition(position As TextPointer) As System.Windows.Documents.BlockUIContainer
        Return TryCast(position.Parent, BlockUIContainer)
    End Function

    Friend Shared Function GetImageAncestor(position As TextPointer) As Controls.Image
        Dim Uiinline As InlineUIContainer = GetInlineUIContainerFromPosition(position)

        If Uiinline Is Nothing Then Return Nothing
        Dim child As Controls.Image = TryCast(Uiinline.Child, Controls.Image)
        Return child

    End Function

    Friend Shared Function GetLineNumberFromSelection(position As TextPointer) As Integer
        If position Is Nothing Then Return 0
        Dim lines As Integer = 0
        Dim direction As Integer
        Do
            position = position.GetLineStartPosition(-1, direction)
            lines = lines + 1
            'scroll up in paragraph as well starts from 0
        Loop While position IsNot Nothing AndAlso direction <> 0

        Return lines
    End Function

    ''' <summary>
    ''' Counts insertion positions back to the line start. Two positions past the start gives 3,
    ''' one past it gives 2, and at the start gives 1.
    ''' </summary>
    Friend Shared Function GetColumnNumberFromSelection(position As TextPointer) As Integer
        If position Is Nothing Then Return 0
        Dim T As Integer
        ' Moving back past this line start, or hitting the document start where the pointer
        ' becomes Nothing, ends the count.
        Dim start As TextPointer = position.GetLineStartPosition(0, T)
        Dim pos As Integer = 0
        Do
            pos = pos + 1
            'scroll up in paragraph as well starts from 0
            position = position.GetNextInsertionPosition(LogicalDirection.Backward)
        Loop While position IsNot Nothing AndAlso position.CompareTo(start) >= 0

        Return pos
    End Function
End Class
