/*
 * Declares shared contract types for the search engine, query builder, view models and UI
 * services: event delegates, enums for query logic, sort order, top-N units, window states and
 * message box icons, buttons and results, plus interfaces for message box and file open and save
 * dialogs. The query-builder enum members carry DescriptionAttribute text that code can read as
 * display labels. All three service interfaces derive from IService.
 */
namespace CynoDor.ProjectX.Search.Engine
{
    public delegate void SearchChangedEventHandler();
}

namespace CynoDor.ProjectX.Search.QueryBuilder.Enums
{
    public enum LogicOperator
    {
        [System.ComponentModel.Description("und")]
        And,
        [System.ComponentModel.Description("oder")]
        Or
    }

    public enum Sorting
    {
        [System.ComponentModel.Description("aufsteigend")]
        Ascending,
        [System.ComponentModel.Description("absteigend")]
        Descending
    }

    /// <summary>
    /// The explicit values 0 and 1 keep the numeric form of each member fixed even if members are
    /// reordered.
    /// </summary>
    public enum TopUnit
    {
        [System.ComponentModel.Description("Datensätze")]
        Records = 0,
        [System.ComponentModel.Description("%")]
        Percent = 1
    }
}

namespace CynoDor.ProjectX.Search.ViewModels
{
    /// <summary>
    /// The handler receives the ViewStateType being requested, one of Close, Minimize, Normal or
    /// Hide.
    /// </summary>
    public delegate void RequestViewStateEventHandler(ViewStateType type);

    public delegate void SelectedCountChangedEventHandler(int count);

    public enum ViewStateType
    {
        Close,
        Minimize,
        Normal,
        Hide
    }
}

namespace CynoDor.ProjectX.Services
{
    using CynoDor.SharedUI.Services; // IService, ServiceManager

    internal enum MessageIcon
    {
        None,
        Question,
        Information,
        Warning,
        Error
    }

    internal enum MessageOptions
    {
        None,
        Okay,
        Cancel,
        OkayCancel,
        YesNo,
        YesNoCancel,
        ContinueClose
    }

    /// <summary>
    /// Each button that a MessageOptions value can offer has a matching member here, and None is
    /// also available.
    /// </summary>
    internal enum MessageResult
    {
        None,
        Okay,
        Yes,
        No,
        Cancel,
        Continue,
        Close
    }

    internal interface IMessageBoxService : IService
    {
        MessageResult Show(string message, string title);
        MessageResult Show(string message, string title, MessageIcon icon);
        MessageResult Show(string message, string title, MessageOptions option);
        MessageResult Show(string message, string title, MessageIcon icon, MessageOptions option);
    }

    internal interface IOpenFileService : IService
    {
        System.Nullable<bool> ShowDialog();
        System.Nullable<bool> ShowDialog(System.Windows.Window owner);
        string OpenedFile { get; }
        string Filter { get; set; }
        string InitialDirectory { get; set; }
        string DefaultExt { get; set; }
    }

    internal interface ISaveFileService : IService
    {
        System.Nullable<bool> ShowDialog();
        System.Nullable<bool> ShowDialog(System.Windows.Window owner);
        /// <summary>
        /// Unlike OpenedFile in IOpenFileService, which is read-only, FileName has a setter as well
        /// as a getter.
        /// </summary>
        string FileName { get; set; }
        string Filter { get; set; }
        string InitialDirectory { get; set; }
        string DefaultExt { get; set; }
    }
}
