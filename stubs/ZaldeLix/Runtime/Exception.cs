// Stand-in for the CAD host's managed API: the host's exception, its error codes and runtime class descriptors.
using System;

namespace EvnoTec.ZaldeLix.Runtime
{
    public enum ErrorStatus
    {
        NotApplicable = 2,
        InvalidInput = 3,
        KeyNotFound = 6,
        InvalidIndex = 8,
        NullObjectId = 22,
        NullObjectPointer = 23,
        WasErased = 85,
        DuplicateRecordName = 94,
        FileNotFound = 111,
        FilerError = 116,
        InvalidExtents = 140,
        DegenerateGeometry = 183,
        OnLockedLayer = 200,
    }

    public partial class Exception : System.Exception
    {
        private readonly ErrorStatus m_status;

        public Exception(ErrorStatus status)
            : base(status.ToString())
        {
            m_status = status;
        }

        public Exception(ErrorStatus status, string message)
            : base(message)
        {
            m_status = status;
        }

        public ErrorStatus ErrorStatus
        {
            get { return m_status; }
        }
    }

    // The host's runtime class of an object (its DXF-like name), one per managed type.
    public partial class RXClass
    {
        private static readonly System.Collections.Generic.Dictionary<Type, RXClass> s_classes = new System.Collections.Generic.Dictionary<Type, RXClass>();
        private readonly Type m_type;

        private RXClass(Type type)
        {
            m_type = type;
        }

        public string Name
        {
            get { return "Zc" + (m_type.Name.StartsWith("DB") ? m_type.Name : "Db" + m_type.Name); }
        }

        public Type ManagedType
        {
            get { return m_type; }
        }

        public static RXClass GetClass(Type type)
        {
            lock (s_classes)
            {
                RXClass cls;
                if (!s_classes.TryGetValue(type, out cls))
                    s_classes[type] = cls = new RXClass(type);
                return cls;
            }
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
