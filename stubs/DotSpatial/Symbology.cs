// A stand-in for DotSpatial's Symbology namespace: polygon categories with a filter expression
// and colours, gathered in a scheme. Nothing draws them.
using System.Collections.Generic;
using System.Drawing;

namespace DotSpatial.Symbology
{
    public class PolygonCategory
    {
        public PolygonCategory(Color fillColor, Color outlineColor, double outlineWidth)
        {
            FillColor = fillColor;
            OutlineColor = outlineColor;
            OutlineWidth = outlineWidth;
        }

        public Color FillColor { get; }
        public Color OutlineColor { get; }
        public double OutlineWidth { get; }
        public string FilterExpression { get; set; }
    }

    public class PolygonScheme
    {
        public List<PolygonCategory> Categories { get; } = new List<PolygonCategory>();
        public void AddCategory(PolygonCategory category) { Categories.Add(category); }
    }
}
