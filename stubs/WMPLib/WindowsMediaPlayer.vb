' Stand-in for Windows Media Player's WMPLib.WindowsMediaPlayer: no sound is played; setting URL records
' what would play and prints it.
Namespace WMPLib
    Public Class WindowsMediaPlayer
        Private _url As String = ""

        Public Property URL As String
            Get
                Return _url
            End Get
            Set(ByVal value As String)
                _url = value
                Console.WriteLine("MP3: " & value)
            End Set
        End Property
    End Class
End Namespace
