/*
 * Keeps per-connection lists of scheduled tasks loaded from the database and feeds the tasks that
 * are due into processing pipelines. The lazily built singleton loads tasks for every known data
 * connection and follows connection attach and detach events. It also runs a one-shot timer that
 * re-arms itself after each pass. Each pass copies every connection's list under that list's lock,
 * picks active, due tasks inside their daily time window, and hands them to a pipeline keyed by
 * connection and pipeline name, which is created on first use. Pipeline events are re-raised
 * through the manager's own events.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

using NLog;
using belnetor.Shared.Data;
using belnetor.Sage100.Integration;
using belnetor.GeplanteAufgaben.Extensibility;
using belnetor.App.Server.Extensions;

namespace belnetor.GeplanteAufgaben
{
    public sealed class TaskManager : ICriticalFailureReporter
    {
        #region Constants
        /// <summary>
        /// Delay between the end of one scheduling pass and the start of the next; since the timer
        /// is re-armed only after a pass, passes never overlap.
        /// </summary>
        const int SCEDULER_INTERVAL_MS = 1000;
        #endregion
        #region Fields
        private static Logger logger = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Lazy&lt;T&gt; in its default thread-safe mode runs the private constructor once, even
        /// when Instance is first read from several threads.
        /// </summary>
        private static readonly Lazy<TaskManager> lazy = new Lazy<TaskManager>(() => new TaskManager());

        /// <summary>
        /// Keyed by GetCollectionKey(connection name, pipeline name); EnqueueTask, GetPipeline,
        /// unloadConnectionTasks and the global-attach handler lock on this dictionary itself.
        /// </summary>
        private Dictionary<string, TaskProcessingPipeline> _processingPipelines;
        /// <summary>
        /// Connection name to its task list; the lists are plain List&lt;T&gt;, so code that
        /// changes or copies one locks on that list instance.
        /// </summary>
        private ConcurrentDictionary<string, List<Task>> _tasks;
        private Timer _scedulerTimer;
        private MandantCache _manCache;

        #endregion
        #region Events
        public event Action<TaskExecutionProgressReport> TaskExecutionProgress;
        public event Action<Task> TaskExecutionComplete;
        public event Action<Task> TaskExecutionInQueue;
        public event Action<Exception> CriticalException;
        #endregion
        #region Methods
        public List<Task> GetTasks(string connName)
        {
            // An unknown connection gets a new empty list that stays stored, so callers never see
            // null and repeated calls return the same instance they lock on.
            List<Task> result = _tasks.GetOrAdd(connName, (k) => new List<Task>());
            return result;
        }
        #endregion
        #region Properties
        public static TaskManager Instance
        {
            get
            {
                return lazy.Value;
            }
        }

        #endregion
        #region Constructor
        private TaskManager()
        {
            logger.Debug("Initializing TaskManager");
            _manCache = new MandantCache();
            _tasks = new ConcurrentDictionary<string, List<Task>>();
            _processingPipelines = new Dictionary<string, TaskProcessingPipeline>();
            // A global attach stops every pipeline, clears both maps and reloads tasks for all
            // connections, on a background task so the event raiser is not held up.
            ConnectionsManager.Instance.GlobalConnectionAttached += (s, e) =>
            {
                System.Threading.Tasks.Task unloadTasks = new System.Threading.Tasks.Task(() =>
                {
                    lock (_processingPipelines)
                    {
                    foreach (TaskProcessingPipeline pipeline in _processingPipelines.Values)
                    {
                        pipeline.StopConsumer();
                    }

                    _processingPipelines.Clear();
                    _tasks.Clear();
                    }
                    // Reloading happens outside the lock; pipelines are recreated lazily by the
                    // next scheduler pass through GetPipeline.
                    ConnectionsManager.Instance.DataConnections.Values.ToList().ForEach((conn) => loadTasks(conn));
                });
                unloadTasks.Start();
            };
            // Runs loadTasks on the event's thread; load errors are logged by loadTasks, not
            // thrown to the raiser.
            ConnectionsManager.Instance.ConnectionAttached += (s, e) => loadTasks(e.DataConnection);
            ConnectionsManager.Instance.ConnectionDetached += (s, e) =>
            {
                System.Threading.Tasks.Task unloadTask = new System.Threading.Tasks.Task(() =>
                {
                    unloadConnectionTasks(e.DataConnection.Name);
                });
                unloadTask.Start();
            };
            // Tasks are loaded before the timer starts, so the first pass, which fires at once,
            // already sees them.
            ConnectionsManager.Instance.DataConnections.Values.ToList().ForEach((conn) => loadTasks(conn));
            startTasksSceduler();
        }
        #endregion
        #region Public Methods
        /// <summary>
        /// Only uses a pipeline that already exists; if the scheduler has not yet created one for
        /// this task's key, a warning is logged and the task is not queued.
        /// </summary>
        public void EnqueueTask(string connName, string name)
        {
            Task task = getTask(connName, name);
            if (task == null)
                throw new ArgumentNullException($"Task {name} not found!");
            var key = TaskProcessingPipeline.GetCollectionKey(task.ConnectionName, TaskProcessingPipeline.GetPipeLineName(task));
            
            TaskProcessingPipeline pipeline;
            lock (_processingPipelines)
            {
            if (!_processingPipelines.ContainsKey(key))
            {
                logger.Warn($"Enqueue Task failed! Connection {key} not defined");
                return;
            }

            pipeline = _processingPipelines[key];
            }
            // Called outside the lock so queuing work does not hold the dictionary lock.
            pipeline.EnqueueTask(task);
        }
        /// <summary>
        /// A task with the same name (compared case-insensitively) is replaced, keeping its
        /// StatusPipeline; an unknown connection throws from getDataConnection before anything
        /// changes.
        /// </summary>
        public void AddTask(Task task)
        {
            logger.Info("Add Task Connection: " + task.ConnectionName + " TaskName: " + task.Name);
            DataConnection conn = getDataConnection(task.ConnectionName);
            List<Task> tasks = GetTasks(task.ConnectionName);
            
            Task oldTask = getTask(task.ConnectionName, task.Name);
            if (oldTask != null)
            {
                logger.Info("Remove Existing Task Connection: " + oldTask.ConnectionName + " TaskName: " + oldTask.Name);
                task.StatusPipeline = oldTask.StatusPipeline;
                lock (tasks)
                    tasks.Remove(oldTask);
            }

            task.CalculateExecutionDate();
            // Saved before it is added to the in-memory list, so the scheduler only sees a task
            // once it is persisted.
            TaskData.Save(conn.GetDbConnection(), task);            
            lock (tasks)
                tasks.Add(task);
            logger.Info("Added Task Connection: " + task.ConnectionName + " TaskName: " + task.Name);
        }
        /// <summary>
        /// Returns quietly when the name is not found; otherwise it removes the task from memory
        /// and then deletes it in the database by name and the connection's ManId.
        /// </summary>
        public void DeleteTask(string connName, string name)
        {
            Task toDelete = getTask(connName, name);
            if (toDelete == null)
                return;
            List<Task> tasks = GetTasks(connName);
            lock (tasks)
                tasks.Remove(toDelete);
            DataConnection conn = getDataConnection(connName);
            TaskData.Delete(conn.GetDbConnection(), name, conn.ManId);
        }
        #endregion
        #region Private Methods

        /// <summary>
        /// Due time zero fires the first pass immediately; an infinite period makes the timer
        /// one-shot, re-armed at the end of enqueueTasks.
        /// </summary>
        private void startTasksSceduler()
        {
            var startInterval = TimeSpan.Zero;
            _scedulerTimer = new Timer(enqueueTasks, null, startInterval, Timeout.InfiniteTimeSpan);
        }
        private void enqueueTasks(object state)
        {
            foreach (List<Task> tasks in _tasks.Values)
            {
                List<Task> snapshot;
                lock (tasks)
                    snapshot = tasks.ToList();
                // Filtering runs over the copy, so no lock is held while tasks are enqueued.
                var enabledTasks = snapshot.Where(t => t.IstAktiv && t.NextExecutionDate <= DateTime.Now);
                foreach(var task in enabledTasks)
                {
                    // Daily window check, inclusive at both ends: with StartDatum at 08:00 and
                    // EndExecutionPeriodTime at 17:00, a task due at 12:00 is enqueued and one due
                    // at 18:30 is skipped for this pass.
                    if(task.EndExecutionPeriodTime.HasValue)
                    {
                        var t = DateTime.Now.TimeOfDay;
                        var start = task.StartDatum.Value.TimeOfDay;
                        var end = task.EndExecutionPeriodTime.Value.TimeOfDay;
                        if (t < start || t > end)
                            continue;
                    }

                    // Null when the connection's tasks were unloaded after the copy was taken; the
                    // task is then skipped.
                    var processor = GetPipeline(task);
                    processor?.EnqueueTask(task);
                }
            }
            // Schedules the next pass one interval after this one ends, so a slow pass delays the
            // next rather than overlapping it.
            _scedulerTimer.Change(SCEDULER_INTERVAL_MS, Timeout.Infinite);
        }
        /// <summary>
        /// Logs and swallows load errors, so one failing connection does not stop the ForEach over
        /// the others or escape an event handler.
        /// </summary>
        private void loadTasks(DataConnection conn)
        {
            try
            {
                loadTasks(conn, conn.ManId);
            }
            catch(Exception ex)
            {
                logger.Error(ex, "Connection " + conn.Name + " Error loading Tasks \n");
                return;
            }
        }
        /// <summary>
        /// An empty result adds no entry and leaves any existing list for the connection unchanged;
        /// otherwise the whole list is replaced by the freshly loaded tasks with their next
        /// execution dates computed.
        /// </summary>
        private void loadTasks(DataConnection conn, short manId)
        {
            List<Task> tasks = TaskData.Get(conn.GetDbConnection(), conn.Name, manId);
            if (tasks.Count == 0)
                return;
            tasks.ForEach( t => t.CalculateExecutionDate());
            _tasks.AddOrUpdate(conn.Name, tasks, (k, v) => tasks);
        }
        /// <summary>
        /// Removes the connection's task list and stops and removes each of its pipelines under the
        /// dictionary lock; the ToList copy allows removal while iterating.
        /// </summary>
        private void unloadConnectionTasks(string connName)
        {
            List<Task> removedTasks;
            lock (_processingPipelines)
            {
            _tasks.TryRemove(connName, out removedTasks);
            IEnumerable<TaskProcessingPipeline> pipelines = _processingPipelines.Values.ToList().Where(j => j.ConnectionName == connName);
            foreach (TaskProcessingPipeline pipline in pipelines)
            {
                pipline.StopConsumer();
                _processingPipelines.Remove(pipline.CollectionKey);
            }
            }
        }
        /// <summary>
        /// Gets or creates the pipeline for a task's key. It returns null when the connection has
        /// no task list. New pipelines are wired to forward their events and started inside the
        /// lock, so two callers cannot create two pipelines for one key.
        /// </summary>
        private TaskProcessingPipeline GetPipeline(Task task)
        {
            string key = TaskProcessingPipeline.GetCollectionKey(task.ConnectionName,
                TaskProcessingPipeline.GetPipeLineName(task));

            lock (_processingPipelines)
            {
            if (!_tasks.ContainsKey(task.ConnectionName))
                return null;
            if (_processingPipelines.ContainsKey(key))
                return _processingPipelines[key];

            TaskProcessingPipeline pipeline = new TaskProcessingPipeline(task.ConnectionName, key, _manCache);
            _processingPipelines.Add(key, pipeline);
            pipeline.TaskExecutionComplete += (e) =>
            {
                TaskExecutionComplete?.Invoke(e);
            };
            pipeline.TaskExecutionProgress += (e) =>
            {
                TaskExecutionProgress?.Invoke(e);
            };
            pipeline.TaskExecutionInQueue += (e) =>
            {
                TaskExecutionInQueue?.Invoke(e);
            };
            pipeline.TaskExecutionFatalFailure += (e) =>
            {
                CriticalException?.Invoke(e);
            };
            pipeline.StartConsumer();
            return pipeline;
            }
        }
        /// <summary>
        /// The ToList copy is needed because stopPipeline removes entries from the dictionary
        /// during the loop.
        /// </summary>
        private void stopPipelines(string connectionName)
        {
            foreach (TaskProcessingPipeline pipeline in _processingPipelines.Values.Where(x => x.ConnectionName == connectionName).ToList())
            {
                stopPipeline(pipeline.CollectionKey);
            }
        }
        /// <summary>
        /// A key that is not present is a no-op; otherwise the consumer is stopped before the entry
        /// is removed.
        /// </summary>
        private void stopPipeline(string key)
        {
            if (!_processingPipelines.ContainsKey(key))
                return;
            TaskProcessingPipeline pipe = _processingPipelines[key];
            pipe.StopConsumer();
            _processingPipelines.Remove(key);
        }
        /// <summary>
        /// Throws a plain Exception naming the connection when it is not registered with
        /// ConnectionsManager.
        /// </summary>
        private DataConnection getDataConnection(string connName)
        {
            if (!ConnectionsManager.Instance.DataConnections.ContainsKey(connName))
                throw new Exception($"Connection '{connName}' not defined.");
            return ConnectionsManager.Instance.DataConnections[connName];
        }
        private Task getTask(string connName, string name)
        {
            // The lookup is kept for its exception: an unknown connection throws here instead of
            // yielding an empty list.
            DataConnection conn = getDataConnection(connName);
            List<Task> connTasks = GetTasks(connName);
            // Compares names case-insensitively via ToLower on both sides and returns the first
            // match, or null.
            return connTasks.FirstOrDefault(x => x.Name.ToLower() == name.ToLower());
        }
        #endregion
    }
}
