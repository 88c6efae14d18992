/*
 * Prompts for one entity and, if it is a polyline, adds an MText note to model space. The note
 * gives the polyline's area, a fresh-air rate, and a cooling load from a fixed 300 W/m2 index; it
 * is placed at a point the user picks and assigned to a layer looked up by name. Any other entity
 * only gets a message, and the transaction still commits.
 */
using System;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
namespace CADtest
{
    class AreaNote
    {
        /// <summary>
        /// 标注面积,计算新风量,冷负荷
        /// </summary>
        public static void NTClac()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;//获取当前活动文档
            Database db = doc.Database;//获取当前文档的数据库
            //使用编辑器请求用户选择对象
            PromptEntityResult per = doc.Editor.GetEntity(new PromptEntityOptions("\n请选择一个对象"));
            if (per.Status != PromptStatus.OK) return;
            
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                //获取用户选择的对象
                Entity entity = trans.GetObject(per.ObjectId, OpenMode.ForWrite) as Entity;
                if (entity is Polyline)
                {
                    BlockTable bt = trans.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
                    BlockTableRecord btr = trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;
                    // The area is divided by 1,000,000 and rounded to two places. A polyline of
                    // area 25,000,000 gives 25, so the note reads 100 m3/h fresh air (25/5*20) and
                    // 7.5 kW load (25*300/1000).
                    double area = (entity as Polyline).Area/1000000;
                    area = Math.Round(area, 2);
                    Point3d pt = UserInput.GetNewPoint(doc);//获取标注插入点
                    double heatload = 300;//冷负荷指标
                    MText mtext = TextOper.CreateNewMtext(trans,db,"面积:"+area+"m2\n"+
                        "新风量:"+Math.Round(area/5*20,2)+"m3/h\n"+
                        "负荷:"+Math.Round(area*heatload/1000,2)+"kW\n"+
                        "冷负荷指标:"+Math.Round(heatload,2)+"W/m2",pt,4000);
                    doc.Editor.WriteMessage(area.ToString());
                    mtext.SetLayerId(LayOper.GetLayIdByName(trans, db, "M-注释-计算"), false);

                    // The text must be appended to the record before AddNewlyCreatedDBObject
                    // registers it with the transaction.
                    btr.AppendEntity(mtext);
                    trans.AddNewlyCreatedDBObject(mtext, true);
                }
                else
                {
                    doc.Editor.WriteMessage("\n请选择一个多段线!");
                }
                trans.Commit();
            }
            Application.UpdateScreen(); //刷新 【ACAD 命令】 redraw
            doc.Editor.UpdateScreen(); //刷新【ACAD函数】 redraw

        }
    }
}
