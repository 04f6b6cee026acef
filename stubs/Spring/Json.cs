// Stand-in for Spring.NET's Spring.Json: JSON values kept as a tree, numbers as their text; parsing by Newtonsoft.Json.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Spring.Json
{
    public class JsonException : Exception
    {
        public JsonException(string message) : base(message) { }
    }

    /// <summary>
    /// This stub offers only IsNull and access by member name. Spring.NET's JsonValue also has
    /// checks such as IsObject, IsArray and IsString, plus accessors such as GetValue&lt;T&gt;()
    /// for the value itself.
    /// </summary>
    public class JsonValue
    {
        internal enum Kind { Null, String, Number, Boolean, Object, Array }

        private readonly Kind m_kind;
        private readonly string m_text;

        internal JsonValue(Kind kind, string text)
        {
            m_kind = kind;
            m_text = text;
        }

        public JsonValue(string value) : this(value == null ? Kind.Null : Kind.String, value) { }

        public bool IsNull { get { return m_kind == Kind.Null; } }

        public static JsonValue Parse(string json)
        {
            using (var reader = new JsonTextReader(new StringReader(json)) { DateParseHandling = DateParseHandling.None, FloatParseHandling = FloatParseHandling.Decimal })
            {
                return FromToken(JToken.ReadFrom(reader));
            }
        }

        private static JsonValue FromToken(JToken token)
        {
            switch (token.Type)
            {
                case JTokenType.Object:
                    JsonObject obj = new JsonObject();
                    foreach (JProperty p in ((JObject)token).Properties())
                        obj.AddValue(p.Name, FromToken(p.Value));
                    return obj;
                case JTokenType.Array:
                    JsonArray array = new JsonArray();
                    foreach (JToken item in (JArray)token)
                        array.AddValue(FromToken(item));
                    return array;
                case JTokenType.Null:
                case JTokenType.Undefined:
                    return new JsonValue(Kind.Null, null);
                case JTokenType.Boolean:
                    return new JsonValue(Kind.Boolean, (bool)token ? "true" : "false");
                case JTokenType.Integer:
                case JTokenType.Float:
                    return new JsonValue(Kind.Number, ((JValue)token).ToString(CultureInfo.InvariantCulture));
                default:
                    return new JsonValue(Kind.String, (string)token);
            }
        }

        internal virtual JToken ToToken()
        {
            switch (m_kind)
            {
                case Kind.Null: return JValue.CreateNull();
                case Kind.Number: return new JRaw(m_text);
                case Kind.Boolean: return new JValue(m_text == "true");
                default: return new JValue(m_text);
            }
        }

        /// <summary>JSON text of this value.</summary>
        public override string ToString()
        {
            return ToToken().ToString(Formatting.None);
        }

        public virtual bool ContainsName(string name)
        {
            return false;
        }

        internal virtual JsonValue Member(string name)
        {
            return null;
        }

        private JsonValue RequiredMember(string name)
        {
            JsonValue value = Member(name);
            if (value == null)
                throw new JsonException(string.Format("The JSON value has no member named '{0}'.", name));
            return value;
        }

        /// <summary>Value of the named member converted to T (a primitive from its text, or the JSON value itself).</summary>
        public T GetValue<T>(string name)
        {
            return (T)RequiredMember(name).ConvertTo(typeof(T));
        }

        /// <summary>The elements of the named array, or the values of the named object.</summary>
        public ICollection<JsonValue> GetValues(string name)
        {
            JsonValue value = RequiredMember(name);
            if (value is JsonArray)
                return new List<JsonValue>(((JsonArray)value).Items);
            if (value is JsonObject)
                return new List<JsonValue>(((JsonObject)value).Members.Values);
            throw new JsonException(string.Format("The member '{0}' is neither an array nor an object.", name));
        }

        internal object ConvertTo(Type type)
        {
            if (type.IsInstanceOfType(this))
                return this;
            if (type == typeof(List<JsonValue>) && this is JsonArray)
                return new List<JsonValue>(((JsonArray)this).Items);
            if (m_kind == Kind.Null)
                return type.IsValueType && Nullable.GetUnderlyingType(type) == null ? Activator.CreateInstance(type) : null;
            if (m_kind == Kind.Object || m_kind == Kind.Array)
                throw new JsonException(string.Format("Cannot convert a JSON {0} to {1}.", m_kind, type));
            return Convert.ChangeType(m_text, Nullable.GetUnderlyingType(type) ?? type, CultureInfo.InvariantCulture);
        }
    }

    public class JsonObject : JsonValue
    {
        private readonly Dictionary<string, JsonValue> m_members = new Dictionary<string, JsonValue>();

        public JsonObject() : base(Kind.Object, null) { }

        internal Dictionary<string, JsonValue> Members { get { return m_members; } }

        public void AddValue(string name, JsonValue value)
        {
            m_members[name] = value ?? new JsonValue((string)null);
        }

        public override bool ContainsName(string name)
        {
            return m_members.ContainsKey(name);
        }

        internal override JsonValue Member(string name)
        {
            JsonValue value;
            return m_members.TryGetValue(name, out value) ? value : null;
        }

        internal override JToken ToToken()
        {
            JObject obj = new JObject();
            foreach (KeyValuePair<string, JsonValue> member in m_members)
                obj.Add(member.Key, member.Value.ToToken());
            return obj;
        }
    }

    public class JsonArray : JsonValue
    {
        private readonly List<JsonValue> m_items = new List<JsonValue>();

        public JsonArray() : base(Kind.Array, null) { }

        internal List<JsonValue> Items { get { return m_items; } }

        public void AddValue(JsonValue value)
        {
            m_items.Add(value ?? new JsonValue((string)null));
        }

        internal override JToken ToToken()
        {
            JArray array = new JArray();
            foreach (JsonValue item in m_items)
                array.Add(item.ToToken());
            return array;
        }
    }

    public interface IJsonDeserializer
    {
        object Deserialize(JsonValue value, JsonMapper mapper);
    }

    /// <summary>Turns JSON values into objects through the deserializers registered per type.</summary>
    public class JsonMapper
    {
        /// <summary>
        /// This stub has only a deserializer registry and no Serialize method. Spring.NET's
        /// JsonMapper also turns objects into JSON values through serializers registered on it.
        /// </summary>
        private readonly Dictionary<Type, IJsonDeserializer> m_deserializers = new Dictionary<Type, IJsonDeserializer>();

        public void RegisterDeserializer(Type type, IJsonDeserializer deserializer)
        {
            m_deserializers[type] = deserializer;
        }

        internal bool CanDeserialize(Type type)
        {
            return m_deserializers.ContainsKey(type) || typeof(JsonValue).IsAssignableFrom(type);
        }

        internal object Deserialize(Type type, JsonValue value)
        {
            IJsonDeserializer deserializer;
            if (m_deserializers.TryGetValue(type, out deserializer))
                return deserializer.Deserialize(value, this);
            if (value == null || type.IsInstanceOfType(value))
                return value;
            throw new JsonException(string.Format("No deserializer registered for {0}.", type));
        }
    }
}
