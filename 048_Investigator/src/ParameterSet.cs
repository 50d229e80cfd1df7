/*
 * Stores named values of any type in a case-insensitive dictionary, reachable both as dynamic
 * members and through typed indexers. Writes through set_Item raise PropertyChanging before the
 * store and PropertyChanged after it. Stored values that raise these events themselves are
 * subscribed, so their changes are re-raised from this set. Dynamic member assignment skips that
 * path, and Clear unsubscribes every stored value before emptying the dictionary without raising
 * events.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using System.ComponentModel;
using System.Dynamic;
using System.Linq;


namespace Investigator
{
    public class ParameterSet : DynamicObject,
                                                           IParameterSet<string>, IParameterSet,
                                                           INotifyPropertyChanged, INotifyPropertyChanging
    {
        /// <summary>
        /// Keys are compared with invariant culture ignoring case, so "Rate" and "RATE" name one
        /// entry.
        /// </summary>
        protected Dictionary<string, object> m_param;
        public event PropertyChangedEventHandler PropertyChanged;
        public event PropertyChangingEventHandler PropertyChanging;
 
        public ParameterSet()
        {
            this.m_param = new Dictionary<string, object>(System.StringComparer.InvariantCultureIgnoreCase);
        }

#region  INotifyPropertyChanged and INotifyPropertyChanging implementation

           public override bool TryGetMember(GetMemberBinder binder, out object result)
            {
                // Returning false on a missing key lets the caller's dynamic binder report the
                // member as not found.
                if (!m_param.ContainsKey(binder.Name))
                {
                    result = null;
                    return false;
                }
                result = m_param[binder.Name];
                return true;
            }

            public override bool TrySetMember(SetMemberBinder binder, object value)
            {
                // Writes straight to the dictionary, so no events fire and the value is not
                // subscribed.
                this.m_param[binder.Name] = value;
                return true;
            }



/// <summary>
/// A missing key throws KeyNotFoundException, and the cast is an unbox, so an int stored as 5 read
/// as double throws InvalidCastException.
/// </summary>
public T get_ItemOf<T>(string key) { 
    return (T)(m_param[key]); 
}

public void set_Item<T>(string key, T value) { 
        // if there was any item that was associated to the old key, 
        // unsubscribe from its property changed event.
        object old_val;
        // The replaced value is unsubscribed first so it no longer forwards its changes through
        // this set.
        if (this.m_param.TryGetValue(key, out old_val)) { 
            var old_inpc = old_val as INotifyPropertyChanged;
            if (old_inpc != null) { 
                old_inpc.PropertyChanged -= OnItemPropertyChanged;
            }
            var old_inpcing = old_val as INotifyPropertyChanging;
            if (old_inpcing != null) { 
                old_inpcing.PropertyChanging -= OnItemPropertyChanging;
            }
        }

        // Copying the delegate to a local keeps a handler removed after the null check from
        // causing a null invocation.
        var ing = PropertyChanging;
        if (ing != null) { 
            ing(this, new PropertyChangingEventArgs(key));
        }
        // The store sits between the two notifications, so Changing listeners still see the old
        // value and Changed listeners see the new one.
        m_param[key] = value; 

        // if the new value of the item also notifies of property changes, 
        // subscribe this object to its property changed event.
        var inpc = (object)value as INotifyPropertyChanged;
        if (inpc != null) { 
            inpc.PropertyChanged += OnItemPropertyChanged;
        }
        var inpcing = (object)value as INotifyPropertyChanging;
        if (inpcing != null) { 
            inpcing.PropertyChanging += OnItemPropertyChanging;
        }
        var changed = PropertyChanged;
        if (changed != null) { 
            changed (this, new PropertyChangedEventArgs(key));
        }
}

            /// <summary>
            /// Only an absent key yields defaultValue; a present value of the wrong type still
            /// fails the cast.
            /// </summary>
            public T get_ItemOrDefault<T>(string key, T defaultValue)
            {
                    object val;
                    if (!m_param.TryGetValue(key, out val))
                    {
                        return defaultValue;
                    }
                    return (T)(val);
            }

      /// <summary>
      /// Returns the dictionary's live value collection, which reflects later sets and clears.
      /// </summary>
      public IEnumerable Values
      {
        get
        {
          return this.m_param.Values;
        }
      }

        public void Clear()
        {
          foreach (var item in this.m_param.Values)
          {
            // if there was any item that was associated to the old key, 
            // unsubscribe from its property changed event.
            if (item is INotifyPropertyChanged)
            {
              (item as INotifyPropertyChanged).PropertyChanged -= OnItemPropertyChanged;
            }
            if (item is INotifyPropertyChanging)
            {
              (item as INotifyPropertyChanging).PropertyChanging -= OnItemPropertyChanging;
            }
          }
          this.m_param.Clear();
        }

/// <summary>
/// The inner property name is re-raised with this set as sender, so listeners cannot tell it from a
/// key of the same name.
/// </summary>
public void OnItemPropertyChanged(object sender, PropertyChangedEventArgs args) { 
    var changed = PropertyChanged;
    if (changed != null) { 
        changed(this, new PropertyChangedEventArgs(args.PropertyName));
    }
}
public void OnItemPropertyChanging(object sender, PropertyChangingEventArgs args) { 
    var changing = PropertyChanging;
    if (changing != null) { 
        changing(this, new PropertyChangingEventArgs(args.PropertyName));
    }
}

#endregion

            public double this[string key]
            {
              get
              {
                return this.get_ItemOf<double>(key);
              }
              set
              {
                this.set_Item<double>(key, value);
              }
            }
            /// <summary>
            /// The dummy argument is ignored and only selects the overload, so ps[true, "x"] reads
            /// "x" as bool.
            /// </summary>
            public bool this[bool dummy, string key]
            {
              get
              {
                return this.get_ItemOf<bool>(key);
              }
              set
              {
                this.set_Item<bool>(key, value);
              }
            }
            public int this[int dummy, string key]
            {
              get
              {
                return this.get_ItemOf<int>(key);
              }
              set
              {
                this.set_Item<int>(key, value);
              }
            }
            public string this[string dummy, string key]
            {
              get
              {
                // Reads any stored type and returns its ToString text, so a stored 2.5 gives
                // "2.5", while a stored null throws NullReferenceException.
                return this.get_ItemOf<object>(key).ToString();
              }
              set
              {
                this.set_Item<string>(key, value);
              }
            }
    }
}
