' Maps a saved child's XML element name to a new, empty control of the matching class hosted on
' the given canvas, and returns Nothing for any name not listed.
Imports RalleDor.DataModel
Imports System.Xml
Imports System.Windows.Controls

Module modThoughts
    Public Function GetChildFromXMLNode(objNode As XmlNode, objParentCanvas As Canvas, Optional objThought As UDThought = Nothing) As clsThoughtCanvasChild
        Select Case objNode.Name
            Case "FreeLabel"
                Return New ctlThoughtFreeLabel(objParentCanvas)
            Case "Sticky"
                Return New ctlThoughtSticky(objParentCanvas)
            Case "Image"
                Return New ctlThoughtImage(objParentCanvas)
            Case "Webpage"
                Return New ctlThoughtWebpage(objParentCanvas)
            Case "IndexCard"
                Return New ctlThoughtIndexCard(objParentCanvas)
            Case "ElementCard"
                Return New ctlThoughtElementCard(objParentCanvas, Nothing)
            ' Only a card deck receives the optional objThought; element cards always get Nothing.
            Case "IndexCardDeck"
                Return New ctlThoughtIndexCardDeck(objParentCanvas, objThought)
            Case "FileLink"
                Return New ctlThoughtFileLink(objParentCanvas)
            Case "FolderLink"
                Return New ctlThoughtFolderLink(objParentCanvas)
            Case "ThoughtLink"
                Return New ctlThoughtLink(objParentCanvas)
        End Select
        ' Callers must handle Nothing, which also comes back for ChildType texts such as Index
        ' Card, since they differ from these element names.
        Return Nothing

    End Function
End Module
