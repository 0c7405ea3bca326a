// Stand-in for the AutoCAD / Civil 3D API (Autodesk.AutoCAD.EditorInput): written from what the project calls.
// Prompts read the host's next input line: a point "x,y[,z]", a number, a keyword, text, or an entity by its hex handle.
// An empty line takes the default (or gives None), "*Cancel*" or the end of the input cancels, anything else is asked again.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public enum PromptStatus
    {
        Other = -5999,
        Error = -5001,
        Cancel = -5002,
        Keyword = -5005,
        None = 5000,
        Modeless = 5027,
        OK = 5100,
    }

    public partial class Keyword
    {
        internal Keyword(string globalName, string localName, string displayName) { GlobalName = globalName; LocalName = localName; DisplayName = displayName; }
        public string GlobalName { get; }
        public string LocalName { get; }
        public string DisplayName { get; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
    }

    public partial class KeywordCollection : IEnumerable<Keyword>
    {
        private readonly List<Keyword> _items = new List<Keyword>();
        public void Add(string globalName) => Add(globalName, globalName, globalName);
        public void Add(string globalName, string localName) => Add(globalName, localName, localName);
        public void Add(string globalName, string localName, string displayName) => _items.Add(new Keyword(globalName, localName, displayName));
        public void Add(string globalName, string localName, string displayName, bool visible, bool enabled) =>
            _items.Add(new Keyword(globalName, localName, displayName) { Visible = visible, Enabled = enabled });
        public void Clear() => _items.Clear();
        public int Count => _items.Count;
        public Keyword this[int index] => _items[index];
        public string Default { get; set; }
        public string GetDisplayString(bool showNoDefault) => "[" + string.Join("/", _items.Where(k => k.Visible).Select(k => k.DisplayName)) + "]";
        public IEnumerator<Keyword> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();

        /// <summary>The keyword that the text names: its whole local or global name, or the start of just one of them.</summary>
        internal Keyword Match(string text)
        {
            var enabled = _items.Where(k => k.Enabled).ToList();
            var exact = enabled.FirstOrDefault(k => string.Equals(k.LocalName, text, StringComparison.OrdinalIgnoreCase)
                || string.Equals(k.GlobalName, text, StringComparison.OrdinalIgnoreCase));
            if (exact != null || text.Length == 0) return exact;
            var starts = enabled.Where(k => k.LocalName.StartsWith(text, StringComparison.OrdinalIgnoreCase)).ToList();
            return starts.Count == 1 ? starts[0] : null;
        }
    }

    public abstract partial class PromptOptions
    {
        protected PromptOptions(string message) { Message = message; }
        public string Message { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        public bool AppendKeywordsToMessage { get; set; } = true;
        public bool AllowArbitraryInput { get; set; }
        public bool IsReadOnly => false;
        public void SetMessageAndKeywords(string messageAndKeywords, string globalKeywords)
        {
            Message = messageAndKeywords;
            AppendKeywordsToMessage = false;
            foreach (var k in globalKeywords.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)) Keywords.Add(k);
        }

        internal virtual string DefaultText => null;

        internal string FullMessage()
        {
            var m = (Message ?? "").TrimStart('\r', '\n');
            if (AppendKeywordsToMessage && Keywords.Count > 0) m += " " + Keywords.GetDisplayString(false);
            if (DefaultText != null) m += " <" + DefaultText + ">";
            return m;
        }
    }

    public partial class PromptPointOptions : PromptOptions
    {
        public PromptPointOptions(string message) : base(message) { }
        public PromptPointOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords) { SetMessageAndKeywords(messageAndKeywords, globalKeywords); }
        public bool AllowNone { get; set; }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public bool UseDashedLine { get; set; }
        public bool LimitsChecked { get; set; }
    }

    public partial class PromptCornerOptions : PromptPointOptions
    {
        public PromptCornerOptions(string message, Point3d basePoint) : base(message) { BasePoint = basePoint; UseBasePoint = true; }
    }

    public partial class PromptDistanceOptions : PromptDoubleOptions
    {
        public PromptDistanceOptions(string message) : base(message) { }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public bool UseDashedLine { get; set; }
        public bool Only2d { get; set; }
    }

    public partial class PromptDoubleOptions : PromptOptions
    {
        public PromptDoubleOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
        public bool AllowZero { get; set; } = true;
        public bool AllowNegative { get; set; } = true;
        public double DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        internal override string DefaultText => UseDefaultValue ? DefaultValue.ToString(CultureInfo.InvariantCulture) : null;
    }

    public partial class PromptIntegerOptions : PromptOptions
    {
        public PromptIntegerOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
        public bool AllowZero { get; set; } = true;
        public bool AllowNegative { get; set; } = true;
        public int DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        public int LowerLimit { get; set; } = int.MinValue;
        public int UpperLimit { get; set; } = int.MaxValue;
        internal override string DefaultText => UseDefaultValue ? DefaultValue.ToString(CultureInfo.InvariantCulture) : null;
    }

    public partial class PromptStringOptions : PromptOptions
    {
        public PromptStringOptions(string message) : base(message) { }
        public bool AllowSpaces { get; set; }
        public string DefaultValue { get; set; } = "";
        public bool UseDefaultValue { get; set; }
        internal override string DefaultText => UseDefaultValue ? DefaultValue : null;
    }

    public partial class PromptKeywordOptions : PromptOptions
    {
        public PromptKeywordOptions(string message) : base(message) { }
        public PromptKeywordOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords) { SetMessageAndKeywords(messageAndKeywords, globalKeywords); }
        public bool AllowNone { get; set; }
        internal override string DefaultText => Keywords.Default;
    }

    public partial class PromptEntityOptions : PromptOptions
    {
        private readonly List<(Type type, bool exact)> _allowed = new List<(Type, bool)>();
        public PromptEntityOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
        public bool AllowObjectOnLockedLayer { get; set; }
        public string RejectMessage { get; private set; } = "";
        public void SetRejectMessage(string message) { RejectMessage = message; }
        /// <summary>
        /// No check is made here, whereas AutoCAD throws from AddAllowedClass unless
        /// SetRejectMessage was called first.
        /// </summary>
        public void AddAllowedClass(Type type, bool match) => _allowed.Add((type, match));
        public void RemoveAllowedClass(Type type) => _allowed.RemoveAll(a => a.type == type);
        internal bool Allows(DBObject obj) => _allowed.Count == 0
            || _allowed.Any(a => a.exact ? obj.GetType() == a.type : a.type.IsInstanceOfType(obj));
    }

    public partial class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; } = "Select objects";
        public string MessageForRemoval { get; set; }
        public bool SingleOnly { get; set; }
        public bool AllowDuplicates { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
    }

    public partial class PromptResult
    {
        protected internal PromptResult(PromptStatus status, string stringResult) { Status = status; StringResult = stringResult; }
        public PromptStatus Status { get; }
        public string StringResult { get; }
        public override string ToString() => "(" + Status + "," + StringResult + ")";
    }

    public partial class PromptPointResult : PromptResult
    {
        internal PromptPointResult(PromptStatus status, string text, Point3d value) : base(status, text) { Value = value; }
        public Point3d Value { get; }
    }

    public partial class PromptDoubleResult : PromptResult
    {
        internal PromptDoubleResult(PromptStatus status, string text, double value) : base(status, text) { Value = value; }
        public double Value { get; }
    }

    public partial class PromptIntegerResult : PromptResult
    {
        internal PromptIntegerResult(PromptStatus status, string text, int value) : base(status, text) { Value = value; }
        public int Value { get; }
    }

    public partial class PromptEntityResult : PromptResult
    {
        internal PromptEntityResult(PromptStatus status, string text, ObjectId id, Point3d picked) : base(status, text) { ObjectId = id; PickedPoint = picked; }
        public ObjectId ObjectId { get; }
        public Point3d PickedPoint { get; }
    }

    public partial class SelectedObject
    {
        internal SelectedObject(ObjectId id) { ObjectId = id; }
        public ObjectId ObjectId { get; }
    }

    public partial class SelectionSet : IEnumerable
    {
        private readonly List<ObjectId> _ids;
        internal SelectionSet(IEnumerable<ObjectId> ids) { _ids = ids.ToList(); }
        public int Count => _ids.Count;
        public SelectedObject this[int index] => new SelectedObject(_ids[index]);
        public ObjectId[] GetObjectIds() => _ids.ToArray();
        public IEnumerator GetEnumerator() => _ids.Select(i => new SelectedObject(i)).GetEnumerator();
    }

    public partial class PromptSelectionResult : PromptResult
    {
        internal PromptSelectionResult(PromptStatus status, SelectionSet value) : base(status, "") { Value = value; }
        public SelectionSet Value { get; }
    }

    /// <summary>The command line of a document: messages go to the host's output, prompts read its input.</summary>
    public sealed partial class Editor
    {
        internal Editor(Document document) { Document = document; }
        public Document Document { get; }

        public void WriteMessage(string message) => StandIn.Session.Write(message);
        public void WriteMessage(string message, params object[] parameter) =>
            StandIn.Session.Write(parameter == null || parameter.Length == 0 ? message : string.Format(message, parameter));

        /// <summary>
        /// Regen does nothing in this stub, unlike AutoCAD, where it regenerates the drawing's
        /// display; UpdateScreen below is likewise empty.
        /// </summary>
        public void Regen() { }
        public void UpdateScreen() { }

        /// <summary>Shows the prompt and reads the answer; null when cancelled or the input has ended.</summary>
        private static string Ask(PromptOptions options) => Ask(options.FullMessage());

        private static string Ask(string message)
        {
            StandIn.Session.Write(Environment.NewLine + message + " ");
            var line = StandIn.Session.ReadLine?.Invoke();
            StandIn.Session.Write((line ?? "*Cancel*") + Environment.NewLine);
            if (line == null || line.Trim().Equals("*Cancel*", StringComparison.OrdinalIgnoreCase)) return null;
            return line.Trim();
        }

        private static void Retry(string why) => StandIn.Session.Write(why + Environment.NewLine);

        internal static bool TryParsePoint(string text, out Point3d point)
        {
            point = default(Point3d);
            var parts = text.Split(',');
            if (parts.Length < 2 || parts.Length > 3) return false;
            var v = new double[3];
            for (int i = 0; i < parts.Length; i++)
                if (!double.TryParse(parts[i].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v[i])) return false;
            point = new Point3d(v[0], v[1], v[2]);
            return true;
        }

        public PromptPointResult GetPoint(string message) => GetPoint(new PromptPointOptions(message));

        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            while (true)
            {
                var s = Ask(options);
                if (s == null) return new PromptPointResult(PromptStatus.Cancel, "", default(Point3d));
                if (s.Length == 0) return new PromptPointResult(PromptStatus.None, "", default(Point3d));
                var k = options.Keywords.Match(s);
                if (k != null) return new PromptPointResult(PromptStatus.Keyword, k.GlobalName, default(Point3d));
                if (TryParsePoint(s, out var p)) { OnPointMonitor(p); return new PromptPointResult(PromptStatus.OK, "", p); }
                if (options.AllowArbitraryInput) return new PromptPointResult(PromptStatus.Keyword, s, default(Point3d));
                Retry("Invalid point.");
            }
        }

        public PromptPointResult GetCorner(string message, Point3d basePoint) => GetCorner(new PromptCornerOptions(message, basePoint));
        /// <summary>
        /// The corner prompt is handled as a plain point prompt, with the base point unused,
        /// whereas AutoCAD draws a rubber-band rectangle from the base point.
        /// </summary>
        public PromptPointResult GetCorner(PromptCornerOptions options) => GetPoint(options);

        /// <summary>
        /// Only a typed number is accepted here, whereas AutoCAD's GetDistance also lets the user
        /// pick a second point and measures the distance to it.
        /// </summary>
        public PromptDoubleResult GetDistance(string message) => GetDouble(new PromptDistanceOptions(message));
        public PromptDoubleResult GetDistance(PromptDistanceOptions options) => GetDouble(options);
        public PromptDoubleResult GetDouble(string message) => GetDouble(new PromptDoubleOptions(message));

        public PromptDoubleResult GetDouble(PromptDoubleOptions options)
        {
            while (true)
            {
                var s = Ask(options);
                if (s == null) return new PromptDoubleResult(PromptStatus.Cancel, "", 0);
                if (s.Length == 0)
                {
                    if (options.UseDefaultValue) return new PromptDoubleResult(PromptStatus.OK, "", options.DefaultValue);
                    return new PromptDoubleResult(PromptStatus.None, "", 0);
                }
                var k = options.Keywords.Match(s);
                if (k != null) return new PromptDoubleResult(PromptStatus.Keyword, k.GlobalName, 0);
                if (!double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out var v)) { Retry("Requires numeric value."); continue; }
                if (!options.AllowZero && v == 0) { Retry("Value must be nonzero."); continue; }
                if (!options.AllowNegative && v < 0) { Retry("Value must be positive."); continue; }
                return new PromptDoubleResult(PromptStatus.OK, "", v);
            }
        }

        public PromptIntegerResult GetInteger(string message) => GetInteger(new PromptIntegerOptions(message));

        public PromptIntegerResult GetInteger(PromptIntegerOptions options)
        {
            while (true)
            {
                var s = Ask(options);
                if (s == null) return new PromptIntegerResult(PromptStatus.Cancel, "", 0);
                if (s.Length == 0)
                {
                    if (options.UseDefaultValue) return new PromptIntegerResult(PromptStatus.OK, "", options.DefaultValue);
                    return new PromptIntegerResult(PromptStatus.None, "", 0);
                }
                var k = options.Keywords.Match(s);
                if (k != null) return new PromptIntegerResult(PromptStatus.Keyword, k.GlobalName, 0);
                if (!int.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, out var v)) { Retry("Requires an integer value."); continue; }
                if (!options.AllowZero && v == 0) { Retry("Value must be nonzero."); continue; }
                if (!options.AllowNegative && v < 0) { Retry("Value must be positive."); continue; }
                if (v < options.LowerLimit || v > options.UpperLimit) { Retry("Value out of range."); continue; }
                return new PromptIntegerResult(PromptStatus.OK, "", v);
            }
        }

        public PromptResult GetString(string message) => GetString(new PromptStringOptions(message));

        public PromptResult GetString(PromptStringOptions options)
        {
            var s = Ask(options);
            if (s == null) return new PromptResult(PromptStatus.Cancel, "");
            if (s.Length == 0 && options.UseDefaultValue) s = options.DefaultValue;
            if (!options.AllowSpaces && s.Contains(" ")) s = s.Substring(0, s.IndexOf(' '));
            return new PromptResult(PromptStatus.OK, s);
        }

        public PromptResult GetKeywords(string message, params string[] globalKeywords)
        {
            var o = new PromptKeywordOptions(message);
            foreach (var k in globalKeywords) o.Keywords.Add(k);
            return GetKeywords(o);
        }

        public PromptResult GetKeywords(PromptKeywordOptions options)
        {
            while (true)
            {
                var s = Ask(options);
                if (s == null) return new PromptResult(PromptStatus.Cancel, "");
                if (s.Length == 0)
                {
                    if (options.Keywords.Default != null) return new PromptResult(PromptStatus.OK, options.Keywords.Default);
                    if (options.AllowNone) return new PromptResult(PromptStatus.None, "");
                }
                var k = options.Keywords.Match(s);
                if (k != null) return new PromptResult(PromptStatus.OK, k.GlobalName);
                if (options.AllowArbitraryInput) return new PromptResult(PromptStatus.OK, s);
                Retry("Invalid option keyword.");
            }
        }

        /// <summary>The entity whose handle is typed, in the active drawing.</summary>
        internal Entity FindEntity(string text)
        {
            if (!long.TryParse(text, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out var h)) return null;
            var id = Document.Database.GetObjectId(false, new Handle(h), 0);
            return id.IsNull || id.IsErased ? null : id.GetObject(OpenMode.ForRead) as Entity;
        }

        public PromptEntityResult GetEntity(string message) => GetEntity(new PromptEntityOptions(message));

        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            while (true)
            {
                var s = Ask(options);
                if (s == null) return new PromptEntityResult(PromptStatus.Cancel, "", ObjectId.Null, default(Point3d));
                if (s.Length == 0) return new PromptEntityResult(PromptStatus.None, "", ObjectId.Null, default(Point3d));
                var k = options.Keywords.Match(s);
                if (k != null) return new PromptEntityResult(PromptStatus.Keyword, k.GlobalName, ObjectId.Null, default(Point3d));
                var e = FindEntity(s);
                if (e == null) { Retry("*Invalid selection*"); continue; }
                if (!options.Allows(e)) { Retry(options.RejectMessage); continue; }
                Point3d picked;
                // PickedPoint is the minimum corner of the entity's extents, or the origin when
                // the extents cannot be had, whereas AutoCAD returns the point the user picked.
                try { picked = e.GeometricExtents.MinPoint; } catch (System.Exception) { picked = default(Point3d); }
                return new PromptEntityResult(PromptStatus.OK, "", e.ObjectId, picked);
            }
        }

        public PromptSelectionResult GetSelection() => GetSelection(new PromptSelectionOptions());

        /// <summary>Reads handles separated by spaces or commas; an empty answer selects nothing (Error).</summary>
        public PromptSelectionResult GetSelection(PromptSelectionOptions options)
        {
            while (true)
            {
                var s = Ask(options.MessageForAdding);
                if (s == null) return new PromptSelectionResult(PromptStatus.Cancel, null);
                var parts = s.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length == 0) return new PromptSelectionResult(PromptStatus.Error, null);
                var ents = parts.Select(FindEntity).ToList();
                if (ents.Any(e => e == null)) { Retry("*Invalid selection*"); continue; }
                if (options.SingleOnly) ents = ents.Take(1).ToList();
                return new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ents.Select(e => e.ObjectId).Distinct()));
            }
        }

        /// <summary>The pick-first set: the host keeps none, so nothing is selected.</summary>
        public PromptSelectionResult SelectImplied() => new PromptSelectionResult(PromptStatus.Error, null);
    }
}
