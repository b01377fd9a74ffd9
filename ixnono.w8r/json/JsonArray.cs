/*
 * Presents a Windows.Data.Json.JsonArray as an IList of this library's IJsonValue wrappers. Values
 * are stored as runtime objects: writes unwrap an item through RuntimeClass, and reads re-wrap the
 * runtime value according to its runtime type. Count, removal, search and the typed getters all
 * delegate to the wrapped runtime array.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace ixnono.w8r.json
{
    public sealed class JsonArray : IJsonValue, IList<IJsonValue>
    {
        Windows.Data.Json.JsonArray @internal;

        public JsonArray()
        {
            this.@internal = new Windows.Data.Json.JsonArray();
        }

        /// <summary>
        /// Stores the reference itself, so changes made through this wrapper are seen by every
        /// holder of the same runtime array.
        /// </summary>
        public JsonArray(Windows.Data.Json.JsonArray @ref)
        {
            this.@internal = @ref;
        }

        public void Add(IJsonValue item)
        {
            this.@internal.Add(item.RuntimeClass);
        }

        public void Clear()
        {
            ((ICollection<Windows.Data.Json.IJsonValue>)this.@internal).Clear();
        }

        /// <summary>
        /// Matches by the runtime object behind item, so whether another wrapper counts as present
        /// depends on how the runtime collection compares its elements.
        /// </summary>
        public bool Contains(IJsonValue item)
        {
            return ((ICollection<Windows.Data.Json.IJsonValue>)this.@internal).Contains(item.RuntimeClass);
        }

        /// <summary>
        /// Writes Count items starting at arrayIndex, each a fresh wrapper from the indexer. An
        /// array that is too small raises IndexOutOfRangeException partway through, after the
        /// earlier slots were already written.
        /// </summary>
        public void CopyTo(IJsonValue[] array, int arrayIndex)
        {
            for (int i = 0; i < this.Count; i++)
            {
                array[arrayIndex + i] = this[i];
            }
        }

        public int Count
        {
            get { return ((ICollection<Windows.Data.Json.IJsonValue>)this.@internal).Count; }
        }

        public bool IsReadOnly
        {
            get { return ((ICollection<Windows.Data.Json.IJsonValue>)this.@internal).IsReadOnly; }
        }

        public bool Remove(IJsonValue item)
        {
            return ((ICollection<Windows.Data.Json.IJsonValue>)this.@internal).Remove(item.RuntimeClass);
        }

        /// <summary>
        /// Each step reads through the indexer, so items are wrapped lazily and Count is re-read on
        /// every iteration.
        /// </summary>
        public IEnumerator<IJsonValue> GetEnumerator()
        {
            for (int i = 0; i < this.Count; i++)
            {
                yield return this[i];
            }
        }

        public int IndexOf(IJsonValue item)
        {
            return ((IList<Windows.Data.Json.IJsonValue>)this.@internal).IndexOf(item.RuntimeClass);
        }

        public void Insert(int index, IJsonValue item)
        {
            ((IList<Windows.Data.Json.IJsonValue>)this.@internal).Insert(index, item.RuntimeClass);
        }

        /// <summary>
        /// Every read returns a new wrapper over the same runtime value: a nested array becomes
        /// JsonArray, an object becomes JsonObject and a runtime JsonValue becomes JsonValue. Any
        /// other runtime value type throws NotSupportedException.
        /// </summary>
        public IJsonValue this[int index]
        {
            get
            {
                Windows.Data.Json.IJsonValue value = ((IList<Windows.Data.Json.IJsonValue>)this.@internal)[index];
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
            // A null value throws here, because RuntimeClass is read from it.
            set { ((IList<Windows.Data.Json.IJsonValue>)this.@internal)[index] = value.RuntimeClass; }
        }

        public void RemoveAt(int index)
        {
            ((IList<Windows.Data.Json.IJsonValue>)this.@internal).RemoveAt(index);
        }

        /// <summary>
        /// Non-generic enumeration walks the runtime array directly, so it yields Windows.Data.Json
        /// values rather than wrappers.
        /// </summary>
        public IEnumerator GetEnumerator1()
        {
            return ((IEnumerable)this.@internal).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator1();
        }

        /// <summary>
        /// The typed getters delegate to the runtime array. GetArray wraps its result in a new
        /// JsonArray, and any type mismatch surfaces as whatever the runtime raises.
        /// </summary>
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

        public string Stringify()
        {
            return this.@internal.Stringify();
        }

        public Windows.Data.Json.JsonValueType ValueType
        {
            get { return this.@internal.ValueType; }
        }

        public Windows.Data.Json.IJsonValue RuntimeClass
        {
            get { return this.@internal; }
        }
    }
}
