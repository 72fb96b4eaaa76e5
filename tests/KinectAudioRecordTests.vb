''' <summary>
''' Checks that WriteWavHeader lays out the 44-byte PCM header field by field at fixed little-endian
''' offsets and leaves the stream just past it.
''' </summary>
Public Class KinectAudioRecordTests

    <Fact>
    Public Sub WriteWavHeader_WritesThePcmHeaderAndLeavesTheStreamForTheSamples()

        ' 3 seconds, as RecordAudioGo passes it: seconds x 2 x 16000
        Dim dataLength As Integer = 3 * 2 * 16000
        Dim stream As New MemoryStream()

        KinectAudioRecord.WriteWavHeader(stream, dataLength)
        ' These bytes are written after the header, so the last assert proves the stream stayed
        ' open and positioned at offset 44.
        stream.Write(New Byte() {1, 2, 3, 4}, 0, 4)

        Dim bytes As Byte() = stream.ToArray()
        Assert.Equal("RIFF", Encoding.ASCII.GetString(bytes, 0, 4))
        ' RIFF size counts the 36 header bytes after this field: 36 + 96000 = 96036.
        Assert.Equal(36 + dataLength, BitConverter.ToInt32(bytes, 4))
        Assert.Equal("WAVEfmt ", Encoding.ASCII.GetString(bytes, 8, 8))
        Assert.Equal(16, BitConverter.ToInt32(bytes, 16))
        Assert.Equal(1S, BitConverter.ToInt16(bytes, 20))
        Assert.Equal(1S, BitConverter.ToInt16(bytes, 22))
        Assert.Equal(16000, BitConverter.ToInt32(bytes, 24))
        Assert.Equal(32000, BitConverter.ToInt32(bytes, 28))
        Assert.Equal(2S, BitConverter.ToInt16(bytes, 32))
        Assert.Equal(16S, BitConverter.ToInt16(bytes, 34))
        Assert.Equal("data", Encoding.ASCII.GetString(bytes, 36, 4))
        Assert.Equal(dataLength, BitConverter.ToInt32(bytes, 40))
        Assert.Equal(New Byte() {1, 2, 3, 4}, bytes.Skip(44).ToArray())

    End Sub

End Class
