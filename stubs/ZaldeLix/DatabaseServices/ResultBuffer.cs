// Stand-in for the CAD host's managed API: typed values and result buffers (extended data, lists).
using System;
using System.Collections;
using System.Collections.Generic;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public enum DxfCode
    {
        ExtendedDataRegAppName = 1001,
    }

    [Serializable]
    public partial struct TypedValue
    {
        private readonly short m_code;
        private readonly object m_value;

        public TypedValue(int typeCode, object value)
        {
            m_code = (short)typeCode;
            m_value = value;
        }

        public short TypeCode { get { return m_code; } }
        public object Value { get { return m_value; } }

        public override string ToString()
        {
            return "(" + m_code + "," + m_value + ")";
        }
    }

    public partial class ResultBuffer : IEnumerable<TypedValue>, IDisposable
    {
        private readonly List<TypedValue> m_values = new List<TypedValue>();

        public ResultBuffer(params TypedValue[] values)
        {
            m_values.AddRange(values);
        }

        public TypedValue[] AsArray() { return m_values.ToArray(); }

        public IEnumerator<TypedValue> GetEnumerator() { return m_values.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return m_values.GetEnumerator(); }
        public void Dispose() { }

        // Extended data grouped by application (each group starts with its 1001 name).
        internal static List<KeyValuePair<string, List<TypedValue>>> SplitXData(TypedValue[] values)
        {
            List<KeyValuePair<string, List<TypedValue>>> apps = new List<KeyValuePair<string, List<TypedValue>>>();
            foreach (TypedValue v in values)
            {
                if (v.TypeCode == (short)DxfCode.ExtendedDataRegAppName)
                    apps.Add(new KeyValuePair<string, List<TypedValue>>(Convert.ToString(v.Value), new List<TypedValue>()));
                else if (apps.Count == 0)
                    throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Extended data must start with an application name");
                apps[apps.Count - 1].Value.Add(v);
            }
            foreach (KeyValuePair<string, List<TypedValue>> app in apps)
                if (app.Value.Count == 0 || app.Value[0].TypeCode != (short)DxfCode.ExtendedDataRegAppName)
                    app.Value.Insert(0, new TypedValue((int)DxfCode.ExtendedDataRegAppName, app.Key));
            return apps;
        }
    }
}
