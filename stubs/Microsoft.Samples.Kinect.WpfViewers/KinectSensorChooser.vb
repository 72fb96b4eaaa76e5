' Stand-in for the Kinect SDK sample viewers' KinectSensorChooser control
' (Microsoft.Samples.Kinect.WpfViewers): when loaded it chooses a stand-in sensor, and it tells
' of each change of sensor.
Public Class KinectSensorChooser
    Inherits Control

    Public Shared ReadOnly KinectProperty As DependencyProperty = DependencyProperty.Register(
        "Kinect", GetType(KinectSensor), GetType(KinectSensorChooser),
        New PropertyMetadata(AddressOf OnKinectChanged))

    ' Raised each time Kinect changes, with the old and the new sensor
    Public Event KinectSensorChanged As DependencyPropertyChangedEventHandler

    ' The chosen sensor
    Public Property Kinect As KinectSensor
        Get
            Return CType(GetValue(KinectProperty), KinectSensor)
        End Get
        Set(value As KinectSensor)
            SetValue(KinectProperty, value)
        End Set
    End Property

    Private Shared Sub OnKinectChanged(ByVal chooser As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        CType(chooser, KinectSensorChooser).KinectSensorChangedEvent?.Invoke(chooser, e)
    End Sub

    ' Chooses the sensor once the control is loaded
    Private Sub KinectSensorChooser_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Kinect = New KinectSensor()
    End Sub

End Class
