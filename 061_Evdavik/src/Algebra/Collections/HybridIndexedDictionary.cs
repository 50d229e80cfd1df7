/*
 * Two dictionaries map string keys to elements: keys registered with IDType<T> live in slots found
 * by their ID index, and all other keys live in a case-insensitive extension dictionary that
 * exists only while it has entries. Lookups by string first ask IDType<T>.TryGet for an index and
 * fall back to the extension when it returns a negative number. When a new ID is registered, the
 * static Added event reaches each dictionary through WeakAddedHandler. The dictionary then grows
 * its slot storage and moves any extension entry with that name into the new slot. The first class
 * treats a slot holding default(TElement) as empty, while the second leaves presence to
 * CommonElementCollection and adds removal.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Evdavik.Collections;
using Evdavik.Properties;

namespace Evdavik.Algebra.Collections;

/// <summary>
/// Hands IDType&lt;T&gt;.Added on to a dictionary held through a weak reference, so the static event
/// does not keep the dictionary alive; the handler leaves the event once the dictionary is collected.
/// </summary>
internal sealed class WeakAddedHandler<TTarget, T> where TTarget : class
{
    /// <summary>
    /// Held weakly so that the static event's invocation list does not keep the dictionary
    /// reachable.
    /// </summary>
    private readonly WeakReference<TTarget> m_target;
    /// <summary>
    /// The callback receives the target as a parameter, so the lambda passed in need not capture
    /// the dictionary and recreate a strong reference.
    /// </summary>
    private readonly Action<TTarget, AddedIDHandlerArguments<string>> m_added;

    public WeakAddedHandler(TTarget target, Action<TTarget, AddedIDHandlerArguments<string>> added)
    {
        this.m_target = new(target);
        this.m_added = added;
    }

    /// <summary>
    /// Once the target has been collected, the first Added raised afterwards unsubscribes this
    /// handler; until then the small handler object stays subscribed.
    /// </summary>
    public void OnAdded(AddedIDHandlerArguments<string> args)
    {
        if (this.m_target.TryGetTarget(out var target))
        {
            this.m_added(target, args);
        }
        else
        {
            IDType<T>.Added -= this.OnAdded;
        }
    }
}

/// <summary>
/// Element storage is split into an array indexed by registered ID and a lazily created extension
/// for names that have no ID yet.
/// </summary>
public class HybridIndexedDictionary<TElement, T> : IReadOnlyHybridDictionary<TElement, T>
{
    /// <summary>
    /// Starts at IDType&lt;T&gt;.IDCount entries and is only replaced by a longer copy in
    /// EnsureIndex; a slot holding default(TElement) counts as absent.
    /// </summary>
    private TElement[] m_commonIDElements;
    /// <summary>
    /// Null until the first unregistered key is stored, and set back to null by Clear or when
    /// migration empties it.
    /// </summary>
    private IDictionary<string, TElement> m_extension;

    public HybridIndexedDictionary()
    {
        this.CommonInitialize();
    }

    private void CommonInitialize()
    {
        IDType<T>.Added += new WeakAddedHandler<HybridIndexedDictionary<TElement, T>, T>(this, (d, args) => d.MyDict_Added(args)).OnAdded;
        // Sized to the IDs known at construction; IDs registered later extend it through
        // MyDict_Added.
        this.m_commonIDElements = new TElement[IDType<T>.IDCount];
    }

    /// <summary>
    /// Example: the extension holds "foo", then "foo" is registered at index 7 while the array has
    /// length 5; the array grows to 8 and the value moves from the extension into slot 7.
    /// </summary>
    private void MyDict_Added(AddedIDHandlerArguments<string> args)
    {
        this.EnsureIndex(args.Index);
        if (this.m_extension is not null
            && this.m_extension.TryGetValue(args.Item, out var value))
        {
            // A sole entry is dropped by discarding the whole extension, which returns it to the
            // null state the other members check for.
            if (this.m_extension.Count == 1)
            {
                this.m_extension = null;
            }
            else if (!this.m_extension.Remove(args.Item))
            {
                // TryGetValue has just found this key, so a failed Remove means the extension
                // contradicts itself.
                throw new InvalidProgramException();
            }

            this.m_commonIDElements[args.Index] = value;
        }
    }

    /// <summary>
    /// Grows only to index + 1, not geometrically: length 5 and index 7 give a new array of length
    /// 8, with the first five slots copied and the rest default.
    /// </summary>
    protected virtual void EnsureIndex(int index)
    {
        if (index >= this.m_commonIDElements.Length)
        {
            var new_array = new TElement[index + 1];
            Array.Copy(this.m_commonIDElements, new_array, this.m_commonIDElements.Length);
            this.m_commonIDElements = new_array;
        }
    }

    /// <summary>
    /// Reads and writes the slot directly without growing the array, so the index must already be
    /// within it.
    /// </summary>
    public TElement this[IDType<T> key]
    {
        get => this.m_commonIDElements[key.Index];
        set => this.m_commonIDElements[key.Index] = value;
    }

    /// <summary>
    /// A StringID whose ID is empty is looked up by its Name in the extension; otherwise its ID
    /// index selects the slot.
    /// </summary>
    public TElement this[StringID<T> key]
    {
        get
        {
            if (key.ID.IsEmpty)
            {
                if (this.m_extension is null)
                {
                    // A missing key yields default(TElement) instead of throwing, as in the string
                    // indexer below.
                    return default(TElement);
                }
                return this.m_extension.TryGetValue(key.Name, out var value) ? value : default(TElement);
            }
            else
            {
                return this.m_commonIDElements[key.ID.Index];
            }
        }
        set
        {
            if (key.ID.IsEmpty)
            {
                this.ReplaceOrAddExtension(key.Name, value);
            }
            else
            {
                this.m_commonIDElements[key.ID.Index] = value;
            }
        }
    }

    public TElement this[string key]
    {
        get
        {
            var i = IDType<T>.TryGet(key);
            if (i >= 0)
            {
                return this.m_commonIDElements[i];
            }
            if (this.m_extension is null)
            {
                return default(TElement);
            }
            return this.m_extension.TryGetValue(key, out var value) ? value : default(TElement);
        }
        set
        {
            // A non-negative result means the name is registered, so the value goes to its slot
            // even if the extension is null.
            var i = IDType<T>.TryGet(key);
            if (i >= 0)
            {
                this.m_commonIDElements[i] = value;
            }
            else
            {
                this.ReplaceOrAddExtension(key, value);
            }
        }
    }

    /// <summary>
    /// The first key creates a ShortBidirectionalDictionary, and an existing key is overwritten in
    /// place. When the extension is a ShortDictionary already holding 10 or more entries, adding an
    /// 11th new key first copies it into a Dictionary.
    /// </summary>
    private void ReplaceOrAddExtension(string key, TElement value)
    {
        if (this.m_extension is null)
        {
            this.m_extension = new ShortBidirectionalDictionary<string, TElement>(default, StringComparer.OrdinalIgnoreCase, null);
        }
        else if (this.m_extension.ContainsKey(key))
        {
            this.m_extension[key] = value;
            return;
        }
        else if (this.m_extension is ShortDictionary<string, TElement> dict && dict.Count >= 10)
        {
            // The copy keeps OrdinalIgnoreCase, so lookups stay case-insensitive after the switch.
            this.m_extension = new Dictionary<string, TElement>(dict, StringComparer.OrdinalIgnoreCase);
        }
        this.m_extension.Add(key, value);
    }

    /// <summary>
    /// Keeps the array length and only resets the slots, so IDs registered so far still fit.
    /// </summary>
    public void Clear()
    {
        for (var i = 0; i < this.m_commonIDElements.Length; i++)
        {
            this.m_commonIDElements[i] = default(TElement);
        }
        this.m_extension = null;
    }

    /// <summary>
    /// Deferred iterator: registered names come in the order GetNameValuePairs yields them, and
    /// slots still at default are skipped. Extension entries follow, copied with ToArray when
    /// iteration reaches them.
    /// </summary>
    public IEnumerable<KeyValuePair<string, TElement>> AsEnumerable()
    {
        foreach (var it in IDType<T>.GetNameValuePairs())
        {
            var tmp = this.m_commonIDElements[it.Value];
            // Storing default(TElement), such as null or 0, through an indexer therefore hides
            // that key from enumeration, Count, Keys and ContainsKey.
            if (!Equals(tmp, default(TElement)))
            {
                yield return new KeyValuePair<string, TElement>(it.Key, this.m_commonIDElements[it.Value]);
            }
        }
        if ((object)this.m_extension is not null)
        {
            foreach (var it in this.m_extension.ToArray())
            {
                yield return it;
            }
        }
    }

    public IEnumerable<KeyValuePair<StringID<T>, TElement>> AsPositionEnumerable()
    {
        foreach (var it in IDType<T>.GetNameValuePairs())
        {
            var tmp = this.m_commonIDElements[it.Value];
            if (!Equals(tmp, default(TElement)))
            {
                yield return new KeyValuePair<StringID<T>, TElement>(StringID<T>.Create(new IDType<T>(it.Value)), this.m_commonIDElements[it.Value]);
            }
        }
        if ((object)this.m_extension is not null)
        {
            foreach (var it in this.m_extension.ToArray())
            {
                // Extension keys become StringIDs built from the name alone.
                yield return new KeyValuePair<StringID<T>, TElement>(StringID<T>.Create(it.Key), it.Value);
            }
        }
    }

    /// <summary>
    /// Scans every registered ID on each call, so the cost grows with the number of IDs, not with
    /// the number of stored elements.
    /// </summary>
    public int Count
    {
        get
        {
            var value = IDType<T>.GetNameValuePairs()
                .Where(item => !Equals(this.m_commonIDElements[item.Value], default(TElement)))
                .Count();
            if ((object)this.m_extension is not null)
            {
                value += this.m_extension.Count;
            }
            return value;
        }
    }

    public IEnumerable<string> Keys
    {
        get
        {
            // Lazy: the non-default filter over the slots runs when the caller enumerates, not
            // when the property is read.
            IEnumerable<string> value = IDType<T>.GetNameValuePairs()
                .Where(item => !Equals(this.m_commonIDElements[item.Value], default(TElement)))
                .Select(item => item.Key);

            if ((object)this.m_extension is not null)
            {
                value = value.Concat(this.m_extension.Keys);
            }

            return value;
        }
    }

    public IEnumerable<TElement> Values
    {
        get
        {
            // Walks the whole slot array, including slots for indexes GetNameValuePairs may not
            // report, and keeps the non-default ones.
            IEnumerable<TElement> value = this.m_commonIDElements
                .Where(x => !Equals(x, default(TElement)));
            if ((object)this.m_extension is not null)
            {
                value = value.Concat(this.m_extension.Values);
            }
            return value;
        }
    }

    /// <summary>
    /// Example: for a registered key whose slot holds default(TElement), this returns false; for an
    /// unregistered key with no extension, it also returns false.
    /// </summary>
    public bool ContainsKey(string key)
    {
        var i = IDType<T>.TryGet(key);
        if (i >= 0)
        {
            return !Equals(this.m_commonIDElements[i], default(TElement));
        }
        return this.m_extension?.ContainsKey(key) == true;
    }

    public bool ContainsKey(StringID<T> key)
    {
        return key.ID.IsEmpty
            ? this.m_extension?.ContainsKey(key.Name) == true
            : !Equals(this.m_commonIDElements[key.ID.Index], default(TElement));
    }

    /// <summary>
    /// For a registered key, value is assigned even when the method returns false, and then equals
    /// default(TElement).
    /// </summary>
    public bool TryGetValue(string key, out TElement value)
    {
        var i = IDType<T>.TryGet(key);
        if (i >= 0)
        {
            value = this.m_commonIDElements[i];
            return !Equals(value, default(TElement));
        }
        if (this.m_extension is null)
        {
            value = default(TElement);
            return false;
        }
        return this.m_extension.TryGetValue(key, out value);
    }
}


/// <summary>
/// Same split storage as HybridIndexedDictionary, but occupied slots are tracked by
/// CommonElementCollection through ContainsElement, Indexes and RemoveAt instead of by comparing
/// against default(TElement).
/// </summary>
public class HybridIndexedDictionary2<TElement, T> : IReadOnlyHybridDictionary<TElement, T>
{
    /// <summary>
    /// Replaced by a larger copy in EnsureIndex, so any enumeration built over an earlier instance
    /// keeps reading the old one.
    /// </summary>
    private CommonElementCollection<TElement> m_common;
    private IDictionary<string, TElement> m_extension;

    public HybridIndexedDictionary2()
    {
        this.CommonInitialize();
    }

    private void CommonInitialize()
    {
        IDType<T>.Added += new WeakAddedHandler<HybridIndexedDictionary2<TElement, T>, T>(this, (d, args) => d.MyDict_Added(args)).OnAdded;
        // Created with the current IDCount as its capacity.
        this.m_common = new(IDType<T>.IDCount);
    }

    /// <summary>
    /// Moves a newly registered name out of the extension in the same way as
    /// HybridIndexedDictionary.MyDict_Added.
    /// </summary>
    private void MyDict_Added(AddedIDHandlerArguments<string> args)
    {
        this.EnsureIndex(args.Index);
        if (this.m_extension is not null
            && this.m_extension.TryGetValue(args.Item, out var value))
        {
            if (this.m_extension.Count == 1)
            {
                this.m_extension = null;
            }
            else if (!this.m_extension.Remove(args.Item))
            {
                throw new InvalidProgramException();
            }

            this.m_common[args.Index] = value;
        }
    }

    /// <summary>
    /// Example: capacity 5 and index 7 build a new collection from the old one with capacity 8.
    /// </summary>
    protected virtual void EnsureIndex(int index)
    {
        if (index >= this.m_common.Capacity)
        {
            this.m_common = new(this.m_common, index + 1);
        }
    }

    public TElement this[IDType<T> key]
    {
        get => this.m_common[key.Index];
        set => this.m_common[key.Index] = value;
    }

    public TElement this[StringID<T> key]
    {
        get
        {
            if (key.ID.IsEmpty)
            {
                if (this.m_extension is null)
                {
                    return default(TElement);
                }
                return this.m_extension.TryGetValue(key.Name, out var value) ? value : default(TElement);
            }
            else
            {
                return this.m_common[key.ID.Index];
            }
        }
        set
        {
            if (key.ID.IsEmpty)
            {
                this.ReplaceOrAddExtension(key.Name, value);
            }
            else
            {
                this.m_common[key.ID.Index] = value;
            }
        }
    }

    public TElement this[string key]
    {
        get
        {
            var i = IDType<T>.TryGet(key);
            if (i >= 0)
            {
                return this.m_common[i];
            }
            if (this.m_extension is null)
            {
                return default(TElement);
            }
            return this.m_extension.TryGetValue(key, out var value) ? value : default(TElement);
        }
        set
        {
            var i = IDType<T>.TryGet(key);
            if (i >= 0)
            {
                this.m_common[i] = value;
            }
            else
            {
                this.ReplaceOrAddExtension(key, value);
            }
        }
    }

    private void ReplaceOrAddExtension(string key, TElement value)
    {
        if (this.m_extension is null)
        {
            this.m_extension = new ShortBidirectionalDictionary<string, TElement>(default, StringComparer.OrdinalIgnoreCase, null);
        }
        else if (this.m_extension.ContainsKey(key))
        {
            this.m_extension[key] = value;
            return;
        }
        else if (this.m_extension is ShortDictionary<string, TElement> dict && dict.Count >= 10)
        {
            this.m_extension = new Dictionary<string, TElement>(dict, StringComparer.OrdinalIgnoreCase);
        }
        this.m_extension.Add(key, value);
    }

    public void Clear()
    {
        // Clearing is left to the collection, and the extension is dropped entirely.
        this.m_common.Clear();
        this.m_extension = null;
    }

    public IEnumerable<KeyValuePair<string, TElement>> AsEnumerable()
    {
        // Keys are named by building an IDType<T> from each occupied index and reading its Name.
        IEnumerable<KeyValuePair<string, TElement>> value = this.m_common.Indexes
            .Select(x => new KeyValuePair<string, TElement>(new IDType<T>(x).Name, this.m_common[x]));

        if ((object)this.m_extension is not null)
        {
            value = value.Concat(this.m_extension);
        }
        return value;
    }

    public IEnumerable<KeyValuePair<StringID<T>, TElement>> AsPositionEnumerable()
    {
        IEnumerable<KeyValuePair<StringID<T>, TElement>> value = this.m_common.Indexes
            .Select(x => new KeyValuePair<StringID<T>, TElement>(StringID<T>.Create(new IDType<T>(x)), this.m_common[x]));

        if ((object)this.m_extension is not null)
        {
            value = value.Concat(this.m_extension
                .Select(item => new KeyValuePair<StringID<T>, TElement>(StringID<T>.Create(item.Key), item.Value))
            );
        }

        return value;
    }

    public int Count
    {
        get
        {
            // Adds the collection's own count to the extension's count, with no scan over the
            // registered IDs.
            if (this.m_extension is not null)
            {
                return this.m_common.Count + this.m_extension.Count;
            }
            return this.m_common.Count;
        }
    }

    public IEnumerable<string> Keys
    {
        get
        {
            IEnumerable<string> value = this.m_common.Indexes
                .Select(x => new IDType<T>(x).Name);

            if ((object)this.m_extension is not null)
            {
                value = value.Concat(this.m_extension.Keys);
            }

            return value;
        }
    }

    public IEnumerable<TElement> Values
    {
        get
        {
            IEnumerable<TElement> value = this.m_common.Values;
            if ((object)this.m_extension is not null)
            {
                value = value.Concat(this.m_extension.Values);
            }
            return value;
        }
    }

    /// <summary>
    /// Presence of a registered key is decided by the collection, not by comparing the stored
    /// value.
    /// </summary>
    public bool ContainsKey(string key)
    {
        var i = IDType<T>.TryGet(key);
        if (i >= 0)
        {
            return this.m_common.ContainsElement(i);
        }

        return this.m_extension?.ContainsKey(key) == true;
    }

    public bool ContainsKey(StringID<T> key)
    {
        return key.ID.IsEmpty
            ? this.m_extension?.ContainsKey(key.Name) == true
            : this.m_common.ContainsElement(key.ID.Index);
    }

    /// <summary>
    /// A missing key is ignored. Removing the last extension entry leaves an empty extension, not
    /// null, unlike migration in MyDict_Added.
    /// </summary>
    public void Remove(string key)
    {
        var i = IDType<T>.TryGet(key);
        if (i >= 0)
        {
            this.m_common.RemoveAt(i);
        }
        else
        {
            this.m_extension?.Remove(key);
        }
    }

    public void Remove(StringID<T> key)
    {
        if (key.ID.IsEmpty)
        {
            this.m_extension?.Remove(key.Name);
        }
        else
        {
            this.m_common.RemoveAt(key.ID.Index);
        }
    }

    /// <summary>
    /// The slot is read before presence is checked, so on false the out value is whatever the
    /// collection returns for that index.
    /// </summary>
    public bool TryGetValue(string key, out TElement value)
    {
        var i = IDType<T>.TryGet(key);
        if (i >= 0)
        {
            value = this.m_common[i];
            return this.m_common.ContainsElement(i);
        }
        if (this.m_extension is null)
        {
            value = default(TElement);
            return false;
        }
        return this.m_extension.TryGetValue(key, out value);
    }
}
