''' <summary>
''' Times the work the wait form covers: PenBlink starts the clock when the form appears,
''' PenBlinkStop stops it, and ElapsedTime is what the main window's status bar shows.
''' </summary>
Public Class FileStore

    Private _watch As New Stopwatch()

    Public Sub PenBlink()
        _watch.Reset()
        _watch.Start()
    End Sub

    Public Sub PenBlinkStop()
        _watch.Stop()
    End Sub

    ''' <summary>For example "1.25 sec".</summary>
    Public ReadOnly Property ElapsedTime() As String
        Get
            Return (_watch.ElapsedMilliseconds / 1000.0).ToString("0.00") & " sec"
        End Get
    End Property

End Class
