Imports System.Threading

Namespace Global.RenleTro.Utility

    ''' <summary>
    ''' A thread-safe first-in first-out queue of at most Capacity items. Enqueue waits while the
    ''' queue is full; WaitDequeue is signalled while items wait, for WaitHandle.WaitAny.
    ''' </summary>
    Public Class BlockingQueue(Of T)

        Private ReadOnly mItems As New Queue(Of T)
        Private ReadOnly mCapacity As Integer
        Private ReadOnly mItemsWaiting As New ManualResetEvent(False)

        Public Sub New(ByVal Capacity As Integer)
            mCapacity = Capacity
        End Sub

        Public Sub Enqueue(ByVal Item As T)
            SyncLock mItems
                While mItems.Count >= mCapacity
                    Monitor.Wait(mItems)
                End While
                mItems.Enqueue(Item)
                mItemsWaiting.Set()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Takes the oldest item; throws InvalidOperationException when the queue is empty.
        ''' </summary>
        Public Function Dequeue() As T
            SyncLock mItems
                Dim Item As T = mItems.Dequeue()
                If mItems.Count = 0 Then mItemsWaiting.Reset()
                Monitor.PulseAll(mItems)
                Return Item
            End SyncLock
        End Function

        Public Sub Clear()
            SyncLock mItems
                mItems.Clear()
                mItemsWaiting.Reset()
                Monitor.PulseAll(mItems)
            End SyncLock
        End Sub

        Public ReadOnly Property IsEmpty As Boolean
            Get
                SyncLock mItems
                    Return mItems.Count = 0
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property WaitDequeue As WaitHandle
            Get
                Return mItemsWaiting
            End Get
        End Property

    End Class

End Namespace
