/*
 * Runs scheduled tasks for one collection key, built from a connection name and a priority,
 * through a bounded queue drained by a single background consumer. EnqueueTask marks a task
 * InQueue and adds it. The consumer takes tasks one at a time, gets a Mandant from the shared
 * cache when needed, runs the task through TaskExecutionContext and blocks until it ends. It then
 * resets the pipeline status, raises TaskExecutionComplete and saves the outcome. A
 * MandantInstantinateException ends the consumer and raises TaskExecutionFatalFailure.
 */
using System;
using System.Collections.Concurrent;
using belnetor.GeplanteAufgaben.Extensibility;
using belnetor.Sage100.Integration;
using belnetor.Shared.Data;
using System.Threading.Tasks;
using System.Threading;
using NLog;
using System.Data.Common;

namespace belnetor.GeplanteAufgaben
{
    public class TaskProcessingPipeline : IDisposable
    {
        private static NLog.Logger logger = LogManager.GetCurrentClassLogger();
        public event Action<TaskExecutionProgressReport> TaskExecutionProgress;

        /// <summary>
        ///     Action fired at the end of an unique task exection.
        /// </summary>
        public event Action<Task> TaskExecutionComplete;
        public event Action<Task> TaskExecutionInQueue;

        /// <summary>
        ///     This action is fired when a fatal error such as inability 
        ///     to instantiate Mandant causes consumer task to close.
        /// </summary>
        public event Action<Exception> TaskExecutionFatalFailure;

        private System.Threading.Tasks.Task _consumerTask;
        private CancellationTokenSource _cancelationTokenSource;
        /// <summary>
        /// Holds at most 50 tasks; TryAdd without a timeout returns false at once when the queue is
        /// full.
        /// </summary>
        private BlockingCollection<Task> _processingQueue = new BlockingCollection<Task>(50);
        private MandantCache _mandantCache;
        private string _connName;
        private string _collectionKey;

        public string ConnectionName {
            get { return _connName; }
        }

        public string CollectionKey {
            get { return _collectionKey; }
        }
        /// <summary>
        /// For example, connection "Prod" and priority "High" give the key "Prod_High".
        /// </summary>
        public static string GetCollectionKey(string connectionName, string priority) {
            return connectionName + "_" + priority;
        }

        public static string GetPipeLineName(Task task) {
            // Each high-priority task gets a name of its own, while all other tasks share
            // "normal".
            return (task.Prioritaet == PrioritaetEnum.High) ? task.Name : "normal";
        }

        public static string GetMandantCacheName(Task task) {
            // A non-zero LizenzModus adds a suffix: a normal task with LizenzModus 2 uses the
            // cache name "normal_2", and one with LizenzModus 0 uses "normal".
            return (task.LizenzModus == 0) ? GetPipeLineName(task) : $"{GetPipeLineName(task)}_{task.LizenzModus}";
        }

        public TaskProcessingPipeline(string connName, string collectionKey, MandantCache mandantCache)
        {
            _connName = connName;
            _collectionKey = collectionKey;
            _mandantCache = mandantCache;
        }

        /// <summary>
        ///     Adds a task to the consumer queue.
        /// </summary>
        /// <param name="task">
        ///     The task to be added to the queue.
        /// </param>
        public void EnqueueTask(Task task)
        {
            if (!task.CanEnqueue()) return;
            // Marked before TryAdd: the consumer may run and finish the task before TryAdd returns,
            // and its reset must not be overwritten (the task would stay InQueue and never run again).
            var statusPipeline = task.StatusPipeline;
            task.StatusPipeline = ExecutionStatusEnum.InQueue;
            if (_processingQueue.TryAdd(task)) {
                TaskExecutionInQueue?.Invoke(task);
                logger.Info("Task added to queue " + task.ConnectionName + ":" + task.Name);
            } else {
                // The queue was full, so the task is not queued and its earlier pipeline status is
                // put back.
                task.StatusPipeline = statusPipeline;
            }
        }

        /// <summary>
        ///     Starts a consumer
        /// </summary>
        public void StartConsumer()
        {
            if (_consumerTask == null)
            {
                startConsumerInternal();
                return;
            }
            // Only a Running or WaitingForChildrenToComplete status counts as alive; any other
            // status stops the old consumer and starts a new one.
            if (_consumerTask.Status == TaskStatus.Running || _consumerTask.Status == TaskStatus.WaitingForChildrenToComplete) return;
            StopConsumer();
            startConsumerInternal();
        }

        private void startConsumerInternal()
        {
            _cancelationTokenSource = new CancellationTokenSource();
            // The stored task is this continuation, not Consumer itself. It swallows faults and
            // raises the fatal event only when the first flattened inner exception is a
            // MandantInstantinateException.
            _consumerTask = System.Threading.Tasks.Task.Factory.StartNew(() => Consumer(_cancelationTokenSource.Token)).ContinueWith(tsk => { 
                if (!tsk.IsFaulted) return;
                AggregateException exs = tsk.Exception.Flatten();

                if (exs.InnerException is MandantInstantinateException) TaskExecutionFatalFailure?.Invoke(exs.InnerException);

            }, TaskContinuationOptions.None);
        }

        /// <summary>
        ///     Stops the consumer
        /// </summary>
        public void StopConsumer()
        {
            if (_consumerTask == null)
            {
                return;
            }
            // CompleteAdding lets the consuming loop end once the queue is empty, and cancellation
            // makes it return before running the next item. After at most 2 seconds the reference
            // is dropped, whether or not the consumer has finished.
            _processingQueue.CompleteAdding();
            _cancelationTokenSource.Cancel();
            _consumerTask.Wait(2000);
            _consumerTask = null;
            logger.Info("Consumer Stoped " + ConnectionName);
        }

        private void executeTask(Task task)
        {
            // This source is handed to ExecuteTask as its cancellation source and is not cancelled
            // here.
            CancellationTokenSource _tokenSourceTimeOut = new CancellationTokenSource();
            task.Status = ExecutionStatusEnum.Executing;
            var conn = ConnectionsManager.Instance.GetDataConnection(task.ConnectionName);
            var cacheName = GetMandantCacheName(task);
            IDisposable man = null;

            try
            {
                if (task.MandantModus != MandantModeEnum.NoMandant) {
                    // The cache is asked to keep the Mandant only in InstantinateUndCache mode;
                    // with NoMandant, man stays null.
                    man = _mandantCache?.Get(conn, cacheName, task.MandantModus == MandantModeEnum.InstantinateUndCache);
                }
                Progress<TaskExecutionProgressReport> progress = new Progress<TaskExecutionProgressReport>();
                progress.ProgressChanged += (x, y) =>
                {
                    TaskExecutionProgress?.Invoke(y);
                };
                var t = new TaskExecutionContext().ExecuteTask(task, man, conn.GetDbConnection(), _tokenSourceTimeOut, progress);
                // Waiting here keeps the consumer on this task, so a pipeline runs its tasks one
                // after another.
                t.Wait();
            }
            catch (MandantInstantinateException mex)
            {
                logger.Fatal("Unexpected Error: " + mex.Message);
                task.Memo = "Unexpected Error: " + mex.Message;
                task.IncrementFailureCounter();
                // Rethrown so it leaves Consumer and faults the consumer task, which raises
                // TaskExecutionFatalFailure; the finally block still saves the outcome first.
                throw;
            }
            catch (Exception ex)
            {
                logger.Fatal("Unexpected Error: " + ex.Message);
                task.Memo = "Unexpected Error: " + ex.Message;
                task.IncrementFailureCounter();
            }
            finally
            {
                // No translation made here because prod logging is in english
                if (_mandantCache != null && !_mandantCache.Contains(conn, cacheName)) _mandantCache?.DisposeMandant(man);
                // An Error status resets the cache entry for this cache name.
                if (task.Status == ExecutionStatusEnum.Error) _mandantCache?.Reset(conn, cacheName);
                if (!task.IstAktiv) { logger.Warn("Task " + task.Name + " Deactivated."); }
                // Clearing the pipeline status lets the task be enqueued again; this happens
                // before the completion event and the save.
                task.StatusPipeline = ExecutionStatusEnum.Unknown;
                TaskExecutionComplete?.Invoke(task);
                _tokenSourceTimeOut.Dispose();
                // A DbException from saving leaves executeTask and is logged by Consumer's
                // DbException handler.
                TaskData.SaveExecution(ConnectionsManager.Instance.GetDbConnection(task.ConnectionName), task);
            }
        }

        /// <summary>
        ///     Consumer proceeding routines.
        /// </summary>
        /// <param name="cancellationToken">
        ///     Cancellationtoken for gracefull stop.
        /// </param>
        private void Consumer(CancellationToken cancellationToken)
        {
            logger.Info("Consumer Started " + CollectionKey);
            foreach (var task in _processingQueue.GetConsumingEnumerable())
            {
                // Cancellation is checked only after an item has been taken, so that item is
                // dropped without running and keeps its InQueue pipeline status.
                if (cancellationToken.IsCancellationRequested) return;
                try
                {
                    executeTask(task);
                }
                catch (DbException dex)
                {
                    // Database errors are logged, and the consumer goes on with the next task.
                    logger.Error("Data exception: " + dex.Message);
                }
                catch (MandantInstantinateException)
                {
                    // Ends the consumer, so the fatal-failure event fires (see startConsumerInternal).
                    throw;
                }
                catch (Exception exc)
                {
                    // Any other exception is logged and does not stop the consumer.
                    logger.Fatal("Task execution fatal failure");
                    logger.Error(exc.Message);
                }
            }
        }

        public void Dispose()
        {
            StopConsumer();
        }
    }
}
