/*
 * Registers the plugin's AutoCAD commands. Most of them only forward to a static helper in another
 * class. T5, T3, T4, MM and TH do their work here: each gets a selection, opens objects for write
 * in one transaction, changes them and commits, then redraws the screen. MM and TH share a
 * pattern: they first obtain a text value, then let the user pick a title block and write that
 * value into every attribute with a given tag.
 */
using System;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

namespace CADtest
{
    public class CommandClass
    {
        /// <summary>
        /// 自然排烟-计算排烟口数量
        /// </summary>
        [CommandMethod("ZP")]                   //注册一个新命令
        public void ZP()
        {
            SmokeZoneNote.NaturalExhaust();
        }
        /// <summary>
        /// 机械排烟-计算补风面积
        /// </summary>
        [CommandMethod("JP")]                   //注册一个新命令
        public void JP()
        {
            SmokeZoneNote.MechanicalExhaust();
        }
        /// <summary>
        /// 区域更改为8号灰
        /// </summary>
        [CommandMethod("lay8")]
        public void Lay8()
        {
            LayerColorChange.SetColor8();
        }
        /// <summary>
        /// 标注面积，计算负荷，新风量
        /// </summary>
        [CommandMethod("a1")]
        public void A1()
        {
            // A1 forwards to AreaNote, which handles its own prompt, transaction and redraw.
            AreaNote.NTClac();
        }

        [CommandMethod("T5")]
        public void T5()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            // This transaction is not in a using block, so it is disposed by hand on both the
            // early return and the normal path.
            Transaction trans = db.TransactionManager.StartTransaction();
            //打开块表，获取当前空间
            BlockTableRecord btr = trans.GetObject(HostApplicationServices.WorkingDatabase.CurrentSpaceId, OpenMode.ForWrite) as BlockTableRecord;
            // SelectAll takes every object in the drawing without prompting; any status other than
            // OK ends the command before anything changes.
            PromptSelectionResult psr = doc.Editor.SelectAll();//选择对象
            if (psr.Status != PromptStatus.OK)
            {
                trans.Dispose();
                return;
            }
            // The count printed is the number of objects selected in the whole drawing.
            doc.Editor.WriteMessage("\n"+psr.Value.Count.ToString());
            
            // Each call passes the same whole-drawing selection with a pair of layer names, and
            // several source names are paired with the same target name.
            LayerColorChange.LayerChange(psr, "DUCT-加压送风管设备", "M-空调-设备");
            LayerColorChange.LayerChange(psr, "DUCT-加压送风标注", "M-空调-设备标注");
            LayerColorChange.LayerChange(psr, "PIPE-空冷回水", "M-空调冷水-管道-回");
            LayerColorChange.LayerChange(psr, "PIPE-空冷供水", "M-空调冷水-管道-供");
            LayerColorChange.LayerChange(psr, "VPIPE-空冷回水", "M-空调冷水-管道-回");
            LayerColorChange.LayerChange(psr, "VPIPE-空冷供水", "M-空调冷水-管道-供");
            LayerColorChange.LayerChange(psr, "DIM-空冷回水", "M-空调-设备");
            LayerColorChange.LayerChange(psr, "DIM-空冷供水", "M-空调-设备");
            LayerColorChange.LayerChange(psr, "DUCT-加压送风管", "M-送风-风管");
            LayerColorChange.LayerChange(psr, "DUCT-加压送风管中心线", "M-送风-风管中线");
            trans.Commit();
            trans.Dispose();
            doc.Editor.UpdateScreen(); //刷新【ACAD函数】 redraw
            doc.Editor.Regen();
        }
        /// <summary>
        /// 测试，选择多段线和块改颜色
        /// </summary>
        [CommandMethod("T3")]                   //注册一个新命令
        public void Test3()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;//获取当前活动文档
            Database db = doc.Database;//获取当前文档的数据库
            //使用编辑器请求用户选择对象
            PromptEntityResult per = doc.Editor.GetEntity(new PromptEntityOptions("\n请选择一个对象"));
            // A cancelled or failed pick ends the command before any transaction starts.
            if (per.Status != PromptStatus.OK) return;
            //开启事务
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                //获取用户选择的对象
                Entity entity = trans.GetObject(per.ObjectId, OpenMode.ForWrite) as Entity;
                if (entity is Polyline)
                {
                    // For a polyline, its color, color index, layer and block names are printed
                    // for inspection before the color is reset.
                    doc.Editor.WriteMessage("\n" + entity.Color);
                    doc.Editor.WriteMessage("\n" + entity.ColorIndex);
                    doc.Editor.WriteMessage("\n" + entity.Layer);
                    doc.Editor.WriteMessage("\n" + entity.BlockName);
                    doc.Editor.WriteMessage("\n" + (entity as Polyline).BlockName);
                    //将颜色改为随层
                    entity.ColorIndex = 256;
                }
                // This check is independent of the polyline branch, and an entity matches at most
                // one of them.
                if (entity is BlockReference)
                {
                    doc.Editor.WriteMessage("\n" + entity.BlockName);
                    doc.Editor.WriteMessage("\n!!!");
                    BlockReference br = entity as BlockReference;
                    br.ColorIndex = 256;
                    // The reference and the open transaction are handed to GetBlockSubEntity, so
                    // whatever it changes is committed below together with the color.
                    LayerColorChange.GetBlockSubEntity(doc, trans, br);
                }
                trans.Commit();
            }
            Application.UpdateScreen(); //刷新 【ACAD 命令】 redraw
            doc.Editor.UpdateScreen(); //刷新【ACAD函数】 redraw
        }

        [CommandMethod("T4")]                   //注册一个新命令
        public void Test4()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;//获取当前活动文档
            Database db = doc.Database;//获取当前文档的数据库
            //使用编辑器请求用户选择对象
            PromptEntityResult per = doc.Editor.GetEntity(new PromptEntityOptions("\n请选择一个对象"));
            if (per.Status != PromptStatus.OK) return;
            //开启事务
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                //获取用户选择的对象
                Entity entity = trans.GetObject(per.ObjectId, OpenMode.ForWrite) as Entity;
                if (entity is BlockReference)
                {
                    BlockReference br = entity as BlockReference;
                    // Only block references are acted on; any other pick commits the transaction
                    // with nothing changed.
                    LayerColorChange.GetBlockSubMoveNT(doc, trans, br);
                }
                trans.Commit();
            }
            Application.UpdateScreen(); //刷新 【ACAD 命令】 redraw
            doc.Editor.UpdateScreen(); //刷新【ACAD函数】 redraw
            doc.Editor.Regen();
        }
        /// <summary>
        /// 图纸名称修改
        /// </summary>
        [CommandMethod("MM")]                   //注册一个新命令
        public void TM()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;//获取当前活动文档
            Database db = doc.Database;//获取当前文档的数据库
            //开启事务
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                //获取用户选择对象
                PromptEntityResult TitleRes = doc.Editor.GetEntity(new PromptEntityOptions("\n请选择一个文字对象"));
                // Returning inside the using block disposes the transaction without committing,
                // and nothing has been changed yet at this point.
                if (TitleRes.Status != PromptStatus.OK) return;
                //获取用户选择的对象
                Entity TitleText = trans.GetObject(TitleRes.ObjectId, OpenMode.ForWrite) as Entity;
                string title = null;
                // Only single-line DBText is accepted; any other pick leaves title null and ends
                // the command below.
                if (TitleText is DBText)
                {
                    DBText Text = TitleText as DBText;
                    title = Text.TextString;
                    // Spaces and every occurrence of 1:100 are stripped, so a text FLOOR PLAN
                    // 1:100 becomes FLOORPLAN.
                    title = title.Replace(" ", "");
                    title = title.Replace("1:100", "");
                    doc.Editor.WriteMessage("\n" + title);
                }
                if (title == null)
                {
                    return;
                }
                //请求用户选择对象
                PromptEntityResult tuqian = doc.Editor.GetEntity(new PromptEntityOptions("\n请选择一个图签对象"));
                // Cancelling the title-block pick also returns without committing, leaving the
                // drawing unchanged.
                if (tuqian.Status != PromptStatus.OK) return;
                Entity ent = trans.GetObject(tuqian.ObjectId, OpenMode.ForWrite) as Entity;
                if (ent is BlockReference)
                {
                    BlockReference br = ent as BlockReference;
                    // Every attribute whose tag equals the name exactly (a case-sensitive
                    // comparison) gets the title. Attributes are opened through
                    // ObjectId.GetObject, which uses the top transaction, so the writes commit
                    // with trans.
                    foreach (ObjectId att in br.AttributeCollection)
                    {
                        AttributeReference attRef = att.GetObject(OpenMode.ForWrite) as AttributeReference;
                        if (attRef.Tag == "图纸名称")
                        {
                            // The whole attribute text is replaced, not appended to.
                            attRef.TextString = title;
                        }
                    }
                }
                trans.Commit();
            }
            doc.Editor.UpdateScreen(); //刷新【ACAD函数】 redraw
        }
        /// <summary>
        /// 图纸号修改
        /// </summary>
        [CommandMethod("TH")]                   //注册一个新命令
        public void TH()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;//获取当前活动文档
            Database db = doc.Database;//获取当前文档的数据库
            //开启事务
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                // GetNewString returns "" on a cancel, which ends the command before any selection.
                string newNum = UserInput.GetNewString(doc, "图号");
                if (newNum == "")
                {
                    return;
                }
                //请求用户选择对象
                PromptEntityResult tuqian = doc.Editor.GetEntity(new PromptEntityOptions("\n请选择一个图签对象"));
                if (tuqian.Status != PromptStatus.OK) return;
                Entity ent = trans.GetObject(tuqian.ObjectId, OpenMode.ForWrite) as Entity;
                if (ent is BlockReference)
                {
                    BlockReference br = ent as BlockReference;
                    foreach (ObjectId att in br.AttributeCollection)
                    {
                        AttributeReference attRef = att.GetObject(OpenMode.ForWrite) as AttributeReference;
                        // As in MM, every attribute with this exact tag is overwritten; a block
                        // with no such tag is committed unchanged.
                        if (attRef.Tag == "图号")
                        {
                            attRef.TextString = newNum;
                        }
                    }
                }
                trans.Commit();
            }
            doc.Editor.UpdateScreen(); //刷新【ACAD函数】 redraw
        }
        /// <summary>
        /// 创建视口
        /// </summary>
        [CommandMethod("VP")]                   //注册一个新命令
        public void VP()
        {
            // VP, Layd, Layp, vd and TC below only forward to their helpers and add no transaction
            // or redraw of their own.
            ViewPortClass.CreateViewport();
        }
        /// <summary>
        /// 更改空间图层
        /// </summary>
        [CommandMethod("Layd")]                   //注册一个新命令
        public void LayDuct()
        {
            LayerFreeze.SetDuct();
        }
        /// <summary>
        /// 更改空间图层
        /// </summary>
        [CommandMethod("Layp")]                   //注册一个新命令
        public void LayPipe()
        {
            LayerFreeze.SetPipe();
        }
        [CommandMethod("vd")]
        public void vd()
        {
            LayerFreeze.SetDuctInViewport();
        }
        [CommandMethod("TC")]                   //注册一个新命令
        public void TC()
        {
            HatchOper.GetHatchVertex();
        }


    }

}
