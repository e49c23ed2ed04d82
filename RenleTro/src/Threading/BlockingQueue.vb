Imports System.Threading

Namespace Threading

    ''' <summary>
    ''' A thread-safe FIFO of bounded size. WaitDequeue is signalled once per Enqueue: the
    ''' wait that it ends takes the signal, so a waiter drains the queue after each wake.
    ''' </summary>
    Public Class BlockingQueue(Of T)

        Private ReadOnly _items As New Queue(Of T)
        Private ReadOnly _capacity As Integer
        Private ReadOnly _available As New AutoResetEvent(False)

        Public Sub New()
            Me.New(Integer.MaxValue)
        End Sub

        Public Sub New(Capacity As Integer)
            _capacity = Capacity
        End Sub

        Public ReadOnly Property WaitDequeue As WaitHandle
            Get
                Return _available
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                SyncLock _items
                    Return _items.Count
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Count = 0
            End Get
        End Property

        Public ReadOnly Property IsFull As Boolean
            Get
                Return Count >= _capacity
            End Get
        End Property

        ''' <summary>
        ''' Adds an item; False when the queue is full and the item was not added.
        ''' </summary>
        Public Function Enqueue(Item As T) As Boolean
            SyncLock _items
                If _items.Count >= _capacity Then Return False
                _items.Enqueue(Item)
                _available.Set()
            End SyncLock
            Return True
        End Function

        ''' <summary>
        ''' Takes the oldest item; the default value when the queue is empty.
        ''' </summary>
        Public Function Dequeue() As T
            SyncLock _items
                If _items.Count = 0 Then Return Nothing
                Return _items.Dequeue()
            End SyncLock
        End Function

    End Class

End Namespace
