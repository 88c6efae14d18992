using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.GraphicsInterface;
namespace CADtest
{
    class TextOper//文字注释类
    {
        /// <summary>
        /// 创建多行文字
        /// </summary>
        /// <param name="trans">事务</param>
        /// <param name="db">数据库</param>
        /// <param name="_contents">文字内容</param>
        /// <param name="_loc">位置</param>
        /// <param name="_width">宽度</param>
        /// <returns></returns>
        public static MText CreateNewMtext(Transaction trans, Database db, string _contents, Point3d _loc, double _width)
        {
            //实例化Mtext对象
            MText mt = new MText();
            //获取文字样式
            TextStyleTable tst = trans.GetObject(db.TextStyleTableId, OpenMode.ForWrite) as TextStyleTable;
            //获取文字样式ID
            ObjectId textIdGbxw = TextOper.GetIdFromSymbolTable(tst, "HJ-gbxwxt");
            //多行文字赋值
            mt.Contents = _contents;
            // Style is Null when "HJ-gbxwxt" is missing from the table.
            mt.TextStyleId = textIdGbxw;
            mt.TextHeight = 300;
            mt.Width = _width;
            //设置文字插入点
            mt.Location = _loc;
            // Location is the text's center point.
            mt.Attachment = AttachmentPoint.MiddleCenter;
            //返回创建的多行文字
            return mt;
        }
        /// <summary>
        /// 创建单行文字
        /// </summary>
        /// <param name="trans"></param>
        /// <param name="db"></param>
        /// <param name="_contents"></param>
        /// <param name="_loc"></param>
        /// <returns></returns>
        public static DBText CreateNewDBtext(Transaction trans, Database db, string _contents, Point3d _loc)
        {
            //实例化DBText对象
            DBText dlable = new DBText();
            //设置文字样式
            TextStyleTable tst = trans.GetObject(db.TextStyleTableId, OpenMode.ForWrite) as TextStyleTable;
            ObjectId textIdGbxw = TextOper.GetIdFromSymbolTable(tst, "HJ-gbxwxt");
            //单行文字赋值
            dlable.Position = _loc;
            dlable.Height = 300;
            dlable.TextStyleId = textIdGbxw;
            dlable.TextString = _contents;
            dlable.HorizontalMode = TextHorizontalMode.TextLeft;
            dlable.VerticalMode = TextVerticalMode.TextVerticalMid;
            // With a non-default alignment, the alignment point is what positions the text, so it
            // is set to the same point as Position.
            dlable.AlignmentPoint = dlable.Position;
            //返回创建的单行文字
            return dlable;
        }
        /// <summary>
        /// CAD文字样式编辑
        /// </summary>
        /// <param name="acDoc"></param>
        /// <param name="name"></param>
        /// <param name="smallfont"></param>
        /// <param name="bigfont"></param>
        /// <param name="height"></param>
        /// <param name="xscale"></param>
        /// <returns></returns>
        public static ObjectId AddTextStyle(Document acDoc, string name, string smallfont, string bigfont, double height, double xscale)
        {
            //Get a reference to the editor   
            Editor ed = acDoc.Editor;
            //Get a reference to the database   

            Database acCurDb = HostApplicationServices.WorkingDatabase;
            //Start a transaction so we can interact with the database   

            using (Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
            {
                //First we'll check that the textstyle doesn't already exist according to our method   
                TextStyleTable table = (TextStyleTable)(acTrans.GetObject(acCurDb.TextStyleTableId, OpenMode.ForRead));
                // Existing style is returned unchanged; its fonts, height and scale are not
                // updated.
                ObjectId styleId = GetIdFromSymbolTable(table, name);
                if (styleId == ObjectId.Null)
                {
                    ed.WriteMessage("No");
                    //OK - we can create it   
                    TextStyleTableRecord textStyleRec = new TextStyleTableRecord();
                    textStyleRec.Name = name;//样式名   
                    textStyleRec.FileName = smallfont;//小字体   
                    textStyleRec.BigFontFileName = bigfont;//大字体   
                    textStyleRec.TextSize = height;//文字高度   
                    textStyleRec.XScale = xscale;//长宽比例   
                    //Now add it to the textstyle table   
                    table.UpgradeOpen();
                    // Commit only happens on the create path; otherwise the transaction is
                    // disposed without commit, which changes nothing because nothing was written.
                    styleId = table.Add(textStyleRec);
                    //and to the transaction   
                    acTrans.AddNewlyCreatedDBObject(textStyleRec, true);
                    //And commit the transaction   
                    acTrans.Commit();
                }
                return styleId;
            }
        }

        /// <summary>
        /// 根据编辑器接口对象来回去相应的ObjectId
        /// </summary>
        /// <param name="st"></param>
        /// <param name="key"></param>
        /// <returns></returns>
        public static ObjectId GetIdFromSymbolTable(SymbolTable st, string key)//标准格式
        {
            // Opens its own transaction on the working database, which may differ from the table's
            // database.
            Database db = HostApplicationServices.WorkingDatabase;
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                if (st.Has(key))
                {
                    // We'll start with the simple, non-looping way:   
                    ObjectId id = st[key];
                    //However this might fail if the object has been erased and we've not been given an UnknownDbObject   
                    //If we have the "correct" one, we'll return it   
                    if (!id.IsErased) return id;
                    //Else we loop through to which desired name hasn't been erased   
                    foreach (ObjectId tableId in st)
                    {
                        // Skips erased records sharing the name so a live duplicate can still be
                        // found.
                        if (!tableId.IsErased)
                        {
                            SymbolTableRecord record = (SymbolTableRecord)trans.GetObject(tableId, OpenMode.ForRead);
                            if (record.Name == key) return tableId;
                        }
                    }
                }
                trans.Commit();
            }
            // Null means not found or every match is erased; callers compare against
            // ObjectId.Null.
            return ObjectId.Null;

        }
    }
}
