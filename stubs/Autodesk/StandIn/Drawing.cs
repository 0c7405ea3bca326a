// Stand-in plumbing (not part of the host's API): reads and writes a drawing as JSON.
// A drawing file is a list of objects, each {"type": class name, "handle": hex, and its properties}. Entities at the top
// go to model space; a BlockTableRecord lists its entities under "Entities" (paper space: "*Paper_Space"); other table
// records go to their table (a record named like an existing one updates it); {"type": "Database", ...} sets the
// drawing's own values. A class keeps in the file exactly the members marked [JsonProperty] (a class that is also a
// collection is kept as an object when it is marked [JsonObject]).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Serialization;

namespace StandIn
{
    public static class Drawing
    {
        [ThreadStatic] internal static Database Loading;
        internal static readonly Assembly StubAssembly = typeof(Drawing).Assembly;

        public static JsonSerializer Serializer { get; } = JsonSerializer.Create(new JsonSerializerSettings
        {
            ContractResolver = new MarkedMembersResolver(),
            Converters = { new TypedConverter(), new ObjectIdConverter(), new PointConverter(), new ColorConverter(), new ResultBufferConverter(), new ExtentsConverter() },
            MissingMemberHandling = MissingMemberHandling.Error,
            ObjectCreationHandling = ObjectCreationHandling.Replace,
            NullValueHandling = NullValueHandling.Ignore,
            Culture = CultureInfo.InvariantCulture,
            FloatParseHandling = FloatParseHandling.Double,
            Formatting = Formatting.Indented,
        });

        /// <summary>Reads a drawing file into a new database.</summary>
        public static Database Load(string path)
        {
            var db = Read(File.ReadAllText(path));
            db.Filename = Path.GetFullPath(path);
            return db;
        }

        public static Database Read(string json)
        {
            var db = new Database();
            ReadInto(db, json);
            return db;
        }

        /// <summary>Reads a drawing into a database just made.</summary>
        internal static void ReadInto(Database db, string json)
        {
            var previous = Loading;
            Loading = db;
            try
            {
                foreach (JObject jo in JArray.Parse(json)) AddTop(db, jo);
            }
            finally { Loading = previous; }
        }

        private static void AddTop(Database db, JObject jo)
        {
            var type = ResolveType((string)jo["type"], typeof(object));
            jo.Remove("type");
            if (type == typeof(Database)) { Serializer.Populate(jo.CreateReader(), db); return; }
            var obj = (DBObject)Create(type, jo);
            if (obj is SymbolTableRecord rec)
            {
                var table = db.Objects.OfType<SymbolTable>().First(t => t.GetType().Name + "Record" == type.Name);
                var existing = table.Find(rec.Name);
                if (existing != null)
                {
                    jo.Remove("handle");
                    Serializer.Populate(jo.CreateReader(), existing);
                    existing.Loaded();
                    return;
                }
                db.Add(rec, table.ObjectId);
                table.AddRecordId(rec.ObjectId);
                rec.Loaded();
            }
            else if (obj is Entity ent)
            {
                ((BlockTableRecord)db.ModelSpaceId.GetObject(OpenMode.ForRead)).AppendEntity(ent);
                ent.Loaded();
            }
            else
            {
                db.Add(obj, ObjectId.Null);
                obj.Loaded();
            }
        }

        private static object Create(Type type, JObject jo)
        {
            var obj = Activator.CreateInstance(type, true);
            Serializer.Populate(jo.CreateReader(), obj);
            return obj;
        }

        /// <summary>Writes the database: its own values, the table records, the blocks with their entities, model space's entities, the other objects.</summary>
        public static void Save(Database db, string path) => File.WriteAllText(path, Write(db));

        public static string Write(Database db)
        {
            var list = new JArray();
            var ms = db.ModelSpaceId;
            var settings = JObject.FromObject(db, Serializer);
            settings.AddFirst(new JProperty("type", "Database"));
            list.Add(settings);
            var tops = db.Objects.Where(o => !o.IsErased && !(o is SymbolTable)).Where(o =>
                o.OwnerId.IsNull || o.OwnerId == ms || o.OwnerId.GetObject(OpenMode.ForRead, true) is SymbolTable);
            foreach (var o in tops.OrderBy(o => o is SymbolTableRecord ? 0 : 1))
            {
                if (o.ObjectId == ms) continue;
                list.Add(JToken.FromObject(o, Serializer));
            }
            return list.ToString(Formatting.Indented);
        }

        internal static Type ResolveType(string name, Type baseType)
        {
            if (string.IsNullOrEmpty(name)) throw new JsonSerializationException("An object of the drawing has no \"type\"");
            if (name == "Database") return typeof(Database);
            var found = ConcreteTypes.Where(t => (t.Name == name || t.FullName == name) && baseType.IsAssignableFrom(t)).ToList();
            if (found.Count == 0) throw new JsonSerializationException("Unknown type in the drawing: " + name);
            if (found.Count > 1) throw new JsonSerializationException("Ambiguous type in the drawing (give its full name): " + name);
            return found[0];
        }

        internal static string TypeName(Type t) =>
            ConcreteTypes.Count(x => x.Name == t.Name) > 1 ? t.FullName : t.Name;

        /// <summary>The stand-in's classes that a drawing can name, looked up once.</summary>
        private static readonly Type[] ConcreteTypes = StubAssembly.GetTypes().Where(t => !t.IsAbstract).ToArray();

        /// <summary>Keeps exactly the members marked [JsonProperty] of the stand-in's classes.</summary>
        private sealed class MarkedMembersResolver : DefaultContractResolver
        {
            protected override List<MemberInfo> GetSerializableMembers(Type objectType)
            {
                if (objectType.Assembly != StubAssembly) return base.GetSerializableMembers(objectType);
                var members = new List<MemberInfo>();
                for (var t = objectType; t != null && t != typeof(object); t = t.BaseType)
                    members.AddRange(t.GetMembers(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly)
                        .Where(m => (m is PropertyInfo || m is FieldInfo) && m.GetCustomAttribute<JsonPropertyAttribute>() != null
                            && !members.Any(x => x.Name == m.Name)));
                return members;
            }

            protected override JsonProperty CreateProperty(MemberInfo member, MemberSerialization memberSerialization)
            {
                var p = base.CreateProperty(member, memberSerialization);
                if (member.DeclaringType.Assembly == StubAssembly && member.GetCustomAttribute<JsonPropertyAttribute>() != null)
                {
                    p.Readable = true;
                    p.Writable = member is FieldInfo || ((PropertyInfo)member).GetSetMethod(true) != null;
                    p.Ignored = false;
                }
                return p;
            }
        }

        /// <summary>Objects of the stand-in's classes carry their class in "type", so a member of a base type can hold any derived one.</summary>
        private sealed class TypedConverter : JsonConverter
        {
            public override bool CanConvert(Type t) => t.Assembly == StubAssembly && t.IsClass && t != typeof(Color) && t != typeof(Database)
                && (t.GetCustomAttribute<JsonObjectAttribute>(true) != null || !typeof(System.Collections.IEnumerable).IsAssignableFrom(t));

            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                if (reader.TokenType == JsonToken.Null) return null;
                var jo = JObject.Load(reader);
                var name = (string)jo["type"];
                jo.Remove("type");
                var type = name == null ? objectType : ResolveType(name, objectType);
                return Create(type, jo);
            }

            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                var contract = (JsonObjectContract)serializer.ContractResolver.ResolveContract(value.GetType());
                writer.WriteStartObject();
                writer.WritePropertyName("type");
                writer.WriteValue(TypeName(value.GetType()));
                foreach (var p in contract.Properties.Where(p => !p.Ignored && p.Readable).OrderBy(p => p.Order ?? 0))
                {
                    var v = p.ValueProvider.GetValue(value);
                    if (v == null) continue;
                    writer.WritePropertyName(p.PropertyName);
                    serializer.Serialize(writer, v);
                }
                writer.WriteEndObject();
            }
        }

        private sealed class ObjectIdConverter : JsonConverter
        {
            public override bool CanConvert(Type t) => t == typeof(ObjectId);
            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                var s = reader.Value as string;
                if (string.IsNullOrEmpty(s)) return ObjectId.Null;
                return new ObjectId(Loading ?? HostApplicationServices.WorkingDatabase, long.Parse(s, NumberStyles.HexNumber, CultureInfo.InvariantCulture));
            }
            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                var id = (ObjectId)value;
                if (id.IsNull) writer.WriteNull(); else writer.WriteValue(id.Handle.ToString());
            }
        }

        /// <summary>Points and vectors as arrays of their coordinates.</summary>
        private sealed class PointConverter : JsonConverter
        {
            public override bool CanConvert(Type t)
            {
                t = Nullable.GetUnderlyingType(t) ?? t;
                return t == typeof(Point3d) || t == typeof(Point2d) || t == typeof(Vector3d) || t == typeof(Vector2d);
            }
            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                if (reader.TokenType == JsonToken.Null) return null;
                objectType = Nullable.GetUnderlyingType(objectType) ?? objectType;
                var a = JArray.Load(reader).Select(v => (double)v).ToArray();
                double z = a.Length > 2 ? a[2] : 0;
                if (objectType == typeof(Point3d)) return new Point3d(a[0], a[1], z);
                if (objectType == typeof(Vector3d)) return new Vector3d(a[0], a[1], z);
                if (objectType == typeof(Point2d)) return new Point2d(a[0], a[1]);
                return new Vector2d(a[0], a[1]);
            }
            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                double[] a;
                switch (value)
                {
                    case Point3d p: a = new[] { p.X, p.Y, p.Z }; break;
                    case Vector3d v: a = new[] { v.X, v.Y, v.Z }; break;
                    case Point2d p: a = new[] { p.X, p.Y }; break;
                    default: var w = (Vector2d)value; a = new[] { w.X, w.Y }; break;
                }
                writer.WriteRawValue("[" + string.Join(", ", a.Select(x => x.ToString("R", CultureInfo.InvariantCulture))) + "]");
            }
        }

        private sealed class ExtentsConverter : JsonConverter
        {
            public override bool CanConvert(Type t) => (Nullable.GetUnderlyingType(t) ?? t) == typeof(Extents3d);
            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                if (reader.TokenType == JsonToken.Null) return null;
                var jo = JObject.Load(reader);
                return new Extents3d(jo["MinPoint"].ToObject<Point3d>(serializer), jo["MaxPoint"].ToObject<Point3d>(serializer));
            }
            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                var e = (Extents3d)value;
                writer.WriteStartObject();
                writer.WritePropertyName("MinPoint"); serializer.Serialize(writer, e.MinPoint);
                writer.WritePropertyName("MaxPoint"); serializer.Serialize(writer, e.MaxPoint);
                writer.WriteEndObject();
            }
        }

        /// <summary>Colours as "BYLAYER", "BYBLOCK", a palette index or "r,g,b".</summary>
        private sealed class ColorConverter : JsonConverter
        {
            public override bool CanConvert(Type t) => t == typeof(Color);
            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer) =>
                reader.TokenType == JsonToken.Null ? null : Color.Parse(Convert.ToString(reader.Value, CultureInfo.InvariantCulture));
            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer) => writer.WriteValue(value.ToString());
        }

        /// <summary>Extended data as a list of [code, value] pairs.</summary>
        private sealed class ResultBufferConverter : JsonConverter
        {
            public override bool CanConvert(Type t) => t == typeof(ResultBuffer);
            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                var rb = new ResultBuffer();
                foreach (JArray pair in JArray.Load(reader))
                {
                    var code = (int)pair[0];
                    object v = pair[1].Type == JTokenType.Integer ? (object)(int)pair[1] : pair[1].Type == JTokenType.Float ? (object)(double)pair[1] : (string)pair[1];
                    if (code == 1070 && v is int i) v = (short)i;
                    rb.Add(new TypedValue(code, v));
                }
                return rb;
            }
            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                writer.WriteStartArray();
                foreach (var tv in (ResultBuffer)value)
                {
                    writer.WriteStartArray();
                    writer.WriteValue(tv.TypeCode);
                    writer.WriteValue(tv.Value);
                    writer.WriteEndArray();
                }
                writer.WriteEndArray();
            }
        }
    }
}
