namespace Evdavik.BasicApp
{
  using System.IO;
  using System.Windows.Forms;

  /// <summary>
  /// Reference to an IBaseStream - an IBaseStream implementer or some other entity that needs a stream for input or output.
  /// </summary>
  /// <exclude/>
  public interface IBaseStream
  {
    /// <summary>
    /// Open a stream for writing (creating a new file as necessary), or for reading.
    /// </summary>
    /// <param name="ForWriting">If true, open for writing and create a new file as needed.</param>
    /// <returns>A Stream, or null if anything failed.</returns>
    Stream Open(bool ForWriting);
    
    /// <summary>
    /// Close the stream if necessary.
    /// </summary>
    /// <param name="bPhysical">If true, really close the stream.</param>
    void Close(bool bPhysical);
    
    /// <summary>
    /// Get the filename for this stream.
    /// </summary>
    string FileName { get; }
    
    /// <summary>
    /// Clear the filename, to force a new one when the user saves (as).
    /// </summary>
    void ClearFileName();
    
    /// <summary>
    /// Cut off data beyond the current write position, for example if overwriting a stream with a shorter one.
    /// </summary>
    void CutLength();

    /// <summary>
    /// Are we able to save this stream?
    /// </summary>
    /// <returns>True if a stream with this filename can be opened for editing.</returns>
    bool CanSave();

    /// <summary>
    /// Are we able to write to this stream?
    /// </summary>
    /// <returns>True if a stream with this filename can be opened for writing.</returns>
    bool CanWrite();
  }

  /// <exclude/>
  public interface IMainWindow
  {
    /// <summary>
    /// Shows the wait cursor on the main window. Pair each call with EndWaitCursor, ending it in a
    /// finally block so that a failed open or save does not leave the wait cursor showing.
    /// </summary>
    void BeginWaitCursor();
    /// <summary>
    /// Restores the normal cursor, as the closing half of a BeginWaitCursor call.
    /// </summary>
    void EndWaitCursor();
    /// <summary>
    /// Hides the splash screen, for example before showing a dialog that the splash would otherwise
    /// cover.
    /// </summary>
    void HideSplash();
  }
}
