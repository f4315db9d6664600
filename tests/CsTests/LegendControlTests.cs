/*
 * Drives the rate-map controls end to end. LegendHost builds twelve square regions in a FeatureSet
 * with NAME, POP and RATE columns and wires a ctlLegCtl to a Map, a ctlRateLegend and a
 * ctlColorScheme on a shown form. Most tests then load the cartogram through setCartogram before
 * checking classes, colours, significance, labels and summary figures. xUnit makes a new
 * test-class instance for each test, so each test gets a fresh host and disposes its form
 * afterwards. Parallel test runs are switched off for the whole assembly, so these forms and the
 * culture change in one test never run alongside another test.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DotSpatial.Controls;
using DotSpatial.Data;
using DotSpatial.Symbology;
using LegendControl;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// A host as the program joins the controls: twelve 10 by 10 regions in a 4 by 3 grid, 100,000
/// people each, rates whose overall value is 0.0019, on a shown form.
/// </summary>
public class LegendHost : IDisposable
{
    /// <summary>
    /// Equal populations make the overall rate the plain mean: the first six rates sum to 0.0075
    /// and the last six to 0.0153, so 0.0228 / 12 = 0.0019, and exactly the first six lie below it.
    /// </summary>
    public static readonly double[] Rates = {
        0.0010, 0.0011, 0.0012, 0.0013, 0.0014, 0.0015, 0.0020, 0.0022, 0.0024, 0.0026, 0.0028, 0.0033 };
    public readonly Form form = new Form();
    /// <summary>
    /// The 400 by 300 size against the 40 by 30 extent of the regions gives 10 pixels per map unit,
    /// which mapScale_andSummaryFigures relies on.
    /// </summary>
    public readonly Map map = new Map { Size = new Size(400, 300) };
    public readonly ctlRateLegend legend = new ctlRateLegend();
    public readonly ctlColorScheme scheme = new ctlColorScheme();
    public readonly ctlLegCtl ctl = new ctlLegCtl();
    public readonly FeatureSet fs = new FeatureSet(FeatureType.Polygon);

    public LegendHost()
    {
        fs.DataTable.Columns.Add("NAME", typeof(string));
        fs.DataTable.Columns.Add("POP", typeof(double));
        fs.DataTable.Columns.Add("RATE", typeof(double));
        for (int i = 0; i < Rates.Length; i++)
        {
            // Region i sits in column i % 4 and row i / 4, so R5 covers 10..20 by 10..20 and the
            // grid spans 0..40 by 0..30.
            double x = 10 * (i % 4), y = 10 * (i / 4);
            Feature f = (Feature)fs.AddFeature(new Shape(new Extent(x, y, x + 10, y + 10)).ToGeometry());
            // The values follow the column order NAME, POP, RATE added above, so R0 to R11 carry
            // Rates in order.
            f.DataRow.ItemArray = new object[] { "R" + i, 100000.0, Rates[i] };
        }
        ctl.Map = map;
        ctl.Legend = legend;
        ctl.ColorSchemeController = scheme;
        form.Controls.AddRange(new Control[] { ctl, map, legend, scheme });
        form.Show();
        // The diverging scheme is put on the picker only after Show, and so after the picker's
        // Load, and handleSchemeChange runs before any test loads a cartogram.
        scheme.colorScheme = diverging();
        scheme.handleSchemeChange();
    }

    public static cColorGradient diverging()
    {
        cColorGradient g = new cColorGradient();
        // Blue at 0, white at 50 and red at 100; the colour tests expect blue on the lowest class,
        // white on a middle one and red on the highest.
        g.setDiverging(0, 50, 100, Color.Blue, Color.White, Color.Red);
        return g;
    }

    /// <summary>
    /// POP is passed as the population field and RATE as the rate field;
    /// setCartogram_refusesATextFieldOrNoMap swaps NAME into each place.
    /// </summary>
    public bool load() { return ctl.setCartogram(fs, "POP", "RATE"); }

    public void Dispose() { form.Dispose(); }
}

public class LegendControlTests : IDisposable
{
    readonly LegendHost host = new LegendHost();
    public void Dispose() { host.Dispose(); }

    /// <summary>
    /// System.Drawing.Color equality also compares names, so Color.Blue and an unnamed colour of
    /// the same value would differ; ToArgb compares only the channels.
    /// </summary>
    static void assertColor(Color expected, Color actual)
    {
        Assert.Equal(expected.ToArgb(), actual.ToArgb());
    }

    /// <summary>
    /// Calls redrawAll before reading the legend's break list, so a read after each
    /// reclassification sees the new classes.
    /// </summary>
    List<double> breaks()
    {
        host.ctl.redrawAll();
        return host.legend.breakValues;
    }

    [Fact]
    public void setCartogram_classifiesAndSymbolisesTheLayer()
    {
        Assert.True(host.load());
        // Loading must add exactly one layer to the map, and the controller keeps that same layer
        // as cartogramLayer.
        IMapPolygonLayer layer = host.map.Layers.Single();
        Assert.Same(layer, host.ctl.cartogramLayer);
        Assert.Equal("Rate per 1,000", host.legend.LegendTitle);
        // Below average; 0.0020 and 0.0022; then one region a class.
        int[][] members = { new[] { 0, 1, 2, 3, 4, 5 }, new[] { 6, 7 }, new[] { 8 }, new[] { 9 }, new[] { 10 }, new[] { 11 } };
        List<PolygonCategory> categories = layer.Symbology.Categories;
        Assert.Equal(6, categories.Count);
        for (int i = 0; i < 6; i++)
        {
            // Each category's filter is run against the attribute table, so class membership is
            // checked by the rows the filter actually selects, listed by NAME.
            DataRow[] rows = host.fs.DataTable.Select(categories[i].FilterExpression);
            Assert.Equal(members[i].Select(m => "R" + m), rows.Select(r => (string)r["NAME"]));
            assertColor(host.ctl.classColor(i), categories[i].FillColor);
        }
    }

    [Fact]
    public void setCartogram_underACommaCulture_andWithTinyRates()
    {
        CultureInfo culture = CultureInfo.CurrentCulture;
        CultureInfo.CurrentCulture = new CultureInfo("de-DE");
        // Under de-DE, which writes decimals with a comma, the load must still succeed and the
        // filters must still split the rows as below; finally restores the former culture even if
        // the load throws.
        try { Assert.True(host.load()); }
        finally { CultureInfo.CurrentCulture = culture; }
        // The filters still split the twelve regions into the six classes.
        Assert.Equal(new[] { 6, 2, 1, 1, 1, 1 }, host.ctl.cartogramLayer.Symbology.Categories.Select(c => host.fs.DataTable.Select(c.FilterExpression).Length));

        // Rates of about 2 in 10^12 are reported per 10^12, past the range of an int.
        using (LegendHost tiny = new LegendHost())
        {
            // Every rate is scaled by 1e-9, so the overall rate becomes 1.9e-12 while the rates
            // keep their proportions.
            foreach (DataRow row in tiny.fs.DataTable.Rows) { row["RATE"] = (double)row["RATE"] * 1e-9; }
            Assert.True(tiny.load());
            Assert.Equal("Rate per 1,000,000,000,000", tiny.legend.LegendTitle);
        }
    }

    [Fact]
    public void setCartogram_refusesATextFieldOrNoMap()
    {
        // A text field is refused as the population field and as the rate field, and a controller
        // without a Map is refused even with valid fields.
        Assert.False(host.ctl.setCartogram(host.fs, "NAME", "RATE"));
        Assert.False(host.ctl.setCartogram(host.fs, "POP", "NAME"));
        Assert.False(new ctlLegCtl().setCartogram(host.fs, "POP", "RATE"));
    }

    [Fact]
    public void classify_breaksAndClassAverages()
    {
        host.load();
        // Class 0 holds every below-average rate, from the minimum 0.0010 to the overall 0.0019;
        // higher breaks are midpoints of neighbouring rates, such as 0.0023 between 0.0022 and
        // 0.0024 and 0.00305 between 0.0028 and 0.0033, and the last is the maximum.
        Assert.Equal(new[] { 0.0010, 0.0019, 0.0023, 0.0025, 0.0027, 0.00305, 0.0033 }, breaks().ToArray(), new Tolerance());
        Assert.Equal(0, host.ctl.classWithAvgRate);
        // 0.0075 / 6 = 0.00125 for the six lower rates, and (0.0020 + 0.0022) / 2 = 0.0021.
        Assert.Equal(0.00125, host.ctl.classAvgRate(0), 9);
        Assert.Equal(0.0021, host.ctl.classAvgRate(1), 9);

        // Twelve rates in four classes of three.
        Assert.True(host.ctl.classifyQuantile(4));
        Assert.Equal(4, host.ctl.numClasses());
        // Quantile breaks fall midway between the third and fourth rates (0.00125), the sixth and
        // seventh (0.00175) and the ninth and tenth (0.0025); the averages are 0.0033 / 3, 0.0042
        // / 3, 0.0066 / 3 and 0.0087 / 3.
        Assert.Equal(new[] { 0.0010, 0.00125, 0.00175, 0.0025, 0.0033 }, breaks().ToArray(), new Tolerance());
        Assert.Equal(new[] { 0.0011, 0.0014, 0.0022, 0.0029 }, Enumerable.Range(0, 4).Select(host.ctl.classAvgRate).ToArray(), new Tolerance());
        // The colours span the four classes, not the six before.
        assertColor(Color.Blue, host.ctl.classColor(0));
        // The overall 0.0019 falls in class 2 (0.00175 to 0.0025) and white lands on class 3; in
        // the six-class and five-class cases in this file white also sits one class above the
        // class holding 0.0019.
        assertColor(Color.White, host.ctl.classColor(3));

        // Steps of 0.000575 from 0.001.
        Assert.True(host.ctl.classifyEqualInterval(4));
        // (0.0033 - 0.0010) / 4 = 0.000575; class 1 then holds only 0.0020 and class 3 holds
        // 0.0028 and 0.0033, giving the averages checked next.
        Assert.Equal(new[] { 0.0010, 0.001575, 0.00215, 0.002725, 0.0033 }, breaks().ToArray(), new Tolerance());
        Assert.Equal(new[] { 0.00125, 0.0020, 0.0024, 0.00305 }, Enumerable.Range(0, 4).Select(host.ctl.classAvgRate).ToArray(), new Tolerance());
        // Five steps of 0.00046 put the inner breaks at 0.00146, 0.00192, 0.00238 and 0.00284, so
        // 0.0019 falls in class 1 and the colours now run over classes 0 to 4.
        Assert.True(host.ctl.classifyEqualInterval(5));
        assertColor(Color.White, host.ctl.classColor(2));
        assertColor(Color.Red, host.ctl.classColor(4));

        // Twelve classes for twelve regions is refused by both quantile methods, and classifying
        // fails on a controller with no cartogram loaded.
        Assert.False(host.ctl.classifyQuantile(12));
        Assert.False(host.ctl.classifyQuantileAboveAvg(12));
        Assert.False(new ctlLegCtl().classifyQuantileAboveAvg(3));
    }

    class Tolerance : IEqualityComparer<double>
    {
        /// <summary>
        /// An absolute tolerance of 1e-12 absorbs rounding in sums such as the 0.0019 mean while
        /// still telling apart breaks that differ by 0.00005.
        /// </summary>
        public bool Equals(double a, double b) { return Math.Abs(a - b) < 1e-12; }
        /// <summary>
        /// A constant hash keeps values that Equals accepts from ever hashing apart.
        /// </summary>
        public int GetHashCode(double d) { return 0; }
    }

    [Fact]
    public void colours_inClassAndPerceptualModes()
    {
        host.load();
        // Diverging over classes 0 to 5 with white at class 1.
        assertColor(Color.Blue, host.ctl.classColor(0));
        assertColor(Color.White, host.ctl.classColor(1));
        assertColor(Color.Red, host.ctl.classColor(5));
        // Class averages: 0.00125, 0.0021, 0.0024, ...; 0.00225 lies half-way between classes 1 and 2.
        Assert.Equal(1.5, host.ctl.rawValueToClassValue(0.00225), 9);
        // A rate below the first class average gives 0, and 0.004, above the last average, gives 5
        // and takes the top class's red.
        Assert.Equal(0, host.ctl.rawValueToClassValue(0.0005));
        Assert.Equal(5, host.ctl.rawValueToClassValue(0.004));
        assertColor(Color.Red, host.ctl.rateColor(0.004));
        Assert.Equal(200, host.ctl.rateColor(0.004, 55).A);

        // In perceptual mode the tests anchor blue at the minimum rate 0.0010, white at the
        // overall rate and red on class 5.
        host.ctl.colorsShowValuesPerceptually = true;
        host.ctl.classifyQuantileAboveAvg(7);
        assertColor(Color.Blue, host.ctl.rateColor(0.0010));
        assertColor(Color.White, host.ctl.rateColor(host.ctl.overallRate()));
        assertColor(Color.Red, host.ctl.classColor(5));
    }

    [Fact]
    public void significance_underBothNullModels()
    {
        host.load();
        // Under the default null model a region of 300,000 at 0.003, well above 0.0019, is highly
        // significant, while 100,000 at exactly the overall rate gives a p-value above 0.4.
        Assert.True(host.ctl.significance(300000, 0.003) < 0.001);
        Assert.True(host.ctl.significance(100000, 0.0019) > 0.4);
        // The z-test at the lowest significant rate gives alpha back.
        Assert.Equal(0.05, host.ctl.significance(50000, host.ctl.lowestSignificantRate(50000)), 9);

        // Setting 0 and then 1 leaves the p-value at 0.05, so both ends are refused; 0.01 is
        // accepted and the inversion check then returns it.
        host.ctl.pValue = 0;
        host.ctl.pValue = 1;
        Assert.Equal(0.05, host.ctl.pValue);
        host.ctl.pValue = 0.01;
        Assert.Equal(0.01, host.ctl.significance(50000, host.ctl.lowestSignificantRate(50000)), 9);

        // Under the a-posteriori model a zone at the overall rate has a p-value of exactly 1, and
        // the lowest significant rate for 100,000 people lies above the overall rate.
        host.ctl.searchPerspective = ctlLegCtl.eNullModel.a_posteriori;
        Assert.True(host.ctl.significance(300000, 0.003) < 0.001);
        Assert.Equal(1.0, host.ctl.significance(100000, 0.0019));
        Assert.True(host.ctl.lowestSignificantRate(100000) > 0.0019);
    }

    static List<string> labels(ctlRateLegend legend)
    {
        // pClassLabels is private, so the label list is read by reflection; renaming that field
        // breaks these assertions.
        return (List<string>)typeof(ctlRateLegend).GetField("pClassLabels", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(legend);
    }

    [Fact]
    public void rateLegend_afterSetCartogram()
    {
        host.load();
        ctlRateLegend legend = host.legend;
        Assert.Equal(6, legend.rectangleSizes.Count);
        // The below-average class takes the default size when the test is one-sided.
        Assert.Equal(30, legend.rectangleSizes[0]);
        // Labels show rates per 1,000: 0.0010 to 0.0019 becomes 1 - 1.9, and the top class 0.00305
        // to 0.0033 becomes 3.05 - 3.3.
        Assert.Equal("1 - 1.9", labels(legend)[0]);
        Assert.Equal("3.05 - 3.3", labels(legend)[5]);
        // Setting the style relabels without another load: class 0 shows its average 0.00125 as
        // 1.25, and the one-region top class shows 0.0033 as 3.3.
        host.ctl.classLabelStyle = ctlLegCtl.eClassLabelStyle.avgVal;
        Assert.Equal("1.25", labels(legend)[0]);
        Assert.Equal("3.3", labels(legend)[5]);

        // The bottom row is class 0; the top is the title.
        Assert.Equal(0, legend.classAtLocation(legend.Width - 2, legend.Height - 9));
        // A point 3 pixels from the top lies in the title and gives -1.
        Assert.Equal(-1, legend.classAtLocation(legend.Width - 2, 3));

        int height = legend.Height;
        // A larger title font makes updateLegendSize grow the control's height.
        legend.titleFontSize = 40;
        legend.updateLegendSize();
        Assert.True(legend.Height > height);
    }

    [Fact]
    public void rateLegend_addClass_insertsAdjacentClassesOnly()
    {
        ctlRateLegend legend = new ctlRateLegend();
        // The first class sets breaks 10 and 20; b starts at the last break so it is appended, c
        // ends at the first so it is prepended, and the sizes follow the classes' order, 3, 1, 2.
        legend.addClass(10, 20, 1, Color.Red, "a");
        legend.addClass(20, 30, 2, Color.Red, "b");
        legend.addClass(0, 10, 3, Color.Red, "c");
        // Classes that overlap the range, and the zero-width class at 40 that touches neither end,
        // leave both lists unchanged.
        legend.addClass(5, 15, 4, Color.Red, "overlaps");
        legend.addClass(10, 30, 5, Color.Red, "overlaps");
        legend.addClass(40, 40, 6, Color.Red, "empty");
        Assert.Equal(new List<double> { 0, 10, 20, 30 }, legend.breakValues);
        Assert.Equal(new List<double> { 3, 1, 2 }, legend.rectangleSizes);
    }

    [Fact]
    public void colorScheme_setThenGet_andChangesReachTheController()
    {
        host.load();
        cColorGradient single = new cColorGradient();
        single.setSingleColor(Color.Green);
        cColorGradient sequential = new cColorGradient();
        sequential.setSequential(0, 100, Color.Yellow, Color.Purple);
        // Each scheme set on the picker must read back with the same type and colours; the
        // diverging one goes last, so the loop ends on diverging.
        foreach (cColorGradient g in new[] { single, sequential, LegendHost.diverging() })
        {
            host.scheme.colorScheme = g;
            cColorGradient back = host.scheme.colorScheme;
            Assert.Equal(g.schemeType, back.schemeType);
            assertColor(g.midColor, back.midColor);
            // A single-colour scheme is compared on its middle colour alone.
            if (g.schemeType != cColorGradient.eGradientType.singleColor)
            {
                assertColor(g.lowColor, back.lowColor);
                assertColor(g.highColor, back.highColor);
            }
        }
        Assert.True(host.scheme.Controls["btnMidColor"].Visible);

        host.scheme.colorScheme = sequential;
        // Sequential hides the mid-colour button but keeps the low one, and the controller's
        // scheme follows the picker: class 0 takes the low colour yellow.
        Assert.False(host.scheme.Controls["btnMidColor"].Visible);
        Assert.True(host.scheme.Controls["btnLowColor"].Visible);
        Assert.Equal(cColorGradient.eGradientType.sequential, host.ctl.ColorScheme.schemeType);
        assertColor(Color.Yellow, host.ctl.classColor(0));
        // A single colour also hides the low button and colours class 0 green.
        host.scheme.colorScheme = single;
        Assert.False(host.scheme.Controls["btnLowColor"].Visible);
        assertColor(Color.Green, host.ctl.classColor(0));

        // Set before the picker's Load, as a host's constructor would.
        ctlColorScheme early = new ctlColorScheme();
        // This picker gets its scheme before it joins the shown form, and the scheme type and
        // button visibility must survive being added.
        early.colorScheme = sequential;
        host.form.Controls.Add(early);
        Assert.Equal(cColorGradient.eGradientType.sequential, early.colorScheme.schemeType);
        Assert.False(early.Controls["btnMidColor"].Visible);
    }

    [Fact]
    public void colorGradient_blendsAndPicks()
    {
        cColorGradient g = new cColorGradient();
        g.setSequential(10, 20, Color.White, Color.Black);
        assertColor(Color.White, g.gradientColor(10));
        assertColor(Color.Black, g.gradientColor(20));
        // Midway from white to black must be a grey strictly between the two, with equal red and
        // blue channels.
        Color half = g.gradientColor(15);
        Assert.InRange(half.R, 1, 254);
        Assert.Equal(half.R, half.B);
        // A range of no width: the low colour below it, the high colour from it up.
        g.setSequential(10, 10, Color.White, Color.Black);
        assertColor(Color.White, g.gradientColor(9));
        assertColor(Color.Black, g.gradientColor(10));

        // With the midpoint at 5 the centre colour is exact at 5 and the high colour at 10.
        g.setDiverging(0, 5, 10, Color.Blue, Color.White, Color.Red);
        assertColor(Color.White, g.gradientColor(5));
        assertColor(Color.Red, g.gradientColor(10));

        // A predefined list is indexed by the value, so 1 picks the second colour.
        g.setPredefined(new[] { Color.Red, Color.Green, Color.Blue });
        assertColor(Color.Green, g.gradientColor(1));

        assertColor(Color.FromArgb(254, 204, 92), g.brewerColor(1, 5, cColorGradient.eColorBrewerScheme.yellowToRed));
        assertColor(Color.FromArgb(189, 0, 38), g.brewerColor(5, 6, cColorGradient.eColorBrewerScheme.yellowToRed));
        assertColor(Color.FromArgb(252, 78, 42), g.brewerColor(4, 7, cColorGradient.eColorBrewerScheme.yellowToRed));
        assertColor(Color.Black, g.brewerColor(7, 7, cColorGradient.eColorBrewerScheme.yellowToRed));
        assertColor(Color.Black, g.brewerColor(0, 4, cColorGradient.eColorBrewerScheme.yellowToRed));
    }

    [Fact]
    public void mapScale_andSummaryFigures()
    {
        host.load();
        // 40 by 30 map units fitted to 400 by 300 pixels: 1,200 units are 120,000 pixels for 1.2 million people.
        Assert.Equal(10, host.ctl.popPerPixel(), 9);
        // totalArea is in map units, 40 by 30 = 1,200, and density is 1,200,000 people over it =
        // 1,000.
        Assert.Equal(1200, host.ctl.totalArea(), 9);
        Assert.Equal(1000, host.ctl.populationDensity(), 9);
        host.ctl.maxSquarePct = 10;
        Assert.Equal(10, host.ctl.maxSquarePct, 9);
        Assert.Equal(0.0010, host.ctl.minRate());
        Assert.Equal(0.0033, host.ctl.maxRate());
        // eventRate takes a region index: R9 carries 0.0026.
        Assert.Equal(0.0026, host.ctl.eventRate(9));
        // rateString shows the rate per 1,000, the legend's multiplier here, and rateVal parses
        // that text back to within 1e-12.
        Assert.Equal("1.9", host.ctl.rateString(0.0019));
        Assert.Equal(0.00305, host.ctl.rateVal(host.ctl.rateString(0.00305)), 12);
    }
}
