// Stand-in for the CAD host's managed API: prompt options, keywords and prompt results.
using System;
using System.Collections;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public enum PromptStatus
    {
        None = 5000,
        OK = 5100,
        Keyword = -5005,
        Cancel = -5002,
        Error = -5001,
    }

    public partial class Keyword
    {
        internal Keyword(string globalName, string localName, string displayName)
        {
            GlobalName = globalName;
            LocalName = localName;
            DisplayName = displayName;
            Enabled = true;
            Visible = true;
        }

        public string GlobalName { get; set; }
        public string LocalName { get; set; }
        public string DisplayName { get; set; }
        public bool Enabled { get; set; }
        public bool Visible { get; set; }
    }

    public partial class KeywordCollection : IEnumerable<Keyword>
    {
        private readonly List<Keyword> m_keywords = new List<Keyword>();

        public void Add(string globalName, string localName) { Add(globalName, localName, localName); }

        public void Add(string globalName, string localName, string displayName)
        {
            m_keywords.Add(new Keyword(globalName, localName, displayName));
        }

        public int Count { get { return m_keywords.Count; } }

        // Global name of the default keyword (taken when the answer is empty).
        public string Default { get; set; }

        public string GetDisplayString(bool showNoDefault)
        {
            List<string> names = new List<string>();
            foreach (Keyword k in m_keywords)
                if (k.Visible)
                    names.Add(k.DisplayName);
            string s = names.Count == 0 ? "" : " [" + string.Join("/", names.ToArray()) + "]";
            if (!showNoDefault && !string.IsNullOrEmpty(Default))
                s += " <" + Default + ">";
            return s;
        }

        // The keyword the answer names: its global, local or display name, or a unique start of one.
        internal Keyword Match(string answer)
        {
            foreach (Keyword k in m_keywords)
                if (k.Enabled && (Same(k.GlobalName, answer) || Same(k.LocalName, answer) || Same(k.DisplayName, answer)))
                    return k;
            Keyword found = null;
            foreach (Keyword k in m_keywords)
                if (k.Enabled && k.LocalName != null && k.LocalName.StartsWith(answer, StringComparison.OrdinalIgnoreCase))
                {
                    if (found != null)
                        return null;
                    found = k;
                }
            return found;
        }

        private static bool Same(string a, string b)
        {
            return a != null && string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
        }

        public IEnumerator<Keyword> GetEnumerator() { return m_keywords.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return m_keywords.GetEnumerator(); }
    }

    public abstract partial class PromptOptions
    {
        private readonly KeywordCollection m_keywords = new KeywordCollection();

        protected PromptOptions(string message)
        {
            Message = message;
            AppendKeywordsToMessage = true;
        }

        public string Message { get; set; }
        public KeywordCollection Keywords { get { return m_keywords; } }
        public bool AppendKeywordsToMessage { get; set; }

        internal virtual string FullMessage
        {
            get { return (Message ?? "") + (AppendKeywordsToMessage ? m_keywords.GetDisplayString(true) : "") + (m_keywords.Count > 0 && AppendKeywordsToMessage ? ": " : ""); }
        }
    }

    public partial class PromptPointOptions : PromptOptions
    {
        public PromptPointOptions(string message) : base(message) { }

        public bool AllowNone { get; set; }
        public bool UseBasePoint { get; set; }
        public Point3d BasePoint { get; set; }
        public bool AllowArbitraryInput { get; set; }
    }

    public abstract partial class PromptNumericalOptions : PromptOptions
    {
        protected PromptNumericalOptions(string message) : base(message)
        {
            AllowZero = true;
            AllowNegative = true;
        }

        public bool AllowNone { get; set; }
        public bool AllowZero { get; set; }
        public bool AllowNegative { get; set; }
        public bool AllowArbitraryInput { get; set; }
        public bool UseDefaultValue { get; set; }
    }

    public partial class PromptDoubleOptions : PromptNumericalOptions
    {
        private double m_default;

        public PromptDoubleOptions(string message) : base(message) { }

        public double DefaultValue
        {
            get { return m_default; }
            set { m_default = value; UseDefaultValue = true; }
        }
    }

    // Angles are typed in degrees and returned in radians.
    public partial class PromptAngleOptions : PromptNumericalOptions
    {
        private double m_default;

        public PromptAngleOptions(string message) : base(message) { }

        public double DefaultValue
        {
            get { return m_default; }
            set { m_default = value; UseDefaultValue = true; }
        }
    }

    public partial class PromptKeywordOptions : PromptOptions
    {
        public PromptKeywordOptions(string message) : base(message) { }

        public bool AllowNone { get; set; }
        public bool AllowArbitraryInput { get; set; }

        internal override string FullMessage
        {
            get
            {
                string s = (Message ?? "") + (AppendKeywordsToMessage ? Keywords.GetDisplayString(false) : "");
                return AppendKeywordsToMessage ? s + ": " : s;
            }
        }
    }

    public partial class PromptStringOptions : PromptOptions
    {
        public PromptStringOptions(string message) : base(message) { }

        public bool AllowSpaces { get; set; }
        public string DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
    }

    public partial class PromptResult
    {
        internal PromptResult(PromptStatus status, string stringResult)
        {
            Status = status;
            StringResult = stringResult;
        }

        public PromptStatus Status { get; internal set; }
        public string StringResult { get; internal set; }

        public override string ToString()
        {
            return "(" + Status + "," + StringResult + ")";
        }
    }

    public partial class PromptPointResult : PromptResult
    {
        internal PromptPointResult(PromptStatus status, string stringResult, Point3d value)
            : base(status, stringResult)
        {
            Value = value;
        }

        public Point3d Value { get; private set; }
    }

    public partial class PromptDoubleResult : PromptResult
    {
        internal PromptDoubleResult(PromptStatus status, string stringResult, double value)
            : base(status, stringResult)
        {
            Value = value;
        }

        public double Value { get; private set; }
    }

    public partial class PromptSelectionResult
    {
        internal PromptSelectionResult(PromptStatus status, SelectionSet value)
        {
            Status = status;
            Value = value;
        }

        public PromptStatus Status { get; private set; }
        public SelectionSet Value { get; private set; }
    }

    public partial class SelectionSet : IEnumerable, IDisposable
    {
        private readonly ObjectId[] m_ids;

        private SelectionSet(ObjectId[] ids)
        {
            m_ids = ids;
        }

        public static SelectionSet FromObjectIds(ObjectId[] ids)
        {
            return new SelectionSet((ObjectId[])ids.Clone());
        }

        public int Count { get { return m_ids.Length; } }

        public ObjectId[] GetObjectIds()
        {
            return (ObjectId[])m_ids.Clone();
        }

        public IEnumerator GetEnumerator() { return m_ids.GetEnumerator(); }
        public void Dispose() { }
    }
}
