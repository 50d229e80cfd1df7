using System;
using System.Windows.Forms;

namespace Evdavik.BaseData
{
    /// <summary>
    /// marker
    /// </summary>
    public delegate void ApplyClickedHandler(bool bOK);
    /// <summary>
    /// marker
    /// </summary>
    public delegate void HelpClickedHandler(TabPage page);

    /// <summary>
    /// Spec of <see cref="IComputedMember{T}"/>
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public interface IComputedMember<T>
    {
        /// <summary>
        /// sets the document
        /// </summary>
        /// <param name="doc"></param>
        void SetDocument(IDocument doc);
        /// <summary>
        /// calc
        /// </summary>
        /// <returns></returns>
        T Compute();
    }

    /// <summary>
    /// marker
    /// </summary>
    public interface IFormOptions
    {
        /// <summary>
        /// Apply button clicked
        /// </summary>
        event ApplyClickedHandler ApplyClicked;
        /// <summary>
        /// Help button clicked
        /// </summary>
        event HelpClickedHandler HelpClicked;
        /// <summary>
        /// some pages need to give additional information
        /// </summary>
        bool DesignMode { get; }
    }

    /// <summary>
    /// Marker for progress based operations
    /// </summary>
    public interface ILengthyOperation
    {
        /// <summary>
        /// Use this event to inform about the progress
        /// </summary>
        event ProgressEventHandler ProgressEvent;
        /// <summary>
        /// report progress from <see cref="ILengthyOperation.run"/> via <see cref="ProgressEventHandler"/>
        /// </summary>
        /// <param name="progress"></param>
        void OnProgress(float progress);
        /// <summary>
        /// initialize the operation for the document
        /// </summary>
        /// <param name="doc"></param>
        void Init(IDocument doc);
        /// <summary>
        /// called on main processing
        /// </summary>
        void run();
        /// <summary>
        /// operation successfully completed
        /// </summary>
        bool successfull { get; }
        /// <summary>
        /// store the last exception in a multithreaded environment
        /// </summary>
        /// <param name="ex"></param>
        void SetError(Exception ex);
    }

    /// <summary>
    /// marker
    /// </summary>
    public interface IOptionsCreator
    {
        /// <summary>
        /// create an option page for the document per form
        /// </summary>
        /// <param name="form"></param>
        /// <param name="doc"></param>
        /// <returns></returns>
        Control CreateControl(IFormOptions form, IDocument doc);
        /// <summary>
        /// Page Caption
        /// </summary>
        string Text { get; }
    }

    /// <summary>
    /// used at <see cref="ILengthyOperation"/>
    /// </summary>
    /// <param name="progress"></param>
    public delegate void ProgressEventHandler(float progress);

}
