' Runs queued PortCheck tests in the background, each on its own thread, with at most 64 running
' at once. Each new Worker starts a loop that wakes every 10 ms and launches the first queued
' check whose Tested flag is False. Test replaces the queue and resets the counters. Each finished
' check updates the counters and raises TestUpdate. The queue and counters are Shared, so all
' Worker instances and their loops use the same state.
Imports System.Collections.Generic
Imports System.Threading
Imports System.Runtime.CompilerServices
Namespace Core
Public Class Worker
    Public Const MAX_THREADS As Integer = 64
    ''' <summary>
    ''' Checks started but not yet finished. It changes only through Interlocked: it goes up in Work
    ''' before the thread starts and down in CheckComplete.
    ''' </summary>
    Private Shared iCurrentThreads As Integer = 0
    Private Shared iTotal As Integer = 0
    Private Shared iCompleted As Integer = 0
    Private Shared iProgress As Integer = 0
    Public Shared Property Exiting As Boolean
    Private Shared cQue As New List(Of ServerUp.Net.PortCheck)
    Public Shared ReadOnly Property CurrentThreads As Integer
        Get
            Return iCurrentThreads
        End Get
    End Property
    Public Shared Property Cancel As Boolean
    Public Shared ReadOnly Property Progress As Integer
        Get
            ' Gives the percentage of the current list that is done. For example, 3 of 8 is 37.5,
            ' which CInt rounds to 38. With no list queued it is 0.
            If iTotal = 0 Then Return 0
            Return CInt((iCompleted / iTotal) * 100)
        End Get
    End Property
    Public Event TestUpdate(ByVal PortTester As Net.PortCheck, ByVal value As Boolean)
    ''' <summary>
    ''' Each instance starts its own polling thread here. The thread runs until Exiting is set to
    ''' True.
    ''' </summary>
    Public Sub New()
        Dim t As New System.Threading.Thread(AddressOf Work)
        t.Start()
    End Sub
    Private Sub Work()
        While Not Exiting
            Thread.Sleep(10)
            ' Each 10 ms pass starts at most one check, so filling all 64 slots takes at least 640
            ' ms.
            If iCurrentThreads >= MAX_THREADS Then
                Continue While ' Wait while the thread limit is reached
            End If
            If Cancel Then
                Continue While ' Skip if cancel flag is true
            End If
            ' Holding the lock keeps Test from swapping in a new list while Find is searching it.
            SyncLock cQue
                Dim o As ServerUp.Net.PortCheck = cQue.Find(Function(x) Not x.Tested)
                If o Is Nothing Then
                    Continue While ' Skip if there are no hosts to test
                End If
                ' The count goes up before the thread starts, so the limit check on the next pass
                ' already includes this check.
                Interlocked.Increment(iCurrentThreads)
                Dim t As New System.Threading.Thread(AddressOf StartCheck)
                t.Start(o)
            End SyncLock
        End While
    End Sub
    Private Sub StartCheck(ByVal PortChecker As Net.PortCheck)
        ' The handler is attached before TestSync runs, so a Completed event raised during the
        ' check is not missed. TestSync blocks only this new thread.
        AddHandler PortChecker.Completed, AddressOf CheckComplete
        PortChecker.TestSync()
    End Sub
    ''' <summary>
    ''' Runs on whatever thread raises Completed, so TestUpdate handlers run there as well. Removing
    ''' the handler lets the same PortCheck be queued again without counting its completion twice.
    ''' </summary>
    Private Sub CheckComplete(ByVal sender As Net.PortCheck, ByVal value As Boolean)
        Interlocked.Increment(iCompleted)
        Interlocked.Decrement(iCurrentThreads)
        RemoveHandler sender.Completed, AddressOf CheckComplete
        RaiseEvent TestUpdate(sender, value)
    End Sub
    ''' <summary>
    ''' The caller's own list becomes the queue, and every entry's Tested flag is cleared so the
    ''' loop picks it up again. Clearing Cancel lets dispatch resume.
    ''' </summary>
    Public Sub Test(ByVal Que As List(Of Net.PortCheck))
        Cancel = False
        iCompleted = 0
        SyncLock cQue
            Que.ForEach(Sub(x) x.Tested = False) ' Reset the tested status
            cQue = Que
            iTotal = cQue.Count
        End SyncLock
    End Sub
End Class
End Namespace
