' Stand-in for the maker's threading and utility library: a worker thread base, a blocking queue,
' a big-endian byte writer and array helpers.
Namespace NorthernApex.Threading
''' <summary> Runs ThreadMain on one background thread until Trigger is set. </summary>
Public MustInherit Class ThreadManager
    Protected ReadOnly Trigger As New System.Threading.ManualResetEvent(False)
    Private mThread As System.Threading.Thread

    Public Overridable ReadOnly Property Name As String
        Get
            Return "ThreadManager"
        End Get
    End Property

    Protected MustOverride Sub ThreadMain()

    Public Sub Start()
        Trigger.Reset()
        mThread = New System.Threading.Thread(AddressOf ThreadMain) With {.Name = Name, .IsBackground = True}
        mThread.Start()
    End Sub

    ''' <summary> Sets Trigger and waits for ThreadMain to return; False when it did not in time. </summary>
    Public Function [Stop](timeout_ms As Integer) As Boolean
        Trigger.Set()
        Return mThread Is Nothing OrElse mThread.Join(timeout_ms)
    End Function
End Class
End Namespace

Namespace NorthernApex.Utility
''' <summary> A thread-safe queue whose WaitHandle is signaled while it holds items. </summary>
Public Class BlockingQueue(Of T)
    Private ReadOnly mItems As New LinkedList(Of T)
    Private ReadOnly mNotEmpty As New System.Threading.ManualResetEvent(False)

    Public ReadOnly Property WaitHandle As System.Threading.WaitHandle
        Get
            Return mNotEmpty
        End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean
        Get
            SyncLock mItems
                Return mItems.Count = 0
            End SyncLock
        End Get
    End Property

    Public Sub Enqueue(item As T, Optional atFront As Boolean = False)
        SyncLock mItems
            If atFront Then mItems.AddFirst(item) Else mItems.AddLast(item)
            mNotEmpty.Set()
        End SyncLock
    End Sub

    ''' <summary> Takes the first item, waiting for one when the queue is empty. </summary>
    Public Function Dequeue() As T
        Do
            SyncLock mItems
                If mItems.Count > 0 Then
                    Dim item As T = mItems.First.Value
                    mItems.RemoveFirst()
                    If mItems.Count = 0 Then mNotEmpty.Reset()
                    Return item
                End If
            End SyncLock
            mNotEmpty.WaitOne()
        Loop
    End Function
End Class

Public Class ByteWriter
    Private ReadOnly mBytes As New List(Of Byte)

    ''' <summary> Appends each word high byte first. </summary>
    Public Sub Write(words As IEnumerable(Of UShort))
        For Each word As UShort In words
            mBytes.Add(CByte(word >> 8))
            mBytes.Add(CByte(word And &HFF))
        Next
    End Sub

    Public Function ToBytes() As Byte()
        Return mBytes.ToArray()
    End Function
End Class

Public NotInheritable Class ArrayEx
    ''' <summary>
    ''' Compares item by item; with prefixOnly only the common length counts, else the shorter
    ''' array sorts first.
    ''' </summary>
    Public Shared Function Compare(a As UShort(), b As UShort(), prefixOnly As Boolean) As Integer
        For i As Integer = 0 To Math.Min(a.Length, b.Length) - 1
            If a(i) <> b(i) Then Return a(i).CompareTo(b(i))
        Next
        If prefixOnly Then Return 0
        Return a.Length.CompareTo(b.Length)
    End Function

    ''' <summary> Each word as four hex digits behind prefix, joined by separator. </summary>
    Public Shared Function AsString(words As UShort(), separator As String, prefix As String) As String
        Return String.Join(separator, words.Select(Function(w) prefix & w.ToString("X4")))
    End Function
End Class
End Namespace
