/*
 * Stores named simulation parameters in one dictionary keyed by id, ParamType and periodicity, so
 * a permanent scalar and a yearly list can share an id. Permanent values go through the two-key
 * indexer. Yearly lists are created or replaced with SetList and read or changed per year through
 * the three-key indexer. Validate reconciles a parameter description with what is stored: it
 * creates defaults when an entry is absent and pads yearly double lists to cover StartPeriod
 * through FormRFProcess.T. Setters raise PropertyChanged with the parameter id, the indexers only
 * when the value actually differs. Items stored through the two-key setter that themselves notify
 * are forwarded through OnItemPropertyChanged until they are replaced or cleared.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.ComponentModel;
using Evdavik.Matrix;
using Evdavik.Distribution;

namespace Evdavik.TimeSeries {
  /// <summary>
  /// RFParameterSet holdes a set of RFParameters. Those that reference time series are also check for the correct length
  /// </summary>
  public class RFParameterSet : INotifyPropertyChanged {
    /// <summary>
    /// Holds scalars and yearly lists alike as object; the key's type and period decide which cast
    /// a reader applies, and each accessor checks the stored type before casting.
    /// </summary>
    readonly Dictionary<paramkey, object> param;

    ///<summary>
    /// One source can provide more than one answer
    ///</summary>
    [System.Diagnostics.DebuggerDisplay("{id}")]
    struct paramkey {
      public string id;
      public ParamType type;
      public ParamPeriodicity period;
      /// <summary>
      /// Period defaults to Permanent, so every non-yearly lookup in this class uses this form.
      /// Default struct equality compares id, type and period, so one id can exist once for each
      /// type and period.
      /// </summary>
      public paramkey(string id, ParamType type) {
        this.id = id;
        this.type = type;
        period = ParamPeriodicity.Permanent;
      }
      public paramkey(string id, ParamType type, ParamPeriodicity period) {
        this.id = id;
        this.type = type;
        this.period = period;
      }
      /// <summary>
      /// Used for the debugger display; it shows only the id, so keys that differ only in type or
      /// period look alike there.
      /// </summary>
      public override string ToString() {
        return id;
      }
    }

    /// <summary>
    /// Raised with the parameter id when a value is set, or with the inner property name when a
    /// stored item reports a change.
    /// </summary>
    public event PropertyChangedEventHandler PropertyChanged;


    public RFParameterSet() {
      param = new Dictionary<paramkey, object>();
    }

    /// <summary>
    /// Empty the parameter set, clean up any event bindings
    /// </summary>
    public void Clear() {
      // Handlers are detached first so removed values stop forwarding their changes into this
      // set's event; Clear itself raises no PropertyChanged.
      foreach (var v in param.Values) {
        var pc = v as INotifyPropertyChanged;
        if (pc != null) {
          pc.PropertyChanged -= OnItemPropertyChanged;
        }
      }
      param.Clear();
    }

    /// <summary>
    /// Re-raises an item's notification as coming from this set, keeping only the item's property
    /// name; nothing happens while no one subscribes.
    /// </summary>
    public void OnItemPropertyChanged(object sender, PropertyChangedEventArgs args) {
      if (PropertyChanged != null)
        PropertyChanged(this, new PropertyChangedEventArgs(args.PropertyName));
    }

    /// <summary>
    /// Check the given parameter against the actual ParameterSet, fixing as needed.
    /// </summary>
    public void Validate(RFParameter r) {
      object p;
      // Looks up with the caller's periodicity, so permanent and yearly descriptions of the same
      // name are checked against different entries.
      if (param.TryGetValue(new paramkey(r.name, r.paramtype, r.periodicity), out p)) {
        if (r.paramtype == ParamType.Double) {
          if (r.periodicity == ParamPeriodicity.Permanent) {
            // A permanent double slot also accepts a Cabinet; any other stored type is a conflict.
            if (!(p is double) && !(p is Cabinet))
              throw new InvalidOperationException(string.Format("Parameter type conflict {0}", r.name));            
          } else if (r.periodicity == ParamPeriodicity.Yearly) {
            //we have an apparently correct object, but is the list at the 
            //actual time offset 
            if (!(p is IList<double>))
              throw new InvalidOperationException(string.Format("Parameter type conflict {0}", r.name));

            //convert lists too short to a list starting at or before eh sim start.
            if (r.StartPeriod < 0) {
              // A plain list has no lower bound, so it is rebuilt as an IndexOffsetArray with
              // defaults in front of the old values. Example: StartPeriod -3 and an existing
              // 10-value list give 3 defaults followed by the 10 values.
              if (!(p is IndexOffsetArray<double>)) {
                var newlist = new IndexOffsetArray<double>(r.StartPeriod, -r.StartPeriod + FormRFProcess.T);
                for (int i = r.StartPeriod; i < 0; i++)
                  newlist.Add(r.DefaultValue);
                foreach (var v in (p as IList<double>))
                  newlist.Add(v);
                // SetList replaces the stored entry and raises PropertyChanged; p is redirected so
                // the tail padding below works on the new list.
                SetList(r.name, r.paramtype, newlist);
                p = newlist;
              } else {
                var lst = p as IndexOffsetArray<double>;
                // An offset list that already starts at or before StartPeriod is kept; otherwise
                // the gap from StartPeriod up to its lowerbound is filled with defaults ahead of
                // the old values.
                if (r.StartPeriod < lst.lowerbound) {
                  var newlist = new IndexOffsetArray<double>(r.StartPeriod, -r.StartPeriod + FormRFProcess.T);
                  for (int i = r.StartPeriod; i < lst.lowerbound; i++)
                    newlist.Add(r.DefaultValue);
                  foreach (var v in (p as IList<double>))
                    newlist.Add(v);
                  SetList(r.name, r.paramtype, newlist);
                  p = newlist;
                }
              }
            }


            // Pads the end and never truncates: an offset list grows until lowerbound + Count
            // reaches FormRFProcess.T. Example: lowerbound -3, Count 13 and T 10 give -3 + 13 =
            // 10, so nothing is added.
            if (p is IndexOffsetArray<double>) {
              var lst = p as IndexOffsetArray<double>;
              while (lst.lowerbound + lst.Count < FormRFProcess.T)
                lst.Add(r.DefaultValue);
            } else if (p is IList<double>) {
              // A plain list is treated as starting at 0, so it is padded until Count reaches T.
              var lst = p as IList<double>;
              while (lst.Count < FormRFProcess.T)
                lst.Add(r.DefaultValue);

            }
          }
        }
      } else {
        // No entry yet, so one is created from the description's defaults. Only Double and Cabinet
        // honour yearly periodicity; Bool and String are always written under the permanent key
        // through the two-key setter.
        if (r.paramtype == ParamType.Double) {
          // Goes through the two-key setter, which throws unless DefaultValue arrives as a double,
          // and raises PropertyChanged.
          if (r.periodicity == ParamPeriodicity.Permanent)
            this[r.name, r.paramtype] = r.DefaultValue;
          else if (r.periodicity == ParamPeriodicity.Yearly) {
            // Fills indices StartPeriod through T - 1 with DefaultValue. Example: StartPeriod -2
            // and T 5 give 7 entries.
            IList<double> lst = IndexOffsetArray<double>.Create(r.StartPeriod, -r.StartPeriod + FormRFProcess.T);
            for (int i = r.StartPeriod; i < FormRFProcess.T; i++)
              lst.Add(r.DefaultValue);
            SetList(r.name, r.paramtype, lst);
          }
        } else if (r.paramtype == ParamType.Cabinet) {
          if (r.periodicity == ParamPeriodicity.Permanent)
            this[r.name, r.paramtype] = new Cabinet();
          else if (r.periodicity == ParamPeriodicity.Yearly) {
            IList<Cabinet> lst = IndexOffsetArray<Cabinet>.Create(r.StartPeriod, -r.StartPeriod + FormRFProcess.T);
            // Each year gets its own new Cabinet, so changing one year leaves the others alone.
            for (int i = r.StartPeriod; i < FormRFProcess.T; i++)
              lst.Add(new Cabinet());
            SetList(r.name, r.paramtype, lst);
          }
        } else if (r.paramtype == ParamType.Bool)
          this[r.name, r.paramtype] = false;
        else if (r.paramtype == ParamType.String)
          this[r.name, r.paramtype] = string.Empty;
      }
    }

    /// <summary>
    /// Set a (non-time series) ParameterSet value. Add the parameter if it isn't present.
    /// </summary>
    public double this[string key] {
      get {
        // Permanent double only. A missing id throws ArgumentException from the two-key getter.
        return (double)(this[key, ParamType.Double]);
      }
      set {
        this[key, ParamType.Double] = value;
      }
    }

    public object this[string key, ParamType pt] {
      get {
        // Reads the permanent entry only; yearly lists are reached through the three-key indexer
        // or GetList.
        if (param.TryGetValue(new paramkey(key, pt), out object v)) {
          switch (pt) {
            case ParamType.Double:
              if (v is double)
                return (double)v;
              else
                throw new InvalidOperationException(string.Format("{0} is not double", key));
            case ParamType.Cabinet:
              if (v is Cabinet)
                return (Cabinet)v;
              else
                throw new InvalidOperationException(string.Format("{0} is not Cabinet", key));
            case ParamType.Bool:
              if (v is bool) {
                return (bool)v;
              } else
                throw new InvalidOperationException(string.Format("{0} is not bool", key));
            case ParamType.String:
              // String entries are not type-checked: any stored object comes back through
              // ToString, and null stays null.
              if (v is null) {
                return null;
              } else
                return v.ToString();
            default:
              throw new ArgumentException("unknown paramter type");
          }
        } else
          throw new ArgumentException(string.Format("Value {0} not in ParameterSet", key));
      }
      set {
        var k = new paramkey(key, pt);
        object oldval;
        // An equal value (by Equals, or both null) returns early without an event. Otherwise the
        // old item's forwarding handler is removed before the new value is stored.
        if (param.TryGetValue(k, out oldval)) {
          if (oldval == null) {
            if (value == null)
              return;
          } else {
            if (oldval.Equals(value))
              return;
          }
          var pc = oldval as INotifyPropertyChanged;
          if (pc != null)
            pc.PropertyChanged -= OnItemPropertyChanged;
        }

        // Double, Cabinet and Bool are type-checked before storing and throw
        // InvalidOperationException on a mismatch; a new value that notifies is hooked into
        // OnItemPropertyChanged.
        switch (pt) {
          case ParamType.Double:
            if (value is double) {
              param[k] = value;

              var pc = value as INotifyPropertyChanged;
              if (pc != null)
                pc.PropertyChanged += OnItemPropertyChanged;
            } else
              throw new InvalidOperationException(string.Format("{0} is not double", key));
            break;
          case ParamType.Cabinet:
            if (value is Cabinet) {
              param[k] = value;

              var pc = value as INotifyPropertyChanged;
              if (pc != null)
                pc.PropertyChanged += OnItemPropertyChanged;
            } else
              throw new InvalidOperationException(string.Format("{0} is not Cabinet", key));
            break;
          case ParamType.Bool:
            if (value is bool) {
              param[k] = value;

              var pc = value as INotifyPropertyChanged;
              if (pc != null)
                pc.PropertyChanged += OnItemPropertyChanged;
            } else
              throw new InvalidOperationException(string.Format("{0} is not bool", key));
            break;
          case ParamType.String:
            // String accepts any object, including null, without checking its type.
            param[k] = value;

            var pcs = value as INotifyPropertyChanged;
            if (pcs != null)
              pcs.PropertyChanged += OnItemPropertyChanged;

            break;
          default:
            throw new ArgumentException("unknown paramter type");
        }
        // Reached only after a real change; the event names the parameter id.
        if (PropertyChanged != null)
          PropertyChanged(this, new PropertyChangedEventArgs(key));
      }
    }

    public object TryGet(string key, int year, ParamType pt) {
      // Returns null when no yearly entry exists. Otherwise it delegates to the indexer, which can
      // still throw on a wrong list type or an out-of-range year.
      if (param.TryGetValue(new paramkey(key, pt, ParamPeriodicity.Yearly), out object found)) {

        return this[key, year, pt];
      }
      return null;
    }
    public object TryGet(string key, ParamType pt) {
      // Same pattern for permanent entries: null only when the id is absent, otherwise the two-key
      // getter with its type checks.
      if (param.TryGetValue(new paramkey(key, pt), out object found)) {

        return this[key, pt];
      }
      return null;
    }


    public object this[string key, int year, ParamType pt] {
      get {
        // year goes straight to the stored list's indexer, so that list decides how a year maps to
        // a position.
        if (param.TryGetValue(new paramkey(key, pt, ParamPeriodicity.Yearly), out object v)) {
          try {
            switch (pt) {
              case ParamType.Double:
                if (v is IList<double>)
                  return (v as IList<double>)[year];
                else
                  throw new InvalidOperationException(string.Format("{0} is not list of double", key));
              case ParamType.Cabinet:
                if (v is IList<Cabinet>)
                  return (v as IList<Cabinet>)[year];
                else
                  throw new InvalidOperationException(string.Format("{0} is not list of Cabinet", key));
              case ParamType.Bool:
                if (v is IList<bool>)
                  return (v as IList<bool>)[year];
                else
                  throw new InvalidOperationException(string.Format("{0} is not list of bool", key));
              case ParamType.String:
                if (v is IList<string>)
                  return (v as IList<string>)[year];
                else
                  throw new InvalidOperationException(string.Format("{0} is not list of string", key));
              default:
                throw new ArgumentException("unknown paramter type");
            }
          } catch (IndexOutOfRangeException ex) {
            // Index errors from the list are rethrown with the year and parameter id in the
            // message, keeping the original as the inner exception.
            throw new IndexOutOfRangeException(string.Format("Index {0} is Invalid for Item {1}", year, key), ex);
          } catch (ArgumentOutOfRangeException ex) {
            throw new ArgumentOutOfRangeException(string.Format("Index {0} is Invalid for Item {1}", year, key), ex);
          }
        } else
          throw new ArgumentException(string.Format("Value {0} not in ParameterSet", key));
      }
      set {
        var k = new paramkey(key, pt, ParamPeriodicity.Yearly);
        object p;
        // The setter never creates entries. The yearly entry must already exist, through SetList
        // or Validate, or InvalidOperationException is thrown.
        if (param.TryGetValue(k, out p)) {
          if (!(p is IEnumerable)) {
            throw new InvalidOperationException(string.Format("Parameter {0} is not a list", key));
          }
        } else {
          throw new InvalidOperationException(string.Format("Parameter List {0} does not exist", key));
        }
        // Each case compares with the current element and returns without an event if it is
        // unchanged: doubles and bools by value, Cabinets by reference, strings by string
        // equality. Index errors here are not rewrapped.
        switch (pt) {
          case ParamType.Double:
            if (value is double) {
              if (p is IList<double>) {
                if ((p as IList<double>)[year] != (double)value) {
                  (p as IList<double>)[year] = (double)value;
                } else
                  return;
              } else
                throw new InvalidOperationException(string.Format("Parameter {0} is not a list", key));
            } else
              throw new InvalidOperationException(string.Format("{0} is not double", key));
            break;
          case ParamType.Cabinet:
            if (value is Cabinet) {
              if (p is IList<Cabinet>) {
                if (!object.ReferenceEquals((p as IList<Cabinet>)[year], (Cabinet)value)) {
                  (p as IList<Cabinet>)[year] = (Cabinet)value;
                } else
                  return;
              } else
                throw new InvalidOperationException(string.Format("Parameter {0} is not a list", key));
            } else
              throw new InvalidOperationException(string.Format("{0} is not Cabinet", key));
            break;
          case ParamType.Bool:
            if (value is bool) {
              if (p is IList<bool>) {
                if ((p as IList<bool>)[year] != (bool)value) {
                  (p as IList<bool>)[year] = (bool)value;
                } else
                  return;
              } else
                throw new InvalidOperationException(string.Format("Parameter {0} is not a list", key));
            } else
              throw new InvalidOperationException(string.Format("{0} is not bool", key));
            break;
          case ParamType.String:
            // For String the value is not type-checked first; the cast throws InvalidCastException
            // for a non-string object.
            if (p is IList<string>) {
              if ((p as IList<string>)[year] != (string)value) {
                (p as IList<string>)[year] = (string)value;
              } else
                return;
            } else
              throw new InvalidOperationException(string.Format("Parameter {0} is not a list", key));
            break;
          default:
            throw new ArgumentException("unknown paramter type");
        }
        if (PropertyChanged != null)
          PropertyChanged(this, new PropertyChangedEventArgs(key));
      }
    }


    /// <summary>
    /// get all of a times series for a parameter
    /// </summary>
    public IEnumerable GetList(string key, ParamType pt) {
      // Returns the stored list itself, not a copy; writes through it change the set but raise no
      // PropertyChanged.
      if (param.TryGetValue(new paramkey(key, pt, ParamPeriodicity.Yearly), out object v)) {
        switch (pt) {
          case ParamType.Double:
            if (v is IList<double>)
              return v as IList<double>;
            else
              throw new InvalidOperationException(string.Format("{0} is not list of double", key));
          case ParamType.Cabinet:
            if (v is IList<Cabinet>)
              return v as IList<Cabinet>;
            else
              throw new InvalidOperationException(string.Format("{0} is not list of Cabinet", key));
          case ParamType.Bool:
            if (v is IList<bool>)
              return v as IList<bool>;
            else
              throw new InvalidOperationException(string.Format("{0} is not list of bool", key));
          case ParamType.String:
            if (v is IList<string>)
              return v as IList<string>;
            else
              throw new InvalidOperationException(string.Format("{0} is not list of string", key));
          default:
            throw new ArgumentException("unknown paramter type");
        }
      } else
        throw new ArgumentException(string.Format("Value {0} not in ParameterSet", key));
    }
    /// <summary>
    /// Set whole list of time series parameter values
    /// </summary>
    public void SetList(string key, ParamType pt, IEnumerable list) {
      // Replaces any existing yearly entry with the given list reference. It makes no equality
      // check, hooks no items and has no String case, so String lists throw ArgumentException.
      var k = new paramkey(key, pt, ParamPeriodicity.Yearly);
      switch (pt) {
        case ParamType.Double:
          if (list is IList<double>)
            param[k] = list;
          else
            throw new InvalidOperationException(string.Format("Parameter {0} is not a list", key));
          break;
        case ParamType.Cabinet:
          if (list is IList<Cabinet>)
            param[k] = list;
          else
            throw new InvalidOperationException(string.Format("Parameter {0} is not a list", key));
          break;
        case ParamType.Bool:
          if (list is IList<bool>)
            param[k] = list;
          else
            throw new InvalidOperationException(string.Format("Parameter {0} is not a list", key));
          break;
        default:
          throw new ArgumentException("unknown paramter type");
      }
      // Always raised once the list is stored, even when the same list is set again.
      if (PropertyChanged != null)
        PropertyChanged(this, new PropertyChangedEventArgs(key));
    }
    /// <summary>
    /// Get a list of ParameterSet parameter names for a certain type
    /// </summary>
    public IEnumerable<string> ParamsByType(ParamType type, ParamPeriodicity period) {
      // Matches both type and period, so yearly and permanent ids are listed separately. The query
      // runs lazily over the live keys, so enumerating it after the set changes throws.
      return param.Keys.Where(x => x.type == type && x.period == period).Select(x=>x.id);
    }
  }
}
