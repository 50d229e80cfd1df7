using System.Collections.Generic;

namespace Evdavik.Destiny
{
  /// <summary>
  /// contract for schadensversteilung Definition. it is used to find Schadensverteilung.
  /// </summary>
  public interface IDestinyDefinition
  {
    /// <summary>
    /// enumerates all Dispenser in the Definition
    /// </summary>
    /// <returns>List of Dispenser</returns>
    IEnumerable<Dispenser> GetDispenser();

    #region Finder
    /// <summary>
    /// finds an Dispenser by Name
    /// </summary>
    /// <param name="name">disired name</param>
    /// <returns>index of the Dispenser</returns>
    Int<Dispenser> Find(string name);
    /// <summary>
    /// finds an Dispenser by Name like <see cref="Find(string)"/> and returns an invalid instead of throwing exception
    /// </summary>
    /// <param name="name">disired name</param>
    /// <returns>index of the Dispenser</returns>
    Int<Dispenser> FindSafe(string name); 
    #endregion


    int RowLength { get; }

    DispenserGroups Groups { get; }
  }
}
