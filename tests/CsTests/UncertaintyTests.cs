/*
 * Checks the polygon helpers on rectangles built from extents: the compactness indices, clipping a
 * polygon to an extent, utils.mergePolys, which unites touching parts and drops small holes, and
 * stepping to the next vertex of a multi-ring shape. rect turns an extent into a one-rectangle
 * feature and merge runs mergePolys over such features, so each expected value can be traced by
 * hand from the rectangles' sides.
 */
using System;
using System.Collections.Generic;
using DotSpatial.Data;
using uncertainty;
using Xunit;

public class UncertaintyTests
{
    internal static Feature rect(double xMin, double yMin, double xMax, double yMax)
    {
        return new Feature(new Shape(new Extent(xMin, yMin, xMax, yMax)).ToGeometry());
    }

    static Feature merge(params Feature[] parts)
    {
        return (Feature)utils.mergePolys(new List<IFeature>(parts));
    }

    [Fact]
    public void compactnessIndex_againstTheDomainClippedToThePolygonsBox()
    {
        Feature domain = rect(0, 0, 10, 10);
        Feature square = rect(2, 2, 4, 4);
        Feature lShape = merge(rect(2, 2, 4, 3), rect(2, 3, 3, 4));
        // A 2 by 2 square fills its own bounding box exactly, giving 1.
        Assert.Equal(1.0, cCompactness.compactnessIndex(square, domain, cCompactness.eMetric.squareArea), 9);
        // 3 over the 2 by 2 box that the domain fills.
        Assert.Equal(0.75, cCompactness.compactnessIndex(lShape, domain, cCompactness.eMetric.squareArea), 9);
        // The moment-of-inertia metric gives 3 / pi for a square and less for the L shape.
        Assert.Equal(3 / Math.PI, cCompactness.compactnessIndex(square, domain, cCompactness.eMetric.momentOfInteria), 9);
        Assert.True(cCompactness.compactnessIndex(lShape, domain, cCompactness.eMetric.momentOfInteria) < 3 / Math.PI);
        // Outside the domain the clipped reference has no area.
        Assert.Equal(-1, cCompactness.compactnessIndex(rect(20, 20, 22, 22), domain, cCompactness.eMetric.squareArea));
    }

    [Fact]
    public void compactnessIndex_squareArea_isAreaOverTheSquareOnTheLongerSide()
    {
        // Area 8 over the square on the longer side, 4 * 4 = 16, gives 0.5.
        Assert.Equal(0.5, cCompactness.compactnessIndex_squareArea(rect(0, 0, 4, 2)), 9);
    }

    [Fact]
    public void compactnessIndex_momentOfInertia_squareAndRectangle()
    {
        // A^2 / (2 pi I): a square gives 1 / (2 pi / 6) = 3 / pi wherever it lies and whatever its size.
        Assert.Equal(3 / Math.PI, cCompactness.compactnessIndex_momentOfInertia(rect(0, 0, 1, 1)), 9);
        // Moving and enlarging the square leaves the index unchanged.
        Assert.Equal(3 / Math.PI, cCompactness.compactnessIndex_momentOfInertia(rect(100, 200, 105, 205)), 9);
        // 4 by 2: 64 / (2 pi (4 * 8 + 2 * 64) / 12) = 12 / (5 pi).
        Assert.Equal(12 / (5 * Math.PI), cCompactness.compactnessIndex_momentOfInertia(rect(-3, 7, 1, 9)), 9);
    }

    [Fact]
    public void clipPolyToExtent_keepsTheOverlap()
    {
        // The 0..4 square and the 2..6 extent overlap in a 2 by 2 square of area 4; an extent with
        // no overlap leaves area 0.
        Assert.Equal(4, utils.clipPolyToExtent(rect(0, 0, 4, 4), new Extent(2, 2, 6, 6)).Area(), 9);
        Assert.Equal(0, utils.clipPolyToExtent(rect(0, 0, 4, 4), new Extent(10, 10, 12, 12)).Area());
    }

    [Fact]
    public void mergePolys_unitesAndDropsOnlySmallHoles()
    {
        // Squares sharing an edge unite into one polygon of area 2, while separate squares stay
        // two parts of a multipolygon.
        IFeature adjacent = merge(rect(0, 0, 1, 1), rect(1, 0, 2, 1));
        Assert.Equal(1, adjacent.NumGeometries);
        Assert.Equal(2, adjacent.Area(), 9);

        IFeature apart = merge(rect(0, 0, 1, 1), rect(5, 5, 6, 6));
        Assert.Equal(2, apart.NumGeometries);
        Assert.Equal(2, apart.Area(), 9);

        // A frame around a 1 by 1 hole: 1 is below 9999 / 1000, so the hole goes.
        Assert.Equal(10000, merge(rect(0, 0, 100, 50), rect(0, 51, 100, 100), rect(0, 50, 50, 51), rect(51, 50, 100, 51)).Area(), 6);
        // A 20 by 20 hole is kept, also in a part of a multipolygon.
        Feature framed = merge(rect(0, 0, 100, 40), rect(0, 60, 100, 100), rect(0, 40, 40, 60), rect(60, 40, 100, 60));
        // The 20 by 20 hole of 400 units is far above 9600 / 1000 and stays: 10000 - 400 = 9600.
        Assert.Equal(9600, framed.Area(), 6);
        // Adding a separate unit square makes a multipolygon; the framed part keeps its hole,
        // giving 9600 + 1.
        Assert.Equal(9601, merge(framed, rect(200, 0, 201, 1)).Area(), 6);
    }

    [Fact]
    public void nextVID_wrapsWithinAPart()
    {
        // Two closed rings of five vertices: 0..4 and 5..9.
        Shape s = new Shape(merge(rect(0, 0, 1, 1), rect(5, 5, 6, 6)));
        // Inside a ring the next vertex is simply the following index.
        Assert.Equal(3, utils.nextVID(s, 2));
        // From the last vertex of the first ring, 4, the index wraps to that ring's first vertex,
        // 0, and from 9 to 5 in the second ring.
        Assert.Equal(0, utils.nextVID(s, 4));
        Assert.Equal(5, utils.nextVID(s, 9));
    }
}
