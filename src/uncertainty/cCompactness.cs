/*
 * Computes compactness scores for polygon features. compactnessIndex chooses one of two metrics.
 * The square-area metric divides a polygon's area by the square on the longer side of its
 * envelope, then divides that by the same score for the domain clipped to the polygon's envelope.
 * The moment-of-inertia metric is returned as is, divided by 1. That path walks each polygon edge
 * with utils.nextVID, so every ring closes on itself, splits the region under each edge into a
 * rectangle and a right triangle, and sums their polar moments about the shoelace centroid.
 */
using System;
using System.Linq;
using DotSpatial.Data;
using DotSpatial.Controls;
using DotSpatial.Symbology;
using DotSpatial.Topology;
using DotSpatial.Topology.Operation.Overlay;

namespace uncertainty
{
    public class cCompactness
    {
        public enum eMetric { squareArea, momentOfInteria }


        public static double compactnessIndex(Feature poly, Feature domain, eMetric metric)
        {
            IEnvelope polyExtent = poly.Envelope;
            Feature polyClipped = utils.clipPolyToExtent(domain, polyExtent.ToExtent());
            double polyC = 0;
            double refC = 0;

            switch (metric)
            {
                case eMetric.squareArea:
                    polyC = compactnessIndex_squareArea(poly);
                    refC = compactnessIndex_squareArea(polyClipped);
                    break;
                case eMetric.momentOfInteria:
                    polyC = compactnessIndex_momentOfInertia(poly);
                    refC = 1;
                    break;

            }

            // A reference score of zero or below, such as from a clipped domain with no area,
            // yields -1 instead of a division.
            if (refC > 0)
            {
                return polyC / refC;
            }
            else
            {
                return -1;
            }
        }

        public static double compactnessIndex_squareArea(Feature poly)
        {
            DotSpatial.Topology.IEnvelope polyExtent = poly.Envelope;
            // Example: a 2 by 1 rectangle has square side 2 and square area 4, so it scores 2/4 =
            // 0.5, while a square scores 1. An envelope with zero width and height gives 0/0,
            // which is NaN in double arithmetic.
            double square_side = Math.Max(polyExtent.Width, polyExtent.Height);
            double square_area = square_side * square_side;

            return poly.Area() / square_area;
        }

        public static double compactnessIndex_momentOfInertia(Feature polyFeat)
        {
            //copy feature to temporary feature set
            FeatureSet fs = new FeatureSet(FeatureType.Polygon);
            fs.AddFeature((IBasicGeometry)polyFeat);

            //convert to shape
            Shape s = new Shape(fs.GetFeature(0));


            //convert shape to geometry
            IGeometry g = s.ToGeometry();  //mandatory

            // Vertices holds interleaved x,y coordinates, so the vertex count is half its length
            // and vertex k sits at indices 2k and 2k+1. nextVID returns vertex numbers, hence the
            // 2*temp indexing.
            int numVerts = s.Vertices.Count() / 2;
            double[] x1 = new double[numVerts];
            double[] y1 = new double[numVerts];
            double[] x2 = new double[numVerts];
            double[] y2 = new double[numVerts];

            for (int i = 0; i < numVerts; i++)
            {
                x1[i] = s.Vertices[2 * i];
                y1[i] = s.Vertices[2 * i + 1];

                int temp = utils.nextVID(s, i);

                x2[i] = s.Vertices[2 * temp];
                y2[i] = s.Vertices[2 * temp + 1];
            }

            double[] thisArea = new double[numVerts];
            double[] thisMX2 = new double[numVerts];
            double[] thisMY2 = new double[numVerts];
            double[] thisMoIvert = new double[numVerts];

            // For the edge from (x1,y1) to (x2,y2), thisArea is the signed area of the right
            // triangle between the edge and the horizontal through y1. Its centroid is at
            // ((x1+2x2)/3, (2y1+y2)/3) and its polar moment about that centroid is A(dx²+dy²)/18.
            for (int i = 0; i < numVerts; i++)
            {
                thisArea[i] = (x2[i] - x1[i]) * (y2[i] - y1[i]) / 2.0;  //57 - Area of a trapezoid
                thisMX2[i] = (x1[i] + 2 * x2[i]) / 3;
                thisMY2[i] = (2 * y1[i] + y2[i]) / 3;
                thisMoIvert[i] = thisArea[i] * (Math.Pow(x2[i] - x1[i], 2) + Math.Pow(y2[i] - y1[i], 2)) / 18; ;  //63 - MoI of trap wrt centroid
            }

            double[] thisTriArea = new double[numVerts];
            double[] thisMX1 = new double[numVerts];
            double[] thisMY1 = new double[numVerts];
            double[] thisMoItri = new double[numVerts];
            // The rectangle under each edge, from y=0 up to y1, has signed area dx·y1, centroid
            // ((x1+x2)/2, y1/2) and polar moment A(dx²+y1²)/12. Each rectangle plus its triangle
            // is the trapezoid under the edge, and around a closed ring these signed areas sum to
            // the ring's area.
            for (int i = 0; i < numVerts; i++)
            {
                thisTriArea[i] = (x2[i] - x1[i]) * y1[i];
                thisMX1[i] = (x1[i] + x2[i]) / 2.0;
                thisMY1[i] = y1[i] / 2.0;
                thisMoItri[i] = thisTriArea[i] * (Math.Pow(x2[i] - x1[i], 2) + Math.Pow(y1[i], 2)) / 12.0;
            }




            //59
            DotSpatial.Topology.IPoint cog = new Point(0, 0);
            for (int i = 0; i < numVerts; i++)
            {
                // Shoelace sums. The division below uses the positive geometry area with a minus
                // sign, which matches the signed formula for rings whose signed area is negative,
                // that is clockwise with y pointing up.
                cog.X = cog.X + (x1[i] + x2[i]) * (x1[i] * y2[i] - x2[i] * y1[i]);
                cog.Y = cog.Y + (y1[i] + y2[i]) * (x1[i] * y2[i] - x2[i] * y1[i]);
            }

            cog.X = -1.0 * cog.X / (6 * g.Area);
            cog.Y = -1.0 * cog.Y / (6 * g.Area);

            double[] radius = new double[numVerts];
            double[] triRadius = new double[numVerts];
            for (int i = 0; i < numVerts; i++)
            {
                double disX = thisMX1[i] - cog.X;
                double disY = thisMY1[i] - cog.Y;

                double MX2 = thisMX2[i] - cog.X;
                double MY2 = thisMY2[i] - cog.Y;

                // Distances from the overall centroid to each rectangle and each triangle centroid
                // feed the parallel-axis shift in the next loop.
                radius[i] = Math.Sqrt(Math.Pow(disX, 2) + Math.Pow(disY, 2));
                triRadius[i] = Math.Sqrt(Math.Pow(MX2, 2) + Math.Pow(MY2, 2));
            }


            double sumArea = 0, sumMX = 0, sumMY = 0, sumMI = 0;
            for (int i = 0; i < numVerts; i++)
            {
                sumArea += thisArea[i] + thisTriArea[i];
                sumMX += thisMX1[i] * thisTriArea[i] + thisMX2[i] * thisArea[i];
                sumMY += thisMY1[i] * thisTriArea[i] + thisMY2[i] * thisArea[i];
                // Parallel-axis theorem: each piece adds its own centroidal moment plus its area
                // times its squared distance to the overall centroid.
                sumMI += thisMoIvert[i] + Math.Pow(triRadius[i], 2) * thisArea[i] + thisMoItri[i] + Math.Pow(radius[i], 2) * thisTriArea[i];
            }

            sumMX /= sumArea;
            sumMY /= sumArea;

            // A²/(2πJ) is 1 for a disc, since J = πr⁴/2 and A = πr². A unit square has J = 1/6 and
            // scores 3/π ≈ 0.955, and stretched shapes score lower.
            double MoI = sumArea * sumArea / (2 * Math.PI * sumMI);

            return MoI;
        }

    }
}
