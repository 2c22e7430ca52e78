' Launches an external program named by the task and keeps the task busy until that program exits,
' logging progress as it goes. OnStart resolves the path from Value1 and picks a waiting strategy
' by the text in Value2. Each strategy sets up and starts the shared Process field, then loops
' until the Exited handler sets eventHandled or Process.HasExited turns true, and then disposes
' the process. The strategies differ in how each pass spends its time (spinning, recursive
' computation, sleeping or pumping Windows Forms messages) and in whether they swallow exceptions
' or cancel a pending thread abort so the wait goes on.
Imports Renmenex.Utility

Public Class XmlReader
    Inherits ProcessBase

    ''' <summary>
    ''' WithEvents is what lets myProcess_Exited attach through Handles; every strategy configures,
    ''' starts and disposes this same instance.
    ''' </summary>
    Private WithEvents p As New System.Diagnostics.Process
    ''' <summary>
    ''' Set only by myProcess_Exited, so loops that poll it end only if EnableRaisingEvents was True
    ''' before Start and the Exited event has fired.
    ''' </summary>
    Private eventHandled As Boolean


    Dim elapsedTime As Integer
    ''' <summary>
    ''' Absolute path of the program to run, filled in by OnStart before any strategy runs; the
    ''' strategies read this field, not Value1.
    ''' </summary>
    Dim _filePath As String = String.Empty

    Public Sub New()

    End Sub

    Public Overrides Sub OnStart()
        ' When the task shows a checkbox, an unchecked box skips the run entirely; a task without
        ' a checkbox always runs.
        If Me.Task.CheckBox Then
            If Not Me.Task.Checked Then
                WriteMessage(" XML Reader not start...")
                Return
            End If
        End If
        _filePath = CUUtility.GetAbsolutePath(Me.Task.Value1)
        WriteMessage(" Starting.....")
        WriteMessage(" Execute file path:" & _filePath)

        ' Value2 names the waiting strategy; any value not listed here, an empty one included,
        ' falls through to DoSleep.
        Select Case Me.Task.Value2
            Case "DoSpinWait"
                DoSpinWait()

            Case "DoRecursion"
                DoRecursion()

            Case "DoSpinWaitCheckExited"
                DoSpinWaitCheckExited()

            Case "DoRecursionCheckExited"
                DoRecursionCheckExited()

            Case "DoCheckExited"
                DoCheckExited()

            Case "DoSleepCatchAbort"
                DoSleepCatchAbort()

            Case "DoSleepTryCatch"
                DoSleepTryCatch()

            Case Else
                DoSleep()
        End Select

    End Sub

    ''' <summary>
    ''' Polls eventHandled in a tight loop and logs on every pass with no pause, so the number of
    ''' log lines depends on how long the program runs.
    ''' </summary>
    Private Sub DoWhileNothing()
        Try
            p.StartInfo.FileName = _filePath
            p.EnableRaisingEvents = True
            WriteMessage("Executing " & Me.Task.Value2 & " ...")
            p.Start()
            While Not eventHandled
                WriteMessage("... XML Reader is running...")
            End While
            p.Dispose()
            WriteMessage("Completed Execute " & Me.Task.Value2 & " ...")

        Catch ex As Exception
            WriteMessage(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The inner loop has the same condition as the outer one, so the outer check only runs again
    ''' once the inner loop ends; DoEvents processes queued window messages on each pass.
    ''' </summary>
    Private Sub DoApplicationEvents()
        Try
            p.StartInfo.FileName = _filePath
            p.EnableRaisingEvents = True
            WriteMessage("Executing " & Me.Task.Value2 & " ...")
            p.Start()
            While Not eventHandled
                While Not eventHandled
                    System.Windows.Forms.Application.DoEvents()
                    WriteMessage("... XML Reader is running...")
                End While
            End While
            p.Dispose()
            WriteMessage("Completed Execute " & Me.Task.Value2 & " ...")

        Catch ex As Exception
            WriteMessage(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Each pass computes Fibonacci(40) as a delay, and any exception in the pass is swallowed so
    ''' the loop keeps waiting for the Exited event.
    ''' </summary>
    Private Sub DoRecursion()
        Try
            p.StartInfo.FileName = _filePath
            p.EnableRaisingEvents = True
            WriteMessage("Executing " & Me.Task.Value2 & " ...")
            p.Start()
            While Not eventHandled
                Try
                    WriteMessage("... XML Reader is running...")
                    Fibonacci(40)
                Catch
                End Try
            End While
            p.Dispose()
            WriteMessage("Completed Execute " & Me.Task.Value2 & " ...")

        Catch ex As Exception
            WriteMessage(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Same as DoRecursion, but it polls Process.HasExited directly, so it does not depend on the
    ''' Exited event being raised.
    ''' </summary>
    Private Sub DoRecursionCheckExited()
        Try
            p.StartInfo.FileName = _filePath
            p.EnableRaisingEvents = True
            WriteMessage("Executing " & Me.Task.Value2 & " ...")
            p.Start()
            While Not p.HasExited
                Try
                    WriteMessage("... XML Reader is running...")
                    Fibonacci(40)
                Catch
                End Try
            End While
            p.Dispose()
            WriteMessage("Completed Execute " & Me.Task.Value2 & " ...")

        Catch ex As Exception
            WriteMessage(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Used only as a CPU-bound delay. Because 0 and 1 both return 1, Fibonacci(40) = 165580141,
    ''' which still fits in an Integer. The call makes hundreds of millions of recursive calls, so
    ''' each pass of the loop takes a noticeable time.
    ''' </summary>
    Private Function Fibonacci(ByVal n As Integer) As Integer
        If n <= 1 Then
            Return 1
        Else
            Return Fibonacci(n - 1) + Fibonacci(n - 2)
        End If
    End Function

    ''' <summary>
    ''' Each SpinWait runs a billion spin iterations, so an exit is noticed only between spins; this
    ''' loop logs nothing while it waits.
    ''' </summary>
    Private Sub DoSpinWait()
        Try
            p.StartInfo.FileName = _filePath
            p.EnableRaisingEvents = True
            WriteMessage("Executing " & Me.Task.Value2 & " ...")
            p.Start()
            While Not eventHandled
                Try
                    Threading.Thread.SpinWait(1000000000)
                Catch
                End Try
            End While
            p.Dispose()
            WriteMessage("Completed Execute " & Me.Task.Value2 & " ...")
        Catch ex As Exception
            WriteMessage(ex.ToString)
        End Try

    End Sub

    Private Sub DoSpinWaitCheckExited()
        Try
            p.StartInfo.FileName = _filePath
            p.EnableRaisingEvents = True
            WriteMessage("Executing " & Me.Task.Value2 & " ...")
            p.Start()
            While Not p.HasExited
                Try
                    Try
                        Threading.Thread.SpinWait(1000000000)
                        WriteMessage("... XML Reader is running...")
                    Catch
                    End Try
                Finally
                    ' If a thread abort is pending when the pass ends, ResetAbort cancels it, so
                    ' the loop goes on instead of the thread ending.
                    If (Threading.Thread.CurrentThread.ThreadState And Threading.ThreadState.AbortRequested) <> 0 Then
                        Threading.Thread.ResetAbort()
                    End If
                End Try
            End While
            p.Dispose()
            WriteMessage("Completed Execute " & Me.Task.Value2 & " ...")
        Catch ex As Exception
            WriteMessage(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Waits in slices of about one second through TimeDelay and logs after each slice, until the
    ''' Exited event sets eventHandled.
    ''' </summary>
    Private Sub DoTimeDelay()
        Try
            p.StartInfo.FileName = _filePath
            p.EnableRaisingEvents = True
            WriteMessage("Executing " & Me.Task.Value2 & " ...")
            p.Start()
            While Not eventHandled
                Try
                    TimeDelay(1000)
                    WriteMessage("... XML Reader is running...")
                Catch
                End Try
            End While
            p.Dispose()
            WriteMessage("Completed Execute " & Me.Task.Value2 & " ...")
        Catch ex As Exception
            WriteMessage(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Busy-waits and pumps messages until the TickCount difference exceeds t; for t = 1000 it
    ''' returns once at least 1001 ms have passed.
    ''' </summary>
    Private Sub TimeDelay(ByVal t As Integer)
        Dim start As Integer = System.Environment.TickCount
        While Not System.Environment.TickCount - start > t
            System.Windows.Forms.Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Polls HasExited with no pause and logs on every pass; once the program exits, both Dispose
    ''' and Close are called on the process.
    ''' </summary>
    Private Sub DoCheckExited()
        Try
            p.StartInfo.FileName = _filePath
            p.EnableRaisingEvents = True
            WriteMessage("Executing " & Me.Task.Value2 & " ...")
            p.Start()
            While Not p.HasExited
                WriteMessage("... XML Reader is running...")
            End While
            p.Dispose()
            p.Close()
            WriteMessage("Completed Execute " & Me.Task.Value2 & " ...")
        Catch ex As Exception
            WriteMessage(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' NoInlining keeps this empty method a real call, placed right after the Try/Finally in
    ''' DoSleepCatchAbort.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Shared Sub NoOp()
        ' Do nothing.
    End Sub

    ''' <summary>
    ''' The Sleep sits inside a Finally block, and the runtime holds a thread abort back until a
    ''' Finally completes, so an abort during the sleep surfaces afterwards in the Catch, which then
    ''' cancels it.
    ''' </summary>
    Private Sub DoSleepCatchAbort()
        Try
            p.StartInfo.FileName = _filePath
            p.EnableRaisingEvents = True
            WriteMessage("Executing " & _filePath & " ...")
            p.Start()
            While Not p.HasExited
                Try
                    Try
                    Finally
                        WriteMessage("... XML Reader is running...")
                        System.Threading.Thread.Sleep(2000)
                    End Try
                    NoOp()
                Catch ex As Exception
                    ' The thread does not really abort until it leaves the catch block.
                    WriteMessage("Thread abort jumps to here.")

                    ' ResetAbort rescinds the abort request.
                    If (System.Threading.Thread.CurrentThread.ThreadState And System.Threading.ThreadState.AbortRequested) <> 0 Then
                        System.Threading.Thread.ResetAbort()
                    End If
                End Try
            End While
            p.Dispose()
            WriteMessage("Completed Execute " & _filePath & " ...")
        Catch ex As Exception
            WriteMessage(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Sleeps two seconds per pass, swallows exceptions from the pass and clears any pending abort
    ''' in the Finally, so only eventHandled ends the loop.
    ''' </summary>
    Private Sub DoSleepTryCatch()
        Try
            p.StartInfo.FileName = _filePath
            p.EnableRaisingEvents = True
            WriteMessage("Executing " & _filePath & " ...")
            p.Start()
            While Not eventHandled
                Try
                    Try
                        System.Threading.Thread.Sleep(2000)
                        WriteMessage("... XML Reader is running...")
                    Catch

                    End Try
                Finally
                    If (System.Threading.Thread.CurrentThread.ThreadState And System.Threading.ThreadState.AbortRequested) <> 0 Then
                        System.Threading.Thread.ResetAbort()
                    End If
                End Try
            End While
            p.Dispose()
            WriteMessage("Completed Execute " & _filePath & " ...")
        Catch ex As Exception
            WriteMessage(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The default strategy checks eventHandled every two seconds, so completion is logged up to
    ''' about two seconds after the exit; an exception here leaves through the outer Catch, which
    ''' skips Dispose.
    ''' </summary>
    Private Sub DoSleep()
        Try
            p.StartInfo.FileName = _filePath
            p.EnableRaisingEvents = True
            WriteMessage("Executing " & _filePath & " ...")
            p.Start()
            While Not eventHandled
                System.Threading.Thread.Sleep(2000)
                WriteMessage("... XML Reader is running...")
            End While
            p.Dispose()
            WriteMessage("Completed Execute " & _filePath & " ...")
        Catch ex As Exception
            WriteMessage(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Raised by Process only because EnableRaisingEvents was set, and possibly on another thread;
    ''' nothing in this class resets the flag.
    ''' </summary>
    Private Sub myProcess_Exited(ByVal sender As Object, ByVal e As System.EventArgs) Handles p.Exited
        eventHandled = True
    End Sub

End Class
