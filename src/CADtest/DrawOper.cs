/*
 * Adds a fixed circle, centred at (10,10,0) with radius 2 and normal along Z, to the current space
 * of the working database and commits it.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
namespace CADtest
{
    /// <summary>
    /// 绘制操作
    /// </summary>
    class DrawOper
    {
        /// <summary>
        /// 创建圆
        /// </summary>
        public static void CreateCircle()
        {
            // Without a using block, the transaction is committed and disposed explicitly at the
            // end.
            Transaction trans = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction();//开启事务
            Circle cl = new Circle(new Point3d(10, 10, 0), Vector3d.ZAxis, 2);
            BlockTable bt = trans.GetObject(HostApplicationServices.WorkingDatabase.BlockTableId, OpenMode.ForRead) as BlockTable;
            // CurrentSpaceId is model space or the active layout's paper space, whichever is
            // current.
            BlockTableRecord btr = trans.GetObject(HostApplicationServices.WorkingDatabase.CurrentSpaceId, OpenMode.ForWrite) as BlockTableRecord;//获取块表记录

            btr.AppendEntity(cl);
            trans.AddNewlyCreatedDBObject(cl, true);            //通知系统对象已经添加

            trans.Commit();
            trans.Dispose();
        }
    }
}
