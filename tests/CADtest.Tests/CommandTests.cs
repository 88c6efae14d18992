/*
 * Tests the plug-in's commands end to end: each test builds a drawing, passes the answers its
 * prompts read, one per line with ^C as a cancel, runs the command through Run, and then checks
 * entities, layers, text and console output. Pick(entity) gives the answer that selects that
 * entity. Many tests first run a command on input it must reject, check that nothing changed, and
 * then run it on valid input.
 */
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Xunit;
using static CADtest.Tests.Drawing;

namespace CADtest.Tests
{
    /// <summary>Each command of CommandClass, run as the host runs it, on a drawing made for it.</summary>
    public class CommandTests
    {
        /// <summary>
        /// Single throws if the tag is missing or appears twice, so the test fails instead of
        /// reading the wrong attribute.
        /// </summary>
        private static string Text(AttributeReference[] atts, string tag) => atts.Single(a => a.Tag == tag).TextString;

        /// <summary>
        /// Inserts the 图签 block at the origin with two attributes, the name "旧" and the number
        /// "M-01", so a test can check that a command changes one and leaves the other.
        /// </summary>
        private static (BlockReference, AttributeReference[]) TitleBlock(Drawing d)
        {
            var br = d.Add(new BlockReference(Point3d.Origin, d.Block("图签").ObjectId));
            var atts = new[] { new AttributeReference { Tag = "图纸名称", TextString = "旧" }, new AttributeReference { Tag = "图号", TextString = "M-01" } };
            foreach (var a in atts) br.AttributeCollection.AppendAttribute(a);
            return (br, atts);
        }

        [Fact]
        public void ZP_DrawsTheNaturalExhaustNoteInItsFrame()
        {
            var d = new Drawing();
            d.Layer("M-注释-防烟分区注释");
            // The answers are the insertion point, then 3.5, 600 and 40 for three numeric prompts.
            d.Run("2500,2500\n3.5\n600\n40\n", c => c.ZP());

            var note = d.All<MText>().Single();
            Assert.Contains("最小清晰高度:1.95米", note.Contents);
            Assert.Contains("大于12m2", note.Contents);
            Assert.Equal((4000.0, 300.0, AttachmentPoint.MiddleCenter), (note.Width, note.TextHeight, note.Attachment));
            Assert.Equal(new Point3d(2500, 2500, 0), note.Location);
            Assert.Equal("HJ-gbxwxt", ((TextStyleTableRecord)note.TextStyleId.GetObject(OpenMode.ForRead)).Name);
            // The frame is 3600 by 5400, centred on the insertion point (x from 2500 - 1800 to
            // 2500 + 1800, y from 2500 - 2700 to 2500 + 2700), so it is narrower than the
            // 4000-wide note.
            var frame = d.All<Polyline>().Single();
            Assert.True(frame.Closed);
            Assert.Equal(new Point3d(700, -200, 0), frame.GeometricExtents.MinPoint);
            Assert.Equal(new Point3d(4300, 5200, 0), frame.GeometricExtents.MaxPoint);
            Assert.All(new Entity[] { note, frame }, e => Assert.Equal("M-注释-防烟分区注释", e.Layer));
        }

        [Fact]
        public void ZP_DrawsNothingWhenAPromptIsCancelledOrThePointIsTheOrigin()
        {
            var d = new Drawing();
            d.Layer("M-注释-防烟分区注释");
            // None of these three runs may add an entity: a cancel at the first prompt, a point at
            // the origin, and a cancel at the second prompt.
            d.Run("^C\n", c => c.ZP());
            d.Run("0,0\n3\n600\n40\n", c => c.ZP());
            d.Run("2500,2500\n^C\n600\n40\n", c => c.ZP());
            Assert.Empty(d.All<Entity>());
            Assert.Contains("用户取消了输入", d.Output.ToString());
        }

        [Fact]
        public void JP_DrawsTheMechanicalExhaustNoteAndTheQZText()
        {
            var d = new Drawing();
            d.Layer("M-注释-防烟分区注释");
            d.Layer("M-辅助-计算参数块");
            // The same three numbers as ZP, then 2500, 3 and 0.5 for three more prompts; the QZ
            // text repeats the first two.
            d.Run("10000,10000\n3.5\n600\n40\n2500\n3\n0.5\n", c => c.JP());

            var note = d.All<MText>().Single();
            Assert.Equal(5000, note.Width);
            Assert.Contains("排烟量:36000m3/h", note.Contents);
            Assert.Contains("排烟口最大排烟量:2200.69m3/h", note.Contents);
            Assert.Contains("排烟口中心安装高度:≥3.5m", note.Contents);
            var frame = d.All<Polyline>().Single();
            // The frame is 4500 by 5400, centred on (10000,10000); the QZ text sits 250 inside its
            // left edge and 200 below its bottom edge.
            Assert.Equal(new Point3d(7750, 7300, 0), frame.GeometricExtents.MinPoint);
            Assert.Equal(new Point3d(12250, 12700, 0), frame.GeometricExtents.MaxPoint);
            var qz = d.All<DBText>().Single();
            Assert.Equal("Q=2500，Z=3", qz.TextString);
            Assert.Equal(new Point3d(8000, 7100, 0), qz.Position);
            Assert.Equal("M-辅助-计算参数块", qz.Layer);
        }

        [Fact]
        public void Lay8_GraysReferenceLayersAndBlackensWallsDoorsAndAxisNumbers()
        {
            var d = new Drawing();
            string[] names = { "A-墙体", "A-门窗", "A-门窗编号", "A-家具", "S-柱", "G-轴网-标注", "G-轴网-轴号", "M-送风-风管" };
            foreach (string n in names) d.Layer(n, 2);
            d.Run("", c => c.Lay8());
            // Walls and doors get 7; door numbers, furniture, columns and axis dimensions get 8;
            // axis numbers get 7; the supply-duct layer keeps 2.
            Assert.Equal(new short[] { 7, 7, 8, 8, 8, 8, 7, 2 }, names.Select(n => d.Layer(n).Color.ColorIndex));
        }

        [Fact]
        public void A1_NotesAreaFreshAirAndLoadOfAPickedPolyline()
        {
            var d = new Drawing();
            d.Layer("M-注释-计算");
            // Read as millimetres, 5000 × 5000 is 25 m2, and at the noted 300 W/m2 that is 7500 W,
            // which the note shows as 7.5 kW.
            var room = d.Add(Rectangle(0, 0, 5000, 5000));
            var text = d.Add(new DBText { TextString = "x" });
            // Picking text instead of a polyline must print the warning and add no note.
            d.Run(Pick(text) + "\n", c => c.A1());
            Assert.Contains("请选择一个多段线!", d.Output.ToString());
            Assert.Empty(d.All<MText>());

            d.Run(Pick(room) + "\n100,100\n", c => c.A1());
            var note = d.All<MText>().Single();
            Assert.Equal("面积:25m2\n新风量:100m3/h\n负荷:7.5kW\n冷负荷指标:300W/m2", note.Contents);
            Assert.Equal("M-注释-计算", note.Layer);
            Assert.Equal(new Point3d(100, 100, 0), note.Location);
        }

        [Fact]
        public void T5_MovesEntitiesOffTheOldLayersAndRestylesTheirText()
        {
            var d = new Drawing();
            foreach (string n in new[] { "M-送风-风管", "M-空调-设备标注", "M-空调冷水-管道-回" }) d.Layer(n);
            var duct = d.Add(Rectangle(0, 0, 10, 10), "DUCT-加压送风管");
            var label = d.Add(new DBText { TextString = "送风" }, "DUCT-加压送风标注");
            var note = d.Add(new MText { Contents = "回水" }, "VPIPE-空冷回水");
            var other = d.Add(new DBText { TextString = "家具" }, "建筑-家具");
            d.Run("", c => c.T5());
            new Drawing().Run("", c => c.T5());

            Assert.Equal(new[] { "M-送风-风管", "M-空调-设备标注", "M-空调冷水-管道-回", "建筑-家具" },
                         new Entity[] { duct, label, note, other }.Select(e => e.Layer));
            // The style is found by name, so T5 must assign HJ-gbxwxt to the text it moved, but
            // not to text on a layer it does not map.
            var style = ((TextStyleTable)d.Db.TextStyleTableId.GetObject(OpenMode.ForRead))["HJ-gbxwxt"];
            Assert.Equal(style, label.TextStyleId);
            Assert.Equal(style, note.TextStyleId);
            Assert.NotEqual(style, other.TextStyleId);
        }

        [Fact]
        public void T3_SetsPolylinesAndBlockContentsByLayerAndGraysTheBlocksOtherLayers()
        {
            var d = new Drawing();
            LayerTableRecord furniture = d.Layer("建筑-家具", 1), duct = d.Layer("M-送风-风管", 4), beam = d.Layer("结构-梁", 5);
            var pl = d.Add(Rectangle(0, 0, 10, 10), "建筑-家具");
            pl.ColorIndex = 1;
            d.Run(Pick(pl) + "\n", c => c.Test3());
            // 256 is the ByLayer colour index. The output lists the layer and then the owning
            // block, model space.
            Assert.Equal(256, pl.ColorIndex);
            Assert.Contains("\n建筑-家具\n*Model_Space", d.Output.ToString());

            // Two levels of nesting: outer holds a furniture outline, a duct circle and a
            // reference to inner, which holds a beam circle.
            var nested = On(new Circle(Point3d.Origin, Vector3d.ZAxis, 5) { ColorIndex = 3 }, beam);
            var inner = d.Block("inner", nested);
            var outline = On(Rectangle(0, 0, 5, 5), furniture);
            outline.ColorIndex = 2;
            var grille = On(new Circle(Point3d.Origin, Vector3d.ZAxis, 1) { ColorIndex = 1 }, duct);
            var outer = d.Block("outer", outline, grille, new BlockReference(Point3d.Origin, inner.ObjectId));
            var br = d.Add(new BlockReference(Point3d.Origin, outer.ObjectId) { ColorIndex = 5 });
            d.Run(Pick(br) + "\n", c => c.Test3());

            Assert.All(new Entity[] { br, outline, grille, nested }, e => Assert.Equal(256, e.ColorIndex));
            // Every level becomes ByLayer; the furniture and beam layers turn grey (8), while the
            // duct layer keeps 4.
            Assert.Equal(new short[] { 8, 4, 8 }, new[] { furniture, duct, beam }.Select(l => l.Color.ColorIndex));
        }

        [Fact]
        public void T4_MovesTheMLayerContentsOfABlockUp()
        {
            var d = new Drawing();
            LayerTableRecord equipment = d.Layer("M-空调-设备"), furniture = d.Layer("建筑-家具");
            // keptWhole sits in 风口, whose reference mRef is on an M- layer; 家具 mixes an M- circle
            // with a furniture circle and is referenced from no M- layer.
            var keptWhole = On(new Circle(Point3d.Origin, Vector3d.ZAxis, 1), equipment);
            var mBlock = d.Block("风口", keptWhole);
            var openedM = On(new Circle(Point3d.Origin, Vector3d.ZAxis, 1), equipment);
            var openedOther = On(new Circle(Point3d.Origin, Vector3d.ZAxis, 1), furniture);
            var otherBlock = d.Block("家具", openedM, openedOther);
            var unit = On(Rectangle(0, 0, 10, 10), equipment);
            var chair = On(new Circle(Point3d.Origin, Vector3d.ZAxis, 1), furniture);
            var mRef = On(new BlockReference(new Point3d(100, 100, 0), mBlock.ObjectId), equipment);
            var otherRef = new BlockReference(new Point3d(200, 200, 0), otherBlock.ObjectId);
            var br = d.Add(new BlockReference(Point3d.Origin, d.Block("设备组", unit, chair, mRef, otherRef).ObjectId));
            d.Run(Pick(br) + "\n", c => c.Test4());

            // Contents on M- layers move up by 200000 in block coordinates: the rectangle's
            // corner, mRef's position and the M- circle inside 家具 each shift by (0, 200000).
            Assert.Equal(new Point2d(0, 200000), Vertices(unit)[0]);
            Assert.Equal(new Point3d(100, 200100, 0), mRef.Position);
            Assert.Equal(new Point3d(0, 200000, 0), openedM.Center);
            // The furniture circles and the circle inside the moved 风口 reference stay at the
            // origin, and otherRef keeps its position.
            Assert.Equal(new[] { Point3d.Origin, Point3d.Origin, Point3d.Origin }, new[] { chair.Center, keptWhole.Center, openedOther.Center });
            Assert.Equal(new Point3d(200, 200, 0), otherRef.Position);
        }

        [Fact]
        public void MM_PutsThePickedTitleIntoTheTitleBlock()
        {
            var d = new Drawing();
            var (br, atts) = TitleBlock(d);
            // Picking the title block itself as the source must leave the name unchanged and print
            // no complaint.
            d.Run(Pick(br) + "\n" + Pick(br) + "\n", c => c.TM());
            Assert.Equal("旧", Text(atts, "图纸名称"));
            Assert.DoesNotContain("请选择一个图签对象", d.Output.ToString());

            var title = d.Add(new DBText { TextString = "一层 平面图 1:100" });
            d.Run(Pick(title) + "\n" + Pick(br) + "\n", c => c.TM());
            // From "一层 平面图 1:100" the expected name drops the space and the trailing scale.
            Assert.Equal("一层平面图", Text(atts, "图纸名称"));
            Assert.Equal("M-01", Text(atts, "图号"));
        }

        [Fact]
        public void TH_PutsTheNumberIntoTheTitleBlockAndACancelChangesNothing()
        {
            var d = new Drawing();
            var (br, atts) = TitleBlock(d);
            // The ^C cancels the number prompt, so the command ends before the pick.
            d.Run("^C\n" + Pick(br) + "\n", c => c.TH());
            Assert.Equal("M-01", Text(atts, "图号"));
            Assert.DoesNotContain("请选择一个图签对象", d.Output.ToString());

            d.Run("M-02\n" + Pick(br) + "\n", c => c.TH());
            Assert.Equal("M-02", Text(atts, "图号"));
            Assert.Equal("旧", Text(atts, "图纸名称"));
        }

        [Fact]
        public void VP_ClipsANewLockedViewportWithACopyOfThePickedPolyline()
        {
            var d = new Drawing();
            var text = d.Add(new DBText());
            d.Run(Pick(text) + "\n", c => c.VP());
            Assert.Empty(d.All<Entity>(d.Paper));

            var source = d.Add(Rectangle(1000, 2000, 4000, 3000));
            // Left open, so the test can check that the copy is closed while the source stays
            // open.
            source.Closed = false;
            d.Run(Pick(source) + "\n", c => c.VP());
            var clip = d.All<Polyline>(d.Paper).Single();
            var vp = d.All<Viewport>(d.Paper).Single();
            Assert.True(clip.Closed);
            // The source spans (1000,2000) to (5000,5000), centre (3000,3500); the copy is shifted
            // by (-2000,-1500) onto the viewport centre (1000,2000), while the view keeps the
            // source's centre, and ViewHeight equals Height (3000), a 1:1 scale.
            Assert.Equal(new[] { new Point2d(-1000, 500), new Point2d(3000, 500), new Point2d(3000, 3500), new Point2d(-1000, 3500) }, Vertices(clip));
            Assert.Equal(clip.ObjectId, vp.NonRectClipEntityId);
            Assert.Equal(new Point3d(1000, 2000, 0), vp.CenterPoint);
            Assert.Equal(new Point2d(3000, 3500), vp.ViewCenter);
            Assert.Equal((3000.0, 3000.0), (vp.ViewHeight, vp.Height));
            Assert.True(vp.NonRectClipOn && vp.Locked && vp.On);
            Assert.False(source.Closed);
        }

        [Fact]
        public void Layd_FreezesAndThawsAirAndSmokeLayersButNotEquipmentOrTheCurrentLayer()
        {
            var d = new Drawing();
            string[] names = { "M-排烟-风管", "M-送风-风管", "M-排烟-设备", "M-空调冷水-管道-供", "建筑-风井", "M-回风-风管" };
            foreach (string n in names) d.Layer(n);
            // The return-air layer is made current, so the command must skip it with a message.
            d.Db.Clayer = d.Layer("M-回风-风管").ObjectId;
            // Answer 1 should freeze only the smoke-exhaust and supply duct layers; answer 0 then
            // thaws all.
            d.Run("1\n", c => c.LayDuct());
            Assert.Equal(new[] { true, true, false, false, false, false }, names.Select(n => d.Layer(n).IsFrozen));
            Assert.Contains("M-回风-风管是当前图层，无法操作！", d.Output.ToString());
            d.Run("0\n", c => c.LayDuct());
            Assert.All(names, n => Assert.False(d.Layer(n).IsFrozen));
        }

        [Fact]
        public void Layp_FreezesWaterAndRefrigerantLayers()
        {
            var d = new Drawing();
            string[] names = { "M-空调冷水-管道-供", "M-冷媒-管道", "M-多联机-分歧管", "M-多联机-标注", "M-空调-设备", "M-空调水-设备", "M-送风-风管" };
            foreach (string n in names) d.Layer(n);
            d.Run("1\n", c => c.LayPipe());
            Assert.Equal(new[] { true, true, true, true, false, false, false }, names.Select(n => d.Layer(n).IsFrozen));
        }

        [Fact]
        public void Vd_FreezesTheSystemsLayersOnlyInTheViewportThatThePolylineClips()
        {
            var d = new Drawing();
            LayerTableRecord water = d.Layer("M-空调冷水-管道-供"), air = d.Layer("M-送风-风管"),
                zones = d.Layer("M-注释-防烟分区注释"), furniture = d.Layer("建筑-家具");
            // Both rectangles are in paper space, but only clip is the viewport's clip boundary,
            // so picking loose finds no viewport.
            var clip = d.Add(Rectangle(0, 0, 100, 100), null, d.Paper);
            var loose = d.Add(Rectangle(0, 0, 10, 10), null, d.Paper);
            var vp = d.Add(new Viewport { NonRectClipEntityId = clip.ObjectId }, null, d.Paper);
            d.Run("1\n" + Pick(loose) + "\n", c => c.vd());
            Assert.Contains("Failed!", d.Output.ToString());
            Assert.Empty(vp.GetFrozenLayers());

            d.Run("1\n" + Pick(clip) + "\n", c => c.vd());
            // Option 1 freezes the chilled-water and smoke-zone layers in this viewport; option 2
            // adds supply air and keeps the earlier ones.
            Assert.Equal(new[] { water.ObjectId, zones.ObjectId }, vp.GetFrozenLayers());
            d.Run("2\n" + Pick(clip) + "\n", c => c.vd());
            Assert.Equal(new[] { water.ObjectId, zones.ObjectId, air.ObjectId }, vp.GetFrozenLayers());
            // Freezing in a viewport must not freeze any layer for the whole drawing.
            Assert.All(new[] { water, air, zones, furniture }, l => Assert.False(l.IsFrozen));
        }

        /// <summary>
        /// A 2000-unit square with a midpoint on each side, so each side is two collinear segments.
        /// </summary>
        private static readonly (int, int)[] Square = { (0, 0), (1000, 0), (2000, 0), (2000, 1000), (2000, 2000), (1000, 2000), (0, 2000), (0, 1000) };

        /// <summary>
        /// Each point list becomes one closed loop; the modulo joins the last point to the first,
        /// and an empty list gives a loop with no edges.
        /// </summary>
        private static Hatch HatchOf(params (int, int)[][] loops)
        {
            var hatch = new Hatch();
            foreach (var pts in loops)
            {
                var loop = new HatchLoop();
                for (int i = 0; i < pts.Length; i++)
                {
                    var (a, b) = (pts[i], pts[(i + 1) % pts.Length]);
                    loop.Curves.Add(new LineSegment2d(new Point2d(a.Item1, a.Item2), new Point2d(b.Item1, b.Item2)));
                }
                hatch.AppendLoop(loop);
            }
            return hatch;
        }

        [Fact]
        public void TC_TracesTheOuterLoopOfEachHatchWithoutItsStraightThroughPoints()
        {
            var d = new Drawing();
            var hatch = d.Add(HatchOf(Square));
            // The four midpoints lie on straight runs and are dropped.
            d.Run(Pick(hatch) + "\n", c => c.TC());
            Assert.Equal(new[] { new Point2d(0, 0), new Point2d(2000, 0), new Point2d(2000, 2000), new Point2d(0, 2000) },
                         Vertices(d.All<Polyline>().Single()));

            // The outer square with two triangular islands, plus a plain square hatch, in a block
            // inserted at (10000,0).
            var islands = HatchOf(Square, new[] { (100, 100), (300, 100), (300, 300) }, new[] { (500, 500), (1500, 500), (1500, 1500) });
            var br = d.Add(new BlockReference(new Point3d(10000, 0, 0), d.Block("填充块", islands, HatchOf(Square)).ObjectId));
            d.Run(Pick(br) + "\n", c => c.TC());
            // Skip(1) leaves out the first run's polyline; each hatch yields only its outer loop,
            // shifted by the insertion point.
            var traced = d.All<Polyline>().Skip(1).ToArray();
            Assert.Equal(2, traced.Length);
            Assert.All(traced, pl => Assert.Equal(new[] { new Point2d(10000, 0), new Point2d(12000, 0), new Point2d(12000, 2000), new Point2d(10000, 2000) },
                                                  Vertices(pl)));
        }

        [Fact]
        public void TC_DrawsNothingForANonHatchOrALoopWithoutLineEdges()
        {
            var d = new Drawing();
            var text = d.Add(new DBText());
            var hatch = d.Add(HatchOf(new (int, int)[0]));
            d.Run(Pick(text) + "\n", c => c.TC());
            d.Run(Pick(hatch) + "\n", c => c.TC());
            Assert.Empty(d.All<Polyline>());
        }

        [Fact]
        public void Picks_ACancelledPickEndsTheCommandAndChangesNothing()
        {
            var d = new Drawing();
            var (br, atts) = TitleBlock(d);
            var title = d.Add(new DBText { TextString = "一层 平面图 1:100" });
            // Each command is cancelled at its first or second pick; afterwards only the title
            // block and the title text exist, with the attributes unchanged.
            d.Run("^C\n", c => c.A1());
            d.Run("^C\n", c => c.Test3());
            d.Run("^C\n", c => c.Test4());
            d.Run("^C\n", c => c.TM());
            d.Run(Pick(title) + "\n^C\n", c => c.TM());
            d.Run("M-02\n^C\n", c => c.TH());
            d.Run("1\n^C\n", c => c.vd());
            d.Run("^C\n", c => c.TC());
            Assert.Equal(("旧", "M-01"), (Text(atts, "图纸名称"), Text(atts, "图号")));
            Assert.Equal(2, d.All<Entity>().Length);
        }
    }
}
