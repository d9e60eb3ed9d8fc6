Imports System.Threading
Imports RenleTro.Utility
Imports Xunit

Public Class BlockingQueueTests

    ' ShippingManager's worker waits on WaitDequeue with WaitAny and dequeues while items wait.
    <Fact>
    Public Sub WaitDequeueIsSignalledExactlyWhileItemsWait()
        Dim Events As New BlockingQueue(Of String)(2)
        Assert.False(Events.WaitDequeue.WaitOne(0))

        Events.Enqueue("first")
        Events.Enqueue("second")
        Assert.Equal(0, WaitHandle.WaitAny({Events.WaitDequeue}, 0))
        Assert.Equal("first", Events.Dequeue())
        Assert.True(Events.WaitDequeue.WaitOne(0))
        Assert.Equal("second", Events.Dequeue())
        Assert.True(Events.IsEmpty)
        Assert.False(Events.WaitDequeue.WaitOne(0))

        Events.Enqueue("third")
        Events.Clear()
        Assert.True(Events.IsEmpty)
        Assert.False(Events.WaitDequeue.WaitOne(0))
    End Sub

    <Fact>
    Public Sub EnqueueWaitsWhileTheQueueIsFull()
        Dim Events As New BlockingQueue(Of Integer)(1)
        Events.Enqueue(1)
        Dim Producer As New Thread(Sub() Events.Enqueue(2))
        Producer.Start()
        Assert.False(Producer.Join(200))

        Assert.Equal(1, Events.Dequeue())
        Assert.True(Producer.Join(2000))
        Assert.Equal(2, Events.Dequeue())
    End Sub

End Class
