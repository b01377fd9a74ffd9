/*
 * Presents a Windows.Data.Json.JsonObject as an IDictionary from string keys to this library's
 * IJsonValue wrappers. Writes unwrap values through RuntimeClass, and reads go through the string
 * indexer, which re-wraps each runtime value by its runtime type. Enumeration, Values, TryGetValue
 * and Contains are all built on Keys plus that indexer, so every value they hand out is a new
 * wrapper.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;

namespace ixnono.w8r.json
{
    public sealed class JsonObject : IJsonValue, IDictionary<string, IJsonValue>
    {
        Windows.Data.Json.JsonObject @internal;

        public JsonObject()
        {
            this.@internal = new Windows.Data.Json.JsonObject();
        }

        /// <summary>
        /// Keeps the given runtime object itself, so edits made through this wrapper show up in any
        /// other wrapper of the same object.
        /// </summary>
        public JsonObject(Windows.Data.Json.JsonObject @ref)
        {
            this.@internal = @ref;
        }

        public JsonArray GetArray()
        {
            return new JsonArray(this.@internal.GetArray());
        }

        public bool GetBoolean()
        {
            return this.@internal.GetBoolean();
        }

        public double GetNumber()
        {
            return this.@internal.GetNumber();
        }

        public JsonObject GetObject()
        {
            return new JsonObject(this.@internal.GetObject());
        }

        public string GetString()
        {
            return this.@internal.GetString();
        }

        public Windows.Data.Json.IJsonValue RuntimeClass
        {
            get { return this.@internal; }
        }

        public string Stringify()
        {
            return this.@internal.Stringify();
        }

        public Windows.Data.Json.JsonValueType ValueType
        {
            get { return this.@internal.ValueType; }
        }

        public void Add(KeyValuePair<string, IJsonValue> item)
        {
            this.@internal.Add(new KeyValuePair<string, Windows.Data.Json.IJsonValue>(item.Key, item.Value.RuntimeClass));
        }

        public void Clear()
        {
            this.@internal.Clear();
        }

        /// <summary>
        /// Looks the key up and compares the two underlying runtime objects with object.Equals, not
        /// the wrappers, which are always new instances.
        /// </summary>
        public bool Contains(KeyValuePair<string, IJsonValue> item)
        {
            IJsonValue value;
            return this.TryGetValue(item.Key, out value) && object.Equals(value.RuntimeClass, item.Value.RuntimeClass);
        }

        /// <summary>
        /// Advances arrayIndex once per pair, so pairs fill consecutive slots in Keys order.
        /// </summary>
        public void CopyTo(KeyValuePair<string, IJsonValue>[] array, int arrayIndex)
        {
            foreach (KeyValuePair<string, IJsonValue> pair in this)
            {
                array[arrayIndex++] = pair;
            }
        }

        public int Count
        {
            get { return ((ICollection<KeyValuePair<string, Windows.Data.Json.IJsonValue>>)this.@internal).Count; }
        }

        public bool IsReadOnly
        {
            get { return ((ICollection<KeyValuePair<string, Windows.Data.Json.IJsonValue>>)this.@internal).IsReadOnly; }
        }

        /// <summary>
        /// Builds a pair from the key and the runtime object behind the value, and lets the runtime
        /// collection decide whether it matches.
        /// </summary>
        public bool Remove(KeyValuePair<string, IJsonValue> item)
        {
            return ((ICollection<KeyValuePair<string, Windows.Data.Json.IJsonValue>>)this.@internal).Remove(new KeyValuePair<string, Windows.Data.Json.IJsonValue>(item.Key, item.Value.RuntimeClass));
        }

        public void Add(string key, IJsonValue value)
        {
            this.@internal.Add(key, value.RuntimeClass);
        }

        public bool ContainsKey(string key)
        {
            return this.@internal.ContainsKey(key);
        }

        /// <summary>
        /// Same wrapping rule as JsonArray's indexer: runtime arrays, objects and values each get
        /// the matching wrapper, and anything else throws NotSupportedException.
        /// </summary>
        public IJsonValue this[string key]
        {
            get
            {
                Windows.Data.Json.IJsonValue value = ((IDictionary<string, Windows.Data.Json.IJsonValue>)this.@internal)[key];
                if (value is Windows.Data.Json.JsonArray)
                {
                    return new JsonArray((Windows.Data.Json.JsonArray)value);
                }
                else if (value is Windows.Data.Json.JsonObject)
                {
                    return new JsonObject((Windows.Data.Json.JsonObject)value);
                }
                else if (value is Windows.Data.Json.JsonValue)
                {
                    return new JsonValue((Windows.Data.Json.JsonValue)value);
                }
                else 
                {
                    throw new NotSupportedException();
                }
            }
            // Assigning stores the runtime object behind value under key; a null value throws when
            // RuntimeClass is read.
            set { this.@internal[key] = value.RuntimeClass; }
        }

        public ICollection<string> Keys
        {
            get { return ((IDictionary<string, Windows.Data.Json.IJsonValue>)this.@internal).Keys; }
        }

        public bool Remove(string key)
        {
            return this.@internal.Remove(key);
        }

        /// <summary>
        /// ContainsKey is checked before indexing, so a missing key yields false and null without
        /// ever reaching the indexer.
        /// </summary>
        public bool TryGetValue(string key, out IJsonValue value)
        {
            if (this.ContainsKey(key))
            {
                value = this[key];
                return true;
            }
            value = null;
            return false;
        }

        /// <summary>
        /// Builds a new List on each call, so the result is a snapshot; later changes to the object
        /// do not appear in it.
        /// </summary>
        public ICollection<IJsonValue> Values
        {
            get
            {
                List<IJsonValue> values = new List<IJsonValue>();
                foreach (string key in this.Keys)
                {
                    values.Add(this[key]);
                }
                return values;
            }
        }

        /// <summary>
        /// Iterates the Keys of the runtime object and wraps each value through the indexer as it
        /// goes.
        /// </summary>
        public IEnumerator<KeyValuePair<string, IJsonValue>> GetEnumerator()
        {
            foreach (string key in this.Keys)
            {
                yield return new KeyValuePair<string, IJsonValue>(key, this[key]);
            }
        }

        /// <summary>
        /// Non-generic enumeration yields the runtime's own key/value pairs, not wrapped ones.
        /// </summary>
        public IEnumerator GetEnumerator1()
        {
            return ((IEnumerable)this.@internal).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator1();
        }
    }
}
