// A stand-in for DotSpatial's Controls namespace. The map is a renderer, so this one draws no
// layers: it holds them and turns pixels into map units from the view that fits them.
using System;
using System.Collections.Generic;
using System.Linq;
using DotSpatial.Data;
using DotSpatial.Symbology;

namespace DotSpatial.Controls
{
    public interface IMapPolygonLayer
    {
        FeatureSet DataSet { get; }
        PolygonScheme Symbology { get; set; }
    }

    public class MapPolygonLayer : IMapPolygonLayer
    {
        public MapPolygonLayer(FeatureSet featureSet)
        {
            DataSet = featureSet;
        }

        public FeatureSet DataSet { get; }
        public PolygonScheme Symbology { get; set; } = new PolygonScheme();
    }

    public class MapLayerCollection : List<IMapPolygonLayer>
    {
        public IMapPolygonLayer Add(FeatureSet featureSet)
        {
            MapPolygonLayer layer = new MapPolygonLayer(featureSet);
            Add(layer);
            return layer;
        }
    }

    public class Map : System.Windows.Forms.Control
    {
        public MapLayerCollection Layers { get; } = new MapLayerCollection();

        /// <summary>
        /// The view is the layers' extent, centred and scaled to fit the client area; the
        /// rectangle's pixels are turned into map units from it.
        /// </summary>
        public Extent PixelToProj(System.Drawing.Rectangle rect)
        {
            List<Extent> extents = Layers.Select(l => l.DataSet.Extent).ToList();
            double minX = extents.Min(e => e.MinX), maxX = extents.Max(e => e.MaxX);
            double minY = extents.Min(e => e.MinY), maxY = extents.Max(e => e.MaxY);
            double scale = Math.Max((maxX - minX) / ClientSize.Width, (maxY - minY) / ClientSize.Height);
            double left = (minX + maxX - scale * ClientSize.Width) / 2;
            double top = (minY + maxY + scale * ClientSize.Height) / 2;
            return new Extent(left + rect.Left * scale, top - rect.Bottom * scale,
                              left + rect.Right * scale, top - rect.Top * scale);
        }
    }
}
