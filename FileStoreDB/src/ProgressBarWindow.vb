' Shows upload progress: two bars and two message labels that the caller fills through the
' properties before the window loads, since Load copies the stored bounds and values into the
' bars. StartTimer starts a background thread that, through OnWindowThread, either fills bar 1 at
' once or starts the form timer stepping it at a rate set by FileSize. That thread then loops
' until exitTimer is set, which only StopTimer and Cancel do. Cancel also raises
' Main.ThreadProc.StopUploadRequested before closing.
Option Strict On
Option Explicit On 
Imports DrareRen.DataGridColumns
Public Class ProgressBarWindow
    Inherits System.Windows.Forms.Form

    Dim textMessage As String = ""
    Dim textMessage2 As String = ""

    Dim pb1maxValue As Int32 = 0
    Dim pb1minValue As Int32 = 0
    Dim pb1value As Int32 = 0
    Dim pb2minValue As Int32 = 0
    Dim pb2value As Int32 = 0
    Dim pb2maxValue As Int32 = 0

    Dim showPB1Value As Boolean = True

    ''' <summary>
    ''' One timer serves every StartTimer call, so repeated calls reuse it rather than adding
    ''' timers.
    ''' </summary>
    Dim myTimer As New Timer()

    Dim exitTimer As Boolean = False

    Dim uploadFileSize As Int64
    Dim threadCount As Int64 = 0


    Private Sub ProgressBarWindow_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        initializeProgressBar()
    End Sub

    Private Sub initializeProgressBar()

        ' Maximum goes first so that a Value above the default range can still fit. Value must lie
        ' between Minimum and Maximum, or the bar throws ArgumentOutOfRangeException.
        ProgressBar1.Maximum = pb1maxValue
        ProgressBar1.Minimum = pb1minValue
        ProgressBar1.Value = pb1value
        ProgressBar1.Step = 1

        ProgressBar2.Maximum = pb2maxValue
        ProgressBar2.Minimum = pb2minValue
        ProgressBar2.Value = pb2value
        ProgressBar2.Step = 1
    End Sub

    Public Property pb1PassMax() As Int32
        Get
            Return pb1maxValue
        End Get
        Set(ByVal Value As Int32)
            pb1maxValue = Value
        End Set
    End Property

    Public Property pb2PassMax() As Int32
        Get
            Return pb2maxValue
        End Get
        Set(ByVal Value As Int32)
            pb2maxValue = Value
        End Set
    End Property

    Public Property Message() As String
        Get
            Message = textMessage
        End Get
        Set(ByVal Value As String)
            textMessage = Value
            Label1.Text = textMessage
        End Set
    End Property

    Public Property Message2() As String
        Get
            Message2 = textMessage2
        End Get
        Set(ByVal Value As String)
            textMessage2 = Value
            Label2.Text = textMessage2
        End Set
    End Property

    Public Property pb1CurrentValue() As Int32
        Get
            Return pb1value
        End Get
        Set(ByVal Value As Int32)
            ' Only pb1value takes the given number; the bar itself moves one Step, whatever Value
            ' is.
            pb1value = Value
            ProgressBar1.PerformStep()
        End Set
    End Property

    ''' <summary>
    ''' Only bar 1 is cleared; pb1value and bar 2 keep their values.
    ''' </summary>
    Public Sub reset()
        ProgressBar1.Value = 0
        ProgressBar1.Refresh()

    End Sub


    Public Property pb2CurrentValue() As Int32
        Get
            Return pb2value
        End Get
        Set(ByVal Value As Int32)
            pb2value = Value
            ProgressBar2.PerformStep()
        End Set
    End Property

    Public Property showPB1() As Boolean
        Get
            ' The getter reports whether pb1value is nonzero, not the visibility last set below.
            If pb1value = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)
            showPB1Value = Value
            ProgressBar1.Visible = Value
            Label4.Visible = Value
            PictureBox1.Visible = Value
        End Set
    End Property

    Private Sub ProgressBarWindow_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' The Tick steps stop before the form and its bars are disposed.
        myTimer.Stop()
        Me.Dispose()
    End Sub

    Public Property FileSize() As Int64
        Get
            Return uploadFileSize
        End Get
        Set(ByVal Value As Int64)
            uploadFileSize = Value
        End Set
    End Property

    Public Sub StartTimer()

        Dim thread1 As New Threading.Thread(AddressOf runTimer)
        thread1.IsBackground = True
        ' The count goes up on each call, so the threads are named Thread1, Thread2 and so on.
        threadCount += 1
        thread1.Name = "Thread" + threadCount.ToString
        thread1.Start()

    End Sub

    Public Sub StopTimer()
        ' This touches the bar directly, so it must run on the window's thread. Setting exitTimer
        ' lets runTimer's loop end.
        ProgressBar1.Value = 100
        myTimer.Stop()
        exitTimer = True
    End Sub

    ''' <summary>
    ''' Runs action on the window's own thread, as the upload and timer threads must for any
    ''' change to the window. Once a Cancel has closed the window there is nothing left to change,
    ''' and Invoke's InvalidOperationException is passed over.
    ''' </summary>
    Public Sub OnWindowThread(ByVal action As MethodInvoker)
        If Not InvokeRequired Then
            action()
        Else
            Try
                Invoke(action)
            Catch ex As InvalidOperationException
            End Try
        End If
    End Sub

    Private Sub TimerEventProcessor(ByVal myObject As Object, ByVal myEventArgs As EventArgs)

        ProgressBar1.PerformStep()
        ProgressBar1.Refresh()

    End Sub

    Private Sub runTimer()

        ' The timer runs on the window's thread, with this handler once however many files.
        RemoveHandler myTimer.Tick, AddressOf TimerEventProcessor
        AddHandler myTimer.Tick, AddressOf TimerEventProcessor

        ' For example, 7830976 bytes gives fileSize 1.0 and requiredTime 1000/(100/1) = 10 ms per
        ' step, so 100 steps take about 1 s. At twice that size it is 20 ms per step, about 2 s.
        ' Below 0.8 the bar is simply filled.
        Dim fileSize As Double = uploadFileSize / 7830976
        If fileSize < 0.8 Then
            OnWindowThread(Sub() ProgressBar1.Value = 100)
        Else
            Dim requiredTime As Double = 1000 / (100 / fileSize)

            OnWindowThread(Sub()
                               myTimer.Interval = CInt(requiredTime)
                               myTimer.Start()
                           End Sub)
        End If

        ' The thread stays alive until StopTimer or Cancel sets exitTimer.
        Do Until exitTimer = True

            Application.DoEvents()

        Loop

    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelUploadButton.Click
        exitTimer = True
        ' The upload is told to stop before Close. After that, OnWindowThread passes over the
        ' failed Invoke calls from the other threads.
        Main.ThreadProc.StopUploadRequested = True
        Me.Close()

    End Sub

End Class
