' Stand-in for the maker's RenleTro library (worker thread base and event queue): not the real library.
Imports System.Threading

Namespace RenleTro.Threading

    ''' <summary>
    ''' Runs ThreadMain on a background thread named Name. Stop sets the stop event, which the
    ''' subclass waits on as StopEvent or EndThread, and waits for the thread to end.
    ''' </summary>
    Public MustInherit Class ThreadManager
        Private ReadOnly mStopEvent As New ManualResetEvent(False)
        Private mThread As Thread

        Public MustOverride ReadOnly Property Name As String

        Protected MustOverride Sub ThreadMain()

        Protected ReadOnly Property StopEvent As ManualResetEvent
            Get
                Return mStopEvent
            End Get
        End Property

        Protected ReadOnly Property EndThread As ManualResetEvent
            Get
                Return mStopEvent
            End Get
        End Property

        Public ReadOnly Property IsRunning As Boolean
            Get
                Dim t As Thread = mThread
                Return t IsNot Nothing AndAlso t.IsAlive
            End Get
        End Property

        ''' <summary>
        ''' Does nothing while the thread still runs.
        ''' </summary>
        Public Sub Start()
            If IsRunning Then Return
            mStopEvent.Reset()
            mThread = New Thread(AddressOf ThreadMain)
            mThread.IsBackground = True
            mThread.Name = Name
            mThread.Start()
        End Sub

        ''' <summary>
        ''' True when the thread has ended (or never ran) within Timeout_ms.
        ''' </summary>
        Public Function [Stop](Optional Timeout_ms As Integer = 5000) As Boolean
            mStopEvent.Set()
            Dim t As Thread = mThread
            If t Is Nothing Then Return True
            Return t.Join(Timeout_ms)
        End Function
    End Class

    ''' <summary>
    ''' A thread-safe FIFO queue. WaitHandle (also named DataAvailableHandle) is set while items
    ''' wait and reset when the queue becomes empty.
    ''' </summary>
    Public Class BlockingQueue(Of T)
        Private ReadOnly mQueue As Queue(Of T)
        Private ReadOnly mDataAvailable As New ManualResetEvent(False)

        ''' <summary>
        ''' Capacity is the initial capacity; the queue grows past it.
        ''' </summary>
        Public Sub New(Capacity As Integer)
            mQueue = New Queue(Of T)(Capacity)
        End Sub

        Public ReadOnly Property WaitHandle As ManualResetEvent
            Get
                Return mDataAvailable
            End Get
        End Property

        Public ReadOnly Property DataAvailableHandle As ManualResetEvent
            Get
                Return mDataAvailable
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                SyncLock mQueue
                    Return mQueue.Count
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Count = 0
            End Get
        End Property

        Public Sub Enqueue(Item As T)
            SyncLock mQueue
                mQueue.Enqueue(Item)
                mDataAvailable.Set()
            End SyncLock
        End Sub

        ''' <summary>
        ''' The oldest item, or the default of T (Nothing) when the queue is empty.
        ''' </summary>
        Public Function Dequeue() As T
            SyncLock mQueue
                If mQueue.Count = 0 Then
                    mDataAvailable.Reset()
                    Return Nothing
                End If
                Dim item As T = mQueue.Dequeue()
                If mQueue.Count = 0 Then mDataAvailable.Reset()
                Return item
            End SyncLock
        End Function
    End Class

End Namespace
