' Stand-in for the Kinect for Windows SDK v1 sensor (Microsoft.Kinect.KinectSensor), a device
' that is not here: only the members that the program calls.
Public Class KinectSensor
    Implements IDisposable

    ' The sensor's microphone
    Public ReadOnly Property AudioSource As New KinectAudioSource()

    ' True from Start to Stop
    Public ReadOnly Property IsRunning As Boolean

    Public Sub Start()
        _IsRunning = True
    End Sub

    Public Sub [Stop]()
        _IsRunning = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AudioSource.Stop()
        [Stop]()
    End Sub

End Class
