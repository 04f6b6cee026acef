// Stand-in for the CAD host's managed API: blocks from other drawings (Insert), external references
// and the xref graph, and the host's file search.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public partial class Database
    {
        // Copies the model space of the source drawing into the block of that name (its definition
        // is replaced if it exists), with the layers, linetypes, styles and blocks it uses.
        public ObjectId Insert(string blockName, Database dataBase, bool preserveSourceDatabase)
        {
            // preserveSourceDatabase is not read: entities are always cloned, so the source
            // drawing is left as it was, whereas the host, given false, may take objects out of
            // the source database and leave it unfit for further use.
            if (dataBase == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectPointer);
            BlockTable blocks = (BlockTable)Find(m_blockTableId.Value);
            ObjectId btrId = blocks.Lookup(blockName);
            BlockTableRecord btr;
            if (btrId.IsNull)
            {
                btr = new BlockTableRecord();
                btr.Name = blockName;
                btrId = blocks.Add(btr);
            }
            else
            {
                btr = (BlockTableRecord)Find(btrId.Value);
                if (btr.IsFromExternalReference || btr.IsLayout)
                    throw new Runtime.Exception(Runtime.ErrorStatus.DuplicateRecordName, blockName + " is not a plain block");
                foreach (ObjectId id in btr)
                    Find(id.Value).m_erased = true;
            }
            btr.Origin = dataBase.Insbase;
            ObjectId ms = dataBase.TableRecord(dataBase.BlockTableId, BlockTableRecord.ModelSpace);
            new IdMapper(dataBase, this).CopyEntities((BlockTableRecord)dataBase.Find(ms.Value), btr);
            return btrId;
        }

        public ObjectId AttachXref(string fileName, string blockName)
        {
            return AddXref(fileName, blockName, false);
        }

        public ObjectId OverlayXref(string fileName, string blockName)
        {
            return AddXref(fileName, blockName, true);
        }

        private ObjectId AddXref(string fileName, string blockName, bool overlay)
        {
            BlockTable blocks = (BlockTable)Find(m_blockTableId.Value);
            ObjectId existing = blocks.Lookup(blockName);
            if (!existing.IsNull)
            {
                BlockTableRecord old = (BlockTableRecord)Find(existing.Value);
                if (!old.IsFromExternalReference)
                    throw new Runtime.Exception(Runtime.ErrorStatus.DuplicateRecordName, blockName + " is already a standard block");
                old.PathName = fileName;
                old.IsFromOverlayReference = overlay;
                old.m_xrefDatabase = null;
                return existing;
            }
            BlockTableRecord btr = new BlockTableRecord();
            btr.Name = blockName;
            btr.PathName = fileName;
            btr.IsFromOverlayReference = overlay;
            ObjectId id = blocks.Add(btr);
            Database xdb = btr.XrefDatabase();
            if (xdb != null)
                btr.Origin = xdb.Insbase;
            return id;
        }

        // Node 0 is this drawing; then one node per external reference it holds. The references
        // of a drawing read with ReadDwgFile are not loaded, so their nodes have no database.
        public XrefGraph GetHostDwgXrefGraph(bool includeGhosts)
        {
            // includeGhosts is not read and every node is marked not nested, whereas the host's
            // graph also holds the nested references of each referenced drawing and the links
            // between the nodes.
            XrefGraph graph = new XrefGraph();
            graph.m_nodes.Add(new XrefGraphNode(this, ObjectId.Null, false, Filename));
            BlockTable blocks = (BlockTable)Find(m_blockTableId.Value);
            foreach (ObjectId id in blocks)
            {
                BlockTableRecord btr = (BlockTableRecord)Find(id.Value);
                if (btr.IsFromExternalReference)
                    graph.m_nodes.Add(new XrefGraphNode(btr.m_xrefDatabase, id, false, btr.Name));
            }
            return graph;
        }
    }

    public partial class BlockTableRecord
    {
        [NonSerialized]
        internal Database m_xrefDatabase;

        // The referenced drawing, read when first needed (null when the file cannot be found).
        internal Database XrefDatabase()
        {
            if (m_xrefDatabase == null && IsFromExternalReference && Database != null)
            {
                try
                {
                    string path = HostApplicationServices.Current.FindFile(PathName, Database, FindFileHint.XRefDrawing);
                    Database db = new Database(false, true);
                    db.ReadDwgFile(path, FileShare.Read, true, "");
                    m_xrefDatabase = db;
                }
                catch (Runtime.Exception)
                {
                }
            }
            return m_xrefDatabase;
        }
    }

    public partial class XrefGraph
    {
        internal readonly List<XrefGraphNode> m_nodes = new List<XrefGraphNode>();

        public int NumNodes { get { return m_nodes.Count; } }

        public XrefGraphNode GetXrefNode(int index)
        {
            return m_nodes[index];
        }
    }

    public partial class XrefGraphNode
    {
        internal XrefGraphNode(Database db, ObjectId btrId, bool nested, string name)
        {
            Database = db;
            BlockTableRecordId = btrId;
            IsNested = nested;
            Name = name;
        }

        public Database Database { get; private set; }
        public ObjectId BlockTableRecordId { get; private set; }
        public bool IsNested { get; private set; }
        public string Name { get; private set; }
    }

    // Copies objects between databases, mapping the ids they hold: symbol table records by name
    // (copied when the target lacks them), other referenced objects copied as well.
    internal sealed class IdMapper
    {
        private readonly Database m_from, m_to;
        private readonly Dictionary<long, ObjectId> m_map = new Dictionary<long, ObjectId>();

        public IdMapper(Database from, Database to)
        {
            m_from = from;
            m_to = to;
        }

        public void CopyEntities(BlockTableRecord source, BlockTableRecord target)
        {
            foreach (ObjectId id in source)
            {
                Entity copy = (Entity)m_from.Find(id.Value).Clone();
                Remap(copy);
                ObjectId newId = m_to.AddObject(copy, target.ObjectId);
                target.m_entities.Add(newId);
            }
        }

        private void Remap(object obj)
        {
            foreach (FieldInfo f in DBObject.AllFields(obj.GetType()))
            {
                if (f.FieldType != typeof(ObjectId) || f.Name == "m_id" || f.Name == "m_ownerId")
                    continue;
                f.SetValue(obj, Map((ObjectId)f.GetValue(obj)));
            }
        }

        private ObjectId Map(ObjectId id)
        {
            if (id.IsNull || id.Database != m_from)
                return id;
            ObjectId mapped;
            if (m_map.TryGetValue(id.Value, out mapped))
                return mapped;
            DBObject src = m_from.Find(id.Value);
            SymbolTableRecord rec = src as SymbolTableRecord;
            if (rec == null)
                return ObjectId.Null;
            SymbolTable fromTable = (SymbolTable)m_from.Find(rec.OwnerId.Value);
            SymbolTable toTable = null;
            ObjectId[] fromRoots = m_from.RootIds, toRoots = m_to.RootIds;
            for (int i = 0; i < fromRoots.Length; i++)
                if (fromRoots[i] == fromTable.ObjectId)
                    toTable = (SymbolTable)m_to.Find(toRoots[i].Value);
            if (toTable == null)
                return ObjectId.Null;
            mapped = toTable.Lookup(rec.Name);
            if (mapped.IsNull)
            {
                SymbolTableRecord copy = (SymbolTableRecord)rec.Clone();
                if (copy is BlockTableRecord)
                    ((BlockTableRecord)copy).m_entities = new List<ObjectId>();
                mapped = toTable.Add(copy);
                m_map[id.Value] = mapped;
                Remap(copy);
                if (copy is BlockTableRecord)
                    CopyEntities((BlockTableRecord)rec, (BlockTableRecord)copy);
            }
            m_map[id.Value] = mapped;
            return mapped;
        }
    }

    public partial class HostApplicationServices
    {
        // The full path of the file: as given, else by its name in the drawing's folder or the current
        // folder. Throws when it is nowhere.
        public string FindFile(string fileName, Database database, FindFileHint hint)
        {
            if (string.IsNullOrEmpty(fileName))
                throw new Runtime.Exception(Runtime.ErrorStatus.FileNotFound, "No file name");
            string name = fileName;
            if ((hint == FindFileHint.FontFile || hint == FindFileHint.CompiledShapeFile) && Path.GetExtension(name).Length == 0)
                name += ".shx";
            if (File.Exists(name) && (Path.IsPathRooted(name) || database == null || string.IsNullOrEmpty(database.Filename)))
                return Path.GetFullPath(name);
            List<string> folders = new List<string>();
            if (database != null && !string.IsNullOrEmpty(database.Filename) && Path.IsPathRooted(database.Filename))
                folders.Add(Path.GetDirectoryName(database.Filename));
            // Only the drawing's folder and the current folder are searched here, whereas the host
            // also looks through its support file search paths.
            folders.Add(Directory.GetCurrentDirectory());
            string bare = Path.GetFileName(name.Replace('\\', Path.DirectorySeparatorChar));
            foreach (string folder in folders)
            {
                if (!Path.IsPathRooted(name))
                {
                    string relative = Path.Combine(folder, name);
                    if (File.Exists(relative))
                        return Path.GetFullPath(relative);
                }
                string candidate = Path.Combine(folder, bare);
                if (File.Exists(candidate))
                    return Path.GetFullPath(candidate);
            }
            throw new Runtime.Exception(Runtime.ErrorStatus.FileNotFound, "File not found: " + fileName);
        }
    }
}
