/*
 * Converts colours between sRGB, CIE XYZ and L*u*v*, with XYZ as the hub. RGB goes to XYZ by gamma
 * expansion and then a 3 by 3 matrix, and comes back by the inverse matrix and then gamma
 * compression. L*u*v* is computed from XYZ against the fixed D65 white, so RGB to L*u*v* is
 * RGBtoXYZ then XYZtoLUV, and the reverse is LUVtoXYZ then XYZtoRGB. The tables are static and
 * read-only, and each method returns a new three-element array.
 */
using System;

namespace libColor
{
    /// <summary>
    /// Conversions between sRGB (0 to 255), CIE XYZ (D65 white, Y = 100 for white) and CIE 1976
    /// L*u*v* against the same white.
    /// </summary>
    public static class colorConversion
    {
        private static readonly double[,] rgbToXyz = {
            { 0.4124564, 0.3575761, 0.1804375 },
            { 0.2126729, 0.7151522, 0.0721750 },
            { 0.0193339, 0.1191920, 0.9503041 } };
        private static readonly double[,] xyzToRgb = {
            { 3.2404542, -1.5371385, -0.4985314 },
            { -0.9692660, 1.8760108, 0.0415560 },
            { 0.0556434, -0.2040259, 1.0572252 } };
        private static readonly double[] white = { 95.047, 100.0, 108.883 };
        /// <summary>
        /// These are the white point's u' and v' chromaticities. XYZtoLUV subtracts them, so the
        /// white itself gets u* = v* = 0, and LUVtoXYZ adds them back.
        /// </summary>
        private static readonly double uWhite = 4 * white[0] / (white[0] + 15 * white[1] + 3 * white[2]);
        private static readonly double vWhite = 9 * white[1] / (white[0] + 15 * white[1] + 3 * white[2]);
        /// <summary>
        /// epsilon is the Y/Yn threshold between the cube-root and linear parts of L*, and kappa is
        /// the slope of the linear part. kappa * epsilon = 216/27 = 8 is the matching L* threshold
        /// used in LUVtoXYZ.
        /// </summary>
        private const double epsilon = 216.0 / 24389.0;
        private const double kappa = 24389.0 / 27.0;

        /// <summary>
        /// Multiplies a matrix by a column vector: entry i is row i of m dotted with v. Both are
        /// taken to be of size 3.
        /// </summary>
        private static double[] multiply(double[,] m, double[] v)
        {
            double[] r = new double[3];
            for (int i = 0; i < 3; i++)
            {
                r[i] = m[i, 0] * v[0] + m[i, 1] * v[1] + m[i, 2] * v[2];
            }
            return r;
        }

        /// <summary>Gamma-expands sRGB on 0 to 255 and returns XYZ with Y = 100 for white.</summary>
        public static double[] RGBtoXYZ(double[] rgb)
        {
            double[] linear = new double[3];
            for (int i = 0; i < 3; i++)
            {
                double c = rgb[i] / 255.0;
                // This is the inverse sRGB transfer curve, scaled to 100. For example, 255 gives c
                // = 1 and a linear value of 100. The middle matrix row sums to 1.0000001, so white
                // maps to Y of about 100.
                linear[i] = 100 * (c <= 0.04045 ? c / 12.92 : Math.Pow((c + 0.055) / 1.055, 2.4));
            }
            return multiply(rgbToXyz, linear);
        }

        /// <summary>Returns sRGB on 0 to 255, gamma-compressed and not clamped.</summary>
        public static double[] XYZtoRGB(double[] xyz)
        {
            double[] linear = multiply(xyzToRgb, new double[] { xyz[0] / 100, xyz[1] / 100, xyz[2] / 100 });
            double[] rgb = new double[3];
            for (int i = 0; i < 3; i++)
            {
                double c = linear[i];
                // Negative linear values take the linear branch and give negative outputs, and
                // values above 1 give outputs above 255.
                rgb[i] = 255 * (c <= 0.0031308 ? 12.92 * c : 1.055 * Math.Pow(c, 1 / 2.4) - 0.055);
            }
            return rgb;
        }

        public static double[] XYZtoLUV(double[] xyz)
        {
            double y = xyz[1] / white[1];
            double L = y > epsilon ? 116 * Math.Pow(y, 1.0 / 3.0) - 16 : kappa * y;
            double denominator = xyz[0] + 15 * xyz[1] + 3 * xyz[2];
            // For black (X = Y = Z = 0) the denominator is zero, so u* and v* are set to 0 rather
            // than computed.
            if (denominator == 0) return new double[] { L, 0, 0 };
            double u = 4 * xyz[0] / denominator;
            double v = 9 * xyz[1] / denominator;
            return new double[] { L, 13 * L * (u - uWhite), 13 * L * (v - vWhite) };
        }

        public static double[] LUVtoXYZ(double[] luv)
        {
            double L = luv[0];
            // L = 0 is black. Returning zeros here avoids dividing by 13 * L below.
            if (L == 0) return new double[] { 0, 0, 0 };
            double u = luv[1] / (13 * L) + uWhite;
            double v = luv[2] / (13 * L) + vWhite;
            // L* above 8 inverts the cube-root branch and L* of 8 or less inverts the linear
            // branch. For example, L = 100 gives (116/116)^3 = 1, so Y = 100.
            double Y = white[1] * (L > kappa * epsilon ? Math.Pow((L + 16) / 116, 3) : L / kappa);
            // With Y known, X and Z are recovered from u' and v' as X = 9Yu/(4v) and Z = Y(12 - 3u
            // - 20v)/(4v).
            return new double[] { Y * 9 * u / (4 * v), Y, Y * (12 - 3 * u - 20 * v) / (4 * v) };
        }
    }
}
