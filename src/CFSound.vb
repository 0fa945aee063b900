Imports System
''' <summary>
''' Wraps PlaySound for one sound, either a file path or bytes held in memory. The path wins when
''' both exist; only the stream constructor fills the bytes.
''' </summary>
Public Class CFSound

    'We will use the API method WCE_PlaySound to play our wav file
    Declare Function WCE_PlaySound Lib "CoreDll.dll" Alias "PlaySound" (ByVal szSound As String, ByVal hMod As IntPtr, ByVal flags As Integer) As Integer
    Declare Function WCE_PlaySoundBytes Lib "CoreDll.dll" Alias "PlaySound" (ByVal szSound As Byte(), ByVal hMod As IntPtr, ByVal flags As Integer) As Integer

    Private Enum Flags
        SND_SYNC = 0                ' play synchronously (niet laten blijven bijten op de buzzer)(default)
        SND_ASYNC = 1               ' play asynchronously
        SND_NODEFAULT = 2
        SND_MEMORY = 4
        SND_LOOP = 8                ' loop the sound until next sndPlaySound
        SND_NOSTOP = 16             ' don't stop any currently playing sound
        SND_NOWAIT = &H2000         ' don't wait if the driver is busy
        SND_ALIAS = &H10000         ' name is a WIN.INI [sounds] entry
        SND_ALIAS_ID = &H110000     ' name is a WIN.INI [sounds] entry identifier
        SND_FILENAME = &H20000
        SND_RESOURCE = &H40004
    End Enum

    ''' <summary>
    ''' Kept in a field so the buffer stays alive while an asynchronous memory sound is still
    ''' playing.
    ''' </summary>
    Private m_soundBytes As Byte()
    Private m_fileName As String


    Public Sub New(ByVal fileName As String)

        Me.m_fileName = fileName
    End Sub

    ''' <summary>
    ''' Reads from the stream's current position. The stream must report its Length.
    ''' </summary>
    Public Sub New(ByVal stream As System.IO.Stream)
        ReDim m_soundBytes(CInt(stream.Length))
        stream.Read(m_soundBytes, 0, CInt(stream.Length))
    End Sub


    'Run the sound file asynchronously, i.e. the applications continues on while the sound is playing
    Public Sub Play()
        If Not m_fileName Is Nothing Then
            ' Returns at once. Combined flags are 1 Or &H20000 = &H20001.
            WCE_PlaySound(m_fileName, IntPtr.Zero, Flags.SND_ASYNC Or Flags.SND_FILENAME)
        Else
            ' SND_MEMORY makes PlaySound treat the array as a complete WAV image, not a name.
            WCE_PlaySoundBytes(m_soundBytes, IntPtr.Zero, Flags.SND_ASYNC Or Flags.SND_MEMORY)
        End If
    End Sub

    'Run the sound file synchronously, i.e. the applications halts until the sound is completed
    Public Sub PlaySync()
        If Not m_fileName Is Nothing Then
            ' SND_SYNC is 0, so only the source flag is set and the caller blocks until playback
            ' ends.
            WCE_PlaySound(m_fileName, IntPtr.Zero, Flags.SND_SYNC Or Flags.SND_FILENAME)
        Else
            WCE_PlaySoundBytes(m_soundBytes, IntPtr.Zero, Flags.SND_SYNC Or Flags.SND_MEMORY)
        End If
    End Sub


End Class
