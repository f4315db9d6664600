// A stand-in for DotSpatial's Topology namespace: thin wrappers over NetTopologySuite geometries,
// with only the members this project calls.
using System.Linq;
using Nts = NetTopologySuite.Geometries;

namespace DotSpatial.Topology
{
    public interface IBasicGeometry
    {
        int NumGeometries { get; }
    }

    public interface IGeometry : IBasicGeometry
    {
        double Area { get; }
        IGeometry Union(IGeometry other);
    }

    public interface ILinearRing
    {
    }

    public interface IPoint
    {
        double X { get; set; }
        double Y { get; set; }
    }

    public interface IEnvelope
    {
        double Width { get; }
        double Height { get; }
        DotSpatial.Data.Extent ToExtent();
    }

    public class Geometry : IGeometry
    {
        internal static readonly Nts.GeometryFactory Factory = new Nts.GeometryFactory();
        internal readonly Nts.Geometry Nts;

        internal Geometry(Nts.Geometry geometry) { Nts = geometry; }

        internal static Geometry Wrap(Nts.Geometry g)
        {
            if (g is Nts.Polygon p) return new Polygon(p);
            if (g is Nts.MultiPolygon m) return new MultiPolygon(m);
            if (g is Nts.LinearRing r) return new LinearRing(r);
            return new Geometry(g);
        }

        public virtual double Area { get { return Nts.Area; } }
        public int NumGeometries { get { return Nts.NumGeometries; } }
        public IGeometry Union(IGeometry other) { return Wrap(Nts.Union(((Geometry)other).Nts)); }
        public IBasicGeometry GetBasicGeometryN(int n) { return Wrap(Nts.GetGeometryN(n)); }
    }

    public class LinearRing : Geometry, ILinearRing
    {
        internal LinearRing(Nts.LinearRing ring) : base(ring) { }
    }

    public class Polygon : Geometry
    {
        internal Polygon(Nts.Polygon polygon) : base(polygon) { }

        public Polygon(ILinearRing shell) : this(shell, new ILinearRing[0]) { }

        public Polygon(ILinearRing shell, ILinearRing[] holes)
            : base(Factory.CreatePolygon(Ring(shell), holes.Select(Ring).ToArray())) { }

        private static Nts.LinearRing Ring(ILinearRing r) { return (Nts.LinearRing)((LinearRing)r).Nts; }

        private Nts.Polygon Poly { get { return (Nts.Polygon)Nts; } }
        public ILinearRing Shell { get { return new LinearRing(Poly.Shell); } }
        public ILinearRing[] Holes { get { return Poly.Holes.Select(h => (ILinearRing)new LinearRing(h)).ToArray(); } }
        public int NumHoles { get { return Poly.NumInteriorRings; } }
    }

    public class MultiPolygon : Geometry
    {
        internal MultiPolygon(Nts.MultiPolygon multi) : base(multi) { }

        public MultiPolygon(Polygon[] polygons)
            : base(Factory.CreateMultiPolygon(polygons.Select(p => (Nts.Polygon)p.Nts).ToArray())) { }
    }

    public class Point : IPoint
    {
        public Point(double x, double y) { X = x; Y = y; }
        public double X { get; set; }
        public double Y { get; set; }
    }

    public class Envelope : IEnvelope
    {
        private readonly Nts.Envelope pEnv;
        internal Envelope(Nts.Envelope env) { pEnv = env; }
        public double Width { get { return pEnv.Width; } }
        public double Height { get { return pEnv.Height; } }
        public DotSpatial.Data.Extent ToExtent() { return new DotSpatial.Data.Extent(pEnv.MinX, pEnv.MinY, pEnv.MaxX, pEnv.MaxY); }
    }
}

namespace DotSpatial.Topology.Operation.Overlay
{
    /// <summary>
    /// This stub's enum names only Intersection and Union, and Overlay maps any value other than
    /// Union to Intersection; DotSpatial's own SpatialFunction also has Difference and
    /// SymDifference.
    /// </summary>
    public enum SpatialFunction { Intersection, Union }

    public static class OverlayOp
    {
        public static IGeometry Overlay(IGeometry a, IGeometry b, SpatialFunction function)
        {
            Nts.Geometry result = NetTopologySuite.Operation.Overlay.OverlayOp.Overlay(
                ((Geometry)a).Nts, ((Geometry)b).Nts, function == SpatialFunction.Union
                    ? NetTopologySuite.Operation.Overlay.SpatialFunction.Union
                    : NetTopologySuite.Operation.Overlay.SpatialFunction.Intersection);
            return Geometry.Wrap(result);
        }
    }
}
