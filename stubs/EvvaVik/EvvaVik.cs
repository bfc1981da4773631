// Stand-in for the EvvaVik GIS library, a third-party ActiveX/COM component that can't be had
// here. It holds only the types and members that DDMSprocess and its wrappers call, doing the
// real work through NetTopologySuite (geometry) and NetTopologySuite.IO.Esri.Shapefile
// (.shp/.shx/.dbf). Map drawing is not rebuilt.
namespace EvvaVik {
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using NetTopologySuite.Geometries;
    using NetTopologySuite.IO.Esri;
    using NetTopologySuite.IO.Esri.Dbf;
    using NetTopologySuite.IO.Esri.Dbf.Fields;

    public enum XGIS_FieldType { String, Float }

    public enum XGIS_ShapeType { Unknown, Polygon }

    public enum XGIS_InsideType { Inside }

    public enum XGIS_TopologyCombineType { Intersection }

    /// <summary>
    /// Declared for the print-preview wrapper only; nothing here implements that control.
    /// </summary>
    public enum XAlign { }

    public enum XBevelCut { }

    public enum XBorderStyle { }

    public interface IXGIS_ControlPrintPreviewEvents { }

    public interface IXGIS_ControlPrintPreview {
        int DelphiObj { get; }
        bool IsLastPage { get; }
        XGIS_Viewer GIS_Viewer { get; set; }
        XAlign Align { get; set; }
        XBevelCut BevelInner { get; set; }
        XBevelCut BevelOuter { get; set; }
        XBorderStyle BorderStyle { get; set; }
        bool Ctl3D { get; set; }
        uint Color { get; set; }
        bool Enabled { get; set; }
        bool ParentColor { get; set; }
        bool ParentCtl3D { get; set; }
        bool Visible { get; set; }
        bool ParentBackground { get; set; }
        bool DoubleBuffered { get; set; }
        bool AlignDisabled { get; }
        int VisibleDockClientCount { get; }
        int HWnd { get; }
        bool IsPrinter { get; }
        int BevelWidth { get; set; }
        int BorderWidth { get; set; }
        int HelpContextId { get; set; }
        int TabOrder { get; set; }
        bool TabStop { get; set; }
        void AttachDelphiObj(int _obj, bool _own);
        void Resize();
        void Paint();
        string Preview(int _pagenumber);
        void Print_();
        int DrawTextBiDiModeFlagsReadingOnly();
        void InitiateAction();
        bool IsRightToLeft();
        bool UseRightToLeftReading();
        bool UseRightToLeftScrollBar();
        void SetSubComponent(bool isSubComponent);
        void AboutBox();
    }

    public interface IXGIS_Shape {
        XGIS_Params Params { get; }
        double Area { get; }
        double Length();
        IXGIS_Shape MakeEditable();
        object GetField(string name);
        void SetField(string name, object value);
        void CopyFields(IXGIS_Shape shape);
        bool IsInsidePolygon(IXGIS_Shape polygon, XGIS_InsideType insideType);
    }

    public interface IXGIS_LayerVector {
        string Path { get; set; }
        bool IsOpened { get; }
        Envelope Extent { get; }
        List<IXGIS_Shape> Items { get; }
        void Open();
        IXGIS_Shape FindFirst(Envelope extent, string query = "", IXGIS_Shape shape = null, string de9im = "", bool skipDeleted = false);
        IXGIS_Shape FindNext();
        int FindField(string name);
        void AddField(string name, XGIS_FieldType type, int width, int decimals);
        void ImportLayer(IXGIS_LayerVector layer, Envelope extent, XGIS_ShapeType type);
        void ExportLayer(IXGIS_LayerVector layer, Envelope extent, XGIS_ShapeType type, string scope = "");
    }

    public interface IXGIS_LayerSHP : IXGIS_LayerVector {
        void Build(string path, Envelope extent, XGIS_ShapeType type);
        void ImportStructure(IXGIS_LayerVector layer);
        IXGIS_Shape AddShape(IXGIS_Shape shape, bool copyAttributes);
        void SaveAll();
    }

    public class XGIS_SymbolList { }

    public class XGIS_LayerAbstract { }

    /// <summary>
    /// Drawing parameters of a shape; only the area colour, an OLE colour, is kept.
    /// </summary>
    public class XGIS_Params {
        public XGIS_ParamsArea Area { get; } = new XGIS_ParamsArea();
    }

    public class XGIS_ParamsArea {
        public int Color { get; set; }
    }

    public class XGIS_Utils {
        public Envelope GisWholeWorld { get { return new Envelope(double.MinValue, double.MaxValue, double.MinValue, double.MaxValue); } }

        public Envelope GisNoWorld { get { return new Envelope(); } }

        /// <summary>
        /// Shapefiles are the only kind the stand-in knows; any other file fails to open.
        /// </summary>
        public XGIS_LayerAbstract GisCreateLayer(string name, string path) {
            return new XGIS_LayerSHP { Path = path };
        }
    }

    public class XGIS_Topology {
        /// <summary>
        /// Returns the intersection as a new shape with no layer, or null when they don't meet.
        /// </summary>
        public IXGIS_Shape Combine(IXGIS_Shape shapeA, IXGIS_Shape shapeB, XGIS_TopologyCombineType combineType) {
            Geometry result = ((XGIS_Shape)shapeA).Geometry.Intersection(((XGIS_Shape)shapeB).Geometry);
            return result.IsEmpty ? null : new XGIS_Shape(null, result);
        }
    }

    /// <summary>
    /// The viewer keeps its layers; drawing them is not rebuilt.
    /// </summary>
    public class XGIS_Viewer {
        public List<IXGIS_LayerVector> Items { get; } = new List<IXGIS_LayerVector>();

        public void Open(string path) {
            Items.Clear();
            Add((IXGIS_LayerVector)new XGIS_Utils().GisCreateLayer("", path));
        }

        public void Add(IXGIS_LayerVector layer) {
            if (!layer.IsOpened) {
                layer.Open();
            }
            Items.Add(layer);
        }

        public void FullExtent() { }
    }

    public class XGIS_Shape : IXGIS_Shape {
        internal readonly XGIS_LayerSHP Layer;
        internal readonly Geometry Geometry;
        internal readonly Dictionary<string, object> Values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        internal XGIS_Shape(XGIS_LayerSHP layer, Geometry geometry) {
            Layer = layer;
            Geometry = geometry;
        }

        public XGIS_Params Params { get; } = new XGIS_Params();

        public double Area { get { return Geometry.Area; } }

        public double Length() {
            return Geometry.Length;
        }

        public IXGIS_Shape MakeEditable() {
            return this;
        }

        public object GetField(string name) {
            object value;
            return Values.TryGetValue(name, out value) ? value : null;
        }

        /// <summary>
        /// Text is cut to the field's width, as dBASE stores it; numbers are kept as doubles.
        /// </summary>
        public void SetField(string name, object value) {
            int index = Layer.FindField(name);
            if (index < 0) {
                throw new ArgumentException("Field " + name + " does not exist");
            }
            DbfField field = Layer.Fields[index];
            if (value != null && field.FieldType == DbfType.Character) {
                string text = Convert.ToString(value, CultureInfo.InvariantCulture);
                value = text.Length > field.Length ? text.Substring(0, field.Length) : text;
            } else if (value != null && (field.FieldType == DbfType.Numeric || field.FieldType == DbfType.Float)) {
                value = Convert.ToDouble(value, CultureInfo.InvariantCulture);
            }
            Values[field.Name] = value;
        }

        public void CopyFields(IXGIS_Shape shape) {
            foreach (KeyValuePair<string, object> pair in ((XGIS_Shape)shape).Values) {
                if (Layer.FindField(pair.Key) >= 0) {
                    SetField(pair.Key, pair.Value);
                }
            }
        }

        public bool IsInsidePolygon(IXGIS_Shape polygon, XGIS_InsideType insideType) {
            return Geometry.Within(((XGIS_Shape)polygon).Geometry);
        }
    }

    /// <summary>
    /// A shapefile layer held in memory: Open reads all its shapes, values and field definitions,
    /// and ExportLayer or SaveAll write them out again.
    /// </summary>
    public class XGIS_LayerSHP : XGIS_LayerAbstract, IXGIS_LayerSHP {
        internal readonly List<DbfField> Fields = new List<DbfField>();
        private ShapeType shapeType = ShapeType.NullShape;
        private List<IXGIS_Shape> found = new List<IXGIS_Shape>();
        private int foundIndex;

        public string Path { get; set; }

        public bool IsOpened { get; private set; }

        public List<IXGIS_Shape> Items { get; } = new List<IXGIS_Shape>();

        public Envelope Extent {
            get {
                Envelope extent = new Envelope();
                foreach (XGIS_Shape shape in Items) {
                    extent.ExpandToInclude(shape.Geometry.EnvelopeInternal);
                }
                return extent;
            }
        }

        /// <summary>
        /// A file that is missing or unreadable leaves IsOpened false and throws nothing.
        /// </summary>
        public void Open() {
            Items.Clear();
            Fields.Clear();
            try {
                using (var reader = Shapefile.OpenRead(Path)) {
                    shapeType = reader.ShapeType;
                    Fields.AddRange(reader.Fields.Select(CopyField));
                    while (reader.Read()) {
                        var shape = new XGIS_Shape(this, reader.Geometry);
                        foreach (DbfField field in reader.Fields) {
                            shape.SetField(field.Name, field.Value);
                        }
                        Items.Add(shape);
                    }
                }
                IsOpened = true;
            }
            catch (Exception) {
                Items.Clear();
                Fields.Clear();
                IsOpened = false;
            }
        }

        /// <summary>
        /// Selects the shapes whose bounds meet the extent and, when a shape is given, that meet
        /// it, or fit the DE-9IM pattern against it ("T" stands for "T********").
        /// </summary>
        public IXGIS_Shape FindFirst(Envelope extent, string query = "", IXGIS_Shape shape = null, string de9im = "", bool skipDeleted = false) {
            if (!string.IsNullOrEmpty(query)) {
                throw new NotSupportedException("The stand-in does not evaluate queries");
            }
            Geometry other = shape == null ? null : ((XGIS_Shape)shape).Geometry;
            found = Items.Where(item => {
                Geometry geometry = ((XGIS_Shape)item).Geometry;
                if (!extent.Intersects(geometry.EnvelopeInternal)) {
                    return false;
                }
                if (other == null) {
                    return true;
                }
                return string.IsNullOrEmpty(de9im) ? geometry.Intersects(other) : geometry.Relate(other, de9im.PadRight(9, '*'));
            }).ToList();
            foundIndex = 0;
            return FindNext();
        }

        public IXGIS_Shape FindNext() {
            return foundIndex < found.Count ? found[foundIndex++] : null;
        }

        public int FindField(string name) {
            return Fields.FindIndex(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        public void AddField(string name, XGIS_FieldType type, int width, int decimals) {
            Fields.Add(NewField(name, type == XGIS_FieldType.String ? DbfType.Character : DbfType.Float, width, decimals));
        }

        public void ImportLayer(IXGIS_LayerVector layer, Envelope extent, XGIS_ShapeType type) {
            if (layer == null) {
                return;
            }
            ImportStructure(layer);
            for (IXGIS_Shape shape = layer.FindFirst(extent); shape != null; shape = layer.FindNext()) {
                AddShape(shape, true);
            }
            IsOpened = true;
        }

        /// <summary>
        /// Writes this layer's shapes that meet the extent to the given layer's file.
        /// </summary>
        public void ExportLayer(IXGIS_LayerVector layer, Envelope extent, XGIS_ShapeType type, string scope = "") {
            Write(layer.Path, Items.Where(s => extent.Intersects(((XGIS_Shape)s).Geometry.EnvelopeInternal)), type);
        }

        /// <summary>
        /// Makes an empty layer of that shape type at the path; the file must not exist yet.
        /// </summary>
        public void Build(string path, Envelope extent, XGIS_ShapeType type) {
            if (System.IO.File.Exists(path)) {
                throw new InvalidOperationException("File " + path + " already exists");
            }
            Path = path;
            shapeType = ToShapeType(type);
            Items.Clear();
            Fields.Clear();
            IsOpened = true;
        }

        public void ImportStructure(IXGIS_LayerVector layer) {
            foreach (DbfField field in ((XGIS_LayerSHP)layer).Fields) {
                if (FindField(field.Name) < 0) {
                    Fields.Add(CopyField(field));
                }
            }
        }

        public IXGIS_Shape AddShape(IXGIS_Shape shape, bool copyAttributes) {
            var added = new XGIS_Shape(this, ((XGIS_Shape)shape).Geometry.Copy());
            if (copyAttributes) {
                added.CopyFields(shape);
            }
            Items.Add(added);
            return added;
        }

        public void SaveAll() {
            Write(Path, Items, XGIS_ShapeType.Unknown);
        }

        private void Write(string path, IEnumerable<IXGIS_Shape> shapes, XGIS_ShapeType type) {
            var fields = Fields.Select(CopyField).ToArray();
            var options = new NetTopologySuite.IO.Esri.Shapefiles.Writers.ShapefileWriterOptions(type == XGIS_ShapeType.Unknown ? shapeType : ToShapeType(type), fields);
            using (var writer = Shapefile.OpenWrite(path, options)) {
                foreach (XGIS_Shape shape in shapes) {
                    writer.Geometry = shape.Geometry;
                    foreach (DbfField field in writer.Fields) {
                        field.Value = shape.GetField(field.Name);
                    }
                    writer.Write();
                }
            }
        }

        private static ShapeType ToShapeType(XGIS_ShapeType type) {
            return type == XGIS_ShapeType.Polygon ? ShapeType.Polygon : ShapeType.NullShape;
        }

        private static DbfField CopyField(DbfField field) {
            return NewField(field.Name, field.FieldType, field.Length, field.NumericScale);
        }

        private static DbfField NewField(string name, DbfType type, int width, int decimals) {
            switch (type) {
                case DbfType.Character: return new DbfCharacterField(name, width);
                case DbfType.Float: return new DbfFloatField(name, width, decimals);
                case DbfType.Logical: return new DbfLogicalField(name);
                case DbfType.Date: return new DbfDateField(name);
                default: return new DbfNumericDoubleField(name, width, decimals);
            }
        }
    }
}
