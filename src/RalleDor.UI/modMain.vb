' Defines the Copy DOI routed command and binds it on a window passed in by the caller. The
' command is always enabled, and running it copies the selected item's oid to the clipboard.
Imports System.Windows.Input

Partial Public Module modMain

    Public ReadOnly objCmdCopyDOI As New RoutedUICommand("Copy DOI", "CopyDOI", GetType(Window))

    Public Sub RegisterCommands(ByVal objFrm As Window)

        Dim objCmdBind As CommandBinding

        objCmdBind = New CommandBinding(objCmdCopyDOI)
        AddHandler objCmdBind.CanExecute, AddressOf CanCopyDOI
        AddHandler objCmdBind.Executed, AddressOf CopyDOI_Executed
        objFrm.CommandBindings.Add(objCmdBind)

    End Sub

    Public Sub CanCopyDOI(sender As Object, e As CanExecuteRoutedEventArgs)
        ' No selection is checked here; the executed handler does nothing when nothing is
        ' selected.
        e.CanExecute = True
    End Sub

    ''' <summary>
    ''' Copies the document-object id of the selected item, by which thought links refer to it.
    ''' </summary>
    Public Sub CopyDOI_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        If objSelectedItem IsNot Nothing Then Clipboard.SetText(objSelectedItem.oid.ToString)
    End Sub

End Module
