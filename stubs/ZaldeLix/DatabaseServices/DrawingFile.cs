// Stand-in for the CAD host's managed API: drawings are read and written in a plain text format of
// the stand-in's own (every object with its fields, one per line), not in the host's binary format.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Text;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public enum FileOpenMode
    {
        OpenForReadAndReadShare = 1,
    }

    public partial class Database
    {
        internal const string FileMagic = "ZALDELIX-DRAWING 1";

        /// <summary>
        /// The mode argument is ignored by this stub: this overload always reads with
        /// FileShare.Read.
        /// </summary>
        public void ReadDwgFile(string fileName, FileOpenMode mode, bool allowCPConversion, string password)
        {
            ReadDwgFile(fileName, FileShare.Read, allowCPConversion, password);
        }

        // Replaces the contents of this database by the drawing in the file.
        public void ReadDwgFile(string fileName, FileShare fileSharing, bool allowCPConversion, string password)
        {
            if (string.IsNullOrEmpty(fileName) || !File.Exists(fileName))
                throw new Runtime.Exception(Runtime.ErrorStatus.FileNotFound, "File not found: " + fileName);
            string[] lines = File.ReadAllLines(fileName, Encoding.UTF8);
            if (lines.Length == 0 || lines[0] != FileMagic)
                throw new Runtime.Exception(Runtime.ErrorStatus.FilerError, "Not a drawing file: " + fileName);
            new DrawingReader(this).Read(lines);
            Filename = Path.GetFullPath(fileName);
            OriginalFileName = Filename;
        }

        /// <summary>
        /// The stub writes the same text format for every version. The version only ends up as the
        /// number on the VERSION line, which ReadDwgFile later reads back into OriginalFileVersion.
        /// </summary>
        public void SaveAs(string fileName, DwgVersion version)
        {
            File.WriteAllText(fileName, new DrawingWriter(this).Write(version), Encoding.UTF8);
            Filename = Path.GetFullPath(fileName);
        }

        internal long NextHandle
        {
            get { return m_nextHandle; }
            set { m_nextHandle = value; }
        }

        internal ObjectId[] RootIds
        {
            get
            {
                return new[] { m_blockTableId, m_layerTableId, m_linetypeTableId, m_textStyleTableId, m_dimStyleTableId,
                    m_regAppTableId, m_ucsTableId, m_viewTableId, m_viewportTableId, m_namedObjectsDictionaryId };
            }
        }

        internal void Load(DBObject obj, long handle, ObjectId owner)
        {
            obj.m_id = new ObjectId(this, handle);
            obj.m_ownerId = owner;
            m_objects[handle] = obj;
            if (handle >= m_nextHandle)
                m_nextHandle = handle + 1;
        }
    }

    // Field values as tokens: "text" (escaped), numbers, #handle for ids, ~ for null, { fields } for
    // structures and objects, [ items ] for lists and arrays, @Type before a value whose type differs
    // from the field's.
    internal sealed class DrawingWriter
    {
        private readonly Database m_db;
        private readonly StringBuilder m_out = new StringBuilder();

        public DrawingWriter(Database db)
        {
            m_db = db;
        }

        public string Write(DwgVersion version)
        {
            m_out.AppendLine(Database.FileMagic);
            m_out.AppendLine("VERSION " + (int)version);
            m_out.Append("ROOT");
            foreach (ObjectId id in m_db.RootIds)
                m_out.Append(" #" + (id.IsNull ? 0 : id.Value));
            m_out.AppendLine();
            m_out.AppendLine("NEXT " + m_db.NextHandle);
            foreach (KeyValuePair<string, object> v in m_db.Vars)
            {
                m_out.Append("VAR " + v.Key + " ");
                Value(v.Value, typeof(object));
                m_out.AppendLine();
            }
            List<DBObject> objects = new List<DBObject>(m_db.Objects);
            objects.Sort((a, b) => a.ObjectId.Value.CompareTo(b.ObjectId.Value));
            foreach (DBObject obj in objects)
            {
                m_out.AppendLine("OBJ " + obj.ObjectId.Value + " " + obj.GetType().FullName + " #" + (obj.OwnerId.IsNull ? 0 : obj.OwnerId.Value));
                foreach (FieldInfo f in Fields(obj.GetType()))
                {
                    if (f.Name == "m_id" || f.Name == "m_ownerId" || f.Name == "m_openedForWrite")
                        continue;
                    m_out.Append("F " + f.DeclaringType.Name + "." + f.Name + " ");
                    Value(f.GetValue(obj), f.FieldType);
                    m_out.AppendLine();
                }
            }
            m_out.AppendLine("END");
            return m_out.ToString();
        }

        internal static IEnumerable<FieldInfo> Fields(Type type)
        {
            foreach (FieldInfo f in DBObject.AllFields(type))
                if (!f.IsNotSerialized && !typeof(Database).IsAssignableFrom(f.FieldType) && f.FieldType != typeof(TransactionManager))
                    yield return f;
        }

        private void Value(object value, Type declared)
        {
            if (value == null)
            {
                m_out.Append("~ ");
                return;
            }
            Type t = value.GetType();
            if (t != declared)
                m_out.Append("@" + TypeName(t) + " ");
            if (value is string)
                m_out.Append(Quote((string)value)).Append(' ');
            else if (t.IsEnum)
                m_out.Append(Convert.ToInt64(value).ToString(CultureInfo.InvariantCulture)).Append(' ');
            else if (t.IsPrimitive || value is decimal)
                m_out.Append(value is double ? ((double)value).ToString("R", CultureInfo.InvariantCulture)
                    : value is float ? ((float)value).ToString("R", CultureInfo.InvariantCulture)
                    : ((IConvertible)value).ToString(CultureInfo.InvariantCulture)).Append(' ');
            else if (value is ObjectId)
                m_out.Append("#" + (((ObjectId)value).IsNull ? 0 : ((ObjectId)value).Value) + " ");
            else if (value is Array || value is IList)
            {
                Type item = t.IsArray ? t.GetElementType() : (t.IsGenericType ? t.GetGenericArguments()[0] : typeof(object));
                m_out.Append("[ ");
                foreach (object o in (IEnumerable)value)
                    Value(o, item);
                m_out.Append("] ");
            }
            else if (value is DBObject)
                throw new Runtime.Exception(Runtime.ErrorStatus.FilerError, "Object reference outside the database");
            else
            {
                m_out.Append("{ ");
                foreach (FieldInfo f in DBObject.AllFields(t))
                    if (!f.IsNotSerialized)
                        Value(f.GetValue(value), f.FieldType);
                m_out.Append("} ");
            }
        }

        internal static string TypeName(Type t)
        {
            return t.Assembly == typeof(Database).Assembly ? t.FullName : t.AssemblyQualifiedName;
        }

        private static string Quote(string s)
        {
            StringBuilder b = new StringBuilder("\"");
            foreach (char c in s)
            {
                if (c == '"' || c == '\\') b.Append('\\').Append(c);
                else if (c == '\n') b.Append("\\n");
                else if (c == '\r') b.Append("\\r");
                else b.Append(c);
            }
            return b.Append('"').ToString();
        }
    }

    internal sealed class DrawingReader
    {
        private readonly Database m_db;
        private List<string> m_tokens;
        private int m_pos;

        public DrawingReader(Database db)
        {
            m_db = db;
        }

        public void Read(string[] lines)
        {
            m_db.Clear();
            ObjectId[] roots = new ObjectId[10];
            DBObject current = null;
            Dictionary<string, FieldInfo> fields = null;
            for (int i = 1; i < lines.Length; i++)
            {
                string line = lines[i];
                if (line.StartsWith("VERSION "))
                    m_db.OriginalFileVersion = (DwgVersion)int.Parse(line.Substring(8), CultureInfo.InvariantCulture);
                else if (line.StartsWith("ROOT"))
                {
                    Tokens(line.Substring(4));
                    for (int k = 0; k < roots.Length; k++)
                        roots[k] = (ObjectId)Value(typeof(ObjectId));
                }
                else if (line.StartsWith("NEXT "))
                    m_db.NextHandle = long.Parse(line.Substring(5), CultureInfo.InvariantCulture);
                else if (line.StartsWith("VAR "))
                {
                    int sp = line.IndexOf(' ', 4);
                    Tokens(line.Substring(sp + 1));
                    m_db.SetVarQuietly(line.Substring(4, sp - 4), Value(typeof(object)));
                }
                else if (line.StartsWith("OBJ "))
                {
                    Tokens(line.Substring(4));
                    long handle = long.Parse(m_tokens[0], CultureInfo.InvariantCulture);
                    Type type = typeof(Database).Assembly.GetType(m_tokens[1], true);
                    m_pos = 2;
                    ObjectId owner = (ObjectId)Value(typeof(ObjectId));
                    current = (DBObject)FormatterServices.GetUninitializedObject(type);
                    m_db.Load(current, handle, owner);
                    fields = new Dictionary<string, FieldInfo>();
                    foreach (FieldInfo f in DrawingWriter.Fields(type))
                        fields[f.DeclaringType.Name + "." + f.Name] = f;
                }
                else if (line.StartsWith("F ") && current != null)
                {
                    int sp = line.IndexOf(' ', 2);
                    FieldInfo f;
                    if (!fields.TryGetValue(line.Substring(2, sp - 2), out f))
                        continue;
                    Tokens(line.Substring(sp + 1));
                    f.SetValue(current, Value(f.FieldType));
                }
            }
            m_db.SetRootIds(roots[0], roots[1], roots[2], roots[3], roots[4], roots[5], roots[6], roots[7], roots[8], roots[9]);
        }

        private void Tokens(string s)
        {
            m_tokens = new List<string>();
            m_pos = 0;
            int i = 0;
            while (i < s.Length)
            {
                if (s[i] == ' ')
                {
                    i++;
                    continue;
                }
                if (s[i] == '"')
                {
                    StringBuilder b = new StringBuilder("\"");
                    for (i++; i < s.Length && s[i] != '"'; i++)
                    {
                        if (s[i] == '\\' && i + 1 < s.Length)
                        {
                            i++;
                            b.Append(s[i] == 'n' ? '\n' : s[i] == 'r' ? '\r' : s[i]);
                        }
                        else
                            b.Append(s[i]);
                    }
                    i++;
                    m_tokens.Add(b.ToString());
                    continue;
                }
                int j = s.IndexOf(' ', i);
                if (j < 0)
                    j = s.Length;
                m_tokens.Add(s.Substring(i, j - i));
                i = j;
            }
        }

        private object Value(Type declared)
        {
            string tok = m_tokens[m_pos++];
            Type t = declared;
            if (tok.StartsWith("@"))
            {
                string name = tok.Substring(1);
                t = typeof(Database).Assembly.GetType(name) ?? Type.GetType(name, true);
                tok = m_tokens[m_pos++];
            }
            if (tok == "~")
                return null;
            if (t == typeof(string))
                return tok.Substring(1);
            if (t.IsEnum)
                return Enum.ToObject(t, long.Parse(tok, CultureInfo.InvariantCulture));
            if (t.IsPrimitive || t == typeof(decimal))
                return Convert.ChangeType(tok, t, CultureInfo.InvariantCulture);
            if (t == typeof(ObjectId))
            {
                long h = long.Parse(tok.Substring(1), CultureInfo.InvariantCulture);
                return h == 0 ? ObjectId.Null : new ObjectId(m_db, h);
            }
            if (tok == "[")
            {
                Type item = t.IsArray ? t.GetElementType() : (t.IsGenericType ? t.GetGenericArguments()[0] : typeof(object));
                ArrayList items = new ArrayList();
                while (m_tokens[m_pos] != "]")
                    items.Add(Value(item));
                m_pos++;
                if (t.IsArray)
                {
                    Array a = Array.CreateInstance(item, items.Count);
                    items.CopyTo(a);
                    return a;
                }
                IList list = (IList)Activator.CreateInstance(t);
                foreach (object o in items)
                    list.Add(o);
                return list;
            }
            if (tok == "{")
            {
                object obj = FormatterServices.GetUninitializedObject(t);
                foreach (FieldInfo f in DBObject.AllFields(t))
                    if (!f.IsNotSerialized)
                        f.SetValue(obj, Value(f.FieldType));
                m_pos++;
                return obj;
            }
            throw new Runtime.Exception(Runtime.ErrorStatus.FilerError, "Unexpected token " + tok);
        }
    }
}
