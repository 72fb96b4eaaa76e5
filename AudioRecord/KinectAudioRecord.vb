Public Class KinectAudioRecord

    ''' <summary>
    ''' Writes the 44-byte RIFF/WAVE header of the Kinect's audio, 16 kHz 16-bit mono PCM.
    ''' dataLength is the byte count of the samples that the caller writes after it. The stream
    ''' stays open and positioned after the header.
    ''' </summary>
    Public Shared Sub WriteWavHeader(ByVal stream As Stream, ByVal dataLength As Integer)

        ' BinaryWriter writes little-endian. It is not disposed, so the stream stays open.
        Dim writer As New BinaryWriter(stream)

        ' RIFF chunk: its size counts the bytes that follow it
        writer.Write(Encoding.ASCII.GetBytes("RIFF"))
        writer.Write(36 + dataLength)
        writer.Write(Encoding.ASCII.GetBytes("WAVE"))

        ' fmt chunk: PCM, 1 channel, 16000 samples/s, 32000 bytes/s, block align 2, 16 bit
        writer.Write(Encoding.ASCII.GetBytes("fmt "))
        writer.Write(16)
        writer.Write(CShort(1))
        writer.Write(CShort(1))
        writer.Write(16000)
        writer.Write(32000)
        writer.Write(CShort(2))
        writer.Write(CShort(16))

        ' data chunk: the samples follow it
        writer.Write(Encoding.ASCII.GetBytes("data"))
        writer.Write(dataLength)

        writer.Flush()

    End Sub

End Class
