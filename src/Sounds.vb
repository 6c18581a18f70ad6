' Plays an embedded click sound from memory without blocking the caller, unless Silent is set.
' Each Click reads the wave resource into a byte array, pins it, and passes its address to the
' native player, keeping that pin in shared state until the next Click replaces it.
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.None)> _
Public Class Sounds

    Private Declare Function PlaySound Lib "winmm.dll" Alias "PlaySound" _
   (ByVal data As IntPtr, ByVal hMod As IntPtr, ByVal hwFlags As Integer) As Integer
    ''' <summary>
    ''' SND_MEMORY makes PlaySound treat its first argument as a pointer to a wave image in memory,
    ''' and SND_ASYNC returns before playback ends.
    ''' </summary>
    Private Const SND_ASYNC As Integer = &H1
    Private Const SND_MEMORY As Integer = &H4

    Private Shared m_silent As Boolean = False
    Private Shared m_playing As GCHandle

    Public Shared Property Silent() As Boolean
        Get
            Return m_silent
        End Get

        Set(ByVal value As Boolean)
            m_silent = value
        End Set
    End Property

    Public Shared Sub Click()
        If m_silent Then Exit Sub
        Dim data As Byte()
        Dim strm As Stream

        strm = Assembly.GetExecutingAssembly.GetManifestResourceStream(GetType(Sounds), "clickerx.wav")

        ReDim data(CInt(strm.Length))
        strm.Read(data, 0, CInt(strm.Length))
        strm.Close()

        'play the sound here
        ' Playback goes on after PlaySound returns, so the bytes stay pinned until the next
        ' click has replaced them.
        Dim played As GCHandle = m_playing
        ' Pinning stops the garbage collector from moving the array while the native player reads
        ' it.
        m_playing = GCHandle.Alloc(data, GCHandleType.Pinned)
        PlaySound(m_playing.AddrOfPinnedObject, Nothing, SND_MEMORY Or SND_ASYNC)
        ' The earlier pin is released only after PlaySound has been handed the new buffer.
        If played.IsAllocated Then played.Free()

    End Sub

End Class
