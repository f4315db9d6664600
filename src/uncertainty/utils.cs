/*
 * Geometry helpers for the compactness calculations. They clip a polygon feature to a rectangle,
 * dissolve a list of polygon features into one while dropping small holes, and step to the next
 * vertex within a ring. The clip and the union go through the DotSpatial topology overlay
 * operations, and each result is wrapped in a new Feature.
 */
using System;
using System.Collections.Generic;
using DotSpatial.Data;
using DotSpatial.Controls;
using DotSpatial.Symbology;
using DotSpatial.Topology;
using DotSpatial.Topology.Operation.Overlay;

namespace uncertainty
{
    public class utils
    {


        /// <summary>
        /// Intersects the feature's geometry with the rectangle built from the extent. The result
        /// may be empty, or have several parts where the polygon leaves and re-enters the
        /// rectangle.
        /// </summary>
        public static Feature clipPolyToExtent(Feature poly, Extent clipExt)
        {
            DotSpatial.Topology.Geometry targetPoly = (Geometry)poly.BasicGeometry;

            Shape clipPolyShape = new Shape(clipExt);
            DotSpatial.Topology.IGeometry clipPoly = clipPolyShape.ToGeometry();

            DotSpatial.Topology.IGeometry clipRes = DotSpatial.Topology.Operation.Overlay.OverlayOp.Overlay(targetPoly, clipPoly, DotSpatial.Topology.Operation.Overlay.SpatialFunction.Intersection);

            Feature newFeat = new Feature(clipRes);

            return newFeat;
        }
        public static IFeature mergePolys(List<IFeature> polyFeatList)
        {
            //ref :http://dotspatial.codeplex.com/discussions/656177

            IGeometry lastPoly = null;
            // Folds the list from left to right, unioning each geometry into the running result.
            // The first item seeds it.
            foreach (IFeature polyFeat in polyFeatList)
            {
                if (lastPoly == null)
                {
                    lastPoly = (Geometry)polyFeat.BasicGeometry;
                }
                else
                {
                    Geometry thisPoly = (Geometry)polyFeat.BasicGeometry;
                    lastPoly = lastPoly.Union(thisPoly);
                }
            }

            IFeature mergedFeat = new Feature(lastPoly);
            // area0 is the net area of the whole union, with holes subtracted, and it sets the
            // threshold for both branches: a hole survives only if its own area exceeds
            // area0/1000. Example: area0 = 5000 gives a threshold of 5, so a hole of area 4 is
            // dropped and one of area 6 is kept.
            double area0 = mergedFeat.Area();
            // More than one part is handled as a MultiPolygon. Each part is rebuilt from its shell
            // and its kept holes, and the parts are then regrouped.
            if (mergedFeat.NumGeometries > 1)
            {
                MultiPolygon poly0 = (MultiPolygon)mergedFeat.BasicGeometry;
                List<Polygon> polyL = new List<Polygon>();
                for (int i = 0; i < poly0.NumGeometries; i++)
                {
                    Polygon pol = (Polygon)poly0.GetBasicGeometryN(i);
                    //remore significantly small holes
                    ILinearRing shell = pol.Shell;
                    List<ILinearRing> holeL = new List<ILinearRing>();

                    for (int j = 0; j < pol.NumHoles; j++)
                    {

                        ILinearRing hole = pol.Holes[j];
                        // A hole's area is measured by using its ring as the shell of a standalone
                        // polygon.
                        double temp = new Polygon(hole).Area;
                        if (temp > area0 / 1000)
                        {
                            holeL.Add(hole);
                        }

                    }

                    if (holeL.Count > 0)
                    {

                        pol = new Polygon(shell, holeL.ToArray());
                    }
                    else
                    {
                        pol = new Polygon(shell);
                    }
                    polyL.Add(pol);
                }


                poly0 = new MultiPolygon(polyL.ToArray());
                mergedFeat = new Feature(poly0);
            }
            else
            {

                // A single part is cast straight to Polygon and its holes are filtered in the same
                // way.
                Polygon pol = (Polygon)mergedFeat.BasicGeometry;
                //remore significantly small holes
                ILinearRing shell = pol.Shell;
                List<ILinearRing> holeL = new List<ILinearRing>();

                for (int j = 0; j < pol.NumHoles; j++)
                {

                    ILinearRing hole = pol.Holes[j];
                    double temp = new Polygon(hole).Area;
                    if (temp > area0 / 1000)
                    {
                        holeL.Add(hole);
                    }

                }

                if (holeL.Count > 0)
                {

                    pol = new Polygon(shell, holeL.ToArray());
                }
                else
                {
                    pol = new Polygon(shell);
                }
                mergedFeat = new Feature(pol);
            }

            return mergedFeat;
        }


        /// <summary>
        /// Returns the vertex number after vertexID, wrapping to the first vertex of the same ring
        /// so that the edge loop closes. Example: a part spanning vertices 4 to 9 gives nextVID(5)
        /// = 6 and nextVID(9) = 4.
        /// </summary>
        public static int nextVID(Shape inShp, int vertexID)
        {
            ShapeRange inShpRange = inShp.Range;
            int new_vid = -1;
            //Ensure there is a part FIRST
            if (inShpRange.Parts == null)
            {
                //if not and if we're doing 'endIndex' (needes at end of 'for' routine
                //Note:  array index is 0-based (so -1)
                new_vid = inShpRange.EndIndex();

                // Without parts the shape is one range: its end index wraps to vertex 0, and every
                // other vertex advances by one.
                if (new_vid == vertexID)
                {
                    return 0;
                }
                else
                {
                    return vertexID + 1;
                }
            }
            else
            {

                // With parts, the wrap uses the bounds of the part holding vertexID, so the last
                // vertex of a hole or a separate part links back to that part's own start rather
                // than to the next part.
                int thisPart = inShpRange.PartIndex(vertexID);
                //Extract the range of vertices within this part.
                PartRange thisPartRange = inShpRange.Parts[thisPart];

                    if (vertexID == thisPartRange.EndIndex)
                    {
                        return thisPartRange.StartIndex;
                    }
                    else
                    {
                        return vertexID + 1;
                    }
            }

        }

    }
}
