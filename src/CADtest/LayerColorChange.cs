/*
 * Rewrites colours, layers and text styles in the active drawing. Each public method opens its own
 * transaction on the document database, then commits and disposes it. Layer lookups go through
 * LayOper.GetLayIdByName, and text-style lookups go through TextOper.GetIdFromSymbolTable with the
 * style name HJ-gbxwxt. The two block walkers instead use a transaction supplied by the caller and
 * recurse into nested block references. They edit block definitions, so every insertion of a
 * definition sees the change. The selection-based methods need a selection result whose Value is
 * populated.
 */
using System;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;

namespace CADtest
{
    class LayerColorChange//改图层颜色（改成灰色或者黑色）
    {
        /// <summary>
        /// Walks every layer in the layer table, opening each for write, and sets colour index 8 or
        /// 7 from substrings of the layer name; layers matching neither test are left as they are.
        /// </summary>
        public static void SetColor8()//改成灰色
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Transaction trans = db.TransactionManager.StartTransaction();
            LayerTable lt = trans.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable;

            foreach (ObjectId layerId in lt)//遍历图层表
            {
                LayerTableRecord layer = trans.GetObject(layerId, OpenMode.ForWrite) as LayerTableRecord;
                // These are substring tests, not prefix tests, so a name such as "XS-1" also
                // matches "S-".
                if (layer.Name.Contains("A-") || layer.Name.Contains("S-")||layer.Name.Contains("G-轴网-标注"))
                {
                   
                    layer.Color = Color.FromColorIndex(ColorMethod.ByColor, 8);//修改颜色
                    
                }
                // Runs after the grey test, so a layer such as "A-墙体" is first set to 8 and then
                // overwritten with 7; swapping the two blocks would change the result.
                if (layer.Name.Contains("G-轴网-轴号") || layer.Name.Contains("A-门窗")|| layer.Name.Contains("A-墙体") || layer.Name.Contains("A-幕墙"))
                {
                    // Names containing 编号 keep whatever the first test gave them, so "A-门窗编号"
                    // stays at 8.
                    if (!layer.Name.Contains("编号"))
                    {
                        layer.Color = Color.FromColorIndex(ColorMethod.ByColor, 7);//黑色
                    }

                }
            }
            trans.Commit();
            trans.Dispose();
            // The screen update and regen run after the commit so that the redraw shows the new
            // layer colours.
            doc.Editor.UpdateScreen();//清理重绘
            doc.Editor.Regen();//再生模型
        }
        /// <summary>
        /// 图层改名封装
        /// </summary>
        /// <param name="entsRes"></param>
        /// <param name="oldLayer"></param>
        /// <param name="newLayer"></param>
        public static void LayerChange(PromptSelectionResult entsRes, string oldLayer, string newLayer)
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Transaction trans = db.TransactionManager.StartTransaction();
            // GetObjectIds is read straight from Value, so the caller must pass a successful
            // selection result.
            ObjectId[] ids = entsRes.Value.GetObjectIds();
            Entity ent;
            foreach (ObjectId id in ids)
            {
                ent = (Entity)trans.GetObject(id, OpenMode.ForWrite);
                // This is an exact, case-sensitive comparison of the entity's layer name; entities
                // on any other layer are left untouched, including their text style.
                if (ent.Layer == oldLayer)//图层遍历
                {
                    doc.Editor.WriteMessage("\n" + ent.Layer);
                    // GetLayIdByName returns ObjectId.Null when newLayer is not in the layer
                    // table, and it rescans the whole table for every matching entity.
                    ent.SetLayerId(LayOper.GetLayIdByName(trans, db, newLayer), false);
                    // DBText and MText are handled separately because each exposes its own
                    // TextStyleId; the text style table is reopened for each text entity.
                    if (ent is DBText)
                    {
                        (ent as DBText).TextStyleId = TextOper.GetIdFromSymbolTable((TextStyleTable)trans.GetObject(db.TextStyleTableId, OpenMode.ForWrite), "HJ-gbxwxt");
                    }
                    if (ent is MText)
                    {
                        (ent as MText).TextStyleId = TextOper.GetIdFromSymbolTable((TextStyleTable)trans.GetObject(db.TextStyleTableId, OpenMode.ForWrite), "HJ-gbxwxt");
                    }
                }


            }
            trans.Commit();
            trans.Dispose();
        }

        /// <summary>
        /// Applies the same text-style rewrite as LayerChange, but to every DBText and MText in the
        /// selection regardless of layer; other entity types are opened for write and left
        /// unchanged.
        /// </summary>
        public static void LayerChange2(PromptSelectionResult entsRes )
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Transaction trans = db.TransactionManager.StartTransaction();
            ObjectId[] ids = entsRes.Value.GetObjectIds();
            Entity ent;
            foreach (ObjectId id in ids)
            {
                ent = (Entity)trans.GetObject(id, OpenMode.ForWrite);
    
                    
                     if (ent is DBText)
                    {
                        (ent as DBText).TextStyleId = TextOper.GetIdFromSymbolTable((TextStyleTable)trans.GetObject(db.TextStyleTableId, OpenMode.ForWrite), "HJ-gbxwxt");
                    }
                    if (ent is MText)
                    {
                        (ent as MText).TextStyleId = TextOper.GetIdFromSymbolTable((TextStyleTable)trans.GetObject(db.TextStyleTableId, OpenMode.ForWrite), "HJ-gbxwxt");
                    }
                
            }
            trans.Commit();
            trans.Dispose();
        }


        /// <summary>
        /// 遍历块实体函数
        /// </summary>
        /// <param name="doc"></param>
        /// <param name="trans"></param>
        /// <param name="blockObject"></param>
        public static void GetBlockSubEntity(Document doc, Transaction trans, BlockReference blockObject)
        {
            // Opens the block definition, not the reference, so edits here reach all insertions of
            // this block; recursion depth follows the nesting depth of blocks.
            BlockTableRecord record = trans.GetObject(blockObject.BlockTableRecord, OpenMode.ForWrite) as BlockTableRecord;

            foreach (ObjectId id in record)
            {
                Entity ent = trans.GetObject(id, OpenMode.ForWrite) as Entity;

                // Nested references are walked first, and then the reference entity itself also
                // receives the ByLayer colour below.
                if (ent is BlockReference)
                {
                    GetBlockSubEntity(doc, trans, ent as BlockReference);
                }
                // 256 is the ByLayer colour index, so the entity takes its colour from its layer.
                ent.ColorIndex = 256;
                LayerTableRecord lay = (LayerTableRecord)trans.GetObject(ent.LayerId, OpenMode.ForWrite);

                // A layer already at 8 or 7 is kept, and any other layer whose name lacks M- and
                // G- turns grey. Example: a layer at index 1 named "A-家具" becomes 8, while "M-风管"
                // keeps index 1.
                if (lay.Color != Color.FromColorIndex(ColorMethod.ByColor, 8) & lay.Color != Color.FromColorIndex(ColorMethod.ByColor, 7) )
                {
                    if (!lay.Name.Contains("M-") && (!lay.Name.Contains("G-")))
                    {
                        lay.Color = Color.FromColorIndex(ColorMethod.ByColor, 8);
                    }
                }

            }
        }
        /// <summary>
        /// 分割块
        /// </summary>
        /// <param name="doc"></param>
        /// <param name="trans"></param>
        /// <param name="blockObject"></param>
        public static void GetBlockSubMoveNT(Document doc, Transaction trans, BlockReference blockObject)
        {
            // Moves entities on layers whose names contain M- by 200000 drawing units along Y
            // inside the block definition; because the definition is edited, every insertion is
            // affected.
            BlockTableRecord record = trans.GetObject(blockObject.BlockTableRecord, OpenMode.ForWrite) as BlockTableRecord;

            foreach (ObjectId id in record)
            {
                Entity ent = trans.GetObject(id, OpenMode.ForWrite) as Entity;
                LayerTableRecord lay = (LayerTableRecord)trans.GetObject(ent.LayerId, OpenMode.ForWrite);
                // Only references on non-M- layers are recursed into; a reference on an M- layer
                // is moved as a whole by the block below instead.
                if (ent is BlockReference && !lay.Name.Contains("M-"))
                {
                    GetBlockSubMoveNT(doc, trans, ent as BlockReference);
                }

                if (lay.Name.Contains("M-"))
                {
                    // The displacement is (0, 200000, 0) minus the origin, which gives a pure Y
                    // shift of 200000.
                    Point3d point1 = new Point3d(0, 200000, 0);
                    Point3d point2 = Point3d.Origin;
                    Vector3d displacement = point1 - point2;
                    Matrix3d newMatrix = Matrix3d.Displacement(displacement);

                    ent.TransformBy(newMatrix);

                }


            }
        }
    }

    /// <summary>
    /// 图层操作
    /// </summary>
    class LayOper
    {
        /// <summary>
        /// 按名称获取图层的ObjectID
        /// </summary>
        /// <param name="trans">事务</param>
        /// <param name="db">数据库</param>
        /// <param name="name">图层名</param>
        /// <returns>ObjectId</returns>
        public static ObjectId GetLayIdByName(Transaction trans, Database db, string name)
        {
            // Scans the layer table linearly with exact name comparison and returns the first
            // match, or ObjectId.Null when no layer has that name.
            ObjectId layId = ObjectId.Null;
            LayerTable lt = trans.GetObject(db.LayerTableId,
                OpenMode.ForRead) as LayerTable;//获取图层表
            foreach (ObjectId layerId in lt)//遍历图层表
            {
                LayerTableRecord layer = trans.GetObject(layerId, OpenMode.ForRead) as LayerTableRecord;
                if (layer.Name == name)
                {
                    layId = layer.ObjectId;
                    break;
                }
            }
            return layId;
        }
    }
}
