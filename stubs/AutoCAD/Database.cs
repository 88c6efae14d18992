// Stand-in for AutoCAD's drawing database (Autodesk.AutoCAD.DatabaseServices, .Colors and
// .GraphicsInterface): objects with handles, symbol tables, transactions that hand out the live
// objects, and the entities that the plug-in reads and makes. Only the members that it calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract class Drawable { }
}

namespace Autodesk.AutoCAD.Colors
{
    public enum ColorMethod { ByLayer = 192, ByBlock = 193, ByColor = 194, ByAci = 195 }

    /// <summary>An ACI colour: 256 ByLayer, 0 ByBlock, 1-255 an index.</summary>
    public sealed class Color
    {
        private Color(short index) { ColorIndex = index; }
        public short ColorIndex { get; }
        public static Color FromColorIndex(ColorMethod method, short index) =>
            new Color(method == ColorMethod.ByLayer ? (short)256 : method == ColorMethod.ByBlock ? (short)0 : index);
        public static bool operator ==(Color a, Color b) => a?.ColorIndex == b?.ColorIndex;
        public static bool operator !=(Color a, Color b) => !(a == b);
        public override bool Equals(object o) => o is Color c && c == this;
        public override int GetHashCode() => ColorIndex;
        public override string ToString() => ColorIndex == 256 ? "BYLAYER" : ColorIndex == 0 ? "BYBLOCK" : ColorIndex.ToString();
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum OpenMode { ForRead, ForWrite, ForNotify }

    /// <summary>Stands for one object of a database; Null stands for none.</summary>
    public struct ObjectId
    {
        internal readonly DBObject Object;
        internal ObjectId(DBObject obj) { Object = obj; }
        public static ObjectId Null => default(ObjectId);
        /// <summary>
        /// Always false in this stub, while AutoCAD reports whether the object has been erased.
        /// </summary>
        public bool IsErased => false;
        public bool IsNull => Object == null;
        /// <summary>
        /// The open mode is ignored here and no transaction is needed, whereas AutoCAD opens the
        /// object through the top transaction and throws when none is active.
        /// </summary>
        public DBObject GetObject(OpenMode mode) => Object ?? throw new InvalidOperationException("eNullObjectId");
        public static bool operator ==(ObjectId a, ObjectId b) => a.Object == b.Object;
        public static bool operator !=(ObjectId a, ObjectId b) => a.Object != b.Object;
        public override bool Equals(object o) => o is ObjectId id && id == this;
        public override int GetHashCode() => Object?.GetHashCode() ?? 0;
        public override string ToString() => "(" + (Object?.Handle ?? "0") + ")";
    }

    public abstract class DBObject : GraphicsInterface.Drawable
    {
        internal Database Database;
        internal string Handle;
        internal DBObject Owner;
        public ObjectId ObjectId => Database == null ? ObjectId.Null : new ObjectId(this);
        public ObjectId Id => ObjectId;
        /// <summary>
        /// Does nothing in this stub; in AutoCAD it changes an object opened for read to opened for
        /// write.
        /// </summary>
        public void UpgradeOpen() { }
    }

    public class Database
    {
        private readonly Dictionary<string, DBObject> byHandle = new Dictionary<string, DBObject>(StringComparer.OrdinalIgnoreCase);
        private long nextHandle = 1;
        internal readonly BlockTable Blocks = new BlockTable();
        internal readonly LayerTable Layers = new LayerTable();
        internal readonly TextStyleTable Styles = new TextStyleTable();

        /// <summary>
        /// Both arguments are ignored and the default tables and records are always built, while
        /// AutoCAD gives an empty database when buildDefaultDrawing is false.
        /// </summary>
        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            Add(Blocks, null); Add(Layers, null); Add(Styles, null);
            var zero = new LayerTableRecord { Name = "0", Color = Color.FromColorIndex(ColorMethod.ByAci, 7) };
            Clayer = Layers.Add(zero);
            Styles.Add(new TextStyleTableRecord { Name = "Standard", FileName = "txt" });
            Blocks.Add(new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
            Blocks.Add(new BlockTableRecord { Name = BlockTableRecord.PaperSpace });
        }

        public ObjectId BlockTableId => Blocks.ObjectId;
        public ObjectId LayerTableId => Layers.ObjectId;
        public ObjectId TextStyleTableId => Styles.ObjectId;
        /// <summary>
        /// Always the model space record here, while AutoCAD gives the current layout's block when
        /// paper space is active.
        /// </summary>
        public ObjectId CurrentSpaceId => Blocks[BlockTableRecord.ModelSpace];
        public ObjectId Clayer { get; set; }
        public TransactionManager TransactionManager { get; } = new TransactionManager();
        internal BlockTableRecord ModelSpace => (BlockTableRecord)CurrentSpaceId.Object;
        internal BlockTableRecord PaperSpace => (BlockTableRecord)Blocks[BlockTableRecord.PaperSpace].Object;

        /// <summary>Gives the object the wanted handle where it is free, else the next free one.</summary>
        internal void Add(DBObject obj, string wanted)
        {
            if (wanted == null || byHandle.ContainsKey(wanted))
            {
                while (byHandle.ContainsKey(nextHandle.ToString("X"))) nextHandle++;
                wanted = nextHandle.ToString("X");
            }
            if (obj.Handle != null) byHandle.Remove(obj.Handle);
            obj.Database = this;
            obj.Handle = wanted;
            byHandle[wanted] = obj;
        }

        internal DBObject FromHandle(string handle) =>
            handle != null && byHandle.TryGetValue(handle, out DBObject obj) ? obj : null;
    }

    /// <summary>Counts the database's transactions that are started and not yet ended.</summary>
    public class TransactionManager
    {
        public int NumberOfActiveTransactions { get; internal set; }
        public Transaction StartTransaction() => new Transaction(this);
    }

    /// <summary>
    /// Hands out the live objects: changes apply at once and nothing is rolled back. Commit or
    /// Dispose ends it; an ended transaction opens no more objects.
    /// </summary>
    public class Transaction : IDisposable
    {
        private TransactionManager manager;
        internal Transaction(TransactionManager manager) { this.manager = manager; manager.NumberOfActiveTransactions++; }
        /// <summary>
        /// The open mode is ignored, so an object got ForRead can still be changed, unlike AutoCAD,
        /// which throws when an object opened for read is modified.
        /// </summary>
        public DBObject GetObject(ObjectId id, OpenMode mode) =>
            manager != null ? id.GetObject(mode) : throw new InvalidOperationException("eNoActiveTransactions");
        /// <summary>
        /// Empty in this stub; AutoCAD adds the new object to the transaction so that an abort or a
        /// Dispose without Commit undoes it.
        /// </summary>
        public void AddNewlyCreatedDBObject(DBObject obj, bool add) { }
        public void Commit() => Dispose();
        public void Dispose()
        {
            if (manager != null) manager.NumberOfActiveTransactions--;
            manager = null;
        }
    }

    public abstract class SymbolTableRecord : DBObject
    {
        public string Name { get; set; }
    }

    public class SymbolTableEnumerator : IEnumerator<ObjectId>
    {
        private readonly IEnumerator<ObjectId> inner;
        internal SymbolTableEnumerator(IEnumerable<ObjectId> ids) { inner = ids.GetEnumerator(); }
        public ObjectId Current => inner.Current;
        object IEnumerator.Current => Current;
        public bool MoveNext() => inner.MoveNext();
        public void Reset() => inner.Reset();
        public void Dispose() => inner.Dispose();
    }

    public abstract class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        internal readonly List<SymbolTableRecord> Records = new List<SymbolTableRecord>();
        /// <summary>
        /// Names match case-sensitively here and in the indexer, unlike AutoCAD, where symbol table
        /// names are compared without regard to case.
        /// </summary>
        public bool Has(string name) => Records.Any(r => r.Name == name);
        public ObjectId this[string name] =>
            Records.FirstOrDefault(r => r.Name == name)?.ObjectId ?? throw new KeyNotFoundException(name);
        public ObjectId Add(SymbolTableRecord record) => Add(record, null);
        internal ObjectId Add(SymbolTableRecord record, string handle)
        {
            Database.Add(record, handle);
            record.Owner = this;
            Records.Add(record);
            return record.ObjectId;
        }
        public SymbolTableEnumerator GetEnumerator() => new SymbolTableEnumerator(Records.Select(r => r.ObjectId).ToList());
        IEnumerator<ObjectId> IEnumerable<ObjectId>.GetEnumerator() => GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BlockTable : SymbolTable { }
    public class LayerTable : SymbolTable { }
    public class TextStyleTable : SymbolTable { }

    public class LayerTableRecord : SymbolTableRecord
    {
        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByAci, 7);
        public bool IsFrozen { get; set; }
    }

    public class TextStyleTableRecord : SymbolTableRecord
    {
        public string FileName { get; set; } = "";
        public string BigFontFileName { get; set; } = "";
        public double TextSize { get; set; }
        public double XScale { get; set; } = 1;
    }

    public class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>
    {
        public const string ModelSpace = "*Model_Space";
        public const string PaperSpace = "*Paper_Space";
        internal readonly List<Entity> Entities = new List<Entity>();
        internal Point3d Origin;

        public ObjectId AppendEntity(Entity entity) => AppendEntity(entity, null);
        internal ObjectId AppendEntity(Entity entity, string handle)
        {
            Database.Add(entity, handle);
            entity.Owner = this;
            if (entity.LayerId.IsNull) entity.LayerId = Database.Clayer;
            entity.Added();
            Entities.Add(entity);
            return entity.ObjectId;
        }
        public IEnumerator<ObjectId> GetEnumerator() => Entities.Select(e => e.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract class Entity : DBObject
    {
        public ObjectId LayerId { get; internal set; }
        public string Layer => ((LayerTableRecord)LayerId.Object)?.Name;
        public int ColorIndex { get; set; } = 256;
        public Color Color
        {
            get => Color.FromColorIndex(ColorMethod.ByAci, (short)ColorIndex);
            set => ColorIndex = value.ColorIndex;
        }
        public string BlockName => ((BlockTableRecord)Owner)?.Name;
        public void SetLayerId(ObjectId id, bool doSubents) =>
            LayerId = id.IsNull ? throw new InvalidOperationException("eNullObjectId") : id;
        public Extents3d GeometricExtents
        {
            get
            {
                var pts = Points().ToList();
                return new Extents3d(new Point3d(pts.Min(p => p.X), pts.Min(p => p.Y), pts.Min(p => p.Z)),
                                     new Point3d(pts.Max(p => p.X), pts.Max(p => p.Y), pts.Max(p => p.Z)));
            }
        }
        public abstract void TransformBy(Matrix3d m);
        internal abstract IEnumerable<Point3d> Points();
        /// <summary>Called once the entity is in a database, for what it owns.</summary>
        internal virtual void Added() { }

        internal static ObjectId CheckStyle(ObjectId id) =>
            id.IsNull ? throw new InvalidOperationException("eNullObjectId") : id;
        internal ObjectId DefaultStyle() => Database.Styles["Standard"];
    }

    public class Polyline : Entity
    {
        internal List<Point2d> Vertices = new List<Point2d>();
        public bool Closed { get; set; }
        /// <summary>
        /// Bulge and widths are dropped here, so every segment stays straight; AutoCAD stores them
        /// for each vertex.
        /// </summary>
        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth) => Vertices.Insert(index, pt);
        public int NumberOfVertices => Vertices.Count;
        public Point2d GetPoint2dAt(int index) => Vertices[index];
        /// <summary>The shoelace formula over the vertices, taken as closed.</summary>
        public double Area
        {
            get
            {
                double sum = 0;
                for (int i = 0; i < Vertices.Count; i++)
                {
                    Point2d a = Vertices[i], b = Vertices[(i + 1) % Vertices.Count];
                    sum += a.X * b.Y - b.X * a.Y;
                }
                return Math.Abs(sum) / 2;
            }
        }
        public object Clone()
        {
            var copy = (Polyline)MemberwiseClone();
            copy.Vertices = new List<Point2d>(Vertices);
            copy.Database = null; copy.Handle = null; copy.Owner = null;
            return copy;
        }
        public override void TransformBy(Matrix3d m) => Vertices = Vertices.Select(m.Apply).ToList();
        internal override IEnumerable<Point3d> Points() => Vertices.Select(v => new Point3d(v.X, v.Y, 0));
    }

    public class Circle : Entity
    {
        /// <summary>
        /// The normal is ignored in this stub; AutoCAD keeps it as the plane of the circle.
        /// </summary>
        public Circle(Point3d center, Vector3d normal, double radius) { Center = center; Radius = radius; }
        public Point3d Center { get; set; }
        public double Radius { get; set; }
        public override void TransformBy(Matrix3d m)
        {
            Point3d edge = Center.Add(new Vector3d(Radius, 0, 0)).TransformBy(m);
            Center = Center.TransformBy(m);
            Vector3d r = edge - Center;
            Radius = Math.Sqrt(r.X * r.X + r.Y * r.Y + r.Z * r.Z);
        }
        internal override IEnumerable<Point3d> Points() => new[]
        {
            Center.Add(new Vector3d(-Radius, -Radius, 0)), Center.Add(new Vector3d(Radius, Radius, 0))
        };
    }

    public enum TextHorizontalMode { TextLeft = 0, TextCenter = 1, TextRight = 2, TextAlign = 3, TextMid = 4, TextFit = 5 }
    public enum TextVerticalMode { TextBase = 0, TextBottom = 1, TextVerticalMid = 2, TextTop = 3 }

    public class DBText : Entity
    {
        private ObjectId style;
        public string TextString { get; set; } = "";
        public Point3d Position { get; set; }
        public Point3d AlignmentPoint { get; set; }
        public double Height { get; set; }
        public TextHorizontalMode HorizontalMode { get; set; }
        public TextVerticalMode VerticalMode { get; set; }
        public ObjectId TextStyleId { get => style; set => style = CheckStyle(value); }
        internal override void Added() { if (style.IsNull) style = DefaultStyle(); }
        /// <summary>
        /// Only the two points move here; AutoCAD also scales the height and turns the rotation
        /// with the matrix.
        /// </summary>
        public override void TransformBy(Matrix3d m)
        {
            Position = Position.TransformBy(m);
            AlignmentPoint = AlignmentPoint.TransformBy(m);
        }
        /// <summary>
        /// Extents here are the position point alone, while AutoCAD's GeometricExtents spans the
        /// whole text box.
        /// </summary>
        internal override IEnumerable<Point3d> Points() => new[] { Position };
    }

    public class AttributeReference : DBText
    {
        public string Tag { get; set; } = "";
    }

    public enum AttachmentPoint
    {
        TopLeft = 1, TopCenter = 2, TopRight = 3, MiddleLeft = 4, MiddleCenter = 5, MiddleRight = 6,
        BottomLeft = 7, BottomCenter = 8, BottomRight = 9
    }

    public class MText : Entity
    {
        private ObjectId style;
        public string Contents { get; set; } = "";
        public Point3d Location { get; set; }
        public double TextHeight { get; set; }
        public double Width { get; set; }
        public AttachmentPoint Attachment { get; set; } = AttachmentPoint.TopLeft;
        public ObjectId TextStyleId { get => style; set => style = CheckStyle(value); }
        internal override void Added() { if (style.IsNull) style = DefaultStyle(); }
        /// <summary>
        /// Only the location moves here, unlike AutoCAD, which also scales the text height and
        /// width.
        /// </summary>
        public override void TransformBy(Matrix3d m) => Location = Location.TransformBy(m);
        internal override IEnumerable<Point3d> Points() => new[] { Location };
    }

    public class Curve2dCollection : List<Curve2d> { }

    public class HatchLoop
    {
        public Curve2dCollection Curves { get; } = new Curve2dCollection();
    }

    public class Hatch : Entity
    {
        internal readonly List<HatchLoop> Loops = new List<HatchLoop>();
        internal string PatternName = "SOLID";
        public int NumberOfLoops => Loops.Count;
        public HatchLoop GetLoopAt(int index) =>
            index < Loops.Count ? Loops[index] : throw new ArgumentOutOfRangeException(nameof(index), "eInvalidIndex");
        public void AppendLoop(HatchLoop loop) => Loops.Add(loop);
        public override void TransformBy(Matrix3d m)
        {
            foreach (Curve2d c in Loops.SelectMany(l => l.Curves)) c.TransformBy(m);
        }
        internal override IEnumerable<Point3d> Points() =>
            Loops.SelectMany(l => l.Curves).Select(c => new Point3d(c.StartPoint.X, c.StartPoint.Y, 0));
    }

    public class AttributeCollection : IEnumerable<ObjectId>
    {
        internal readonly List<AttributeReference> Items = new List<AttributeReference>();
        internal BlockReference Owner;
        public ObjectId AppendAttribute(AttributeReference attribute)
        {
            Items.Add(attribute);
            attribute.Owner = Owner;
            if (Owner.Database != null) Owner.AddAttribute(attribute, null);
            return attribute.ObjectId;
        }
        public IEnumerator<ObjectId> GetEnumerator() => Items.Select(a => a.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BlockReference : Entity
    {
        internal double ScaleX = 1, ScaleY = 1, ScaleZ = 1;
        public BlockReference(Point3d position, ObjectId blockTableRecord)
        {
            Position = position;
            BlockTableRecord = blockTableRecord;
            AttributeCollection = new AttributeCollection { Owner = this };
        }
        public Point3d Position { get; set; }
        public ObjectId BlockTableRecord { get; }
        public double Rotation { get; set; }
        public AttributeCollection AttributeCollection { get; }
        public Matrix3d BlockTransform
        {
            get
            {
                Point3d origin = ((BlockTableRecord)BlockTableRecord.Object).Origin;
                return Matrix3d.Insert(Position, Rotation, ScaleX, ScaleY, ScaleZ) * Matrix3d.Displacement(Point3d.Origin - origin);
            }
        }
        internal override void Added()
        {
            foreach (AttributeReference a in AttributeCollection.Items) AddAttribute(a, null);
        }
        internal void AddAttribute(AttributeReference a, string handle)
        {
            Database.Add(a, handle);
            if (a.LayerId.IsNull) a.LayerId = LayerId;
            a.Added();
        }
        /// <summary>
        /// Scale and rotation of the reference stay unchanged here, while AutoCAD folds the matrix
        /// into them.
        /// </summary>
        public override void TransformBy(Matrix3d m)
        {
            Position = Position.TransformBy(m);
            foreach (AttributeReference a in AttributeCollection.Items) a.TransformBy(m);
        }
        internal override IEnumerable<Point3d> Points() => new[] { Position };
    }

    public class Viewport : Entity
    {
        internal readonly List<ObjectId> FrozenLayers = new List<ObjectId>();
        public Point3d CenterPoint { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public Point2d ViewCenter { get; set; }
        public double ViewHeight { get; set; }
        public ObjectId NonRectClipEntityId { get; set; }
        public bool NonRectClipOn { get; set; }
        public bool Locked { get; set; }
        public bool On { get; set; }
        public void FreezeLayersInViewport(IEnumerator layerIds)
        {
            while (layerIds.MoveNext())
                if (!FrozenLayers.Contains((ObjectId)layerIds.Current)) FrozenLayers.Add((ObjectId)layerIds.Current);
        }
        public ObjectId[] GetFrozenLayers() => FrozenLayers.ToArray();
        /// <summary>
        /// Only the centre moves in this stub; AutoCAD also scales the width and height.
        /// </summary>
        public override void TransformBy(Matrix3d m) => CenterPoint = CenterPoint.TransformBy(m);
        internal override IEnumerable<Point3d> Points() => new[]
        {
            CenterPoint.Add(new Vector3d(-Width / 2, -Height / 2, 0)), CenterPoint.Add(new Vector3d(Width / 2, Height / 2, 0))
        };
    }
}
