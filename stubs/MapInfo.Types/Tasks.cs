// Stand-in for MapInfo Pro's .NET API (MapInfo.Types.dll): the host's background tasks (the task window that runs an
// add-in's long work, such as 015's ProductInstallTask) and the collection an add-in keeps the task messages in.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace MapInfo.Types
{
    public enum TaskStatus
    {
        NotStarted,
        Pending,
        Started,
        Completed,
        Failed,
        Cancelled,
    }

    public enum MessageSeverity
    {
        Normal,
        Warning,
        Error,
    }

    public interface ITaskMessage
    {
        MessageSeverity Severity { get; }
        string Message { get; }
        DateTime TimeStamp { get; }
    }

    /// <summary>A command the task window offers for a task.</summary>
    public interface ITaskCommand
    {
        string Name { get; }
        void Execute();
    }

    /// <summary>A task the host runs in the background and shows in its task window.</summary>
    public interface ITimedTask : IDisposable
    {
        string Name { get; set; }
        string Description { get; set; }
        string Image { get; set; }
        int Total { get; }
        int CurrentProgress { get; }
        TaskStatus CurrentStatus { get; set; }
        string ProgressMessage { get; }
        bool IsPauseSupported { get; }
        bool IsCancellationSupported { get; }
        bool IsReRunnable { get; }
        IReadOnlyCollection<ITaskMessage> Messages { get; }
        IList<ITaskCommand> TaskCommands { get; }
        DateTime CreateTime { get; }
        DateTime StartTime { get; }
        DateTime EndTime { get; }
        TimeSpan ElapsedTime { get; }
        event EventHandler ProgressChanged;
        event EventHandler ProgressTotalChanged;
        event EventHandler<ITaskMessage> TaskMessagesChanged;
        event EventHandler<TaskStatus> TaskStatusChanged;
        void Start(object argument = null);
        void CancelAsync();
        void PauseAsync();
        void ResumeAsync();
    }

    /// <summary>The host's list of background tasks (IMapInfoPro.BackgroundTasks).</summary>
    public interface IBackgroundTasks
    {
        void AddTask(ITimedTask task, bool start);
    }

    /// <summary>An ObservableCollection that also tells of each item added.</summary>
    public class ObservableCollectionEx<T> : ObservableCollection<T>
    {
        public event EventHandler<T> ItemAdded;

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            ItemAdded?.Invoke(this, item);
        }
    }
}
