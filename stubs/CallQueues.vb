' Stand-in: replaces the call queues of the framework assembly MIDETRA.DTM.GUI.Interface, which
' marshal calls to the thread of the control.
#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     CallQueues.vb
'
'=============================================================================

#End Region

#Region " Imports "

Imports System.ComponentModel
Imports System.Threading

#End Region

Namespace MIDETRA.DTM.GUI.Interface

	' Runs queued calls later, in order, on the thread behind the ISynchronizeInvoke
	Public Class CDelegateAsyncCallQueue

		Private Class CQueuedCall
			Public Method As [Delegate]
			Public Parameters() As Object
			Public DueTime As DateTime
		End Class

		Private m_SynchronizeInvoke As ISynchronizeInvoke
		Private m_Calls As New List(Of CQueuedCall)
		Private m_QueueLatency As Integer = 0

		Public Sub New(ByVal aSynchronizeInvoke As ISynchronizeInvoke)
			Me.m_SynchronizeInvoke = aSynchronizeInvoke
		End Sub

		Public ReadOnly Property MarshalRequired() As Boolean
			Get
				Return Me.m_SynchronizeInvoke.InvokeRequired
			End Get
		End Property

		' Milliseconds that a call queued now waits at least; the calls behind it wait for it
		Public Property QueueLatency() As Integer
			Get
				Return Me.m_QueueLatency
			End Get
			Set(ByVal aValue As Integer)
				Me.m_QueueLatency = aValue
			End Set
		End Property

		Public Sub QueueSubDelegate(ByVal aDelegate As [Delegate], ByVal aParameters() As Object)
			SyncLock Me.m_Calls
				Me.m_Calls.Add(New CQueuedCall With {.Method = aDelegate, .Parameters = aParameters, .DueTime = DateTime.UtcNow.AddMilliseconds(Math.Max(0, Me.m_QueueLatency))})
			End SyncLock
			Me.PostRunDueCalls()
		End Sub

		Public Function EventIsQueued(ByVal aDelegate As [Delegate], ByVal aParameters() As Object) As Boolean
			SyncLock Me.m_Calls
				For Each queuedCall As CQueuedCall In Me.m_Calls
					If queuedCall.Method.Equals(aDelegate) AndAlso queuedCall.Parameters.SequenceEqual(aParameters) Then
						Return True
					End If
				Next
			End SyncLock
			Return False
		End Function

		' Runs all waiting calls now, on the calling thread
		Public Sub Flush()
			Me.RunCalls(False)
		End Sub

		' Runs all waiting calls now, on the control's thread, and returns when they have run
		Public Sub FlushSynchronized()
			If Me.MarshalRequired Then
				Me.m_SynchronizeInvoke.Invoke(New Action(AddressOf Me.Flush), Nothing)
			Else
				Me.Flush()
			End If
		End Sub

		Public Sub Clear()
			SyncLock Me.m_Calls
				Me.m_Calls.Clear()
			End SyncLock
		End Sub

		Private Sub PostRunDueCalls()
			Me.m_SynchronizeInvoke.BeginInvoke(New Action(AddressOf Me.RunDueCalls), Nothing)
		End Sub

		Private Sub RunDueCalls()
			Me.RunCalls(True)
		End Sub

		' Each call is taken out of the queue before it runs, so it runs once
		Private Sub RunCalls(ByVal aOnlyDue As Boolean)
			Do
				Dim nextCall As CQueuedCall
				SyncLock Me.m_Calls
					If Me.m_Calls.Count = 0 Then
						Return
					End If
					nextCall = Me.m_Calls(0)
					Dim waitTime As Double = Math.Ceiling((nextCall.DueTime - DateTime.UtcNow).TotalMilliseconds)
					If aOnlyDue AndAlso waitTime > 0 Then
						System.Threading.Tasks.Task.Delay(CInt(waitTime)).ContinueWith(Sub(aTask) Me.PostRunDueCalls())
						Return
					End If
					Me.m_Calls.RemoveAt(0)
				End SyncLock
				nextCall.Method.DynamicInvoke(nextCall.Parameters)
			Loop
		End Sub

	End Class


	' Runs a call on the thread behind the ISynchronizeInvoke and waits for its result
	Public Class CDelegateSyncCallQueue

		Private Class CWaitingCall
			Public Method As [Delegate]
			Public Parameters() As Object
			Public Result As Object
			Public Failure As Exception
			Public Done As New ManualResetEvent(False)
		End Class

		Private m_SynchronizeInvoke As ISynchronizeInvoke
		Private m_WaitingCalls As New List(Of CWaitingCall)

		Public Sub New(ByVal aSynchronizeInvoke As ISynchronizeInvoke)
			Me.m_SynchronizeInvoke = aSynchronizeInvoke
		End Sub

		Public ReadOnly Property MarshalRequired() As Boolean
			Get
				Return Me.m_SynchronizeInvoke.InvokeRequired
			End Get
		End Property

		Public Function InvokeSynchronizeThread(ByVal aDelegate As [Delegate], ByVal aParameters() As Object) As Object
			If Not Me.MarshalRequired Then
				Return aDelegate.DynamicInvoke(aParameters)
			End If

			Dim waitingCall As New CWaitingCall With {.Method = aDelegate, .Parameters = aParameters}
			SyncLock Me.m_WaitingCalls
				Me.m_WaitingCalls.Add(waitingCall)
			End SyncLock
			Me.m_SynchronizeInvoke.BeginInvoke(New Action(Of CWaitingCall)(AddressOf Me.RunWaitingCall), New Object() {waitingCall})
			waitingCall.Done.WaitOne()
			If waitingCall.Failure IsNot Nothing Then
				Throw waitingCall.Failure
			End If
			Return waitingCall.Result
		End Function

		' Releases the waiting callers: their calls do not run, and they get Nothing
		Public Sub Clear()
			SyncLock Me.m_WaitingCalls
				For Each waitingCall As CWaitingCall In Me.m_WaitingCalls
					waitingCall.Done.Set()
				Next
				Me.m_WaitingCalls.Clear()
			End SyncLock
		End Sub

		Private Sub RunWaitingCall(ByVal aWaitingCall As CWaitingCall)
			SyncLock Me.m_WaitingCalls
				If Not Me.m_WaitingCalls.Remove(aWaitingCall) Then
					Return
				End If
			End SyncLock
			Try
				aWaitingCall.Result = aWaitingCall.Method.DynamicInvoke(aWaitingCall.Parameters)
			Catch e As Exception
				aWaitingCall.Failure = e
			Finally
				aWaitingCall.Done.Set()
			End Try
		End Sub

	End Class

End Namespace
