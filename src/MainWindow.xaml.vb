' Records audio from a Kinect sensor into a WAV file for a number of seconds picked in a combo
' box, then plays the file back through a MediaElement. Picking a length sets the shared counter
' `no` and enables recording. The record click starts a one-second DispatcherTimer that counts
' `no` down on screen, and a background thread that reads `no` to size the recording and writes
' the header and audio bytes. When the thread ends it hands control back to the UI thread through
' the Dispatcher to enable playback. The sensor chooser's change event starts and stops sensors,
' and closing the window stops the current one.
Imports System
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Imports Microsoft.Kinect

Imports System.Threading
Imports System.Windows.Threading
Imports System.IO

Imports AudioRecord


Partial Public Class MainWindow
    '録音ファイル名を格納
    Dim recordedFileName As String

    'タイマーの使用
    Dim myTimer As DispatcherTimer

    '録音時間保持用
    Dim no As Integer = 0

    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The handler is attached only once the window has loaded, so sensor changes from then on
    ''' start the new sensor and stop the old one.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' ウィンドウが読み込まれた時に、KinectSensorChooserのKinectSensorChangedイベントハンドラーをセットします。
        ' Kinectデバイスが切り替えわったときに呼ばれる。
        AddHandler KinectSensorChooser1.KinectSensorChanged, AddressOf OnKinectSensorChanged

    End Sub

    Private Sub ComboBox1_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBox1.SelectionChanged

        '録音時間を格納
        no = 0
        ' The item's Content must be numeric text, e.g. "5" gives no = 5; content that CInt cannot
        ' convert throws InvalidCastException.
        no = CInt(CType(ComboBox1.SelectedItem, ComboBoxItem).Content)

        '録音ボタンを押せる状態にする
        recordButton.IsEnabled = True

        '録音時間を表示
        TextBlock2.Text = "録音時間残り" & no.ToString() & "秒"

    End Sub

    ''' <summary>
    ''' Starts the countdown timer and the recording thread together; the file name is fixed before
    ''' the thread starts because RecordAudioGo reads recordedFileName.
    ''' </summary>
    Private Sub recordButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles recordButton.Click

        ' タイマーインスタンスを生成
        myTimer = New DispatcherTimer()

        ' インターバル捜査イベントハンドラーを追加
        ' 1秒ごとに呼ばれる
        AddHandler myTimer.Tick, AddressOf timerTick
        myTimer.Start()

        '録音ボタンを押せない状態にする
        recordButton.IsEnabled = False

        ' 録音中であることを知らせる
        TextBlock1.Text = "録音中・・・・"

        ' 録音された内容の音声ファイルを保管するためのファイル名を決定する。
        ' ファイル名が重複しないように現在の時刻等を用いた文字列で決定する
        recordedFileName = DateTime.Now.ToString("yyyyMMddHHmmss") + ".wav"

        '録音開始
        Dim recordThread As New Thread(New ParameterizedThreadStart(AddressOf RecordAudio))

        'スレッド開始
        recordThread.Start(KinectSensorChooser1.Kinect)

        'インターバルを指定(秒数は自由に変えてください)
        myTimer.Interval = New TimeSpan(0, 0, 1)

    End Sub

    ''' <summary>
    ''' ParameterizedThreadStart only passes an Object, so the sensor arrives untyped and is cast
    ''' back here.
    ''' </summary>
    Private Sub RecordAudio(ByVal kinectSensor As Object)

        ' A Nothing sensor casts to Nothing and is handled in RecordAudioGo; any other type throws
        ' here.
        Dim mykinectSensor As KinectSensor = DirectCast(kinectSensor, KinectSensor)

        ' 音声の録音プロセスを行う関数
        RecordAudioGo(mykinectSensor)

    End Sub

    '録音プロセス
    Private Sub RecordAudioGo(ByVal mykinectSensor As KinectSensor)

        ' If no sensor is chosen, nothing is recorded, but the UI is still told that recording ended.
        If mykinectSensor Is Nothing Then

            ' オーディオを収集するKinectSensorが認識されていない場合は制御を戻します。
            FinishedRecording()
            Return

        End If

        '録音ファイル容量設定
        Dim dataLength As Integer = no * 2 * 16000

        ' Kinectデバイスから収集されたオーディオデータを保存するために、
        ' WAVフォーマットのバッファーを確保します。
        Dim waveBuffer As Byte() = New Byte(1024 - 1) {}

        ' The relative name puts the file in the current working directory, and FileMode.Create
        ' overwrites a file of the same name. The header is written with dataLength before any
        ' data, e.g. 5 seconds gives 5 * 2 * 16000 = 160000 bytes.
        Using outFile As FileStream = New FileStream(recordedFileName, FileMode.Create)

            '録音ファイル出力
            AudioRecord.KinectAudioRecord.WriteWavHeader(outFile, dataLength)

            ' KinectSensor.AudioSourceからオーディオデータを読み込むストリームオブジェクトを取得します。
            Using audioStream As Stream = mykinectSensor.AudioSource.Start()

                ' readCount totals the bytes written so far and is compared against dataLength.
                Dim count As Integer, readCount As Integer = 0

                ' バッファーの内容が空になるまでオーディオデータの読み込みを行う。
                ' count には、読み込んだデータバイト数が代入され、もしデータがない場合は 0 が代入される。

                ' バッファーに読み込み、ファイルへ書き込みを繰り返す。
                count = audioStream.Read(waveBuffer, 0, waveBuffer.Length)
                ' The loop ends when the stream returns no bytes or when readCount reaches
                ' dataLength. Each chunk is written whole before the check, so the file can run up
                ' to 1023 bytes past dataLength.
                While count > 0 AndAlso readCount < dataLength

                    ' Read can return fewer than 1024 bytes, so only count bytes are written.
                    outFile.Write(waveBuffer, 0, count)

                    '録音経過時間をカウントするため、読み込んだ必要
                    readCount += count

                    count = audioStream.Read(waveBuffer, 0, waveBuffer.Length)

                End While

            End Using

        End Using

        '終了処理
        FinishedRecording()

    End Sub

    ''' <summary>
    ''' Runs on the recording thread; BeginInvoke queues EnablePlayButton on the UI thread without
    ''' waiting, because the controls it changes may only be touched from that thread.
    ''' </summary>
    Private Sub FinishedRecording()

        ' 録音中（複数スレッドで稼動中）のオーディオデータを収集していたスレッドが
        ' 録音を停止したことを、ユーザーインターフェースを操作するスレッドに通知する
        Me.Dispatcher.BeginInvoke(New Action(AddressOf EnablePlayButton))

    End Sub

    '録音終了
    Private Sub EnablePlayButton()

        '録音ボタンを押せない状態にする
        recordButton.IsEnabled = False

        '再生ボタンを押せる状態にする
        playButton.IsEnabled = True

        '録音時間を0にする
        no = 0

        ' 文字列の消去
        TextBlock1.Text = String.Empty

    End Sub

    '再生ボタンがクリックされた時に呼ばれる関数
    Private Sub playButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles playButton.Click

        '再生タイマーを停止する(2016/03)
        If myTimer IsNot Nothing Then myTimer.Stop()

        '再生ボタンを押せない状態にする
        playButton.IsEnabled = False

        ' 前の録音データを再生できる状態にある場合は、そのデータの再生準備を行う

        If Not String.IsNullOrEmpty(recordedFileName) AndAlso File.Exists(recordedFileName) = True Then


            ' MediaElement1のプロパティに録音ファイル名をセットする
            MediaElement1.Source = New Uri(recordedFileName, UriKind.RelativeOrAbsolute)

            '再生開始
            MediaElement1.LoadedBehavior = System.Windows.Controls.MediaState.Play

            'メディア終了
            MediaElement1.UnloadedBehavior = System.Windows.Controls.MediaState.Close


            ' 再生中であることを表示する
            TextBlock1.Text = "再生中・・・・"

        End If

    End Sub

    '再生が終わった時に呼ばれる関数
    Private Sub MediaElement1_MediaEnded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MediaElement1.MediaEnded

        '録音ボタンを押せない状態にする
        recordButton.IsEnabled = False

        '再生ボタンを押せない状態にする
        playButton.IsEnabled = False

        ' 文字列の消去
        TextBlock1.Text = String.Empty

        'タイマーの停止
        myTimer.Stop()
        ' Clearing the field lets playButton_Click's IsNot Nothing check skip stopping a timer
        ' that is gone.
        myTimer = Nothing

        '録音時間を0にする
        no = 0

    End Sub

    ''' <summary>
    ''' OldValue and NewValue carry the sensors before and after the chooser's switch; either may be
    ''' Nothing.
    ''' </summary>
    Private Sub OnKinectSensorChanged(kinectSender As Object, kinectArgs As DependencyPropertyChangedEventArgs)

        '前のsensorの停止
        Dim oldSensor = DirectCast(kinectArgs.OldValue, KinectSensor)

        If oldSensor IsNot Nothing Then

            oldSensor.Stop()
            ' The audio source is stopped as well so that no capture stays open on the sensor
            ' being left.
            oldSensor.AudioSource.Stop()

        End If

        '新しいsensorの開始
        Dim newSensor = DirectCast(kinectArgs.NewValue, KinectSensor)

        If newSensor IsNot Nothing Then
            newSensor.Start()
        End If

    End Sub

    ''' <summary>
    ''' The sensor is disposed only when it is running and has an audio source; otherwise it is left
    ''' as is.
    ''' </summary>
    Private Sub StopKinect(ByVal sensor As KinectSensor)

        If sensor IsNot Nothing Then

            'sensorが動作中ならば
            If sensor.IsRunning Then

                'sensor停止
                sensor.Stop()

                '音声入力があれば停止
                If sensor.AudioSource IsNot Nothing Then
                    sensor.AudioSource.Stop()
                    sensor.Dispose()
                End If

            End If

        End If

    End Sub


    'タイマーが実行されるたびに実行される
    Private Sub timerTick(ByVal timerSender As Object, ByVal timerArgs As EventArgs)

        ' The label shows the value before it is decremented, so no = 3 shows 3, 2, 1 on
        ' successive ticks and then 0 on the tick that stops the timer.
        If no = 0 Then

            'タイマーの停止
            myTimer.Stop()

            '録音時間を0にする
            no = 0

            '録音時間表示を変換
            TextBlock2.Text = "録音時間残り" & no.ToString() & "秒"

        Else

            '録音時間表示を変換
            TextBlock2.Text = "録音時間残り" & no.ToString() & "秒"

            'タイマーカウント減算
            no = no - 1

        End If

    End Sub

    'ウィンドウが閉じた時に呼ばれる関数
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        ' Only the sensor the chooser currently holds is stopped.
        StopKinect(KinectSensorChooser1.Kinect)

    End Sub


End Class
