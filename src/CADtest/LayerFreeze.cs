/*
 * Freezes or thaws groups of mechanical layers chosen by substrings of their names, either across
 * the drawing or only inside one paper-space viewport. The drawing-wide methods read a choice
 * through UserInput.GetNewString, walk every layer in one transaction and set IsFrozen. They skip
 * the current layer and report it by name. The viewport method asks the user to pick an object and
 * finds the viewport clipped by it through GetViewportByPolyline. It then collects the matching
 * layer ids and passes them to Viewport.FreezeLayersInViewport, leaving each layer's drawing-wide
 * frozen state unchanged.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Colors;
using System.Collections;

namespace CADtest
{
    class LayerFreeze//图层冻结
    {
        public static void SetDuct()//风管
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            // Only the exact answer "0" thaws; any other reply, including an empty one, freezes.
            string ss = UserInput.GetNewString(doc, ":1表示冻结；0表示不冻结");//交互窗口输入
            bool freeze = true;
            if (ss == "0")
            { freeze = false; }
            Transaction trans = db.TransactionManager.StartTransaction();
            LayerTable lt = trans.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable;

            foreach (ObjectId layerId in lt)
            {
                LayerTableRecord layer = trans.GetObject(layerId, OpenMode.ForWrite) as LayerTableRecord;
                // Selects M- layers whose names contain 风 or 烟; names that also contain 设备 are
                // excluded just below.
                if (layer.Name.Contains("M-") && (layer.Name.Contains("风") || layer.Name.Contains("烟")))//风系统判断
                {
                    if (!layer.Name.Contains("设备"))
                    {
                        // AutoCAD does not allow the active layer to be frozen, so it is reported
                        // instead.
                        if (layer.ObjectId != db.Clayer)
                        { layer.IsFrozen = freeze; }
                        else
                        { doc.Editor.WriteMessage("\n" + layer.Name + "是当前图层，无法操作！"); }
                    }
                }
            }

            trans.Commit();
            trans.Dispose();
            doc.Editor.WriteMessage("\n");
            // A regen runs only when thawing, so the thawed layers get redrawn; freezing relies on
            // the commit alone.
            if (ss == "0")
            {

                doc.Editor.UpdateScreen();
                doc.Editor.Regen();
            }
        }

        public static void SetPipe()//水管
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            string ss = UserInput.GetNewString(doc, ":1表示冻结；0表示不冻结");
            bool freeze = true;
            if (ss == "0")
            { freeze = false; }
            Transaction trans = db.TransactionManager.StartTransaction();
            LayerTable lt = trans.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable;

            foreach (ObjectId layerId in lt)
            {
                LayerTableRecord layer = trans.GetObject(layerId, OpenMode.ForWrite) as LayerTableRecord;
                // Water-side selection: M-空调 names that also contain 水, plus layers containing
                // M-冷媒, M-多联机-分歧管 or M-多联机-标注.
                if ((layer.Name.Contains("M-空调")&&layer.Name.Contains("水"))||
                    layer.Name.Contains("M-冷媒") || layer.Name.Contains("M-多联机-分歧管") || layer.Name.Contains("M-多联机-标注"))
                {
                    if (!layer.Name.Contains("设备"))
                    {
                        if (layer.ObjectId != db.Clayer)
                        { layer.IsFrozen = freeze; }
                        else
                        { doc.Editor.WriteMessage("\n" + layer.Name + "是当前图层，无法操作！"); }
                    }

                }
            }

            trans.Commit();
            trans.Dispose();
            doc.Editor.WriteMessage("\n");
            if (ss == "0")
            {

                doc.Editor.UpdateScreen();
                doc.Editor.Regen();
            }
        }
        /// <summary>
        /// 视口中的风管图层冻结设置
        /// </summary>
        public static void SetDuctInViewport()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            // Answer "2" collects air-system layers and "1" collects water-system layers. "3"
            // collects nothing, and any other answer collects only the four annotation layers.
            string ss = UserInput.GetNewString(doc, ":1表示冻结水系统；2表示冻结风系统");
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                PromptEntityOptions peo = new PromptEntityOptions("\n请选择一个对象");
                PromptEntityResult per = doc.Editor.GetEntity(peo);
                // Cancelling the pick returns at once; the using block then disposes the
                // transaction without a commit.
                if (per.Status != PromptStatus.OK) return;
                
                doc.Editor.WriteMessage("\n" + per.ObjectId.ToString());
                ObjectId viewport = ObjectId.Null;
                // Only a polyline pick is resolved; any other entity leaves viewport as Null, and
                // the method reports failure.
                if (trans.GetObject(per.ObjectId, OpenMode.ForRead) is Polyline)
                {
                    viewport = GetViewportByPolyline(db, trans, per, doc);
                }
                
                if (ObjectId.Null == viewport)
                {
                    doc.Editor.WriteMessage("\nFailed!");
                    trans.Dispose();
                }
                else
                {

                    Viewport view = trans.GetObject(viewport, OpenMode.ForWrite) as Viewport;

                    LayerTable lt = trans.GetObject(db.LayerTableId,OpenMode.ForRead) as LayerTable;

                    SymbolTableEnumerator enumerator = lt.GetEnumerator();
                    IList<ObjectId> idlayList = new List<ObjectId>();
                    while (enumerator.MoveNext())
                    {
                        LayerTableRecord layer = trans.GetObject(enumerator.Current, OpenMode.ForRead) as LayerTableRecord;
                    if (ss == "2")
                    {
                        // Air-system layers are M- names containing 回风, 排风, 送风 or 新风.
                        if (layer.Name.Contains("M-") &&(( layer.Name.Contains("回风") || layer.Name.Contains("排风")
                              || layer.Name.Contains("送风")) || layer.Name.Contains("新风")))//风系统判断
                        { idlayList.Add(enumerator.Current); }
                    }
                    else if (ss == "1")
                    {
                        if ((layer.Name.Contains("M-空调") && layer.Name.Contains("水")) ||
                         layer.Name.Contains("M-冷媒") || layer.Name.Contains("M-多联机-分歧管") || layer.Name.Contains("M-多联机-标注"))
                        { idlayList.Add(enumerator.Current); }
                    }

                    // This test adds the annotation layers for every answer except "3", on top of
                    // any system layers collected above.
                    if (ss != "3")
                    {
                        if (layer.Name.Contains("M-互提条件-建筑开窗") || layer.Name.Contains("M-注释-防烟分区注释") || layer.Name.Contains("M-注释-防烟分区") || layer.Name.Contains("M-注释-挡烟垂壁"))
                            idlayList.Add(enumerator.Current);
                    }
                    }
                  
                   doc.Editor.WriteMessage("\n" + idlayList.Count.ToString());

                 // Freezing applies only to this viewport; the same layers keep their state in
                 // model space and in other viewports.
                 view.FreezeLayersInViewport(idlayList.GetEnumerator());
                   
                    doc.Editor.WriteMessage("\nsuccess!!");
                    trans.Commit();
                    trans.Dispose();
                    doc.Editor.WriteMessage("\n");

                    doc.Editor.UpdateScreen();
                    doc.Editor.Regen();
                }
            }
           
        }
        /// <summary>
        /// Scans the paper-space block for a viewport whose non-rectangular clip entity is the
        /// picked object. It returns that viewport's id, or ObjectId.Null when no viewport is
        /// clipped by it.
        /// </summary>
        public static ObjectId GetViewportByPolyline(Database db,Transaction trans, PromptEntityResult entRes,Document doc)
        {
            BlockTable bt = trans.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
            BlockTableRecord paperspace = trans.GetObject(bt[BlockTableRecord.PaperSpace], OpenMode.ForWrite) as BlockTableRecord;
            //遍历纸面空间中所有对象，获取视口对象
            ObjectId viewport = ObjectId.Null;
            foreach (ObjectId objId in paperspace)
            {
                if (trans.GetObject(objId, OpenMode.ForRead) is Viewport)
                {
                    Viewport view = trans.GetObject(objId, OpenMode.ForRead) as Viewport;
                    doc.Editor.WriteMessage("\n!!");
                    // Matches only a viewport clipped by exactly this entity; a polyline that
                    // merely overlaps a viewport does not match.
                    if (view.NonRectClipEntityId == entRes.ObjectId)

                    {
                        doc.Editor.WriteMessage(view.Id.ToString());
                        viewport = view.Id;
                        break;
                    }
                }


            }
            return viewport;


        }
    }
}
