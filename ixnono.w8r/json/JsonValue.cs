/*
 * Wraps a single Windows.Data.Json.JsonValue so it can be used through IJsonValue alongside
 * JsonArray and JsonObject. The static factories and Parse create the runtime value first and then
 * wrap it, and the getters delegate directly to it.
 */
using System;
using System.Text;
using Windows.Data.Json;

namespace ixnono.w8r.json
{
    public sealed class JsonValue : IJsonValue
    {
        Windows.Data.Json.JsonValue @internal;

        public JsonValue(Windows.Data.Json.JsonValue @ref)
        {
            this.@internal = @ref;
        }

        public static JsonValue CreateBooleanValue(bool input)
        {
            return new JsonValue(Windows.Data.Json.JsonValue.CreateBooleanValue(input));
        }

        public static JsonValue CreateNumberValue(double input)
        {
            return new JsonValue(Windows.Data.Json.JsonValue.CreateNumberValue(input));
        }

        public static JsonValue CreateStringValue(string input)
        {
            return new JsonValue(Windows.Data.Json.JsonValue.CreateStringValue(input));
        }

        /// <summary>
        /// Parse has no handling of its own, so any exception from the runtime parser reaches the
        /// caller.
        /// </summary>
        public static JsonValue Parse(string input)
        {
            return new JsonValue(Windows.Data.Json.JsonValue.Parse(input));
        }

        /// <summary>
        /// On failure, result is null, because the default of a class type is null; callers must
        /// check the return value before using result.
        /// </summary>
        public static bool TryParse(string input, out JsonValue result)
        {
            Windows.Data.Json.JsonValue v = default(Windows.Data.Json.JsonValue);

            if (Windows.Data.Json.JsonValue.TryParse(input, out v))
            {
                result = new JsonValue(v);
                return true;
            }
            else
            {
                result = default(JsonValue);
                return false;
            }
        }

        /// <summary>
        /// GetArray and GetObject wrap the runtime result in a new wrapper; the other getters
        /// return the runtime value as is.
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

        /// <summary>
        /// JsonArray and JsonObject use this to unwrap the value when storing it.
        /// </summary>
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
    }
}
