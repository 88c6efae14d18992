/*
 * Two commands that annotate a smoke-control zone in model space. Each picks an insertion point,
 * prompts for a series of positive values through UserInput, derives figures with NTClac, and
 * draws an MText note inside a closed rectangular frame centred on that point. Both return before
 * any transaction opens when a prompt gives the -1 sentinel or the picked point equals the origin,
 * so an aborted run draws nothing. The frame and note go on one annotation layer, and the
 * mechanical variant adds a one-line parameter label on a second layer.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;


namespace CADtest
{
    class SmokeZoneNote
    {
        /// <summary>
        /// Natural-exhaust variant: collects clear height, zone area and zone length, then writes a
        /// note with the minimum clear height and the required openable window area derived from
        /// them.
        /// </summary>
        public static void NaturalExhaust()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Point3d pt = UserInput.GetNewPoint(doc);
            // The origin is treated as the cancel signal from GetNewPoint, so a point picked
            // exactly at 0,0,0 also ends the command.
            if (pt == Point3d.Origin)
                return;
            doc.Editor.WriteMessage(INIOper.Path());
            double clearH = UserInput.GetNewDouble(doc, "房间净高");
            // GetNewDouble rejects zero and negatives, so -1 can never be a real answer and is
            // unambiguous as the abort value.
            if (clearH == -1)
                return;
            double area = UserInput.GetNewDouble(doc, "防烟分区面积");
            if (area == -1)
                return;
            double length = UserInput.GetNewDouble(doc, "防烟分区长度");
            if (length == -1)
                return;
            // Length is only echoed into the note; both derived values depend on clear height or
            // area alone.
            double minH = NTClac.ClacMinClearHeight(clearH);
            double sc = NTClac.ClacAreaNaturalSmoke(area);


            string text = "该房间自然排烟" + "\n" + "净高(无吊顶):" + clearH + "米" + "\n" + "防烟分区面积:" + area + "m2" + "\n" + "防烟分区长度:" + length + "米" + "\n" + "最小清晰高度:" + minH + "米" + "\n"
                        + "该房间可开启外窗有效面积" + "\n" + "大于" + sc + "m2，详建施" + "\n" + "排烟窗应在距地1.5米处" + "\n" + "设手动开启装置";

            // The transaction starts only after every prompt has succeeded, and the entities below
            // reach model space only when it commits.
            Transaction tr = db.TransactionManager.StartTransaction();
            BlockTable bt = tr.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
            BlockTableRecord btr = tr.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;

            MText mtext = TextOper.CreateNewMtext(tr,db,text,pt,4000);

            Point2d p = new Point2d(pt.X, pt.Y);

            // Vertices are offsets of ±1800 by ±2700 from the picked point, giving a 3600 by 5400
            // rectangle centred on it.
            Polyline plFrame = new Polyline();
            plFrame.AddVertexAt(0, p.Add(new Vector2d(1800, 2700)), 0, 0, 0);
            plFrame.AddVertexAt(1, p.Add(new Vector2d(-1800, 2700)), 0, 0, 0);
            plFrame.AddVertexAt(2, p.Add(new Vector2d(-1800, -2700)), 0, 0, 0);
            plFrame.AddVertexAt(3, p.Add(new Vector2d(1800, -2700)), 0, 0, 0);
            plFrame.Closed = true;

            string LayName = "M-注释-防烟分区注释";

           
            plFrame.SetLayerId(LayOper.GetLayIdByName(tr,db,LayName),false);
            mtext.SetLayerId(LayOper.GetLayIdByName(tr, db, LayName), false);
            
            btr.AppendEntity(mtext);
            tr.AddNewlyCreatedDBObject(mtext, true);

            btr.AppendEntity(plFrame);
            tr.AddNewlyCreatedDBObject(plFrame, true);

            tr.Commit();
            tr.Dispose();
            doc.Editor.WriteMessage("\nSuccess!");
        }

        /// <summary>
        /// Mechanical-exhaust variant: adds heat release Q, height Z and smoke-layer thickness db
        /// to the inputs, and reports the zone exhaust volume, the per-outlet maximum volume and
        /// the outlet mounting height.
        /// </summary>
        public static void MechanicalExhaust()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Point3d pt = UserInput.GetNewPoint(doc);
            if (pt == Point3d.Origin)
                return;

            double clearH = UserInput.GetNewDouble(doc, "房间净高");
            if (clearH == -1)
                return;

            double area = UserInput.GetNewDouble(doc, "防烟分区面积");
            if (area == -1)
                return;

            double length = UserInput.GetNewDouble(doc, "防烟分区长度");
            if (length == -1)
                return;

            double Q = UserInput.GetNewDouble(doc, "火灾释放热量Q（kW）");
            if (Q == -1)
                return;

            double Z = UserInput.GetNewDouble(doc, "燃料面到烟层底部的高度Z（m）");
            if (Z == -1)
                return;

            double smokeDb = UserInput.GetNewDouble(doc, "排烟系统吸入口最低点之下烟气层厚度db（m）");
            if (smokeDb == -1)
                return;

            double minH = NTClac.ClacMinClearHeight(clearH);
            double V = NTClac.ClacSmokeVolume(area);
            // The per-outlet maximum comes from Q, Z and db, while the zone volume depends on area
            // alone.
            double maxV = NTClac.ClacMaxSmokeVolume(Q, Z, smokeDb);
           
               

            // Mounting height is printed as Z plus db; with Z = 3 and db = 0.5 the note reads
            // ≥3.5m.
            string text = "防烟分区(机械排烟)" + "\n" + "防烟分区面积：" + area + "m2" + "\n" + "排烟量:"+V+"m3/h"
                          + "\n" + "防烟分区长度:" + length + "m" + "\n" + "净高（无吊顶）:" + clearH + "m" + "\n" + "最小清晰高度:" + minH + "m"+ "\n" 
                          + "排烟口最大排烟量:" + maxV + "m3/h" + "\n"
                + "排烟口中心安装高度:≥" + (Z + smokeDb) + "m" + "\n" + "排烟口下烟层厚度:" + smokeDb + "m";
            

            Transaction tr = db.TransactionManager.StartTransaction();
            BlockTable bt = tr.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
            BlockTableRecord btr = tr.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;

            MText mtext = TextOper.CreateNewMtext(tr, db, text, pt, 5000);

            Point2d p = new Point2d(pt.X, pt.Y);

            Polyline plFrame = new Polyline();
            // Half-width here is 2250 against 1800 in NaturalExhaust, giving a 4500 by 5400 frame,
            // and the MText receives 5000 instead of 4000.
            plFrame.AddVertexAt(0, p.Add(new Vector2d(2250, 2700)), 0, 0, 0);
            plFrame.AddVertexAt(1, p.Add(new Vector2d(-2250, 2700)), 0, 0, 0);
            plFrame.AddVertexAt(2, p.Add(new Vector2d(-2250, -2700)), 0, 0, 0);
            plFrame.AddVertexAt(3, p.Add(new Vector2d(2250, -2700)), 0, 0, 0);
            plFrame.Closed = true;

            // The label sits at offset (-2000, -2900), 200 units below the frame's bottom edge at
            // -2700, and is put on a different layer from the note.
            DBText eQZ = TextOper.CreateNewDBtext(tr,db,"Q="+Q+"，Z="+Z,pt.Add(new Vector3d(-2000,-2900,0)));

            string LayName = "M-注释-防烟分区注释";


            plFrame.SetLayerId(LayOper.GetLayIdByName(tr, db, LayName), false);
            mtext.SetLayerId(LayOper.GetLayIdByName(tr, db, LayName), false);
            string LayName2 = "M-辅助-计算参数块";
            eQZ.SetLayerId(LayOper.GetLayIdByName(tr, db, LayName2), false);

            btr.AppendEntity(mtext);
            tr.AddNewlyCreatedDBObject(mtext, true);
            btr.AppendEntity(eQZ);
            tr.AddNewlyCreatedDBObject(eQZ, true);
            btr.AppendEntity(plFrame);
            tr.AddNewlyCreatedDBObject(plFrame, true);

            tr.Commit();
            tr.Dispose();
            doc.Editor.WriteMessage("\nSuccess!");
        }

    }
}
