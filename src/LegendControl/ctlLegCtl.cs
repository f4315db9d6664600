/*
 * A Windows Forms control that loads a polygon cartogram, reads each row's population and rate,
 * and sorts the rates into class bins that drive a color gradient, a painted rate axis, a separate
 * rate legend and the map layer's polygon symbology. setCartogram needs Map to be set first; it
 * fills the per-row arrays, classifies with classifyQuantileAboveAvg, picks a reporting population
 * and redraws. pClassBreaks, pDistrictClass, pClassDistricts and the rate arrays are shared by the
 * classifiers, the color helpers and all three redraw paths, so every classifier refreshes the
 * assignments and gradient anchors before anything is drawn. redrawLegend calls methods on Legend
 * without a null check, so Legend has to be assigned before data is loaded. The legend's square
 * sizes come from the stats_csharp.sig significance functions, chosen by searchPerspective and
 * pAlpha.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

using DotSpatial.Data;
using DotSpatial.Controls;
using DotSpatial.Symbology;
using System.Drawing;
using ExtensionUtils;

namespace LegendControl
{   
    /// <summary>
    /// Holds the cartogram data and classification, and keeps the axis, legend and map in step
    /// whenever the data, colors or settings change.
    /// </summary>
    public class ctlLegCtl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// avgVal labels a legend class with its population-weighted average rate; breakVals labels
        /// it with its "bottom - top" break range.
        /// </summary>
        public enum eClassLabelStyle { avgVal, breakVals };
        /// <summary>
        /// a_priori selects the stats_csharp.sig random-model functions and a_posteriori selects
        /// the scan-model functions, both for significance and for legend square sizes.
        /// </summary>
        public enum eNullModel { a_priori, a_posteriori };

        private eClassLabelStyle pClassLabelStyle = eClassLabelStyle.breakVals;
        
        private ctlRateLegend pLegend;
        private DotSpatial.Controls.Map pMap;
        private DotSpatial.Controls.IMapPolygonLayer pCartLayer;

        /// <summary>
        /// -1 means no field has been chosen yet; popPerPixel returns -1 while pPopFieldID is still
        /// -1.
        /// </summary>
        private int pPopFieldID =-1;
        private int pRatefieldID =-1;
        /// <summary>
        /// Filled only as a side effect of popPerPixel, so totalArea and populationDensity depend
        /// on popPerPixel having run.
        /// </summary>
        private double pTotalArea =0;

        /// <summary>
        /// Holds min rate, max rate and the interior breaks; n values give n-1 classes. Being a
        /// set, a break equal to one already present is dropped, which leaves one class fewer.
        /// </summary>
        private SortedSet<double> pClassBreaks = new SortedSet<double>();

        /// <summary>
        /// Pixel spacing used by OnPaint to place the axis, the ticks and the labels.
        /// </summary>
        private int pOutsideGap = 8;
        private int pTicWidth=3;
        private int pInsideGap = 3;

        private ctlColorScheme pColorControl = new ctlColorScheme();
        private cColorGradient pColorScheme = new cColorGradient();

        /// <summary>
        /// When true, the gradient is keyed on raw rates (min, overall, max); when false, it is
        /// keyed on class index.
        /// </summary>
        public bool colorsShowValuesPerceptually = false;

        private double pMaxSquareSize = 75; //Size of largest square, in pixels
        /// <summary>
        /// Also used when no significant population can be computed, or when the computed square
        /// would be larger than pMaxSquareSize.
        /// </summary>
        private double pDefaultSquareSize = 30; //Size of the average square, in pixels.
        /// <summary>
        /// Rates are multiplied by this for display and divided by it in rateVal; setCartogram sets
        /// it through bestReportPop.
        /// </summary>
        private double pReportPerPop = 100000;
        private int sigDigits = 4;

        private System.Drawing.Color pOutlineColor = System.Drawing.Color.Gray;

        /// <summary>
        /// pDistrictClass, pPop, pEventCount and pEventRate are parallel arrays indexed by the row
        /// order of the cartogram's data table.
        /// </summary>
        private int[] pDistrictClass;  //Specifies to which class bin each district has been assigned.
        private double[] pPop;
        private double[] pEventCount;
        private double[] pEventRate; //Event rate for each district.
        private SortedSet<int>[] pClassDistricts;  //Specifies the districts that are assigned to each class bin.
        
        private DotSpatial.Data.FeatureSet pCartFS;

        //LISA measures
        public eNullModel searchPerspective = eNullModel.a_priori;
        /// <summary>
        /// Significance level passed to every stats_csharp.sig call; changed through the pValue
        /// property.
        /// </summary>
        private double pAlpha = 0.05;
        /// <summary>
        /// While false, below-average legend classes always get the default square size, and
        /// redrawLegend builds the below/above-average groups.
        /// </summary>
        private bool pTwoSided = false;
        public bool showSignificanceSizes = true;
        public bool showSizeExplanations = true;

        private System.ComponentModel.IContainer components = null;

        public ctlLegCtl()
        {
            InitializeComponent();
        }

        public System.Drawing.Color outlineColor {  get { return pOutlineColor; } }

        public DotSpatial.Controls.IMapPolygonLayer cartogramLayer {  get { return pCartLayer; } }

        /// <summary>
        /// Both values are set only by a successful setCartogram, so this stays false until data
        /// has been loaded.
        /// </summary>
        public bool dataReady()
        {
            if (pCartFS == null) return false;
            if (pEventRate == null) return false;
            return true;
        }

        /// <summary>
        /// The schemeChanged handler is attached in the Load handler, so it attaches to whichever
        /// controller is set when the control loads.
        /// </summary>
        public ctlColorScheme ColorSchemeController
        {
            get { return pColorControl; }
            set { pColorControl = value; }
        }

        public ctlRateLegend Legend
        {
            get { return pLegend; }
            set { pLegend = value; }
        }

        public DotSpatial.Controls.Map Map
        {
            get { return pMap; }
            set { pMap = value; }
        }

        public cColorGradient ColorScheme
        {
            get { return pColorScheme; }
            set { pColorScheme = value; }
        }

        /// <summary>
        /// Only values strictly between 0 and 1 are accepted; anything else is ignored without an
        /// error. An accepted value triggers a full redraw.
        /// </summary>
        public double pValue
        {
            get { return pAlpha; }
            set
            {
                if (value > 0)
                {
                    if (value < 1)
                    {
                        pAlpha = value;
                        redrawAll();
                    }
                }
            }
        }

        /// <summary>
        /// Returns -1 when no data is loaded; a districtID outside the array throws from ElementAt.
        /// </summary>
        public double eventRate(int districtID)
        {
            if (dataReady()) return pEventRate.ElementAt(districtID);
            return -1;
        }

        public int popFieldID()
        {
            return pPopFieldID;
        }

		public int rateFieldID()
        {
            return pRatefieldID;
        }

        public double reportPerPop { get { return pReportPerPop; } }

        /// <summary>
        /// maxPop here is the cartogram's size in pixels. Both take a percentage: a 75-pixel
        /// square over 40,000 pixels gives 14.06, and 10 over 40,000 pixels gives an area of 4,000
        /// and a side of about 63.2.
        /// </summary>
        public double maxSquarePct 
        {
            get
            {
                // Total population divided by persons per pixel gives the cartogram's area in
                // pixels; popPerPixel also refreshes pTotalArea.
                double maxPop = totalPopulation() / popPerPixel();
                double maxMapArea = pMaxSquareSize * pMaxSquareSize;
                double pct = 100 * maxMapArea / maxPop;
                return pct; 
            }

            set
            {
                // Values of 0 or less, or 100 or more, are ignored and leave pMaxSquareSize
                // unchanged.
                if (value > 0 && value < 100)
                {
                    //desired largest square is a user specified percentage of the total map area.
                    double maxPop = totalPopulation() / popPerPixel();
                    double maxMapArea = maxPop * value/100; //find the max size of a square that represents the requested percentage of the map
                    pMaxSquareSize = Math.Sqrt(maxMapArea); //square root converts back to one dimensional distance.
                }
            }
        }

        /// <summary>
        /// Turns a rate into a fractional class position by interpolating between class averages.
        /// With class averages 0.002, 0.005 and 0.009, a rate of 0.007 stops at i=2, interpolates
        /// between 0.005 and 0.009 and gives 1.5. Rates at or below the first average give 0, and
        /// rates above the last give numClasses-1.
        /// </summary>
        public double rawValueToClassValue(double rawValue)
        {
            int i=0;

            // An empty class has an average of -1, so the loop always steps past it.
            // classAvgRate(numClasses) reads the extra empty bin that assignClasses allocates, so
            // it also returns -1.
            while ((rawValue > classAvgRate(i)) && (i < numClasses())) { i++; }

            if(i==0) { return 0; }  //rate is below lowest break value

            if(i == numClasses()) { return numClasses() - 1; } //rate is above hightest break values

            //rate falls between breaks; interpolate its class value
            double upper = classAvgRate(i);
            // Empty classes in between (-1) are stepped over to the next class below with an
            // average.
            int j = i - 1;
            // The search stops at class 0 even when class 0 is empty.
            while (j > 0 && classAvgRate(j) == -1) { j--; }
            double lower = classAvgRate(j);
            double val = j + (i - j) * ((rawValue - lower) / (upper - lower));
            return val;
        }

        //References to LISA Calcuations
        public double lowestSignificantRate(double p)
        {
            // Both branches pass total population, overall rate, the given value and pAlpha; the
            // scan branch adds two further fixed arguments.
            if (searchPerspective == eNullModel.a_priori)
            { 
                return stats_csharp.sig.leastSigRndRate(totalPopulation(), overallRate(), p, pAlpha); 
            }
            else
            { 
                return stats_csharp.sig.leastSigScanRate(totalPopulation(), overallRate(), p, pAlpha, false, 0.00001); 
            }
        }

        /// <summary>
        /// The random model takes population and rate directly, while the scan model takes event
        /// counts (rate times population) for the area and for the whole map. -1 is returned only
        /// when searchPerspective holds a value outside the two named members.
        /// </summary>
        public double significance(double population, double rate)
        {
            if(searchPerspective == eNullModel.a_priori)
            {
                return stats_csharp.sig.randomProbability(population, rate, totalPopulation(),overallRate() );
            }
            else if (searchPerspective == eNullModel.a_posteriori)
            {
                return stats_csharp.sig.scanProbability(rate * population, population, overallRate() * totalPopulation(), totalPopulation(), false);
            }
            return -1;
        }

        //References to Legend
        public eClassLabelStyle classLabelStyle
        {
            get {return pClassLabelStyle;}
            // Only the legend uses the label style, so the axis and the map are not redrawn.
            set { pClassLabelStyle = value; redrawLegend(); }
        }

        /// <summary>
        /// In class mode the rate is first turned into a fractional class position, so colors blend
        /// between neighbouring class colors. transparency is subtracted from full alpha: 0 gives
        /// an opaque color and 255 a fully transparent one.
        /// </summary>
        public Color rateColor(double rate, byte transparency = 0)
        {
            double adjRate = rate;
            if (!colorsShowValuesPerceptually) { adjRate = rawValueToClassValue(rate); }
            Color c = ColorScheme.gradientColor(adjRate);
            c = Color.FromArgb(255 - transparency, c);
            return c;
        }

        private void handleColorSchemeChange(ctlColorScheme CS, EventArgs e)
        {
            // The colors and scheme type are copied into the existing gradient object, so callers
            // that hold ColorScheme keep a live reference. The low, mid and high values set by
            // updateColorSchemeValues are left unchanged.
            cColorGradient cScheme = CS.colorScheme;
            pColorScheme.lowColor = cScheme.lowColor;
            pColorScheme.highColor = cScheme.highColor;
            pColorScheme.midColor = cScheme.midColor;
            pColorScheme.schemeType = cScheme.schemeType;
            redrawAll();
        }

        /// <summary>
        /// Returns false without changes when Map is unset, and returns false when either named
        /// column fails the isNumeric check. On success, the feature set is added to the map as a
        /// polygon layer.
        /// </summary>
        public bool setCartogram(DotSpatial.Data.FeatureSet cartFS, string popFieldName, string rateFieldName)
        {
            //Verify conditions.
            if (pMap == null) return false;

            //Set the data.
            pCartFS = cartFS;

            //Make sure pop and rate fields exist.
            if (cartFS.DataTable.Columns[popFieldName].isNumeric())
            { pPopFieldID = cartFS.DataTable.Columns.IndexOf(popFieldName); }
            else return false;

            if (cartFS.DataTable.Columns[rateFieldName].isNumeric())
            { pRatefieldID = cartFS.DataTable.Columns.IndexOf(rateFieldName); }
            else return false;

            pCartFS = cartFS;
            // The cast assumes the layer the map creates for this feature set is a polygon layer.
            pCartLayer = (DotSpatial.Controls.IMapPolygonLayer)pMap.Layers.Add(pCartFS);

            int num = pCartFS.NumRows();
            
            pPop = new double[num];
            pEventRate = new double[num];
            pEventCount = new double[num]; 

            DataTable tab = pCartFS.DataTable;
            int i = 0;
            for (i = 0; i < num; i++)
            {
                // Rows are read in table order, so array index i matches row i and feature i in
                // later lookups.
                object[] r = tab.Rows[i].ItemArray;
                pPop[i] = Convert.ToDouble(r[pPopFieldID]);
                pEventRate[i] = Convert.ToDouble(r[pRatefieldID]);
                // Storing event counts makes overallRate population-weighted; for example,
                // population 1000 at rate 0.002 gives 2 events.
                pEventCount[i] = pEventRate[i] * pPop[i];
            }

            // Seven classes are requested, but classifyQuantileAboveAvg lowers this when fewer
            // rates lie above average.
            classifyQuantileAboveAvg(7); //This will fill the class breaks, and the class assignments.
            pReportPerPop = bestReportPop(overallRate());

            //Redraw.
            redrawAll();
            return true;
        }

        /// <summary>
        /// Sums feature area and population, converts one screen pixel to map units, and divides to
        /// get persons per pixel. For example, a total area of 4,000,000 square units, a pixel of
        /// 100 square units and 2,000,000 people give 40,000 pixels and 50 persons per pixel.
        /// Returns -1 when the data, map or population field is missing.
        /// </summary>
        public double popPerPixel()
        {
            if (pCartFS == null) return -1;
            if (pMap == null) return -1;
            if (pPopFieldID == -1) return -1;

            double totalPop = 0;
            int errorCount = 0;

            // Reset here because this loop is the only place that recomputes the total area.
            pTotalArea = 0;

            foreach (Feature p in pCartFS.Features)
            {
                if (p != null)
                {
                    pTotalArea += p.Area();
                    // Population here is read from each feature's DataRow, not from pPop.
                    double pop = Convert.ToDouble(p.DataRow[pPopFieldID]);
                    totalPop += pop;
                }
                else
                {
                    errorCount++;
                }
            }
            // The message box appears on every call that finds null features, and such features
            // are left out of both sums.
            if (errorCount>0) { MessageBox.Show("Found " + Convert.ToString(errorCount) + " null features."); }

            //Compute the number of people that correspond to one pixel, on average.
            System.Drawing.Rectangle r = new System.Drawing.Rectangle(0,0,1,1);
            Extent e = pMap.PixelToProj(r);
            double pixelArea = e.Width * e.Height;
            double areaRatio = pTotalArea / pixelArea; //Number of pixels in the whole cartogram.
            double persInPix = totalPop / areaRatio; //Number of persons per pixel.

            return persInPix;
        }

        public double populationDensity()
        {
            // Before popPerPixel has run, totalArea is 0 and the double division gives infinity.
            return totalPopulation() / totalArea();
        }

        public double totalArea()
        {
            return pTotalArea;
        }

        public double totalPopulation()
        {
            if (pPop != null)
            {
                return pPop.Sum();
            }
            else
            {
                return Double.NaN;
            }
        }

        /// <summary>
        /// Total events over total population, which is not the plain mean of the rates.
        /// Populations 1000 and 3000 with rates 0.01 and 0.002 give 16 / 4000 = 0.004.
        /// </summary>
        public double overallRate()
        {
            if (pPop != null)
            {
                if (pEventCount != null)
                {
                    return pEventCount.Sum() / pPop.Sum();
                }
                else
                {
                    return Double.NaN;
                }
            }
            else
            {
                return Double.NaN;
            }
        }

        public double minRate()
        {
            if (pEventRate != null)
            {
                return pEventRate.Min();
            }
            else
            {
                return Double.NaN;
            }
        }

        public double maxRate()
        {
            if (pEventRate != null)
            {
                return pEventRate.Max();
            }
            else
            {
                return Double.NaN;
            }
        }

        /// <summary>
        /// Finds the first break at or above the overall rate, starting from the second break, and
        /// returns the class below it. With breaks 0.001, 0.004, 0.006 and 0.01 and an overall rate
        /// of 0.004, the loop stops at index 1 and returns 0.
        /// </summary>
        public int classWithAvgRate
        {
            get 
            {
                //This returns the number of the class where the average rate occurs.
                double avgRate = overallRate();
                int c = 0;
                do
                {
                    c++;
                }
                while (pClassBreaks.ElementAt(c) < avgRate);
                return c - 1;
            }
        }

        public int numClasses()
        {
            // -1 signals that no classification has been made.
            if (pClassBreaks.Count <= 0) return -1;
            return (pClassBreaks.Count - 1);
        }

        /// <summary>
        /// Puts all below-average rates into class 0 (min to average) and splits the above-average
        /// rates into the remaining classes by quantile. Returns false when no data is loaded, or
        /// when numClasses is not smaller than the number of districts.
        /// </summary>
        public bool classifyQuantileAboveAvg(int numClasses)
        {
            if (dataReady())
            {
                if (numClasses >= pEventRate.Count()) return false;

                //The average rate is assumed to be within the set of rates that are going to be used to assign rates to classes.
                //Rates above the average will be put in their own breaks.  The below average rates will be put into breaks based on their quintiles.

                double avgRate = overallRate();

                pClassBreaks.Clear();
                pClassBreaks.Add(minRate());
                // If the overall rate equals the minimum rate, the set drops it and there is one
                // class fewer.
                pClassBreaks.Add(avgRate);

                //Find the counts above average
                int[] temp = Enumerable.Range(0, pEventRate.Count()).ToArray();
                // The rates are sorted in a copy so that pEventRate keeps row order, which the
                // parallel arrays depend on.
                double[] sortedRates = new double[pEventRate.Length];
                pEventRate.CopyTo(sortedRates, 0);
                Array.Sort(sortedRates, temp);             

                // c ends as the index of the first sorted rate at or above the average; it starts
                // at 1, so sortedRates[0] is never tested.
                int c = 0;
                do
                {
                    c++;
                }
                while (sortedRates[c] < avgRate);

                int numAboveAvg = pEventRate.Count() - c;
                // The class count is capped so there are never more above-average classes than
                // above-average rates.
                if (numAboveAvg < numClasses) numClasses = numAboveAvg;


                // The above-average rates are spread over numClasses-1 classes. With 10 rates, c=4
                // and 4 classes, delta is 2, so the positions 6 and 8 place breaks midway between
                // sorted rates 5/6 and 7/8, giving two rates per class.
                double delta = numAboveAvg / ((double)numClasses - 1);
                int i;
                double pos = c;
                for (i = 0; i < numClasses - 2; i++)
                {
                    pos += delta;
                    int index = (int)Math.Ceiling(pos) - 1;
                    int index2 = index + 1;
                    double v1 = sortedRates[index];
                    double v2 = sortedRates[index2];
                    pClassBreaks.Add((v1 + v2) / 2.0);
                }
                pClassBreaks.Add(maxRate());

                // Each classifier ends with these two calls, so the bins and the gradient anchors
                // always match the new breaks.
                assignClasses();
                updateColorSchemeValues();
                return true;
            }
            else
            {
                return false;
            }
        }

        public bool classifyQuantile(int numClasses)
        {
            if (pEventRate != null)
            {
                // Keeping numClasses below the rate count makes delta greater than 1, so index2
                // never goes past the last sorted rate.
                if (numClasses >= pEventRate.Count()) return false;

                pClassBreaks.Clear();
                pClassBreaks.Add(minRate());

                //Sort the rates.
                int[] temp = Enumerable.Range(0, pEventRate.Count()).ToArray();
                double[] sortedRates = new double[pEventRate.Length];
                pEventRate.CopyTo(sortedRates, 0);
                Array.Sort(sortedRates, temp);

                // A position counts the rates below its break. With 10 rates and 4 classes, delta
                // is 2.5, and the positions 2.5, 5 and 7.5 put the breaks midway between sorted
                // rates 2/3, 4/5 and 7/8.
                double delta = (double)pEventRate.Count() / numClasses;
                int i;
                double pos = 0;
                for (i = 0; i < numClasses - 1; i++)
                {
                    pos += delta;
                    int index = (int)Math.Ceiling(pos) - 1;
                    int index2 = index + 1;
                    double v1 = sortedRates[index];
                    double v2 = sortedRates[index2];
                    pClassBreaks.Add((v1 + v2) / 2.0);
                }
                pClassBreaks.Add(maxRate());
                assignClasses();
                updateColorSchemeValues();
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Splits the range from min to max into equal steps. A min of 0.002, a max of 0.012 and 5
        /// classes give breaks every 0.002. Unlike the other classifiers, this one does not check
        /// the class count against the rate count.
        /// </summary>
        public bool classifyEqualInterval(int numClasses)
        {
            if (pEventRate != null)
            {
                double min = minRate();
                double max = maxRate();
                double delta = (max - min) / numClasses;
                // The set is replaced rather than cleared; other methods read it through the
                // field, so they see the new set.
                pClassBreaks = new SortedSet<double>();
                pClassBreaks.Add(min);
                int i = 0;
                double cur = min;
                // Only numClasses-1 interior breaks are added, and max is added separately, so the
                // last step does not duplicate max.
                for (i = 0; i < numClasses - 1; i++)
                {
                    cur += delta;
                    pClassBreaks.Add(cur);
                }
                pClassBreaks.Add(max);
                assignClasses();
                updateColorSchemeValues();
                return true;
            }
            else
            {
                return false;
            }
        }
        
        /// <summary>
        /// Rebuilds both the district-to-class map and the class-to-district sets from the current
        /// breaks. Every classifier includes the min and max rates as breaks, so each rate falls
        /// into a class from 0 to Count-2.
        /// </summary>
        private bool assignClasses()
        {
            if (pClassBreaks == null) return false;
            if (pEventRate == null) return false;

            int n = pEventRate.Count();
            int numClasses = pClassBreaks.Count;
            int i = 0;

            pDistrictClass = new int[n];
            // One bin per break, which is one more than the class count; the last bin stays empty
            // and classAvgRate returns -1 for it.
            pClassDistricts = new SortedSet<int>[numClasses];
            for (i = 0; i < numClasses; i++)
            {
                pClassDistricts[i] = new SortedSet<int>();
            }

            for (i = 0; i < n; i++)
            {
                pDistrictClass[i] = classAssignment(pEventRate[i], pClassBreaks);
                pClassDistricts[pDistrictClass[i]].Add(i);
            }

            return true;
        }

        /// <summary>
        /// Population-weighted mean of the member districts' rates. Districts with populations 1000
        /// and 3000 and rates 0.01 and 0.002 give 0.004. Returns -1 when data is missing, when
        /// classID is negative, or when the class has no population.
        /// </summary>
        public double classAvgRate(int classID)
        {
            if (pPop == null) { return -1; }
            if (pEventRate == null) { return -1; }
            if (classID < 0) { return -1; }
            if (pDistrictClass == null) { return -1; }
            if (pClassDistricts == null) { return -1; }
            if (pClassDistricts[classID] == null) { return -1; } 

            double popSum = 0;
            double rateAndPopSum = 0;
            
            foreach (int i in pClassDistricts[classID])
            {
                popSum += pPop[i];
                rateAndPopSum += pPop[i] * pEventRate[i];
            }
            if (popSum > 0)
            {
                return rateAndPopSum / popSum;
            }
            else
            {
                return -1;
            }
        }
        
        //For debugging.
        public int testClassAssignment(double value)
        {
            // With breaks 0, 5, 10, 15 and 20, a value of 7 gives 1, 20 gives 3, and 25 gives -1.
            SortedSet<double> breaks = new SortedSet<double>();
            breaks.Add(0);
            breaks.Add(5);
            breaks.Add(10);
            breaks.Add(15);
            breaks.Add(20);
            return classAssignment(value, breaks);
        }

        /// <summary>
        /// Counts the breaks at or below the value, minus one, so lower bounds are inclusive. With
        /// breaks 0, 5, 10, 15 and 20, a value of 10 matches 0, 5 and 10, giving class 2. Values
        /// outside the min and max give -1.
        /// </summary>
        private int classAssignment(double value, SortedSet<double> breaks)
        {
            if (value < breaks.ElementAt(0)) return -1;

            if (value < breaks.Min) return -1;

            if (value > breaks.Max) return -1;
            // The maximum would otherwise count every break and land one past the last class, so
            // it is put into the top class.
            if (value == breaks.Max) return breaks.Count - 2;

            int count = -1;
            foreach (double d in breaks)
            {
                if (value >= d)
                {
                    count++;
                }
            }
            return count;
        }

        private void updateColorSchemeValues()
        {
            // In perceptual mode the gradient runs from min rate through overall rate to max rate,
            // which matches the raw rates passed to gradientColor.
            if (colorsShowValuesPerceptually)
            {
                pColorScheme.lowValue = minRate();
                pColorScheme.highValue = maxRate();
                pColorScheme.midValue = overallRate();
            }
            else
            {
                // In class mode the gradient spans the class indexes. After
                // classifyQuantileAboveAvg, classWithAvgRate is 0, so the mid color falls on class
                // 1, the first class above average.
                pColorScheme.lowValue = 0;
                pColorScheme.highValue = numClasses()-1;
                pColorScheme.midValue = classWithAvgRate+1;
            }
        }

        public void redrawAll()
        {
            // Invalidate schedules OnPaint, which repaints this control's own rate axis.
            Invalidate();
            redrawLegend();
            redrawMap();
        }

        /// <summary>
        /// Paints a vertical rate axis with the max rate at the top and the min rate at the bottom,
        /// red ticks at each class break, and a color box for each non-empty class between its two
        /// ticks. Without data the labels are skipped and only the axis and its end ticks are
        /// drawn.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Pen blackPen = new Pen(Color.Black);
            Pen redPen = new Pen(Color.Red);
            Font f = new Font("Arial", 10);
            Brush b = new SolidBrush(Color.Black);

            int height = ClientSize.Height;

            //Axis placement.
            Point yStart = new Point(pOutsideGap + (pTicWidth*2) + pInsideGap, pOutsideGap);
            // The axis bottom leaves twice the outer gap below it.
            Point yEnd = new Point(yStart.X, height - (2 * pOutsideGap));
            e.Graphics.DrawLine(blackPen, yStart, yEnd);

            Point maxRateStart = new Point(yStart.X - pTicWidth, yStart.Y);
            Point maxRateEnd = new Point(maxRateStart.X + (pTicWidth*2) + 1, maxRateStart.Y);
            e.Graphics.DrawLine(blackPen, maxRateStart, maxRateEnd);

            if (!double.IsNaN(maxRate()))
            {
                Point maxRateText = new Point(maxRateEnd.X + (pInsideGap), maxRateEnd.Y);
                StringFormat sf = new StringFormat();
                sf.LineAlignment = StringAlignment.Center;
                e.Graphics.DrawString(rateString(maxRate()), f, b, maxRateText, sf);
                sf.Dispose();
            }

            Point minRateStart = new Point(maxRateStart.X, yEnd.Y);
            Point minRateEnd = new Point(maxRateEnd.X, minRateStart.Y);
            e.Graphics.DrawLine(blackPen, minRateStart, minRateEnd);

            if (!double.IsNaN(minRate()))
            {
                Point minRateText = new Point(minRateEnd.X + (pInsideGap), minRateEnd.Y);
                StringFormat sf = new StringFormat();
                sf.LineAlignment = StringAlignment.Center;
                e.Graphics.DrawString(rateString(minRate()), f, b, minRateText, sf);
                sf.Dispose();
            }

            if (!double.IsNaN(overallRate()))
            {
                // Maps a rate linearly onto the axis, where the max gives 0 and the min gives 1.
                // With a max of 0.01, a min of 0, a top of 8 and a bottom of 258, a rate of 0.004
                // gives 0.6 and y = 158.
                double ratePct = (overallRate() - maxRate()) / (minRate() - maxRate());
                int yRate = (int)(maxRateStart.Y + (ratePct * (minRateStart.Y - maxRateStart.Y)));

                Point avgRateStart = new Point(maxRateStart.X, yRate);
                Point avgRateEnd = new Point(maxRateEnd.X, avgRateStart.Y);

                Point avgRateText = new Point(avgRateEnd.X + (pInsideGap), avgRateEnd.Y);

                e.Graphics.DrawLine(blackPen, avgRateStart, avgRateEnd);

                StringFormat sf = new StringFormat();
                sf.LineAlignment = StringAlignment.Center;
                e.Graphics.DrawString(rateString(overallRate()), f, b, avgRateText, sf);
                sf.Dispose();

                int[] breakPos = new int[pClassBreaks.Count];
                int i = -1;
                // Break ticks and class boxes sit in a column to the left of the axis line.
                int tickLeft = maxRateStart.X - (pInsideGap) - (pTicWidth * 2);
                int tickRight = tickLeft + (pTicWidth * 2);
                foreach (double d in pClassBreaks)
                {
                    i++;
                    double breakPct = (d - maxRate()) / (minRate() - maxRate());
                    breakPos[i] = (int)(maxRateStart.Y + (breakPct * (minRateStart.Y - maxRateStart.Y)));

                    Point br1 = new Point(tickLeft, breakPos[i]);
                    Point br2 = new Point(tickRight, br1.Y);                    
                    e.Graphics.DrawLine(redPen, br1, br2);
                }

                //Fill Class Rectangles.
                if(pClassBreaks != null)
                {
                    for (int n = 0; n < pClassBreaks.Count - 1; n++)
                    {
                        double classAvg = classAvgRate(n);
                        // Classes with no population (average -1) get no box.
                        if (classAvg > -1)
                        {
                            Color c = classColor(n);
                            Brush br = new SolidBrush(c);
                            // Class n spans from breakPos[n] (the lower rate, larger y) up to
                            // breakPos[n+1]; the 2- and 3-pixel insets keep the box clear of the
                            // red ticks.
                            Point topLeft = new Point(tickLeft, breakPos[n + 1] + 2);
                            Size sz = new Size(tickRight - tickLeft, breakPos[n] - breakPos[n + 1] - 3);
                            System.Drawing.Rectangle r = new System.Drawing.Rectangle(topLeft, sz);
                            
                            e.Graphics.FillRectangle(br, r);
                            br.Dispose();
                        }
                    }
                }
            }
            blackPen.Dispose();
            redPen.Dispose();
            f.Dispose();
            b.Dispose();
        }

        /// <summary>
        /// Rebuilds the legend from the highest class down. Each square's side is the number of
        /// pixels needed to hold the smallest population at which the class's average rate is
        /// significant. Does nothing until data is loaded.
        /// </summary>
        protected void redrawLegend()
        {
            if (dataReady())
            {
                Legend.clear();
                // The n0 format adds thousands separators, for example "Rate per 100,000".
                Legend.LegendTitle = "Rate per " + String.Format("{0:n0}", pReportPerPop);

                int largest = numClasses();
                int smallest = -1;
                int i;
                // Computed once per legend rebuild; this also refreshes pTotalArea.
                double popInPix = popPerPixel();
                for (i = numClasses() - 1; i >= 0; i--)
                {
                    double bottom = pClassBreaks.ElementAt(i);
                    double top = pClassBreaks.ElementAt(i + 1);
                    double avgRate = classAvgRate(i);
                    double minPop;
                    if (searchPerspective == eNullModel.a_priori)
                    {
                        minPop = stats_csharp.sig.leastSigRndPop(pPop.Sum(), overallRate(), avgRate, pAlpha);
                    }
                    else
                    {
                        minPop = stats_csharp.sig.leastSigScanPop(pPop.Sum(), overallRate(), avgRate, pAlpha, false, -1);
                    }
                    double sideLength;

                    // A negative result from the stats functions means no size can be derived, so
                    // the default square is used.
                    if (minPop < 0)
                    {
                        sideLength = pDefaultSquareSize;
                    }
                    else
                    {
                        // Population divided by persons per pixel gives the area in pixels. With a
                        // minimum population of 5000 and 50 persons per pixel, the area is 100
                        // pixels and the side is 10.
                        double pixSignificant = minPop / popInPix;
                        sideLength = squareSideLength(pixSignificant);
                        if (sideLength > pMaxSquareSize) { sideLength = pDefaultSquareSize; }
                    }

                    // A computed side that happens to equal the default size is counted the same
                    // as a default square.
                    if (sideLength == pDefaultSquareSize)
                    {
                        if (i > smallest) smallest = i;
                        if (i < largest) largest = i;
                    }

                    Color clsColor = classColor(i);

                    //If not drawing sizes, or if not 2-sided, and this class is less than avg, then set the size to the default.
                    if (showSignificanceSizes)
                    {
                        if (pTwoSided == false)
                        {
                            // In one-sided mode, classes whose average is below the overall rate
                            // always get the default size, and smallest tracks the highest such
                            // class.
                            if (avgRate < overallRate())
                            {
                                sideLength = pDefaultSquareSize;
                                if (i > smallest) smallest = i;
                            }
                        }
                    }
                    else
                    {
                        sideLength = pDefaultSquareSize;
                    }

                    string classLabel;
                    switch (pClassLabelStyle)
                    {
                        case eClassLabelStyle.avgVal:
                            classLabel = rateString(avgRate);
                            break;
                        case eClassLabelStyle.breakVals:
                            classLabel = rateString(bottom) + " - " + rateString(top);
                            break;
                        default:
                            classLabel = "";
                            break;
                    }

                    Legend.addClass(bottom, top, sideLength, clsColor, classLabel); 
                }//End of for loop
               
                //Create spatial significance groups, for the sake of interpretation.
                if (pTwoSided == false)
                {
                    string s = "below average";
                    string l = "above average" + System.Environment.NewLine + "(not significant)";
                    string sq = "square sizes indicate minimum statistically significant map area";
                    // Turning off explanations blanks the group titles but still passes the groups
                    // to the legend.
                    if (!showSizeExplanations) { s = ""; l = ""; sq = ""; }
                    List<string> groupTitles = new List<string>( new string[] {s,l,sq});
                    // The member list passes class index 0 and smallest to the legend together
                    // with the three titles.
                    List<int> groupsMembers = new List<int>(new int[] { 0, smallest });
                    Legend.createGroups(groupTitles, groupsMembers);
                }

                Legend.updateLegendSize();
                Legend.Invalidate();

            }//end of if statement
        }

        /// <summary>
        /// Returns the smallest power of ten that brings the rate to at least 1. A rate of 0.00023
        /// needs d=4, giving 10,000; rates of 1 or more give 1.
        /// </summary>
        protected double bestReportPop(double rate)
        {
            int d = 0;
            while (rate * Math.Pow(10, d) < 1)
            {
                d++;
            }
            return Math.Pow(10, d);
        }

        /// <summary>
        /// Builds one polygon category per class, filtered on the rate column, and sets it as the
        /// layer's symbology. Does nothing without a map, a layer or data.
        /// </summary>
        protected void redrawMap()
        {
            if (Map != null)
            {
                if (pCartLayer != null)
                {
                    if (dataReady())
                    {
                        // Loads the attribute table so the rate column is available to the filter
                        // expressions.
                        pCartLayer.DataSet.FillAttributes();

                        PolygonScheme pc = new PolygonScheme();

                        for (int i = 0; i < numClasses(); i++)
                        {
                            Color fil = classColor(i); 
                            PolygonCategory categ = new PolygonCategory(fil, pOutlineColor, 1);
                            string fieldname = pCartLayer.DataSet.DataTable.Columns[pRatefieldID].ColumnName;
                            double bottom = pClassBreaks.ElementAt(i);
                            double top = pClassBreaks.ElementAt(i + 1);
                            string s = "";
                            // The first class has no lower bound and the last has no upper bound,
                            // so rates outside the break range still match a category. With breaks
                            // 0.001, 0.004, 0.008 and 0.02 on column RATE, the filters are "[RATE]
                            // < 0.004", "[RATE] >= 0.004 AND [RATE] < 0.008" and "[RATE] >=
                            // 0.008".
                            if (i > 0)
                            {
                                // Invariant culture keeps a '.' decimal point in the filter text,
                                // whatever the user's locale.
                                s += "[" + fieldname + "]" + " >= " + bottom.ToString(System.Globalization.CultureInfo.InvariantCulture);
                            }
                            if (i > 0 & i < numClasses() - 1)
                            {
                                s = s + " AND ";
                            }
                            if (i < numClasses() - 1)
                            {
                                s = s + "[" + fieldname + "]" + " < " + top.ToString(System.Globalization.CultureInfo.InvariantCulture);
                            }
                            categ.FilterExpression = s;
                            pc.AddCategory(categ);
                        }

                        pCartLayer.Symbology = pc;
                        Map.Invalidate();
                    }

                }//end of if statement
            }//end of if statement
        }

        /// <summary>
        /// Scales by the reporting population and formats to four significant digits: 0.0123456
        /// with a reporting population of 100 becomes "1.235".
        /// </summary>
        public string rateString(double rate)
        {
            double reportRate = rate * pReportPerPop;
            string s = "G" + Convert.ToString(sigDigits);
            return (reportRate).ToString(s);
        }

        /// <summary>
        /// Inverse of rateString, up to rounding; parsing uses the current culture, and
        /// double.Parse throws on text that is not a number.
        /// </summary>
        public double rateVal(string rateAsString)
        {
            double d = double.Parse(rateAsString);
            d /= pReportPerPop;
            return d;
        }

        /// <summary>
        /// Returns the integer side whose square is closest to the given area, and the smaller side
        /// on a tie. An area of 30 gives 5 (25 is 5 away, 36 is 6 away), and an area of 33 gives 6.
        /// </summary>
        private double squareSideLength(double squareArea)
        {   
            double sqRt = Math.Sqrt(squareArea);
            double below = Math.Floor(sqRt);
            double above = below + 1;
            double belowDelta = Math.Abs(squareArea - (below * below));
            double aboveDelta = Math.Abs(squareArea - (above * above));
            if (aboveDelta >= belowDelta) { return below; } else { return above; }
        }

        /// <summary>
        /// Must match the gradient anchors from updateColorSchemeValues: class average rates in
        /// perceptual mode, class indexes otherwise.
        /// </summary>
        public Color classColor(int classID)
        {
            if (colorsShowValuesPerceptually)
            {
                return ColorScheme.gradientColor(classAvgRate(classID));
            }
            else
            {
                return ColorScheme.gradientColor(classID);
            }
        }

        private void ctlCULcontroller_Load(object sender, EventArgs e)
        {
            // The scheme-change handler is attached only here, when the control loads.
            if (pColorControl != null)
            {
                pColorControl.schemeChanged += new ctlColorScheme.schemeChangeHandler(handleColorSchemeChange);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sets the initial size and scaling and wires up the Load handler that subscribes to color
        /// scheme changes.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // ctlCULcontroller
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "ctlCULcontroller";
            this.Size = new System.Drawing.Size(113, 274);
            this.Load += new System.EventHandler(this.ctlCULcontroller_Load);
            this.ResumeLayout(false);
        }
    }//End of controller class
    }
