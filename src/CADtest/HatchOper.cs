/*
 * Traces a picked hatch into a new polyline in model space. For a single hatch, the start point of
 * each edge of its first loop is collected. DeleteExcessVertex then drops points where the
 * boundary runs nearly straight, and the rest become polyline vertices in order. For a block
 * reference, every hatch directly inside its definition is traced the same way; each point is
 * first mapped through the reference's transform so the polyline lands where the block is shown.
 * DeleteExcessVertex treats the point list as a closed ring, comparing the incoming and outgoing
 * direction at each point.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

namespace CADtest
{
    public class HatchOper
    {
        internal static void GetHatchVertex()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;//获取当前活动文档
            Database db = doc.Database;//获取当前文档的数据库
            PromptEntityResult per = doc.Editor.GetEntity(new PromptEntityOptions("\n请选择一个对象"));//请求用户选择对象
            if (per.Status != PromptStatus.OK) return;//取消选择则结束命令

            using (Transaction trans = db.TransactionManager.StartTransaction())//开启事务
            {
                BlockTable bt = trans.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;//打开块表
                BlockTableRecord btr = trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;//打开块表记录
                //获取对象Entity
                Entity entity = trans.GetObject(per.ObjectId, OpenMode.ForWrite) as Entity;
                if (entity is Hatch)
                {
                    Hatch hatch = entity as Hatch;
                    doc.Editor.WriteMessage("\n" + hatch.NumberOfLoops.ToString());
                    // The first loop is the hatch's outer boundary; the loops after it are islands.
                    HatchLoop hl = hatch.GetLoopAt(0);
                    List<Point2d> ptList = new List<Point2d>();
                    foreach (Curve2d item in hl.Curves)
                    {
                        // Only each edge's start point is kept, so an arc edge becomes a straight
                        // chord between its ends.
                        ptList.Add(item.StartPoint);
                    }
                    ptList = DeleteExcessVertex(ptList);
                    doc.Editor.WriteMessage("\n" + ptList.Count.ToString());
                    // A polyline loop (no edge curves) or a degenerate one leaves no points to trace.
                    if (ptList.Count == 0) return;
                    doc.Editor.WriteMessage("\n" + ptList[0].X.ToString());
                    //将所有点添加到多段线
                    Polyline pl = new Polyline();
                    int i = 0;
                    foreach (Point2d pt in ptList)
                    {
                        // AddVertexAt with index i appends at the end. Bulge and widths of zero
                        // make every segment a straight, zero-width line.
                        pl.AddVertexAt(i, pt, 0, 0, 0);
                        i++;
                    }
                    // The polyline goes into model space, not the current space, even when a
                    // layout is active.
                    btr.AppendEntity(pl);//将图形对象添加到块表记录中
                    trans.AddNewlyCreatedDBObject(pl, true);
                    trans.Commit();
                    trans.Dispose();
                }

                //针对图块的处理
                if (entity is BlockReference)
                {
                    BlockReference bref = (BlockReference)entity;
                    //打开块表记录
                    BlockTableRecord btref = trans.GetObject(bref.BlockTableRecord, OpenMode.ForWrite) as BlockTableRecord;
                    // Only entities directly in the definition are checked; hatches inside nested
                    // block references are not reached.
                    foreach (ObjectId id in btref)
                    {
                    
                        Entity en = trans.GetObject(id, OpenMode.ForWrite) as Entity;
                        if (en is Hatch)
                        {
                            Hatch hatch = en as Hatch;
                            doc.Editor.WriteMessage("\n" + hatch.NumberOfLoops.ToString());
                            HatchLoop hl = hatch.GetLoopAt(0);
                            List<Point2d> ptList = new List<Point2d>();
                            foreach (Curve2d item in hl.Curves)
                            {
                                // Hatch edges are in the block definition's coordinates; lifting
                                // to Z 0, applying BlockTransform and dropping Z places them in
                                // the drawing. For an insertion at (100,50) with no scale or
                                // rotation, (1,2) becomes (101,52).
                                Point3d pt = new Point3d(item.StartPoint.X, item.StartPoint.Y, 0);
                                pt = pt.TransformBy(bref.BlockTransform);
                                Point2d pt2 = new Point2d(pt.X, pt.Y);
                                ptList.Add(pt2);
                            }

                            ptList = DeleteExcessVertex(ptList);
                            // An empty result skips only this hatch, and the loop moves on to the
                            // next entity.
                            if (ptList.Count == 0) continue;
                            doc.Editor.WriteMessage("\n" + ptList[0].X.ToString());
                            //将所有点添加到多段线
                            Polyline pl = new Polyline();
                            int i = 0;
                            foreach (Point2d pt in ptList)
                            {
                                pl.AddVertexAt(i, pt, 0, 0, 0);
                                i++;
                            }
                            btr.AppendEntity(pl);//将图形对象添加到块表记录中
                            trans.AddNewlyCreatedDBObject(pl, true);
                            doc.Editor.WriteMessage("\n!!!!");
                        }
                    
                    }
                    // Committed once, after every hatch of the block is traced.
                    trans.Commit();
                    trans.Dispose();
                }
            }
        }
        /// <summary>
        /// 删除多余顶点
        /// </summary>
        internal static List<Point2d> DeleteExcessVertex(List<Point2d> inputList)
        {
            List<Point2d> outputList = new List<Point2d>();
            Vector2d b = Vector2d.XAxis;
            Vector2d a = Vector2d.XAxis;
            // An empty list skips the loop and yields an empty result.
            for (int i = 0; i < inputList.Count; i++)
            {
                if (i == 0)
                {
                    // A single point is its own next neighbour.
                    b = inputList[(i + 1) % inputList.Count] - inputList[i];
                    // The incoming direction of the first point comes from the last point, closing
                    // the ring.
                    a = inputList[i] - inputList[inputList.Count-1];
                }
                else if (i == inputList.Count - 1)
                {
                    // The outgoing direction of the last point goes back to the first.
                    b = inputList[0] - inputList[i];
                    a = inputList[i] - inputList[i - 1];
                }
                else
                {
                    b = inputList[i + 1] - inputList[i];
                    a = inputList[i] - inputList[i - 1];
                }
                // A point is kept only when the direction turns by more than π/18 rad (10
                // degrees) there; a 5-degree bend is removed as nearly straight.
                if (b.GetAngleTo(a) > System.Math.PI / 18)
                {
                    // GetAngleTo gives an unsigned angle, so left and right turns count alike.
                    // Take the points (0,0),(5,0),(10,0),(10,10),(0,10): at (5,0), a and b are
                    // both (5,0), the angle is 0, and the point is dropped. At (0,0), the
                    // direction turns 90 degrees from (0,-10) to (5,0), so it is kept, leaving
                    // four points.
                    outputList.Add(inputList[i]);
                }
            }
            return outputList;
        }
    }
}
