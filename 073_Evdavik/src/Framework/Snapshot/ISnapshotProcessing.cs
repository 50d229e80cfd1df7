/*
 * Read-only snapshot views: one snapshot reads keyed values as double, object or T and reports
 * member types; a snapshot series has a start time, a periodicity, a length and indexed access.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Framework.Snapshot {
  public interface IReadonlySnapshot {
    double this[string key] { get; }

    object GetObject(string key);
    T GetValue<T>(string key);
    DateTime TimeStamp { get; }
    MonthlyTimeSpan Periodicity { get; }

    Type GetMemberType(string key);
    bool HasMember<T>(string key);
  }

  public interface IReadonlySnapshots {
    DateTime TimeStampStart { get; }
    MonthlyTimeSpan Periodicity { get; }
    int Length { get; }

    IReadonlySnapshot this[int index] { get; }
    IReadOnlyCollection<IReadonlySnapshot> Items { get; }
  }
  
}
