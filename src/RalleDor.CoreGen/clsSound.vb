Imports System.Runtime.InteropServices

Public Class clsSound
    <DllImport("winmm.dll", EntryPoint:="PlaySound", CharSet:=CharSet.Auto, _
    SetLastError:=True)> _
    Public Shared Function PlaySound(ByVal name As _
    Byte(), ByVal hmod As Integer, ByVal flags As _
    Integer) As Integer
    End Function
    Private Enum Flags
        SND_SYNC = 0 '  / play synchronously (default)
        SND_ASYNC = 1 '  / play asynchronously
        SND_NODEFAULT = 2 '  / silence not default, if sound not found
        SND_MEMORY = 4  '/ name Is a memory pointer
        SND_LOOP = 8 '  / loop the sound until next sndPlaySound
        SND_NOSTOP = 16 ' / don't stop any currently playing Sound
        SND_NOWAIT = &H2000 '/ don't wait if the driver Is busy
        SND_ALIAS = &H10000 '/ name Is a registry alias
        SND_ALIAS_ID = &H110000 '/ alias Is a predefined ID
        SND_FILENAME = &H20000 '/ name Is file name
        SND_RESOURCE = &H40004 '/ name Is resource name Or atom
    End Enum
    Private Shared hBuffer As GCHandle
    Private Shared ReadOnly oBufferLock As New Object
    Public Sub PlaySound(ByVal byData As Byte())
        SyncLock oBufferLock
            PlaySound(Nothing, 0, 0)
            If hBuffer.IsAllocated Then hBuffer.Free()
            If byData IsNot Nothing Then hBuffer = GCHandle.Alloc(byData, GCHandleType.Pinned)
            PlaySound(byData, Nothing, CType(Flags.SND_ASYNC Or Flags.SND_MEMORY, Integer))
        End SyncLock
    End Sub
    Public Sub PlayEmbeddedSound(ByVal szSoundFile As String)
        Dim oFile As New clsFile
        Me.PlaySound(oFile.ReadEmbeddedFile(szSoundFile))
    End Sub

End Class
