using System;
using System.Data;
using belnetor.GeplanteAufgaben.Extensibility;
using System.Diagnostics;
using belnetor.Shared.Tools;
using Newtonsoft.Json;
using System.Threading;
using System.Threading.Tasks;
using NLog;

namespace belnetor.GeplanteAufgaben
{
    /// <summary>
    ///     Contains the task execution context, that is:
    /// <para>
    ///     1. The Task being executed
    /// </para>
    /// <para>
    ///     2. Takes care of creatinf the ItaskHandlerObject.
    /// </para>
    /// <para>
    ///     3. The end execution outcome.
    /// </para>
    /// <para>
    ///     4. The deadlock prevention strategy. 
    /// </para>
    /// <para>
    ///     Concerning Task Execution Timeout. The library uses the CancellationToken
    ///     paradigm. However it is left to the library user to check for the request
    ///     cancellation token within its own handler code. Furthermore, if the user's code
    ///     does not reports than any longer, then the execution context may enter into
    ///     a deadlock situation. For this we use three strategies:
    ///     a. We raise the cancellation token. This prevents the deadlock in cases it encounters code that checks for cancellation token.
    ///     b. We implement a progress report timeout strategy. It calculates the time passed since the last
    ///     progress report of the task handler.
    ///     c. As an ultimate measure we call Abort on the thread that is is executing the task handler.
    /// </para>
    /// </summary>
    public class TaskExecutionContext
    {
        private static NLog.Logger logger = LogManager.GetCurrentClassLogger();

        private Task _currentTask;
        private CancellationTokenSource _tokenSource;
        /// <summary>
        ///     Get The task being executed.
        /// </summary>
        public Task CurrentTask
        {
            get { return _currentTask; }
        }
        
        /// <summary>
        ///     Invokes the task handler individually
        /// </summary>
        /// <param name="task">
        ///     The task to be executed.
        /// </param>
        public async System.Threading.Tasks.Task ExecuteTask(Task task, IDisposable man, IDbConnection conn, CancellationTokenSource tokenSource, Progress<TaskExecutionProgressReport> progress)
        {
            if (progress == null) progress = new Progress<TaskExecutionProgressReport>();
            _currentTask = task;
            var duration = Stopwatch.StartNew();
            System.Threading.Tasks.Task ttask = null;
            _tokenSource = tokenSource;
            CancellationTokenSource _tokenSourceTimeOut = new CancellationTokenSource();

            try
            {
                var timeoutWatch = Stopwatch.StartNew();
                // Any progress report restarts the inactivity clock, so the timeout measures
                // silence, not total run time.
                progress.ProgressChanged += (x, y) => timeoutWatch.Restart();
                // Handler is resolved by reflection; a type that does not implement ITaskHandler
                // leaves HandlerObject null.
                task.HandlerObject = ReflectionHelper.Create(task.Handler) as ITaskHandler;
                if (task.Handler == null) throw new System.ArgumentNullException(task.Handler);
                ttask = System.Threading.Tasks.Task.Factory.StartNew(() =>
                {
                    try
                    {
                        logger.Info("Executing " + task.ConnectionName + ":" + task.Name);
                        // Cancelling the timeout source aborts this very worker thread, which
                        // lands in the ThreadAbortException catch below.
                        _tokenSourceTimeOut.Token.Register(Thread.CurrentThread.Abort);
                        task.HandlerObject.Initialize(task, man, conn);
                        task.HandlerObject.Execute(tokenSource.Token, progress);
                        // Cancellation only counts if the handler returned normally; it is then
                        // recorded as Canceled, not as an error.
                        if(tokenSource.IsCancellationRequested)
                        {
                            writeExecutionOutcome(task, duration, ExecutionStatusEnum.Canceled);
                        } else
                        {
                            writeExecutionOutcome(task, duration, ExecutionStatusEnum.OK);
                        }                        
                    }
                    catch (Exception ex) when (ex is ThreadAbortException || _tokenSourceTimeOut.IsCancellationRequested)
                    {
                        logger.Error(ex.Message);
                        // Ends the abort here so the task completes (Mono leaves a task whose thread
                        // stays aborted running forever, and the watchdog loop would never end), also
                        // when the handler's own code caught the abort and threw its own exception.
                        Thread.ResetAbort();
                        // Abort comes only from the inactivity timeout, so the memo reports the
                        // time since the last progress report.
                        writeExecutionOutcome(task, duration, timeoutWatch);
                    }
                    catch (Exception ex)
                    {
                        logger.Error(ex.Message);
                        writeExecutionOutcome(task, duration, ex);
                    }
                    finally
                    {
                        logger.Info("Task: " + task.ConnectionName + ":" + task.Name + " - Execution completed. Status: " + task.Status.ToString());
                        // Runs for every outcome so the next execution date moves on even after
                        // failure or timeout.
                        task.LetzteAusfuerung = DateTime.Now;
                        task.CalculateExecutionDate();
                    }
                }, _tokenSource.Token);
                // Wakes every Verarbeitungszeitueberschreitung ms; e.g. with 60000 and a report at
                // 50s, the check at 60s sees only 10s of silence and keeps waiting.
                while (true) {
                    if (await System.Threading.Tasks.Task.WhenAny(ttask, System.Threading.Tasks.Task.Delay(task.Verarbeitungszeitueberschreitung)) == ttask)
                    {
                        // Task Terminated normally
                        break;
                    }
                    else
                    {
                        if (timeoutWatch.ElapsedMilliseconds > task.Verarbeitungszeitueberschreitung) {
                            _tokenSourceTimeOut.Cancel();
                        } 
                    }
                }
            }
            catch (Exception ex)
            {
                // An abort surfaced through the awaited task was already recorded by the worker's
                // own catch.
                if (ex.InnerException is ThreadAbortException) return;
                logger.Error(ex.Message);
                writeExecutionOutcome(task, duration, ex);
            }
            finally {
                // Disposing is only valid once the task has completed.
                if (ttask is System.Threading.Tasks.Task) ttask.Dispose();
                _tokenSourceTimeOut.Dispose();
            }
        }

        /// <summary>
        /// Timeout outcome: counted as an error and increments the failure counter.
        /// </summary>
        private void writeExecutionOutcome(Task task, Stopwatch duration, Stopwatch timeoutWatch)
        {
            duration.Stop();
            task.Dauer = (int)duration.ElapsedMilliseconds;
            task.Status = ExecutionStatusEnum.Error;
            task.Memo = string.Format(Properties.Resources.ErrTimeout, string.Format("{0}ms.", timeoutWatch.ElapsedMilliseconds));
            task.IncrementFailureCounter();
            logger.Warn(string.Format("Task {0} Execution Failed: {1} FailureCounter: {2}", task.Name, task.Memo, task.FailureCounter));
        }
        private void writeExecutionOutcome (Task task, Stopwatch duration, Exception ex)
        {
            duration.Stop();
            task.Dauer = (int)duration.ElapsedMilliseconds;
            task.Status = ExecutionStatusEnum.Error;
            task.Memo = ex.Message;
            task.IncrementFailureCounter();
            logger.Warn(string.Format("Task {0} Execution Failed: {1} FailureCounter: {2}", task.Name, task.Memo, task.FailureCounter));
        }

        /// <summary>
        /// Success or cancellation clears the memo and resets the failure counter.
        /// </summary>
        private void writeExecutionOutcome(Task task, Stopwatch duration, ExecutionStatusEnum status)
        {
            duration.Stop();
            task.Dauer = (int)duration.ElapsedMilliseconds;
            task.Status = status;
            task.ResetFailureCounter();
            task.Memo = "";
        }
    }
}
