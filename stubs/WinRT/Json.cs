// Stand-in for the Windows Runtime's Windows.Data.Json (part of Windows, not to be had here).
// Real JSON: text is read by Newtonsoft.Json's reader; only the members that ixnono.w8r and
// AnalyzeTweetArchive call are here.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Windows.Data.Json
{
    public enum JsonValueType { Null, Boolean, Number, String, Array, Object }

    public interface IJsonValue
    {
        JsonValueType ValueType { get; }
        string Stringify();
        string GetString();
        double GetNumber();
        bool GetBoolean();
        JsonArray GetArray();
        JsonObject GetObject();
    }

    /// <summary>
    /// A JSON value. Parse holds each member or element that is a string, number, boolean or null
    /// as one of these, and each object or array as its JsonObject or JsonArray; JsonValue.Parse
    /// wraps an object or array at the top in one of these too.
    /// </summary>
    public sealed class JsonValue : IJsonValue
    {
        readonly object value;

        JsonValue(JsonValueType type, object value)
        {
            ValueType = type;
            this.value = value;
        }

        public JsonValueType ValueType { get; }

        public static JsonValue CreateBooleanValue(bool input) { return new JsonValue(JsonValueType.Boolean, input); }
        public static JsonValue CreateNumberValue(double input) { return new JsonValue(JsonValueType.Number, input); }
        public static JsonValue CreateStringValue(string input) { return new JsonValue(JsonValueType.String, input); }

        /// <summary>
        /// Bad JSON here throws Newtonsoft's JsonReaderException, a JsonException. Windows throws a
        /// System.Exception carrying an HRESULT instead, so catch blocks written for one kind may
        /// not match the other.
        /// </summary>
        public static JsonValue Parse(string input)
        {
            IJsonValue parsed = From(Read(input));
            return parsed as JsonValue ?? new JsonValue(parsed.ValueType, parsed);
        }

        public static bool TryParse(string input, out JsonValue result)
        {
            try
            {
                result = Parse(input);
                return true;
            }
            catch (Exception ex) when (ex is JsonException || ex is ArgumentNullException)
            {
                result = null;
                return false;
            }
        }

        /// <summary>Reads one JSON text whole, dates left as strings and numbers as double.</summary>
        internal static JToken Read(string input)
        {
            using (var reader = new JsonTextReader(new StringReader(input)) { DateParseHandling = DateParseHandling.None, FloatParseHandling = FloatParseHandling.Double })
            {
                JToken token = JToken.ReadFrom(reader);
                if (reader.Read())
                    throw new JsonReaderException("Additional text after the JSON value.");
                return token;
            }
        }

        internal static IJsonValue From(JToken token)
        {
            switch (token.Type)
            {
                case JTokenType.Object:
                    var obj = new JsonObject();
                    foreach (var p in ((JObject)token).Properties())
                        obj[p.Name] = From(p.Value);
                    return obj;
                case JTokenType.Array:
                    var arr = new JsonArray();
                    arr.AddRange(token.Select(From));
                    return arr;
                case JTokenType.String:
                    return CreateStringValue((string)token);
                case JTokenType.Integer:
                case JTokenType.Float:
                    return CreateNumberValue((double)token);
                case JTokenType.Boolean:
                    return CreateBooleanValue((bool)token);
                case JTokenType.Null:
                    return new JsonValue(JsonValueType.Null, null);
                default:
                    throw new JsonReaderException("Unsupported JSON token: " + token.Type);
            }
        }

        T Get<T>(JsonValueType type)
        {
            if (ValueType != type)
                throw new InvalidOperationException("The JSON value is " + ValueType + ", not " + type + ".");
            return (T)value;
        }

        public string GetString() { return Get<string>(JsonValueType.String); }
        public double GetNumber() { return Get<double>(JsonValueType.Number); }
        public bool GetBoolean() { return Get<bool>(JsonValueType.Boolean); }
        public JsonArray GetArray() { return Get<JsonArray>(JsonValueType.Array); }
        public JsonObject GetObject() { return Get<JsonObject>(JsonValueType.Object); }

        public string Stringify()
        {
            switch (ValueType)
            {
                case JsonValueType.Null: return "null";
                case JsonValueType.Boolean: return (bool)value ? "true" : "false";
                case JsonValueType.Number: return ((double)value).ToString("R", CultureInfo.InvariantCulture);
                case JsonValueType.String: return JsonConvert.ToString((string)value);
                default: return ((IJsonValue)value).Stringify();
            }
        }
    }

    public sealed class JsonObject : Dictionary<string, IJsonValue>, IJsonValue
    {
        public static JsonObject Parse(string input) { return JsonValue.From(JsonValue.Read(input)).GetObject(); }

        public JsonValueType ValueType { get { return JsonValueType.Object; } }

        public JsonArray GetNamedArray(string name) { return this[name].GetArray(); }
        public JsonObject GetNamedObject(string name) { return this[name].GetObject(); }
        public string GetNamedString(string name) { return this[name].GetString(); }
        public void SetNamedValue(string name, IJsonValue value) { this[name] = value; }

        public void Add(KeyValuePair<string, IJsonValue> item) { Add(item.Key, item.Value); }

        public string Stringify()
        {
            return "{" + string.Join(",", this.Select(p => JsonConvert.ToString(p.Key) + ":" + p.Value.Stringify())) + "}";
        }

        public string GetString() { throw new InvalidOperationException("The JSON value is an object."); }
        public double GetNumber() { throw new InvalidOperationException("The JSON value is an object."); }
        public bool GetBoolean() { throw new InvalidOperationException("The JSON value is an object."); }
        public JsonArray GetArray() { throw new InvalidOperationException("The JSON value is an object."); }
        public JsonObject GetObject() { return this; }
    }

    public sealed class JsonArray : List<IJsonValue>, IJsonValue
    {
        public JsonValueType ValueType { get { return JsonValueType.Array; } }

        public JsonObject GetObjectAt(uint index) { return this[(int)index].GetObject(); }

        public string Stringify()
        {
            return "[" + string.Join(",", this.Select(v => v.Stringify())) + "]";
        }

        public string GetString() { throw new InvalidOperationException("The JSON value is an array."); }
        public double GetNumber() { throw new InvalidOperationException("The JSON value is an array."); }
        public bool GetBoolean() { throw new InvalidOperationException("The JSON value is an array."); }
        public JsonArray GetArray() { return this; }
        public JsonObject GetObject() { throw new InvalidOperationException("The JSON value is an array."); }
    }
}
