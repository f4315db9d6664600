// A stand-in for DotSpatial's Symbology namespace: polygon categories with a filter expression
// and a fill colour, gathered in a scheme. Nothing draws them.
using System.Collections.Generic;
using System.Drawing;

namespace DotSpatial.Symbology
{
    public class PolygonCategory
    {
        public PolygonCategory(Color fillColor, Color outlineColor, double outlineWidth)
        {
            FillColor = fillColor;
        }

        public Color FillColor { get; }
        public string FilterExpression { get; set; }
    }

    public class PolygonScheme
    {
        public List<PolygonCategory> Categories { get; } = new List<PolygonCategory>();
        public void AddCategory(PolygonCategory category) { Categories.Add(category); }
    }
}
