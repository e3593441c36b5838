/*
 * Parses a JSON file from storage into a JsonDocument and exposes it in two ways. The first is as
 * flat rows: nested objects and arrays are walked depth-first, and scalar leaves fill typed
 * columns named by their joined path. The second is as a stream of start, end and property tokens.
 * Initialize must run first: it parses the file, builds a lazy tree of JsonNode items over the
 * document, and infers one column per leaf name with its kind and string length, optionally
 * estimating record count and byte size. Read and ReadHierarchy share one stack of child
 * enumerators, so an instance drives one walk or the other.
 */
using Meta;
using Meta.Engines;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Model;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.Json;
using Util.Extensions;
using MetaAdapter.Base.Readers;

namespace MetaAdapter.Dbs.Json.NativeJson
{
    /// <summary>
    /// Reader that serves both flat rows through the BaseReader members and a token walk through
    /// IDataReaderHierarchical.
    /// </summary>
    public class JsonReader : BaseReader, IDataReaderHierarchical
    {
        #region Private fields

        private readonly IStorage storage;
        private readonly string fileName;
        private readonly List<TableColumn> columns;
        /// <summary>
        /// Snapshots of partially filled rows, one pushed each time Read descends into a container,
        /// so child rows start from the parent's scalar values.
        /// </summary>
        private readonly Stack<object[]> values;
        /// <summary>
        /// One enumerator per open nesting level; the top one is the level currently being walked
        /// by Read or ReadHierarchy.
        /// </summary>
        private readonly Stack<IEnumerator<JsonNode>> enumerators;
        private int recordsRead;
        private object[] itemArray;
        /// <summary>
        /// Maps each column name to its ordinal in columns; Read looks up leaf names here to place
        /// values.
        /// </summary>
        private readonly Dictionary<string, int> stringColumnPrecisionTable;
        private bool isInitialized;
        /// <summary>
        /// Lazy sequence of top-level nodes; each enumeration builds its nodes from the parsed
        /// document as it goes.
        /// </summary>
        private IEnumerable<JsonNode> enumerable;
        private long byteCount;
        private JsonDocument parsedDocument;
        /// <summary>
        /// True when the root is an object, false otherwise, and null once ReadHierarchy has
        /// emitted the root start token.
        /// </summary>
        private bool? rootHierarchy;
        /// <summary>
        /// Kinds of the containers opened by ReadHierarchy, popped to choose the matching end
        /// token.
        /// </summary>
        private readonly Stack<JsonValueKind> hierarchyLevels;
        private (HierarchyToken Token, string Key, object Value, bool AddQuotations) currentHierarchy;
        
        #endregion

        #region Constructors

        public JsonReader(IStorage storage, string fileName)
        {
            this.storage = storage;
            // The path is resolved once here and reused for every open of the read stream.
            this.fileName = storage.FileGetFullPath(fileName);
            this.columns = new List<TableColumn>();
            this.values = new Stack<object[]>();
            this.enumerators = new Stack<IEnumerator<JsonNode>>();
            this.stringColumnPrecisionTable = new Dictionary<string, int>();
            // Stays empty until Initialize parses the file.
            this.enumerable = Array.Empty<JsonNode>();
            this.hierarchyLevels = new Stack<JsonValueKind>();
        }

        #endregion

        #region Private/Protected Static Properties

        /// <summary>
        /// Shared by every column created, since columns are built from it.
        /// </summary>
        private static readonly IEngine engine = new JsonEngine();

        #endregion

        #region Private Methods

        private IStorage GetStorage()
        { return this.storage; }

        private string GetFileName()
        { return this.fileName; }

        private List<TableColumn> GetColumns()
        { return this.columns; }
        
        #endregion

        #region Public Properties

        /// <summary>
        /// Builds a new array on every access.
        /// </summary>
        public TableColumn[] Columns => this.GetColumns().ToArray();

        public override string[] FieldNames => this.GetColumns().Select(a => a.Name).ToArray();

        public override string GetDataTypeName(int i)
        { return this.GetColumns()[i].DataType.TypeName; }
        
        public override Type GetFieldType(int i)
        { return this.GetColumns()[i].DataType.SystemType; }
        
        public int RecordsRead
        {
            get { return this.recordsRead; }
        }

        private void SetRecordsRead(int value)
        { this.recordsRead = value; }
        
        /// <summary>
        /// Returns from the row last produced by Read; before any Read there is no row array.
        /// </summary>
        public override object this[int index]
        {
            get { return this.itemArray[index]; }
        }
        
        #endregion

        #region Public Methods

        /// <summary>
        /// Advances the top enumerator, writing scalar leaves into the current row; a container
        /// pushes a row snapshot and its children's enumerator and recurses. A level that ran out
        /// after yielding items ends a row; an empty level is dropped and the loop resumes its
        /// parent.
        /// </summary>
        public override bool Read()
        {
            bool result;

            do
            {
                if (this.enumerators.Count == 0)
                { return false; }

                // At the top level with no snapshot a fresh row sized to the column count is used;
                // otherwise the deepest snapshot is filled in place.
                this.itemArray = this.values.Count > 0 ? this.values.Peek() : new object[this.Columns.Length];

                IEnumerator<JsonNode> enumerator = this.enumerators.Peek();

                result = false;

                // Object children are ordered scalars first, so all scalars of an object are set
                // before its containers are entered.
                while (enumerator.MoveNext())
                {
                    result = true;

                    JsonNode current = enumerator.Current;

                    if (current == null)
                        continue;
                    
                    if (IsValueKindAnyOrNull(current.GetValueKind()))
                    {
                        // Leaf names always match a column, since columns are built from these
                        // same flattened leaves.
                        int ordinal = this.stringColumnPrecisionTable[current.GetName()];

                        this.itemArray[ordinal] = current.GetValue();
                    }
                    else
                    {
                        // A copy is pushed so the child's writes don't change the array it was
                        // copied from.
                        this.values.Push(this.itemArray.ToArray());
                        this.enumerators.Push(current.GetChildren().GetEnumerator());

                        // The nested call yields the child's row; this level's enumerator stays on
                        // the stack and resumes on the next Read.
                        return this.Read();
                    }
                }

                // A finished level is removed; the snapshot pushed for it is dropped with it.
                enumerator.Dispose();

                this.enumerators.TryPop(out var _);

                if (this.values.Count > 0)
                    this.values.TryPop(out var _);

            }
            while (!result);

            // Reached only when a level yielded at least one item, which counts as one row.
            int currentValue = this.RecordsRead;

            this.SetRecordsRead(currentValue + 1);

            return true;
        }
        
        public long ByteCount
        {
            get { return this.byteCount; }
        }

        private void SetByteCount(long length)
        { byteCount = length; }

        /// <summary>
        /// Runs once per instance; later calls return at once even with a different getSize.
        /// </summary>
        public void Initialize(bool getSize = false)
        {
            if (isInitialized)
                return;

            isInitialized = true;

            // Must precede the schema step, which enumerates the sequence built here.
            InitializeRecordCounts();
            InitializeSchemaTable();
            
            // Size figures are optional since they walk the whole tree again.
            if (getSize)
            {
                GetRecordCount();
                GetSize();
            }
        }
        
        public (HierarchyToken state, string hierarchyName, object value, bool isArray) CurrentHierarchy
        {
            get { return this.currentHierarchy; }
            private set { this.currentHierarchy = value; }
        }

        /// <summary>
        /// Emits one token per call: first the root start token, then a Property, ObjectStart or
        /// ArrayStart for each child, and an end token when a level runs out. Returns false once
        /// the root level has been closed.
        /// </summary>
        public bool ReadHierarchy()
        {
            // Depends on Initialize having set rootHierarchy; clearing it makes this branch run
            // only once.
            if (this.rootHierarchy is bool b)
            {
                switch (b)
                {
                    case true:
                    {
                        this.CurrentHierarchy = (HierarchyToken.ObjectStart, null, null, false);
                        this.hierarchyLevels.Push(JsonValueKind.Object);
                        break;
                    }
                    default:
                    {
                        this.CurrentHierarchy = (HierarchyToken.ArrayStart, null, null, false);
                        this.hierarchyLevels.Push(JsonValueKind.Array);
                        break;
                    }
                }

                this.rootHierarchy = null;

                return true;
            }

            if (this.enumerators.Count == 0)
            { return false; }
            
            IEnumerator<JsonNode> enumerator = this.enumerators.Peek();

            while (enumerator.MoveNext())
            {
                JsonNode current = enumerator.Current;

                if (current == null)
                    continue;

                switch (current.GetValueKind())
                {
                    // Primitive types

                    case JsonValueKind.True:
                    case JsonValueKind.False:
                    case JsonValueKind.Number:
                    case JsonValueKind.Null:
                    {
                        // Key is the node's own key, not the joined column name.
                        this.CurrentHierarchy = (HierarchyToken.Property, current.GetPath(), current.GetValue(), false);
                        break;
                    }
                    
                    case JsonValueKind.String:
                    case JsonValueKind.Undefined:
                    {
                        // Strings and undefined values are flagged to be quoted when written.
                        this.CurrentHierarchy = (HierarchyToken.Property, current.GetPath(), current.GetValue(), true);

                        break;
                    }
                    
                    case JsonValueKind.Object:
                    {
                        // The new level is pushed before returning so the next call walks this
                        // object's children.
                        this.hierarchyLevels.Push(JsonValueKind.Object);
                        this.enumerators.Push(current.GetChildren().GetEnumerator());
                        
                        // Here RecordsRead counts objects opened, not rows.
                        int value = this.RecordsRead;
                        this.SetRecordsRead(value + 1);


                        this.CurrentHierarchy = (HierarchyToken.ObjectStart, current.GetPath(), current.GetValue(), false);

                        break;
                    }
                    
                    case JsonValueKind.Array:
                    {
                        this.hierarchyLevels.Push(JsonValueKind.Array);
                        this.enumerators.Push(current.GetChildren().GetEnumerator());

                        this.CurrentHierarchy = (HierarchyToken.ArrayStart, current.GetPath(), current.GetValue(), false);

                        break;
                    }
                }

                return true;
            }

            enumerator.Dispose();
            this.enumerators.TryPop(out var _);


            // Only Object or Array kinds are ever pushed, so the switch covers every pushed value.
            if (this.hierarchyLevels.Count > 0)
                this.CurrentHierarchy = this.hierarchyLevels.Pop() switch
                {
                    JsonValueKind.Object => (HierarchyToken.ObjectEnd, null, null, false),
                    JsonValueKind.Array => (HierarchyToken.ArrayEnd, null, null, false)
                };
            else return false;

            return true;
        }

        public override void Close()
        {
            this.parsedDocument?.Dispose();
            this.parsedDocument = null;
        }

        protected override void Dispose(bool disposing)
        {
            Close();
        }
        #endregion
        #region Internal methods

        /// <summary>
        /// True for every kind except Object and Array, so strings, numbers, booleans, null and
        /// undefined all count as leaves.
        /// </summary>
        internal static bool IsValueKindAnyOrNull(JsonValueKind a)
        { return a != JsonValueKind.Object && a != JsonValueKind.Array; }

        #endregion
        #region Private Methods
        /// <summary>
        /// Parses the file, resets counters and sets the root sequence and its first enumerator. A
        /// root array yields one node per element; a root object yields one node per property,
        /// scalars first.
        /// </summary>
        private void InitializeRecordCounts()
        {
            JsonValueKindComparer comparer = new JsonValueKindComparer();

            this.RecordCount = 0;
            this.SetRecordsRead(0);

            JsonDocument document = null;

            {
                // JsonDocument.Parse reads the whole stream, so the stream can be closed before
                // the elements are used.
                using (Stream stream = this.GetStorage().GetReadStream(this.GetFileName()))
                { document = JsonDocument.Parse(stream, new JsonDocumentOptions { AllowTrailingCommas = true }); }
                this.parsedDocument = document;
            }

            this.enumerable = document.RootElement.ValueKind != JsonValueKind.Object ? 
                document.RootElement.EnumerateArray().Select(getRootElement) :
                document.RootElement.EnumerateObject().OrderBy(a => a.Value.ValueKind, comparer).Select(a => getter(null, a.Name, a.Value, 0));

            // A root that is neither object nor array also takes the array branch, where
            // EnumerateArray is used.
            this.rootHierarchy = document.RootElement.ValueKind == JsonValueKind.Object;
            
            this.enumerators.Push(this.enumerable.GetEnumerator());

            // Root array elements get an empty name, so their children's column names carry no
            // root prefix.
            JsonNode getRootElement(JsonElement a) => getter(null, string.Empty,  a, -1);

            // Chooses the builder by kind; containers always get index 0, so the passed index only
            // matters for scalars whose name is null.
            JsonNode getter(string b, string name, JsonElement c, int d)
            {
                JsonNode result;

                switch (c.ValueKind)
                {
                    case JsonValueKind.Object:
                    {
                        result = getObject(b, name, c, 0);
                        break;
                    }
                    case JsonValueKind.Array:
                    {
                        result = getArray(b, name, c, 0);
                        break;
                    }
                    default:
                    { result = getOther(b, name, c, d); }
                        break;
                }

                return result;
            }

            // Builds an object node whose children, ordered scalars before containers, are
            // prefixed with this object's joined id.
            JsonNode getObject(string a, string b, JsonElement c, int d)
            {
                string id = getJoinedId(a, b, d);
                JsonNode item = getContainer(id, b, c);
                int index = 0;
                string pathPrefix = id;

                IEnumerable<JsonNode> objects = c.EnumerateObject().OrderBy(
                    static s =>
                    {
                        return s.Value.ValueKind;
                    }, comparer)
                    .Select(getItem);

                item.SetChildren(objects);

                return item;

                JsonNode getItem(JsonProperty map)
                {
                    return getter
                    (
                        pathPrefix,
                        map.Name, 
                        map.Value, 
                        index++
                    );
                }
            }

            // Builds an array node. Scalar elements are named by position, for example tags_0 and
            // tags_1; nested arrays get their own position index; object elements get an empty
            // name.
            JsonNode getArray(string a, string b, JsonElement c,int d)
            {
                string joinedId = getJoinedId(a, b, d);

                JsonNode item = getContainer(joinedId, b, c);
                int index1 = 0;
                int index2 = 0;

                IEnumerable<JsonNode> objects = c.EnumerateArray().Select(getItem);

                item.SetChildren(objects);

                return item;

                JsonNode getItem(JsonElement d)
                {
                    // An object element takes the array's id as its prefix, so every object in an
                    // array maps its properties to the same columns and each becomes its own row.
                    return d.ValueKind switch
                    {
                        JsonValueKind.Object => getter(joinedId, string.Empty, d, index2),
                        JsonValueKind.Array => getArray(joinedId, null, d, index2++),
                        _ => getter(joinedId, null, d, index1++)
                    }; 
                }
            }

            // Joins prefix and name with an underscore, using the index when the name is null and
            // the index is not negative, then trims trailing underscores. Example: prefix order
            // and name id give order_id; prefix tags, null name and index 2 give tags_2.
            string getJoinedId(string a, string b, int c) 
            { 
                if (c >= 0 && b == null)
                { b = c.ToString(); }

                return !a.HasContent() ? b : $"{a}{'_'}{b}".TrimEnd('_');
            }

            // Container nodes hold no value, only their joined id, their own key and kind.
            JsonNode getContainer(string a, string b, JsonElement c)
            {
                JsonNode node = new JsonNode();
                node.SetName(a);
                node.SetPath(b);
                node.SetValueKind(c.ValueKind);
                return node;
            }

            JsonNode getOther(string a, string b, JsonElement c,int d=0)
            {
                JsonNode node = new JsonNode();
                node.SetPath(b);
                node.SetName(getJoinedId(a,b,d));
                node.SetValueKind(c.ValueKind);
                node.SetValue(getValue(c));
                return node;
            }
        }

        /// <summary>
        /// Numbers are always read as double; null, undefined and containers give null.
        /// </summary>
        internal static object getValue(JsonElement a)
        {
            return a.ValueKind switch
            {
                JsonValueKind.String => a.ToNullableString(),
                JsonValueKind.Number => a.GetDouble(),
                JsonValueKind.True => a.GetBoolean(),
                JsonValueKind.False => a.GetBoolean(),
                JsonValueKind.Undefined => null,
                JsonValueKind.Object => null,
                JsonValueKind.Array => null,
                JsonValueKind.Null => null
            };
        }

        /// <summary>
        /// Flattens every top-level node to its scalar leaves, collects one kind and one rounded
        /// string length per leaf name, then builds the columns.
        /// </summary>
        private void InitializeSchemaTable()
        {
            this.GetColumns().Clear();

            var kindTable = new Dictionary<string, JsonValueKind>();
            // This local holds string lengths; the field of the same name is filled below with
            // column ordinals.
            var stringColumnPrecisionTable = new Dictionary<string, int>();

            foreach (JsonNode data in this.enumerable.SelectMany(enumerateFlat))
            {
                updateKindTable(kindTable, data);
                updateStringPrecisionTable(data, stringColumnPrecisionTable);
            }

            createColumnsFromKindAndStringColumnPrecsionTables();

            void createColumnsFromKindAndStringColumnPrecsionTables()
            {
                foreach (KeyValuePair<string, JsonValueKind> kindTableItem in kindTable)
                {
                    JsonColumn column = new JsonColumn(kindTableItem.Key, engine);

                    column.DataType.ColumnType = jsonKindToColumnType(kindTableItem.Value);

                    this.GetColumns().Add(column);

                    // Records the ordinal Read uses to place values for this column name.
                    this.stringColumnPrecisionTable.Add(column.Name, this.GetColumns().Count - 1);

                    // Only columns whose kind is String get a precision.
                    if (kindTableItem.Value == JsonValueKind.String)
                    { 
                        if (stringColumnPrecisionTable.TryGetValue(kindTableItem.Key, out int precision))
                        { column.DataType.Precision = precision; }
                    }
                }
            }
        }
        /// <summary>
        /// Keeps the first kind seen for a name, unless it was Undefined or Null, which a later
        /// kind replaces. Example: null then 5 gives Number, but 5 then text stays Number.
        /// </summary>
        internal static void updateKindTable(Dictionary<string,JsonValueKind> a, JsonNode b)
        {
            if (a.TryGetValue(b.GetName(), out var kindExist))
            {
                bool replace;
                if (kindExist == 0 || kindExist == JsonValueKind.Null)
                { replace = true; }
                else
                { replace = false; }

                if (replace)
                { a[b.GetName()] = b.GetValueKind(); }
            }
            else
            { a.Add(b.GetName(), b.GetValueKind()); }
        }

        internal static void updateStringPrecisionTable(JsonNode a, Dictionary<string, int> b)
        {
            if (a.GetValueKind() == JsonValueKind.String)
            {
                int stringLength = a.GetValueKind() == JsonValueKind.String ? a.GetValue()?.ToString()?.Length ?? 0 : -1;
                // Rounds up to a multiple of ten: 13 becomes 20, 10 stays 10, 0 stays 0; the table
                // keeps the largest value seen per name.
                stringLength = (stringLength + 9) / 10 * 10;

                if (b.TryGetValue(a.GetName(), out int currentPrecision))
                {
                    if (stringLength > currentPrecision)
                    { b[a.GetName()] = stringLength; }
                }
                else
                { b.Add(a.GetName(), stringLength); }
            }
        }

        /// <summary>
        /// Both boolean kinds map to BOOLEAN; null and undefined map to NTEXT.
        /// </summary>
        internal static ColumnType jsonKindToColumnType(JsonValueKind a) => a switch
        {
            JsonValueKind.String => ColumnType.NTEXT,
            JsonValueKind.Number => ColumnType.DOUBLE,
            JsonValueKind.True => ColumnType.BOOLEAN,
            JsonValueKind.False => ColumnType.BOOLEAN,
            JsonValueKind.Undefined => ColumnType.NTEXT,
            JsonValueKind.Null => ColumnType.NTEXT,
            JsonValueKind.Object => ColumnType.Unknown,
            JsonValueKind.Array => ColumnType.Unknown
        };

        #endregion

        #region GetSize

        /// <summary>
        /// Adds to RecordCount rather than replacing it; InitializeRecordCounts reset it to zero
        /// first.
        /// </summary>
        private void GetRecordCount()
        {
            this.RecordCount += this.enumerable
                .Sum(countRecords);
        }

        /// <summary>
        /// Sums, recursively, its container children; a node with no container children counts 1.
        /// A null node or one without children counts 0. Example: {a:1,b:[{c:2},{c:3}]} gives 0
        /// for itself plus 2 for b, which is 1 for each object.
        /// </summary>
        internal static long countRecords(JsonNode a)
        {
            long result = 0;

            if (a != null && a.GetChildren() != null)
            {
                JsonNode[] objects = a.GetChildren().Where(static a => a.GetValueKind() == JsonValueKind.Object || a.GetValueKind() == JsonValueKind.Array).ToArray();
                result += objects.Length == 0
                    ? 1
                    : objects.Sum(countRecords);
            }
            
            return result;
        }

        /// <summary>
        /// Sums an estimate over all leaves: 1 byte per boolean, 8 per number and the UTF-8 byte
        /// count per string. Null and undefined add nothing. Example: {"n":1,"s":"héllo","f":true}
        /// gives 8 + 6 + 1 = 15.
        /// </summary>
        private void GetSize()
        {

            Dictionary<JsonValueKind, long> values = new Dictionary<JsonValueKind, long>
            {
                {JsonValueKind.Number, 0},
                {JsonValueKind.String, 0},
                {JsonValueKind.True, 0},
                {JsonValueKind.False, 0}
            };


            foreach (JsonNode item in this.enumerable.SelectMany(enumerateFlat))
            {
                JsonValueKind kind = item.GetValueKind();

                {
                    switch (kind)
                    {
                        case JsonValueKind.False: case JsonValueKind.True:
                        { values[item.GetValueKind()]++; break; }
                        case JsonValueKind.Number:
                        {
                            values[item.GetValueKind()] += sizeof(double);
                            break;
                        }
                        case JsonValueKind.String:
                        {
                            values[kind] += Encoding.UTF8.GetByteCount(item.GetValue()?.ToString() ?? string.Empty);
                            break;
                        }
                    }
                }
            }

            this.SetByteCount(values.Sum(a => a.Value));
        }

        /// <summary>
        /// Returns a leaf as a single item and a container as all leaves beneath it; an empty
        /// container yields nothing, so it adds no column.
        /// </summary>
        internal static IEnumerable<JsonNode> enumerateFlat(JsonNode a)
        {
            bool mayHaveKeysAndValues = a.GetValueKind() ==  JsonValueKind.Array || a.GetValueKind() == JsonValueKind.Object;

            if (mayHaveKeysAndValues == false)
                    return new[] {a};

            return a.GetChildren().SelectMany(enumerateFlat);
        }

        #endregion
        #region Classes and structs
        /// <summary>
        /// Orders scalar kinds before Object and Array and treats kinds within each group as equal.
        /// Because OrderBy is stable, properties keep their file order within each group.
        /// </summary>
        public class JsonValueKindComparer : IComparer<JsonValueKind>
        {
            public int Compare(JsonValueKind x, JsonValueKind y)
            {
                if (x == y)
                    return 0;

                bool containerFirst;
                if (x == JsonValueKind.Array || x == JsonValueKind.Object)
                { containerFirst = true; }
                else
                { containerFirst = false; }
                containerFirst = containerFirst && y != JsonValueKind.Array && y != JsonValueKind.Object;

                if (containerFirst)
                    return 1;

                bool scalarFirst;
                if (x != JsonValueKind.Array && x != JsonValueKind.Object)
                {
                    JsonValueKind a = y;
                    if (a == JsonValueKind.Array || a == JsonValueKind.Object)
                    { scalarFirst = true; }
                    else
                    { scalarFirst = false; }
                }
                else
                { scalarFirst = false; }

                if (scalarFirst)
                    return -1;

                return 0;
            }
        }

        #endregion
    }
}
