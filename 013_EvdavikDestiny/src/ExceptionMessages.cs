namespace Evdavik.Destiny
{
  #region Keys

  /// <summary> Message keys for argument exceptions.
  /// </summary>
  public enum ExceptionMessages
  {
    /// <summary>
    /// The generator's argument checks pass these keys when building exception text.
    /// </summary>
    ArgumentOutOfRangeGreaterEqual = 0,
    ArgumentRangeLessEqual = 1,
    ArgumentNull = 2,
  }
  #endregion Keys
}
