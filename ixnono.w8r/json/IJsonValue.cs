/*
 * Common contract for the JSON wrappers; RuntimeClass exposes the underlying Windows.Data.Json
 * value.
 */
namespace ixnono.w8r.json
{
    public interface IJsonValue
    {
        JsonArray GetArray();
        bool GetBoolean();
        double GetNumber();
        JsonObject GetObject();
        string GetString();
        string Stringify();
        Windows.Data.Json.IJsonValue RuntimeClass { get; }
    }
}
