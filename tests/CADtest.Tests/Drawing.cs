/*
 * Builds in-memory drawings for tests and hands them to commands the way the host would. A Drawing
 * owns one Database and one StringWriter. Helpers add layers, blocks and entities to the Database.
 * Open installs it as the active document with scripted answers, and Run then invokes a command
 * and returns everything written to Output. Open must run before any command that reads the active
 * document.
 */
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace CADtest.Tests
{
    /// <summary>A drawing built in a test, made the active document as the host makes it.</summary>
    internal sealed class Drawing
    {
        /// <summary>
        /// Created with default content and no document, so the symbol tables and both layout
        /// blocks exist before any helper opens them.
        /// </summary>
        public readonly Database Db = new Database(true, true);
        /// <summary>
        /// Every Open reuses this writer, so text from earlier runs stays in it and Run returns the
        /// whole accumulated log.
        /// </summary>
        public readonly StringWriter Output = new StringWriter();

        /// <summary>
        /// Every new drawing gets this text style before any command runs.
        /// </summary>
        public Drawing()
        {
            ((TextStyleTable)Db.TextStyleTableId.GetObject(OpenMode.ForWrite)).Add(new TextStyleTableRecord { Name = "HJ-gbxwxt" });
        }

        public BlockTable Blocks => (BlockTable)Db.BlockTableId.GetObject(OpenMode.ForRead);
        public BlockTableRecord Model => (BlockTableRecord)Blocks[BlockTableRecord.ModelSpace].GetObject(OpenMode.ForWrite);
        public BlockTableRecord Paper => (BlockTableRecord)Blocks[BlockTableRecord.PaperSpace].GetObject(OpenMode.ForWrite);

        public LayerTableRecord Layer(string name, short color = 1)
        {
            // Opened for write up front so a missing layer can be added in the same call.
            var layers = (LayerTable)Db.LayerTableId.GetObject(OpenMode.ForWrite);
            // An existing layer is returned as found, and the color argument is then ignored.
            if (layers.Has(name)) return (LayerTableRecord)layers[name].GetObject(OpenMode.ForRead);
            var layer = new LayerTableRecord { Name = name, Color = Color.FromColorIndex(ColorMethod.ByAci, color) };
            layers.Add(layer);
            return layer;
        }

        public T Add<T>(T entity, string layer = null, BlockTableRecord space = null) where T : Entity
        {
            (space ?? Model).AppendEntity(entity);
            // The layer is created on first use and is assigned only after the entity has been
            // appended to its space.
            if (layer != null) entity.SetLayerId(Layer(layer).ObjectId, false);
            return entity;
        }

        public BlockTableRecord Block(string name, params Entity[] entities)
        {
            var block = new BlockTableRecord { Name = name };
            Blocks.Add(block);
            // The entities go into the block definition, not into model space.
            foreach (Entity e in entities) block.AppendEntity(e);
            return block;
        }

        public static Polyline Rectangle(double x, double y, double width, double height)
        {
            // Vertices have zero bulge and width and, for positive width and height, run
            // counterclockwise from (x, y); Closed supplies the edge back to the start, so
            // Rectangle(0, 0, 10, 5) gives (0,0), (10,0), (10,5), (0,5).
            var pl = new Polyline { Closed = true };
            pl.AddVertexAt(0, new Point2d(x, y), 0, 0, 0);
            pl.AddVertexAt(1, new Point2d(x + width, y), 0, 0, 0);
            pl.AddVertexAt(2, new Point2d(x + width, y + height), 0, 0, 0);
            pl.AddVertexAt(3, new Point2d(x, y + height), 0, 0, 0);
            return pl;
        }

        /// <summary>
        /// Only sets the layer; the entity still has to be appended, for example through Block or
        /// Add.
        /// </summary>
        public static T On<T>(T entity, LayerTableRecord layer) where T : Entity
        {
            entity.SetLayerId(layer.ObjectId, false);
            return entity;
        }

        /// <summary>The answer that picks the entity: its handle.</summary>
        public static string Pick(Entity e) => e.ObjectId.ToString().Trim('(', ')');

        /// <summary>Runs a command with the answers, one a line, as the host feeds them.</summary>
        public string Run(string answers, System.Action<CommandClass> command)
        {
            // The document is installed before the command object is created, so the command sees
            // this drawing and these answers.
            Open(answers);
            command(new CommandClass());
            // A command leaves no transaction open, whichever way it ends.
            Xunit.Assert.Equal(0, Db.TransactionManager.NumberOfActiveTransactions);
            return Output.ToString();
        }

        /// <summary>
        /// Each call wraps the same Database and Output in a new Document and replaces the active
        /// one.
        /// </summary>
        public Document Open(string answers) =>
            Application.DocumentManager.MdiActiveDocument = new Document(Db, new StringReader(answers), Output);

        /// <summary>
        /// Opens every object in the space for read and keeps only those of type T, in the order
        /// the space holds them.
        /// </summary>
        public T[] All<T>(BlockTableRecord space = null) =>
            (space ?? Model).Cast<ObjectId>().Select(id => id.GetObject(OpenMode.ForRead)).OfType<T>().ToArray();

        /// <summary>
        /// Points come back in vertex index order, without bulges.
        /// </summary>
        public static Point2d[] Vertices(Polyline pl) =>
            Enumerable.Range(0, pl.NumberOfVertices).Select(pl.GetPoint2dAt).ToArray();
    }
}
