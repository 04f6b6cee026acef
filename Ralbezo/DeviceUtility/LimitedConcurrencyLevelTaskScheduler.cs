/*
 * A FIFO task scheduler capped at m_maxDegree worker loops. QueueTask appends a task and starts a
 * pool worker only while fewer than the cap are running. Each worker drains tasks from the head
 * until the queue is empty. m_running is read and changed only under the queue lock, so it always
 * matches the live workers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace Ralbezo.DeviceUtility
{
    /// <summary>Runs queued tasks on the thread pool, never more than the given number at once.</summary>
    public class LimitedConcurrencyLevelTaskScheduler : TaskScheduler
    {
        private readonly LinkedList<Task> m_queue = new LinkedList<Task>();
        private readonly int m_maxDegree;
        private int m_running;

        public LimitedConcurrencyLevelTaskScheduler(int maxDegreeOfParallelism)
        {
            if (maxDegreeOfParallelism < 1)
                throw new ArgumentOutOfRangeException("maxDegreeOfParallelism");
            m_maxDegree = maxDegreeOfParallelism;
        }

        protected override void QueueTask(Task task)
        {
            lock (m_queue)
            {
                m_queue.AddLast(task);
                // With a cap of 2 and two workers busy, a third task is only appended, and a
                // running worker picks it up later.
                if (m_running >= m_maxDegree)
                    return;
                m_running++;
            }
            // Queued outside the lock. UnsafeQueueUserWorkItem does not flow the caller's
            // ExecutionContext.
            ThreadPool.UnsafeQueueUserWorkItem(_ => Drain(), null);
        }

        private void Drain()
        {
            while (true)
            {
                Task next;
                lock (m_queue)
                {
                    if (m_queue.Count == 0)
                    {
                        // The worker exits in the same locked step that found the queue empty. A
                        // QueueTask arriving right after sees the lower count and starts a new
                        // worker, so no task is stranded.
                        m_running--;
                        return;
                    }
                    next = m_queue.First.Value;
                    m_queue.RemoveFirst();
                }
                TryExecuteTask(next);
            }
        }

        protected override bool TryExecuteTaskInline(Task task, bool taskWasPreviouslyQueued)
        {
            // A task that was queued must be taken back out first. Otherwise a worker could also
            // run it.
            if (taskWasPreviouslyQueued && !TryDequeue(task))
                return false;
            return TryExecuteTask(task);
        }

        protected override bool TryDequeue(Task task)
        {
            lock (m_queue)
            {
                // Returns false when a worker has already taken the task.
                return m_queue.Remove(task);
            }
        }

        protected override IEnumerable<Task> GetScheduledTasks()
        {
            lock (m_queue)
            {
                return m_queue.ToArray();
            }
        }
    }
}
