// Stand-in for AutoCAD's application, document and command-line editor
// (Autodesk.AutoCAD.Runtime, .ApplicationServices, .EditorInput). The editor reads the user's
// answers, one line each, from the document's input and writes prompts and messages to its output.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Runtime
{
    [AttributeUsage(AttributeTargets.Method)]
    public class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string globalName) { GlobalName = globalName; }
        public string GlobalName { get; }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static class Application
    {
        public static DocumentManager DocumentManager { get; } = new DocumentManager();
        /// <summary>
        /// Does nothing in this stub, unlike AutoCAD, where it refreshes the application window.
        /// </summary>
        public static void UpdateScreen() { }
    }

    public class DocumentManager
    {
        public Document MdiActiveDocument { get; set; }
    }

    public class Document
    {
        public Document(Database database, TextReader input, TextWriter output)
        {
            Database = database;
            Editor = new Editor(this, input, output);
        }
        public Database Database { get; }
        public Editor Editor { get; }
    }

    public static class HostApplicationServices
    {
        public static Database WorkingDatabase => Application.DocumentManager.MdiActiveDocument?.Database;
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    using Autodesk.AutoCAD.ApplicationServices;

    public enum PromptStatus { OK, Cancel, None, Error }

    public abstract class PromptOptions
    {
        protected PromptOptions(string message) { Message = message; }
        public string Message { get; set; }
    }
    public class PromptEntityOptions : PromptOptions { public PromptEntityOptions(string m) : base(m) { } }
    public class PromptPointOptions : PromptOptions { public PromptPointOptions(string m) : base(m) { } }
    public class PromptStringOptions : PromptOptions
    {
        public PromptStringOptions(string m) : base(m) { }
        public bool AllowSpaces { get; set; }
    }
    public class PromptDoubleOptions : PromptOptions
    {
        public PromptDoubleOptions(string m) : base(m) { }
        public double DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        public bool AllowNegative { get; set; } = true;
        public bool AllowZero { get; set; } = true;
    }

    public class PromptResult
    {
        internal PromptResult(PromptStatus status, string text = "") { Status = status; StringResult = text; }
        public PromptStatus Status { get; }
        public string StringResult { get; }
    }
    public class PromptEntityResult : PromptResult
    {
        internal PromptEntityResult(PromptStatus status, ObjectId id) : base(status) { ObjectId = id; }
        public ObjectId ObjectId { get; }
    }
    public class PromptPointResult : PromptResult
    {
        internal PromptPointResult(PromptStatus status, Point3d value) : base(status) { Value = value; }
        public Point3d Value { get; }
    }
    public class PromptDoubleResult : PromptResult
    {
        internal PromptDoubleResult(PromptStatus status, double value) : base(status) { Value = value; }
        public double Value { get; }
    }
    public class SelectionSet
    {
        private readonly ObjectId[] ids;
        internal SelectionSet(ObjectId[] ids) { this.ids = ids; }
        public int Count => ids.Length;
        public ObjectId[] GetObjectIds() => (ObjectId[])ids.Clone();
    }
    public class PromptSelectionResult : PromptResult
    {
        internal PromptSelectionResult(PromptStatus status, SelectionSet value) : base(status) { Value = value; }
        public SelectionSet Value { get; }
    }

    public class Editor
    {
        private readonly Document document;
        private readonly TextReader input;
        private readonly TextWriter output;

        internal Editor(Document document, TextReader input, TextWriter output)
        {
            this.document = document;
            this.input = input;
            this.output = output;
        }

        public void WriteMessage(string message) { output.Write(message); output.Flush(); }
        /// <summary>
        /// Both do nothing here, unlike AutoCAD, where they repaint the display and regenerate the
        /// drawing's graphics.
        /// </summary>
        public void UpdateScreen() { }
        public void Regen() { }

        /// <summary>Writes the prompt and reads one answer; null where it is cancelled (^C or the end).</summary>
        private string Ask(string prompt)
        {
            WriteMessage(prompt + ": ");
            string line = input.ReadLine();
            if (line != null) output.WriteLine(line);
            return line == null || line.Trim() == "^C" ? null : line.Trim();
        }

        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            while (true)
            {
                string answer = Ask(options.Message);
                if (answer == null) return new PromptPointResult(PromptStatus.Cancel, Point3d.Origin);
                string[] parts = answer.Split(',');
                double[] values = new double[parts.Length];
                bool ok = parts.Length >= 2 && parts.Length <= 3;
                for (int i = 0; ok && i < parts.Length; i++)
                    ok = double.TryParse(parts[i], NumberStyles.Float, CultureInfo.InvariantCulture, out values[i]);
                if (ok) return new PromptPointResult(PromptStatus.OK, new Point3d(values[0], values[1], parts.Length == 3 ? values[2] : 0));
                WriteMessage("Invalid point.\n");
            }
        }

        public PromptDoubleResult GetDouble(PromptDoubleOptions options)
        {
            while (true)
            {
                string answer = Ask(options.Message + (options.UseDefaultValue ? " <" + options.DefaultValue.ToString(CultureInfo.InvariantCulture) + ">" : ""));
                if (answer == null) return new PromptDoubleResult(PromptStatus.Cancel, 0);
                if (answer == "")
                    return options.UseDefaultValue ? new PromptDoubleResult(PromptStatus.OK, options.DefaultValue)
                                                   : new PromptDoubleResult(PromptStatus.None, 0);
                if (!double.TryParse(answer, NumberStyles.Float, CultureInfo.InvariantCulture, out double value))
                    WriteMessage("Requires numeric value.\n");
                else if ((value < 0 && !options.AllowNegative) || (value == 0 && !options.AllowZero))
                    WriteMessage("Value must be positive and nonzero.\n");
                else
                    return new PromptDoubleResult(PromptStatus.OK, value);
            }
        }

        public PromptResult GetString(PromptStringOptions options)
        {
            string answer = Ask(options.Message);
            if (answer == null) return new PromptResult(PromptStatus.Cancel);
            if (!options.AllowSpaces && answer.Contains(' ')) answer = answer.Substring(0, answer.IndexOf(' '));
            return new PromptResult(PromptStatus.OK, answer);
        }

        /// <summary>Picks the entity of model or paper space whose handle is typed.</summary>
        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            Database db = document.Database;
            while (true)
            {
                string answer = Ask(options.Message);
                if (answer == null) return new PromptEntityResult(PromptStatus.Cancel, ObjectId.Null);
                if (answer == "") return new PromptEntityResult(PromptStatus.None, ObjectId.Null);
                // The object is chosen by its typed handle, matched without case across model and
                // paper space, unlike AutoCAD, where the user clicks it on screen.
                Entity picked = db.ModelSpace.Entities.Concat(db.PaperSpace.Entities)
                    .FirstOrDefault(e => string.Equals(e.Handle, answer, StringComparison.OrdinalIgnoreCase));
                if (picked != null) return new PromptEntityResult(PromptStatus.OK, picked.ObjectId);
                WriteMessage("*Invalid selection*\n");
            }
        }

        public PromptSelectionResult SelectAll()
        {
            ObjectId[] ids = document.Database.ModelSpace.ToArray();
            return ids.Length == 0 ? new PromptSelectionResult(PromptStatus.Error, null)
                                   : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }
    }
}
