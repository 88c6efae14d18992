/*
 * Prompt helpers for the commands. Each wraps one Editor prompt and turns a cancelled or failed
 * prompt into a sentinel for the caller to check: -1 for numbers, an empty string for text.
 * GetNewDouble also remembers the last accepted value for each prompt label through INIOper.
 */
using System;
using System.Text;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;

namespace CADtest
{
    class UserInput
    {
        public static double GetNewDouble(Document doc, string message)
        {
            PromptDoubleOptions dblOps = new PromptDoubleOptions("\n请输入"+message);
            // The prompt label doubles as the INIOper key, so the default offered is whatever was
            // last accepted for that label; a successful answer below is written back under the
            // same key.
            dblOps.DefaultValue = System.Convert.ToDouble(INIOper.GetValue(message));
            dblOps.UseDefaultValue = true;
            dblOps.AllowNegative = false;
            // Only positive numbers are accepted, which keeps the -1 return distinguishable from
            // any real input.
            dblOps.AllowZero = false;
            PromptDoubleResult dblRes = doc.Editor.GetDouble(dblOps);
            if (dblRes.Status == PromptStatus.OK)
            {
                INIOper.SetValue(message, dblRes.Value.ToString());
                return dblRes.Value;
            }
            else if (dblRes.Status == PromptStatus.Cancel)
            {
                doc.Editor.WriteMessage("\n用户取消了输入");
                return -1;
            }
            // A non-OK status other than Cancel also returns -1, but without the cancel message.
            return -1;
        }

        public static Point3d GetNewPoint(Document doc)
        {
            PromptPointOptions ptOps = new PromptPointOptions("\n请选择插入点");
            PromptPointResult ptRes = doc.Editor.GetPoint(ptOps);
            if (ptRes.Status == PromptStatus.Cancel)
            {
                doc.Editor.WriteMessage("\n用户取消了输入");
            }

            // The point is returned even when the prompt did not succeed; callers compare it with
            // the origin to decide whether to stop.
            return ptRes.Value;
        }

        public static string GetNewString(Document doc,string message)
        {
            PromptStringOptions strOps = new PromptStringOptions("\n请输入" + message);
            strOps.AllowSpaces = false;
            PromptResult strRes = doc.Editor.GetString(strOps);
            if (strRes.Status == PromptStatus.OK)
            {
                return strRes.StringResult;
            }
            else if (strRes.Status == PromptStatus.Cancel)
            {
                doc.Editor.WriteMessage("\n用户取消了输入");
                return "";
            }
            return "";
        }

    }
}
