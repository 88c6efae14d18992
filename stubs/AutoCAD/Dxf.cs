// Stand-in for AutoCAD's drawing files: reads and writes the ASCII DXF subset that the host opens
// and saves (layers, text styles, blocks and the entities that the plug-in uses). Sections, entities
// and group codes that it does not know are skipped.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Host
{
    /// <summary>
    /// Reads and writes only ASCII group-code pairs, while AutoCAD also reads binary DXF.
    /// </summary>
    internal static class Dxf
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        private class Group
        {
            public int Code; public string Value;
            public double D => double.Parse(Value, Inv);
            public int I => int.Parse(Value, Inv);
        }

        /// <summary>A record: its type (the 0 group) and the groups up to the next 0 group.</summary>
        private class Entry : List<Group>
        {
            public string Get(int code, string def = null) => Find(g => g.Code == code)?.Value ?? def;
            public double D(int code, string def = "0") => double.Parse(Get(code, def), Inv);
            public int I(int code, string def = "0") => int.Parse(Get(code, def), Inv);
        }

        public static Database Read(string path)
        {
            string[] lines = File.ReadAllLines(path, Encoding.UTF8);
            var groups = new List<Group>();
            for (int i = 0; i + 1 < lines.Length; i += 2)
                groups.Add(new Group { Code = int.Parse(lines[i].Trim(), Inv), Value = lines[i + 1].Trim() });
            var records = new List<Entry>();
            foreach (Group g in groups)
            {
                if (g.Code == 0) records.Add(new Entry());
                if (records.Count > 0) records[records.Count - 1].Add(g);
            }

            var db = new Database(true, true);
            var refs = new List<Action>();
            string section = null, clayer = null;
            BlockTableRecord block = null;
            BlockReference insert = null;
            foreach (Entry r in records)
            {
                string type = r[0].Value;
                // Only $CLAYER is taken from the header; every other header variable keeps its
                // default here, unlike AutoCAD, which reads them all.
                if (type == "SECTION") { section = r.Get(2); if (section != "HEADER") continue; }
                if (type == "ENDSEC") { section = null; continue; }
                if (section == "HEADER")
                {
                    int at = r.FindIndex(g => g.Code == 9 && g.Value == "$CLAYER");
                    if (at >= 0 && at + 1 < r.Count) clayer = r[at + 1].Value;
                }
                else if (section == "TABLES" && type == "LAYER")
                {
                    var layer = (LayerTableRecord)Record(db, db.Layers, r.Get(2), r.Get(5), () => new LayerTableRecord());
                    layer.Color = Color.FromColorIndex(ColorMethod.ByAci, (short)r.I(62, "7"));
                    layer.IsFrozen = (r.I(70) & 1) != 0;
                }
                else if (section == "TABLES" && type == "STYLE")
                {
                    var style = (TextStyleTableRecord)Record(db, db.Styles, r.Get(2), r.Get(5), () => new TextStyleTableRecord());
                    style.FileName = r.Get(3, "");
                    style.BigFontFileName = r.Get(4, "");
                }
                else if (section == "BLOCKS" && type == "BLOCK")
                {
                    block = (BlockTableRecord)Record(db, db.Blocks, r.Get(2), null, () => new BlockTableRecord());
                    block.Origin = Point(r, 10);
                }
                else if (section == "BLOCKS" && type == "ENDBLK") block = null;
                else if (type == "SEQEND") insert = null;
                else if (type == "ATTRIB" && insert != null)
                {
                    var a = new AttributeReference { Tag = r.Get(2, "") };
                    Text(db, r, a);
                    a.VerticalMode = (TextVerticalMode)r.I(74);
                    a.LayerId = LayerId(db, r.Get(8, "0"));
                    a.ColorIndex = r.I(62, "256");
                    insert.AttributeCollection.Items.Add(a);
                    a.Owner = insert;
                    insert.AddAttribute(a, r.Get(5));
                }
                else if (section == "BLOCKS" && block != null || section == "ENTITIES")
                {
                    Entity e = Entity(db, r, refs);
                    if (e == null) continue;
                    e.LayerId = LayerId(db, r.Get(8, "0"));
                    e.ColorIndex = r.I(62, "256");
                    BlockTableRecord owner = block ?? (r.Get(67) == "1" ? db.PaperSpace : db.ModelSpace);
                    owner.AppendEntity(e, r.Get(5));
                    insert = e is BlockReference && r.Get(66) == "1" ? (BlockReference)e : null;
                }
            }
            foreach (Action resolve in refs) resolve();
            if (clayer != null && db.Layers.Has(clayer)) db.Clayer = db.Layers[clayer];
            return db;
        }

        private static SymbolTableRecord Record(Database db, SymbolTable table, string name, string handle, Func<SymbolTableRecord> make)
        {
            if (table.Has(name))
            {
                SymbolTableRecord existing = (SymbolTableRecord)table[name].Object;
                if (handle != null && db.FromHandle(handle) == null) db.Add(existing, handle);
                return existing;
            }
            SymbolTableRecord record = make();
            record.Name = name;
            table.Add(record, handle);
            return record;
        }

        private static ObjectId LayerId(Database db, string name) =>
            db.Layers.Has(name) ? db.Layers[name] : db.Layers.Add(new LayerTableRecord { Name = name });

        private static Point3d Point(Entry r, int x) => new Point3d(r.D(x), r.D(x + 10), r.D(x + 20));

        private static ObjectId Style(Database db, string name) => db.Styles[db.Styles.Has(name) ? name : "Standard"];

        /// <summary>
        /// Rotation (50), width factor (41) and oblique angle (51) are not read here, though
        /// AutoCAD keeps them for text and attributes.
        /// </summary>
        private static void Text(Database db, Entry r, DBText t)
        {
            t.Position = Point(r, 10);
            t.Height = r.D(40);
            t.TextString = r.Get(1, "");
            t.TextStyleId = Style(db, r.Get(7, "Standard"));
            t.HorizontalMode = (TextHorizontalMode)r.I(72);
            t.VerticalMode = (TextVerticalMode)r.I(73);
            t.AlignmentPoint = r.Any(g => g.Code == 11) ? Point(r, 11) : t.Position;
        }

        private static Entity Entity(Database db, Entry r, List<Action> refs)
        {
            switch (r[0].Value)
            {
                case "LWPOLYLINE":
                    // Bulges (group 42) and widths are skipped, so arc segments come in as
                    // straight ones, unlike in AutoCAD.
                    var pl = new Polyline { Closed = (r.I(70) & 1) != 0 };
                    for (int i = 0; i < r.Count; i++)
                        if (r[i].Code == 10 && i + 1 < r.Count && r[i + 1].Code == 20)
                            pl.Vertices.Add(new Point2d(r[i].D, r[i + 1].D));
                    return pl;
                case "CIRCLE":
                    return new Circle(Point(r, 10), Vector3d.ZAxis, r.D(40));
                case "TEXT":
                    var text = new DBText();
                    Text(db, r, text);
                    return text;
                case "MTEXT":
                    return new MText
                    {
                        Location = Point(r, 10), TextHeight = r.D(40), Width = r.D(41),
                        Attachment = (AttachmentPoint)r.I(71, "1"),
                        Contents = r.Get(1, "").Replace("\\P", "\n"),
                        TextStyleId = Style(db, r.Get(7, "Standard"))
                    };
                case "INSERT":
                    var br = new BlockReference(Point(r, 10), db.Blocks[r.Get(2, "")])
                    {
                        Rotation = r.D(50) * Math.PI / 180,
                        ScaleX = r.D(41, "1"), ScaleY = r.D(42, "1"),
                        ScaleZ = r.D(43, "1")
                    };
                    return br;
                case "HATCH":
                    return Hatch(r);
                case "VIEWPORT":
                    int flags = r.I(90);
                    var vp = new Viewport
                    {
                        CenterPoint = Point(r, 10), Width = r.D(40), Height = r.D(41),
                        ViewCenter = new Point2d(r.D(12), r.D(22)), ViewHeight = r.D(45),
                        Locked = (flags & 0x4000) != 0, NonRectClipOn = (flags & 0x10000) != 0, On = (flags & 0x20000) == 0
                    };
                    string clip = r.Get(340);
                    var frozen = r.Where(g => g.Code == 341).Select(g => g.Value).ToList();
                    refs.Add(() =>
                    {
                        if (clip != null && db.FromHandle(clip) != null) vp.NonRectClipEntityId = db.FromHandle(clip).ObjectId;
                        vp.FrozenLayers.AddRange(frozen.Select(db.FromHandle).Where(o => o != null).Select(o => o.ObjectId));
                    });
                    return vp;
            }
            return null;
        }

        /// <summary>
        /// Every edge is read as a line from groups 10/20 and 11/21 whatever its type in group 72,
        /// while AutoCAD also reads arc, ellipse and spline edges and polyline boundaries.
        /// </summary>
        private static Hatch Hatch(Entry r)
        {
            var hatch = new Hatch { PatternName = r.Get(2, "SOLID") };
            int at = r.FindIndex(g => g.Code == 91);
            if (at < 0) return hatch;
            int loops = r[at].I;
            at++;
            for (int l = 0; l < loops; l++)
            {
                while (r[at].Code != 93) at++;
                int edges = r[at++].I;
                var loop = new HatchLoop();
                for (int e = 0; e < edges; e++)
                {
                    while (r[at].Code != 72) at++;
                    double V(int code) { while (r[at].Code != code) at++; return r[at++].D; }
                    double x1 = V(10), y1 = V(20), x2 = V(11), y2 = V(21);
                    loop.Curves.Add(new LineSegment2d(new Point2d(x1, y1), new Point2d(x2, y2)));
                }
                hatch.AppendLoop(loop);
            }
            return hatch;
        }

        /// <summary>
        /// Writes no subclass markers, no CLASSES or OBJECTS sections and no $ACADVER, all of which
        /// AutoCAD puts into the DXF files it saves.
        /// </summary>
        public static void Write(Database db, string path)
        {
            var w = new StringBuilder();
            void G(int code, object value) => w.Append(code).Append('\n')
                .Append(value is double d ? d.ToString("R", Inv) : Convert.ToString(value, Inv)).Append('\n');
            void P(int code, Point3d p) { G(code, p.X); G(code + 10, p.Y); G(code + 20, p.Z); }
            string Handle(ObjectId id) => id.Object.Handle;

            G(0, "SECTION"); G(2, "HEADER"); G(9, "$CLAYER"); G(8, ((LayerTableRecord)db.Clayer.Object).Name); G(0, "ENDSEC");
            G(0, "SECTION"); G(2, "TABLES");
            G(0, "TABLE"); G(2, "LAYER");
            foreach (LayerTableRecord l in db.Layers.Records)
            {
                G(0, "LAYER"); G(5, l.Handle); G(2, l.Name); G(70, l.IsFrozen ? 1 : 0); G(62, l.Color.ColorIndex);
            }
            G(0, "ENDTAB");
            G(0, "TABLE"); G(2, "STYLE");
            foreach (TextStyleTableRecord s in db.Styles.Records)
            {
                G(0, "STYLE"); G(5, s.Handle); G(2, s.Name); G(3, s.FileName); G(4, s.BigFontFileName);
            }
            G(0, "ENDTAB"); G(0, "ENDSEC");

            void Text(DBText t)
            {
                P(10, t.Position); G(40, t.Height); G(1, t.TextString); G(7, ((SymbolTableRecord)t.TextStyleId.Object).Name);
                // Rotation is not written here; AutoCAD writes it as group 50.
                G(72, (int)t.HorizontalMode); G(73, (int)t.VerticalMode); P(11, t.AlignmentPoint);
            }
            void Entity(Entity e, bool paper)
            {
                string type = e is AttributeReference ? "ATTRIB" : e is DBText ? "TEXT" : e is Polyline ? "LWPOLYLINE"
                    : e is BlockReference ? "INSERT" : e.GetType().Name.ToUpperInvariant();
                G(0, type); G(5, e.Handle);
                if (paper) G(67, 1);
                G(8, e.Layer);
                if (e.ColorIndex != 256) G(62, e.ColorIndex);
                switch (e)
                {
                    case Polyline pl:
                        G(90, pl.Vertices.Count); G(70, pl.Closed ? 1 : 0);
                        foreach (Point2d v in pl.Vertices) { G(10, v.X); G(20, v.Y); }
                        break;
                    case Circle c:
                        P(10, c.Center); G(40, c.Radius);
                        break;
                    case AttributeReference a:
                        Text(a); G(2, a.Tag); G(74, (int)a.VerticalMode);
                        break;
                    case DBText t:
                        Text(t);
                        break;
                    case MText m:
                        P(10, m.Location); G(40, m.TextHeight); G(41, m.Width); G(71, (int)m.Attachment);
                        G(1, m.Contents.Replace("\r\n", "\n").Replace("\n", "\\P")); G(7, ((SymbolTableRecord)m.TextStyleId.Object).Name);
                        break;
                    case BlockReference br:
                        G(2, ((BlockTableRecord)br.BlockTableRecord.Object).Name); P(10, br.Position);
                        G(41, br.ScaleX); G(42, br.ScaleY); G(43, br.ScaleZ); G(50, br.Rotation * 180 / Math.PI);
                        if (br.AttributeCollection.Items.Count > 0)
                        {
                            G(66, 1);
                            foreach (AttributeReference a in br.AttributeCollection.Items) Entity(a, paper);
                            G(0, "SEQEND");
                        }
                        break;
                    case Hatch h:
                        P(10, Point3d.Origin); G(2, h.PatternName); G(70, h.PatternName == "SOLID" ? 1 : 0); G(71, 0);
                        G(91, h.Loops.Count);
                        foreach (HatchLoop loop in h.Loops)
                        {
                            G(92, 1); G(93, loop.Curves.Count);
                            foreach (Curve2d c in loop.Curves)
                            {
                                G(72, 1); G(10, c.StartPoint.X); G(20, c.StartPoint.Y); G(11, c.EndPoint.X); G(21, c.EndPoint.Y);
                            }
                            G(97, 0);
                        }
                        G(75, 0); G(76, 1); G(98, 0);
                        break;
                    case Viewport vp:
                        P(10, vp.CenterPoint); G(40, vp.Width); G(41, vp.Height);
                        G(12, vp.ViewCenter.X); G(22, vp.ViewCenter.Y); G(45, vp.ViewHeight);
                        G(90, (vp.Locked ? 0x4000 : 0) | (vp.NonRectClipOn ? 0x10000 : 0) | (vp.On ? 0 : 0x20000));
                        if (!vp.NonRectClipEntityId.IsNull) G(340, Handle(vp.NonRectClipEntityId));
                        foreach (ObjectId id in vp.FrozenLayers) G(341, Handle(id));
                        break;
                }
            }

            G(0, "SECTION"); G(2, "BLOCKS");
            foreach (BlockTableRecord b in db.Blocks.Records.Cast<BlockTableRecord>().Where(b => !b.Name.StartsWith("*")))
            {
                G(0, "BLOCK"); G(2, b.Name); G(70, 0); P(10, b.Origin); G(3, b.Name);
                foreach (Entity e in b.Entities) Entity(e, false);
                G(0, "ENDBLK");
            }
            G(0, "ENDSEC");
            G(0, "SECTION"); G(2, "ENTITIES");
            foreach (Entity e in db.ModelSpace.Entities) Entity(e, false);
            foreach (Entity e in db.PaperSpace.Entities) Entity(e, true);
            G(0, "ENDSEC"); G(0, "EOF");
            File.WriteAllText(path, w.ToString(), new UTF8Encoding(false));
        }
    }
}
