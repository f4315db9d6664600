// A stand-in for DotSpatial's Data namespace: features with attribute rows, feature sets and
// shapes, with only the members this project calls. Attributes are always held in memory.
using System;
using System.Collections.Generic;
using System.Linq;
using DotSpatial.Topology;
using NetTopologySuite.Algorithm;
using NetTopologySuite.IO.Esri;
using NetTopologySuite.IO.Esri.Dbf;
using NetTopologySuite.IO.Esri.Dbf.Fields;
using NetTopologySuite.IO.Esri.Shapefiles.Readers;
using Nts = NetTopologySuite.Geometries;

namespace DotSpatial.Data
{
    public enum FeatureType { Polygon }

    public class Extent
    {
        public Extent(double xMin, double yMin, double xMax, double yMax)
        {
            MinX = xMin; MinY = yMin; MaxX = xMax; MaxY = yMax;
        }

        public double MinX { get; }
        public double MinY { get; }
        public double MaxX { get; }
        public double MaxY { get; }
        public double Width { get { return MaxX - MinX; } }
        public double Height { get { return MaxY - MinY; } }
    }

    public interface IFeature
    {
        IBasicGeometry BasicGeometry { get; }
        int NumGeometries { get; }
        double Area();
    }

    public class Feature : IFeature, IBasicGeometry
    {
        /// <summary>A feature made from a feature takes that feature's geometry.</summary>
        public Feature(IBasicGeometry geometry)
        {
            Feature f = geometry as Feature;
            BasicGeometry = f == null ? geometry : f.BasicGeometry;
        }

        public IBasicGeometry BasicGeometry { get; }
        public System.Data.DataRow DataRow { get; internal set; }
        public int NumGeometries { get { return BasicGeometry.NumGeometries; } }
        public IEnvelope Envelope { get { return new Envelope(Nts.EnvelopeInternal); } }
        public double Area() { return Nts.Area; }

        internal Nts.Geometry Nts { get { return ((Geometry)BasicGeometry).Nts; } }
    }

    public class FeatureSet
    {
        /// <summary>
        /// In this stub featureType is ignored and the set keeps no type, unlike DotSpatial, whose
        /// FeatureSet records it in its FeatureType property.
        /// </summary>
        public FeatureSet(FeatureType featureType)
        {
        }

        /// <summary>
        /// Reads a polygon shapefile: a column per attribute, numeric fields as double, and each
        /// record's polygons as a feature.
        /// </summary>
        public static FeatureSet Open(string fileName)
        {
            FeatureSet fs = new FeatureSet(FeatureType.Polygon);
            using (ShapefileReader reader = Shapefile.OpenRead(fileName))
            {
                foreach (DbfField field in reader.Fields)
                {
                    fs.DataTable.Columns.Add(field.Name, columnType(field.FieldType));
                }
                while (reader.Read())
                {
                    // A record of one part is a polygon, as elsewhere in the stand-in.
                    Nts.Geometry g = reader.Geometry.NumGeometries == 1 ? reader.Geometry.GetGeometryN(0) : reader.Geometry;
                    Feature f = (Feature)fs.AddFeature(Geometry.Wrap(g));
                    foreach (DbfField field in reader.Fields)
                    {
                        f.DataRow[field.Name] = field.Value ?? DBNull.Value;
                    }
                }
            }
            return fs;
        }

        private static Type columnType(DbfType type)
        {
            switch (type)
            {
                case DbfType.Numeric:
                case DbfType.Float:
                    return typeof(double);
                case DbfType.Logical:
                    return typeof(bool);
                case DbfType.Date:
                    return typeof(DateTime);
                default:
                    return typeof(string);
            }
        }

        public System.Data.DataTable DataTable { get; } = new System.Data.DataTable();
        public List<IFeature> Features { get; } = new List<IFeature>();

        /// <summary>Adds the geometry as a feature with a new row of the attribute table.</summary>
        public IFeature AddFeature(IBasicGeometry geometry)
        {
            Feature f = new Feature(geometry);
            f.DataRow = DataTable.NewRow();
            DataTable.Rows.Add(f.DataRow);
            Features.Add(f);
            return f;
        }

        public IFeature GetFeature(int index) { return Features[index]; }
        public int NumRows() { return DataTable.Rows.Count; }
        /// <summary>
        /// In this stub the method is empty, because Open already fills every attribute row. In
        /// DotSpatial it loads the attribute table from the source file into the features.
        /// </summary>
        public void FillAttributes() { }

        public Extent Extent
        {
            get
            {
                Nts.Envelope env = new Nts.Envelope();
                foreach (Feature f in Features) env.ExpandToInclude(f.Nts.EnvelopeInternal);
                return new Extent(env.MinX, env.MinY, env.MaxX, env.MaxY);
            }
        }
    }

    public class PartRange
    {
        public int StartIndex { get; internal set; }
        public int EndIndex { get; internal set; }
    }

    public class ShapeRange
    {
        public List<PartRange> Parts { get; } = new List<PartRange>();
        public int EndIndex() { return Parts.Last().EndIndex; }
        public int PartIndex(int vertex) { return Parts.FindIndex(p => vertex >= p.StartIndex && vertex <= p.EndIndex); }
    }

    /// <summary>
    /// Vertices as x, y pairs, ring after ring, each ring closed; shells run clockwise and holes
    /// counter-clockwise.
    /// </summary>
    public class Shape
    {
        private readonly Nts.Geometry pGeometry;

        public Shape(Extent extent)
            : this(Geometry.Factory.ToGeometry(new Nts.Envelope(extent.MinX, extent.MaxX, extent.MinY, extent.MaxY))) { }

        public Shape(IFeature feature) : this(((Feature)feature).Nts) { }

        private Shape(Nts.Geometry geometry)
        {
            pGeometry = geometry;
            List<double> vertices = new List<double>();
            for (int i = 0; i < geometry.NumGeometries; i++)
            {
                Nts.Polygon p = (Nts.Polygon)geometry.GetGeometryN(i);
                addRing(vertices, p.Shell, false);
                foreach (Nts.LinearRing hole in p.Holes) addRing(vertices, hole, true);
            }
            Vertices = vertices.ToArray();
        }

        private void addRing(List<double> vertices, Nts.LinearRing ring, bool counterClockwise)
        {
            Nts.Coordinate[] coords = ring.Coordinates;
            if (Orientation.IsCCW(coords) != counterClockwise) coords = coords.Reverse().ToArray();
            Range.Parts.Add(new PartRange { StartIndex = vertices.Count / 2, EndIndex = vertices.Count / 2 + coords.Length - 1 });
            foreach (Nts.Coordinate c in coords) { vertices.Add(c.X); vertices.Add(c.Y); }
        }

        public double[] Vertices { get; }
        public ShapeRange Range { get; } = new ShapeRange();
        public IGeometry ToGeometry() { return Geometry.Wrap(pGeometry.Copy()); }
    }
}
