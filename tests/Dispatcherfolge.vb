' What WPF's dispatcher gives a page on its UI thread, for tests that drive a page: while a Dispatcherfolge is the
' thread's SynchronizationContext, the continuations of the page's Async Subs (and the work a Dispatcher stand-in's
' InvokeAsync queues, Einreihen) wait in one queue and run one at a time on the test's thread when the test calls
' Abarbeiten, as WPF runs them when the UI thread is idle; Abarbeiten returns when the queue is empty and no Async Sub
' is still running, and throws what an Async Sub let through (which would end a WPF program).
Imports System.Collections.Concurrent
Imports System.Threading
Imports System.Threading.Tasks

Public NotInheritable Class Dispatcherfolge
    Inherits SynchronizationContext
    Implements IDisposable

    Private ReadOnly Warteschlange As New BlockingCollection(Of Action)
    Private ReadOnly Vorher As SynchronizationContext
    Private Laufend As Integer

    Public Sub New()
        Vorher = Current
        SetSynchronizationContext(Me)
    End Sub

    Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
        Warteschlange.Add(Sub() d(state))
    End Sub

    Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
        d(state)
    End Sub

    ''' <summary>What a Dispatcher stand-in's InvokeAsync does: queues the work to the thread's Dispatcherfolge, as WPF
    ''' queues it to the page's thread, or runs it at once where the test set none.</summary>
    Public Shared Sub Einreihen(Arbeit As Action)
        Dim Folge = TryCast(Current, Dispatcherfolge)
        If Folge Is Nothing Then Arbeit() Else Folge.Warteschlange.Add(Arbeit)
    End Sub

    ' An Async Sub tells its start and its end here.
    Public Overrides Sub OperationStarted()
        Interlocked.Increment(Laufend)
    End Sub

    Public Overrides Sub OperationCompleted()
        Interlocked.Decrement(Laufend)
    End Sub

    Public Overrides Function CreateCopy() As SynchronizationContext
        Return Me
    End Function

    ''' <summary>Runs the queued work on this thread until nothing is queued or running and <paramref name="Bis"/> (an Async
    ''' Function's task) has ended (at most <paramref name="Sekunden"/>).</summary>
    Public Sub Abarbeiten(Optional Sekunden As Integer = 120, Optional Bis As Task = Nothing)
        Dim Ende = DateTime.UtcNow.AddSeconds(Sekunden)
        Dim Fehler As Exception = Nothing
        Do
            Dim Arbeit As Action = Nothing
            If Not Warteschlange.TryTake(Arbeit, 50) Then
                If Volatile.Read(Laufend) <= 0 AndAlso Warteschlange.Count = 0 AndAlso (Bis Is Nothing OrElse Bis.IsCompleted) Then Exit Do
                If DateTime.UtcNow > Ende Then Throw New TimeoutException("Dispatcherfolge: the page's work did not end")
                Continue Do
            End If
            Try
                Arbeit()
            Catch ex As Exception
                If Fehler Is Nothing Then Fehler = ex
            End Try
        Loop
        If Fehler IsNot Nothing Then Throw New InvalidOperationException("An Async Sub of the page threw: " & Fehler.Message, Fehler)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SetSynchronizationContext(Vorher)
    End Sub
End Class
