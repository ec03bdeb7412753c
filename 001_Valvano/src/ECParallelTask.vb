' Runs caller-supplied functions on BackgroundWorker instances, limits how many run at once, and
' lets callers wait on, query, cancel and be notified about each one by an integer ID. Start only
' queues a TaskItem as Waiting. A launcher thread polls the list every 100 ms and starts queued
' workers while the MaxParallelTasksNr limit allows. Each worker's DoWork runs the action, records
' the status, result or exception, and then sets the item's ManualResetEvent, which the Wait
' methods block on. RunWorkerCompleted marks the item Notified and raises TaskCompleted, after
' which ShrinkTasksList may drop it. Access to the list and to task state goes through the
' SyncRoot lock.
Imports System.ComponentModel

Public Class ECParallelTask : Implements IDisposable

#Region "Private"

    ''' <summary>
    ''' Holds one task's delegate, argument, outcome, worker and completion signal; the outer class
    ''' reads and writes its state under SyncRoot.
    ''' </summary>
    Private Class TaskItem

        ''' <summary>
        ''' Start changes this to Waiting before the item is added to the list, so the launcher
        ''' never sees Ready.
        ''' </summary>
        Public Property Status As TaskStatus = TaskStatus.Ready
        Public Property Action As TaskAction = Nothing
        Public Property Params As Object = Nothing
        Public Property RetValue As Object = Nothing

        Public ReadOnly Property Worker As New BackgroundWorker
        ''' <summary>
        ''' Starts unsignaled and is set once, in DoWork's Finally block, whether the action
        ''' succeeds or fails; nothing resets it, so waiting on a finished task returns at once.
        ''' </summary>
        Public Property SyncEvent As New System.Threading.ManualResetEvent(False)

        ''' <summary>
        ''' Stays -1 until Start assigns an ID from the counter, which begins at 1.
        ''' </summary>
        Public Property TaskID As Integer = -1
        Public Property TaskError As Exception = Nothing
        ''' <summary>
        ''' Only RunWorkerCompleted sets this, and ShrinkTasksList removes a finished item only when
        ''' it is True, so TaskCompleted has been raised before the item disappears.
        ''' </summary>
        Public Property Notified As Boolean = False

        ''' <summary>
        ''' Writes the backing fields directly because Worker is ReadOnly; Status, TaskID and
        ''' Notified are kept.
        ''' </summary>
        Public Sub Clear()
            _Action = Nothing
            _Params = Nothing
            _RetValue = Nothing
            _Worker = Nothing
            _SyncEvent = Nothing
            _TaskError = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' The launcher scans this list from front to back, so waiting tasks start in the order Start
    ''' added them.
    ''' </summary>
    Private mlstTask As New List(Of TaskItem)
    ''' <summary>
    ''' Only ever increases, so an instance does not reuse an ID.
    ''' </summary>
    Private mintCounterID As Integer = 1
    Private mobjLauncher As New System.Threading.Thread(AddressOf LauncherTask)
    ''' <summary>
    ''' Dispose signals this event; the launcher tests it after each sleep and leaves its loop once
    ''' it is set.
    ''' </summary>
    Private mobjLauncherStopEvent As New System.Threading.ManualResetEvent(False)

    ''' <summary>
    ''' Monitor locks are reentrant, so GetTask can take SyncRoot again while a caller already holds
    ''' it.
    ''' </summary>
    Private SyncRoot As New Object

#End Region

#Region "Public"

    Public Enum TaskStatus
        Ready
        Waiting
        Starting
        Running
        Completed
        ErrorOccured
        Unknown
    End Enum

    ''' <summary>
    ''' The action receives its Params and its own worker, so it can call ReportProgress and check
    ''' CancellationPending; its return value becomes the task result.
    ''' </summary>
    Public Delegate Function TaskAction(ByVal vobjParams As Object, ByVal vobjWorker As BackgroundWorker) As Object
    Public Delegate Sub TaskProgressChangedEventHandler(ByVal vintTaskID As Integer, ByVal vintProgressPercentage As Integer, ByVal vobjUserState As Object)
    Public Delegate Sub TaskCompletedEventHandler(ByVal vintTaskID As Integer, ByVal vobjResult As Object, ByVal vobjUserState As Object)

    Public Event TaskProgressChanged As TaskProgressChangedEventHandler
    Public Event TaskCompleted As TaskCompletedEventHandler

    ''' <summary>
    ''' MaxParallelTasksNr of -1 means no limit, because the launcher enforces only positive values;
    ''' as a background thread, the launcher does not keep the process alive.
    ''' </summary>
    Sub New()
        CallDoEventsOnWait = False
        DoEventsIntervalMs = 200
        MaxParallelTasksNr = -1

        mobjLauncher.IsBackground = True
        mobjLauncher.Start()
    End Sub

    ''' <summary>
    ''' Only queues the task and returns its ID at once; the work begins when the launcher next
    ''' polls, up to about 100 ms later.
    ''' </summary>
    Public Function Start(ByVal action As TaskAction, ByVal params As Object) As Integer
        Dim objTask As New TaskItem
        objTask.Action = action
        objTask.Params = params
        objTask.TaskID = mintCounterID
        mintCounterID += 1

        ' The handlers are attached before the item enters the list, so the launcher cannot start
        ' a worker that lacks them.
        objTask.Worker.WorkerReportsProgress = True
        objTask.Worker.WorkerSupportsCancellation = True

        AddHandler objTask.Worker.DoWork, AddressOf BackgroundWorker_DoWork
        AddHandler objTask.Worker.ProgressChanged, AddressOf BackgroundWorker_ProgressChanged
        AddHandler objTask.Worker.RunWorkerCompleted, AddressOf BackgroundWorker_RunWorkerCompleted

        SyncLock SyncRoot
            objTask.Status = TaskStatus.Waiting
            mlstTask.Add(objTask)
        End SyncLock

        Return objTask.TaskID
    End Function

    ''' <summary>
    ''' Returns True when the task has finished within the timeout in milliseconds, where -1 means
    ''' no limit; an ID not in the list yields False.
    ''' </summary>
    Public Function Wait(ByVal vintTaskID As Integer, ByVal vintTimeoutMs As Integer) As Boolean
        Return Wait(New Integer() {vintTaskID}, vintTimeoutMs)
    End Function

    Public Function Wait(ByVal vintTaskID As Integer) As Boolean
        Return Wait(vintTaskID, -1)
    End Function

    ''' <summary>
    ''' Waits on each task in turn and subtracts the elapsed time from the remaining budget. For
    ''' example, with 1000 ms and a first wait taking 300 ms, the next task gets 700 ms. Returns
    ''' False at the first task that does not finish, or when the budget reaches 0 before every task
    ''' is handled. An empty array gives False.
    ''' </summary>
    Public Function WaitAll(ByVal vaintTaskID() As Integer, ByVal vintTimeoutMs As Integer) As Boolean
        Dim blnRetVal As Boolean = False

        Dim intAvailableWait As Integer = vintTimeoutMs
        Dim datStartWait As DateTime
        Dim datEndWait As DateTime

        For intCnt As Integer = 0 To vaintTaskID.Length - 1
            If intAvailableWait > 0 OrElse intAvailableWait = -1 Then
                datStartWait = Now

                blnRetVal = Wait(vaintTaskID(intCnt), intAvailableWait)
                If Not blnRetVal Then
                    Exit For
                End If

                datEndWait = Now
                If intAvailableWait <> -1 Then
                    intAvailableWait = Math.Max(0, intAvailableWait - CInt(Math.Round((datEndWait - datStartWait).TotalMilliseconds(), 0)))
                End If
            Else
                blnRetVal = False
                Exit For
            End If
        Next

        Return blnRetVal
    End Function

    Public Function WaitAll(ByVal vaintTaskID() As Integer) As Boolean
        Return WaitAll(vaintTaskID, -1)
    End Function

    ''' <summary>
    ''' True as soon as any one of the known tasks finishes within the timeout.
    ''' </summary>
    Public Function WaitAny(ByVal vaintTaskID() As Integer, ByVal vintTimeoutMs As Integer) As Boolean
        Return Wait(vaintTaskID, vintTimeoutMs)
    End Function

    Public Function WaitAny(ByVal vaintTaskID() As Integer) As Boolean
        Return WaitAny(vaintTaskID, -1)
    End Function

    ''' <summary>
    ''' Only sets CancellationPending on the worker; the action must check it and return, and the
    ''' status then follows the normal DoWork path.
    ''' </summary>
    Public Sub CancelAsync(ByVal vintTaskID As Integer)
        SyncLock SyncRoot
            Dim objTaskItem As TaskItem = GetTask(vintTaskID)
            If objTaskItem IsNot Nothing Then
                objTaskItem.Worker.CancelAsync()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns Unknown for IDs that were never issued and for items that ShrinkTasksList has
    ''' removed.
    ''' </summary>
    Public Function GetStatus(ByVal vintTaskID As Integer) As TaskStatus
        Dim objRetVal As TaskStatus = TaskStatus.Unknown

        SyncLock SyncRoot
            Dim objTaskItem As TaskItem = GetTask(vintTaskID)
            If objTaskItem IsNot Nothing Then
                objRetVal = objTaskItem.Status
            End If
        End SyncLock

        Return objRetVal
    End Function

    Public Function GetError(ByVal vintTaskID As Integer) As Exception
        Dim objRetVal As Exception = Nothing

        SyncLock SyncRoot
            Dim objTaskItem As TaskItem = GetTask(vintTaskID)
            If objTaskItem IsNot Nothing Then
                objRetVal = objTaskItem.TaskError
            End If
        End SyncLock

        Return objRetVal
    End Function

    ''' <summary>
    ''' Returns Nothing while the task runs, after it fails, or when the ID is not in the list.
    ''' </summary>
    Public Function GetRetValue(ByVal vintTaskID As Integer) As Object
        Dim objRetVal As Object = Nothing

        SyncLock SyncRoot
            Dim objTaskItem As TaskItem = GetTask(vintTaskID)
            If objTaskItem IsNot Nothing Then
                objRetVal = objTaskItem.RetValue
            End If
        End SyncLock

        Return objRetVal
    End Function

    Public Sub ShrinkTasksList()
        SyncLock SyncRoot
            If mlstTask.Count > 0 Then
                ' Walks backward so RemoveAt does not shift indexes that have not been visited
                ' yet.
                For intCnt As Integer = mlstTask.Count - 1 To 0 Step -1
                    If (mlstTask(intCnt).Status = TaskStatus.Completed OrElse _
                        mlstTask(intCnt).Status = TaskStatus.ErrorOccured) AndAlso _
                        mlstTask(intCnt).Notified Then
                        mlstTask(intCnt).Clear()
                        mlstTask.RemoveAt(intCnt)
                    End If
                Next
            End If
        End SyncLock
    End Sub

    Private Function GetTask(ByVal vintTaskID As Integer) As TaskItem
        Dim objRetVal As TaskItem = Nothing

        SyncLock SyncRoot
            For Each objTask As TaskItem In mlstTask
                If objTask.TaskID = vintTaskID Then
                    objRetVal = objTask
                    Exit For
                End If
            Next
        End SyncLock

        Return objRetVal
    End Function

    ''' <summary>
    ''' Matches by reference to the worker, so the worker's event handlers can find their own item.
    ''' </summary>
    Private Function GetTask(ByVal vobjWorker As BackgroundWorker) As TaskItem
        Dim objRetVal As TaskItem = Nothing

        SyncLock SyncRoot
            For Each objTask As TaskItem In mlstTask
                If objTask.Worker Is vobjWorker Then
                    objRetVal = objTask
                    Exit For
                End If
            Next
        End SyncLock

        Return objRetVal
    End Function

    ''' <summary>
    ''' Collects the SyncEvents of the known IDs and skips unknown ones. With no known IDs it
    ''' returns False; with several it uses WaitHandle.WaitAny, and with one it uses WaitOne.
    ''' </summary>
    Private Function Wait(ByVal vaintTaskID() As Integer, ByVal vintTimeoutMs As Integer) As Boolean
        Dim blnRetVal As Boolean = False

        Dim datStartWait As DateTime
        Dim datEndWait As DateTime

        Dim objTask As TaskItem = Nothing

        If vaintTaskID.Length > 0 Then
            Dim intCounter As Integer = 0

            Dim aobjEvent(0 To vaintTaskID.Length - 1) As System.Threading.ManualResetEvent
            For intCnt As Integer = 0 To vaintTaskID.Length - 1
                objTask = GetTask(vaintTaskID(intCnt))
                If objTask IsNot Nothing Then
                    aobjEvent(intCounter) = objTask.SyncEvent
                    intCounter += 1
                End If
            Next

            If intCounter <> aobjEvent.Length Then
                ' Shrinks the array to the found events; when intCounter is 0, the bounds 0 To -1
                ' give an empty array.
                ReDim Preserve aobjEvent(0 To intCounter - 1)
            End If

            If aobjEvent.Length > 0 Then
                ' In pumping mode the wait sleeps in slices and calls Application.DoEvents between
                ' them so the calling UI thread keeps handling messages, then polls the events for
                ' 1 ms. For example, with a 500 ms timeout and a 200 ms interval, the slices are
                ' about 200, 200 and 100 ms.
                If CallDoEventsOnWait AndAlso DoEventsIntervalMs > 0 Then
                    If vintTimeoutMs = -1 OrElse vintTimeoutMs > DoEventsIntervalMs Then
                        Dim intAvailableWait As Integer = vintTimeoutMs
                        Do
                            datStartWait = Now

                            ' For an infinite wait, comparing against Integer.MaxValue leaves the
                            ' slice at DoEventsIntervalMs.
                            System.Threading.Thread.Sleep(Math.Min(DoEventsIntervalMs, If(intAvailableWait = -1, Integer.MaxValue, intAvailableWait)))
                            System.Windows.Forms.Application.DoEvents()

                            If aobjEvent.Length > 1 Then
                                blnRetVal = System.Threading.WaitHandle.WaitAny(aobjEvent, 1) <> System.Threading.WaitHandle.WaitTimeout
                            Else
                                blnRetVal = aobjEvent(0).WaitOne(1)
                            End If

                            datEndWait = Now
                            If intAvailableWait <> -1 Then
                                intAvailableWait = Math.Max(0, intAvailableWait - CInt(Math.Round((datEndWait - datStartWait).TotalMilliseconds(), 0)))
                            End If

                            If blnRetVal Then
                                Exit Do
                            End If
                        Loop While intAvailableWait > 0 OrElse intAvailableWait = -1
                    Else
                        ' A timeout no longer than one interval is waited on directly, without
                        ' pumping.
                        If aobjEvent.Length > 1 Then
                            blnRetVal = System.Threading.WaitHandle.WaitAny(aobjEvent, vintTimeoutMs) <> System.Threading.WaitHandle.WaitTimeout
                        Else
                            blnRetVal = aobjEvent(0).WaitOne(vintTimeoutMs)
                        End If
                    End If
                Else
                    If aobjEvent.Length > 1 Then
                        blnRetVal = System.Threading.WaitHandle.WaitAny(aobjEvent, vintTimeoutMs) <> System.Threading.WaitHandle.WaitTimeout
                    Else
                        blnRetVal = aobjEvent(0).WaitOne(vintTimeoutMs)
                    End If
                End If
            End If
        End If

        Return blnRetVal
    End Function

    ''' <summary>
    ''' Counts both Starting and Running tasks, so a worker that has started but not yet entered
    ''' DoWork still counts against the limit.
    ''' </summary>
    Private Sub LauncherTask()
        Do
            If mlstTask.Count > 0 Then
                SyncLock SyncRoot
                    Dim intRunning As Integer = mlstTask.Where(Function(task) task.Status = TaskStatus.Running OrElse task.Status = TaskStatus.Starting).Count

                    For Each objTask As TaskItem In mlstTask
                        If objTask.Status = TaskStatus.Waiting Then
                            ' The limit applies only when it is positive. For example, with a
                            ' limit of 2, one task running and three waiting, the first waiting
                            ' task starts, and the loop exits at the second, so later tasks cannot
                            ' overtake it.
                            If intRunning >= MaxParallelTasksNr AndAlso MaxParallelTasksNr > 0 Then
                                Exit For
                            Else
                                objTask.Status = TaskStatus.Starting
                                ' Passes the TaskItem as the argument so DoWork gets its item
                                ' without a lookup.
                                objTask.Worker.RunWorkerAsync(objTask)
                                intRunning += 1
                            End If
                        End If
                    Next
                End SyncLock
            End If

            System.Threading.Thread.Sleep(100)
        Loop While Not mobjLauncherStopEvent.WaitOne(0)
    End Sub

    ''' <summary>
    ''' Exceptions from the action are caught here, so RunWorkerCompleted sees no error and a
    ''' Nothing result; the exception can be read only through GetError.
    ''' </summary>
    Private Sub BackgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs)
        If e.Argument IsNot Nothing AndAlso TypeOf e.Argument Is TaskItem Then
            Dim tskTask As TaskItem = CType(e.Argument, TaskItem)
            Dim objRetVal As Object = Nothing

            Try
                SyncLock SyncRoot
                    tskTask.Status = TaskStatus.Running
                End SyncLock

                objRetVal = tskTask.Action.Invoke(tskTask.Params, CType(sender, BackgroundWorker))

                e.Result = objRetVal

                SyncLock SyncRoot
                    tskTask.Status = TaskStatus.Completed
                End SyncLock
            Catch ex As Exception
                SyncLock SyncRoot
                    tskTask.Status = TaskStatus.ErrorOccured
                    tskTask.TaskError = ex
                End SyncLock
            Finally
                ' The event is set last, so a waiter that wakes up sees the final status, value
                ' and error.
                SyncLock SyncRoot
                    tskTask.RetValue = objRetVal
                End SyncLock

                tskTask.SyncEvent.Set()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' RunWorkerAsync is called from the launcher thread, so this handler runs in whatever context
    ''' that thread provides, not necessarily the thread that called Start.
    ''' </summary>
    Private Sub BackgroundWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        Dim tskTask As TaskItem = GetTask(CType(sender, BackgroundWorker))

        If tskTask IsNot Nothing Then
            RaiseEvent TaskProgressChanged(tskTask.TaskID, e.ProgressPercentage, e.UserState)
        End If
    End Sub

    ''' <summary>
    ''' Handlers run after SyncEvent is set, so a Wait can return before TaskCompleted fires;
    ''' Notified is set first, so ShrinkTasksList may remove the item while handlers run.
    ''' </summary>
    Private Sub BackgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim tskTask As TaskItem = GetTask(CType(sender, BackgroundWorker))

        If tskTask IsNot Nothing Then
            SyncLock SyncRoot
                tskTask.Notified = True
            End SyncLock
            RaiseEvent TaskCompleted(tskTask.TaskID, e.Result, e.UserState)
        End If
    End Sub

#End Region

#Region "Public"

    ''' <summary>
    ''' Used only by the private Wait, which pumps messages in DoEventsIntervalMs slices when this
    ''' is True.
    ''' </summary>
    Public Property CallDoEventsOnWait As Boolean
    Public Property DoEventsIntervalMs As Integer
    Public Property MaxParallelTasksNr As Integer

#End Region

#Region "IDisposable Support"

    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only signals the launcher to stop; it exits after its current 100 ms sleep, and workers
        ' already running continue.
        If Not Me.disposedValue Then
            Try
                mobjLauncherStopEvent.Set()
            Catch ex As Exception

            End Try
        End If
        Me.disposedValue = True
    End Sub


    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region

End Class
