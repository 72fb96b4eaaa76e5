' Stand-in for the Kinect sensor's microphone (Microsoft.Kinect.KinectAudioSource), a device that
' is not here: its stream gives silence as 16 kHz 16-bit mono PCM, at the device's pace.
Public Class KinectAudioSource

    ' Set by Stop: the stream then reads 0 bytes
    Private stopped As Boolean

    ' Starts the capture and gives its audio
    Public Function Start() As Stream
        stopped = False
        Return New AudioStream(Me)
    End Function

    ' Ends the capture
    Public Sub [Stop]()
        stopped = True
    End Sub

    Private Class AudioStream
        Inherits Stream

        ' 16000 samples a second, 2 bytes each
        Private Const BytesPerSecond As Integer = 32000

        Private ReadOnly source As KinectAudioSource
        Private ReadOnly clock As Stopwatch = Stopwatch.StartNew()
        Private given As Long

        Public Sub New(ByVal source As KinectAudioSource)
            Me.source = source
        End Sub

        Public Overrides Function Read(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer

            ' Wait until the device would have captured these bytes
            given += count
            Dim wait As Long = given * 1000 \ BytesPerSecond - clock.ElapsedMilliseconds
            If wait > 0 Then Thread.Sleep(CInt(wait))

            If source.stopped Then Return 0

            ' Silence
            Array.Clear(buffer, offset, count)
            Return count

        End Function

        Public Overrides ReadOnly Property CanRead As Boolean = True
        Public Overrides ReadOnly Property CanSeek As Boolean = False
        Public Overrides ReadOnly Property CanWrite As Boolean = False

        Public Overrides ReadOnly Property Length As Long
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                Throw New NotSupportedException()
            End Get
            Set(value As Long)
                Throw New NotSupportedException()
            End Set
        End Property

        Public Overrides Sub Flush()
        End Sub

        Public Overrides Function Seek(ByVal offset As Long, ByVal origin As SeekOrigin) As Long
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub SetLength(ByVal value As Long)
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub Write(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer)
            Throw New NotSupportedException()
        End Sub

    End Class

End Class
