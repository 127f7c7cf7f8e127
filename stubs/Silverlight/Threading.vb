' Stand-in for the Silverlight runtime: System.Windows.Threading. The UI thread is the one that created the Application;
' it gets a SynchronizationContext posting to the Dispatcher queue. Extra: Shared Dispatcher.ProcessQueue(milliseconds)
' runs queued work on the calling thread, waiting for more until milliseconds have passed, then returns once the queue is empty.
Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

Namespace System.Windows.Threading
    Public NotInheritable Class Dispatcher
        Private Shared ReadOnly _queue As New BlockingCollection(Of Action)
        Private Shared _owner As Thread
        Friend Shared ReadOnly Main As New Dispatcher

        Private Sub New()
        End Sub

        Friend Shared Sub Own()
            _owner = Thread.CurrentThread
            SynchronizationContext.SetSynchronizationContext(New QueueContext)
        End Sub

        Public Function CheckAccess() As Boolean
            Return _owner Is Nothing OrElse _owner Is Thread.CurrentThread
        End Function

        ''' <summary>
        ''' These overloads return nothing in this stub, while Silverlight's BeginInvoke returns a
        ''' DispatcherOperation for the queued work.
        ''' </summary>
        Public Sub BeginInvoke(a As Action)
            _queue.Add(a)
        End Sub

        Public Sub BeginInvoke(d As [Delegate], ParamArray args() As Object)
            _queue.Add(Sub()
                           Try
                               d.DynamicInvoke(args)
                           Catch ex As TargetInvocationException
                               ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                           End Try
                       End Sub)
        End Sub

        Public Shared Sub ProcessQueue(milliseconds As Integer)
            Dim until = DateTime.UtcNow.AddMilliseconds(milliseconds)
            Dim work As Action = Nothing
            Do While _queue.TryTake(work, CInt(Math.Max(0, (until - DateTime.UtcNow).TotalMilliseconds)))
                Application.Route(work)
            Loop
        End Sub

        Private NotInheritable Class QueueContext
            Inherits SynchronizationContext

            Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
                _queue.Add(Sub() d(state))
            End Sub

            Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
                If Main.CheckAccess() Then
                    d(state)
                    Return
                End If
                Dim done As New ManualResetEventSlim
                _queue.Add(Sub()
                               Try
                                   d(state)
                               Finally
                                   done.Set()
                               End Try
                           End Sub)
                done.Wait()
            End Sub

            Public Overrides Function CreateCopy() As SynchronizationContext
                Return Me
            End Function
        End Class
    End Class
End Namespace
