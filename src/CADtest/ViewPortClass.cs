/*
 * Creates a paper-space viewport clipped to a copy of a polyline the user selects. The copy is
 * forced closed and moved so that its centre lands on the original's lower-left extents corner. It
 * then serves as the viewport's non-rectangular clip boundary. The viewport shows the original
 * area at scale sc, which is 1.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;

namespace CADtest
{
    public class ViewPortClass 
    {
        public static void CreateViewport()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                PromptEntityResult res = doc.Editor.GetEntity(new PromptEntityOptions("\n请选择一个多段线"));
                Polyline ent = null;
                // The && short-circuits, so GetObject is called only with the id from a successful
                // selection.
                if (res.Status == PromptStatus.OK
                         && tr.GetObject(res.ObjectId, OpenMode.ForWrite) is Polyline)

                {
                    ent = (Polyline)tr.GetObject(res.ObjectId, OpenMode.ForWrite);
                }
                else
                {
                    doc.Editor.WriteMessage("\n请选择一个多段线");
                    tr.Dispose();
                    return;
                }

                doc.Editor.WriteMessage("\n");

                double sc =1;//默认比例为1

                BlockTable bt = tr.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
                BlockTableRecord btr = tr.GetObject(bt[BlockTableRecord.PaperSpace], OpenMode.ForWrite) as BlockTableRecord;

                // The clone starts outside the database and is added to paper space below as the
                // clip entity; the selected polyline itself is not changed.
                Polyline ptr = ent.Clone() as Polyline;
                //选中的多段线
                ptr.Closed = true;
                Point3d highPoint = ptr.GeometricExtents.MaxPoint;
                Point3d lowPoint = ptr.GeometricExtents.MinPoint;
                // Example: extents (0,0)-(100,50) give a centre of (50,25). The displacement moves
                // the outline by (-50,-25), centring it on (0,0), where the viewport centre is
                // also placed.
                Point3d plPtCtr = lowPoint;//视口中心对齐到选中多段线下左角顶点

                //由两角点计算出中心点
                Point3d newCenter = new Point3d((highPoint.X + lowPoint.X) / 2, (highPoint.Y + lowPoint.Y) / 2, 0);
                // With sc = 1 this scaling is the identity; any other value would scale the
                // outline about its centre.
                ptr.TransformBy(Matrix3d.Scaling(sc, newCenter));//按照视口指定的比例缩放
                //将缩放后的多段线中心由原中心点变到另制定的中线点上
                ptr.TransformBy(Matrix3d.Displacement(newCenter.GetVectorTo(plPtCtr)));
                //Viewport所剪切的图形一般是另外一个已闭合的Polyline，
                btr.AppendEntity(ptr);
                tr.AddNewlyCreatedDBObject(ptr, true);

                Viewport vp = new Viewport();
                btr.AppendEntity(vp);
                tr.AddNewlyCreatedDBObject(vp, true);
                // The clip boundary has to be in the database for its Id to be usable here, which
                // is why the clone is appended first.
                vp.NonRectClipEntityId = ptr.Id;
                //视口中心点        
                vp.CenterPoint = plPtCtr;
                vp.ViewCenter = new Point2d(newCenter.X, newCenter.Y);
                // ViewHeight is the model-space height shown and Height is the paper-space height,
                // so their ratio sc sets the display scale; with sc = 1, one model unit maps to
                // one paper unit.
                vp.ViewHeight = highPoint.Y - lowPoint.Y; //指定视口区域的大小与比例
                vp.Height = sc * vp.ViewHeight;//指定视口实际大小
                vp.NonRectClipOn = true;//裁剪非矩形视口
                vp.Locked = true;//锁定视口
                vp.On = true;//打开视口
            

                doc.Editor.WriteMessage("\n"+vp.ObjectId.ToString());

                doc.Editor.WriteMessage("\nsuccess!!");
                doc.Editor.WriteMessage("\n");
                // The clone and the viewport are written to paper space only when this commit
                // runs.
                tr.Commit();
                tr.Dispose();
            }
        }

    }
}
