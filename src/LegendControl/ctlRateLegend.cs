/*
 * Draws a bordered legend of value classes: a title, then one row per class with a filled square
 * symbol and a label, with the highest class index nearest the title. Horizontal separators can
 * split the rows into labelled groups. Callers add classes with addClass, which keeps a list of
 * break values plus one size, colour and label per class, and they define groups with createGroups
 * or createGroups2. Geometry is recomputed on each call: classTop, classHeight and the other
 * helpers measure text through fresh Graphics objects. OnPaint, classAtLocation and
 * updateLegendSize share these helpers, and every paint also resizes the control or its containers
 * to fit.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace LegendControl
{
    public partial class ctlRateLegend : UserControl
    {
        public ctlRateLegend()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Class i spans pBreakVals[i] to pBreakVals[i+1], so this list holds one more entry than
        /// each per-class list below; dataReady checks that.
        /// </summary>
        List<double> pBreakVals = new List<double>();
        List<double> pRecSizes = new List<double>();
        List<Color> pRecColors = new List<Color>();
        List<string> pClassLabels = new List<string>();
        List<string> pGrpText = new List<string>();
        /// <summary>
        /// For each group boundary, the highest class index of the group below it; a separator is
        /// drawn above that class, and groupTextRec accepts group ids up to this list's count,
        /// giving n boundaries n+1 group labels.
        /// </summary>
        List<int> pGrpHighClass = new List<int>();
        int pGapSize = 5;
        int pClassLabelWidth = 75;
        int pGrpLblWid = 135;
        Font pTitleFont = new Font("Arial",24);
        string pTitle = "Legend";
        Font pLabelFont = new Font("Arial",20);
        /// <summary>
        /// -1 means no class; OnPaint shades only ids above -1.
        /// </summary>
        int pHighlightClassID = -1;
        int pMarkClassID = -1;
        /// <summary>
        /// updateLegendSize resizes these instead of the control when Dock is not None, so both
        /// must be assigned before a docked legend paints with data.
        /// </summary>
        public Control widContainer = null;
        public Control htContainer = null;

        public int gapSize
        {
            get { return pGapSize; }
            set { if (value >= 0) { pGapSize = value; } }
        }

        public int LabelTextWidth
        {
            get { return pClassLabelWidth; }
            set { pClassLabelWidth = value; }
        }

        public string LegendTitle
        {
            get { return pTitle; }
            set { pTitle = value; }
        }

        public int highlightClassID
        {
            get { return pHighlightClassID; }
            set 
            {
                // Setting the same id again causes no repaint, whereas markClassID repaints on
                // every set.
                if (value != pHighlightClassID)
                {
                    pHighlightClassID = value;
                    this.Invalidate();
                }
            }
        }

        public int markClassID
        {
            get { return pMarkClassID; }
            set
            {
                pMarkClassID = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Adds a class only if highVal &gt; lowVal and, once classes exist, exactly one of its
        /// bounds equals an existing break by exact double equality; any other call is silently
        /// ignored. The new break is inserted next to the matched one, and the class data goes at
        /// the matched index.
        /// </summary>
        public void addClass(double lowVal, double highVal, double rectangleSize, Color rectangleColor, string classLabel)
        {

            if(highVal > lowVal)
            {
                if (pBreakVals.Count == 0)
                {
                    pBreakVals.Add(lowVal);
                    pBreakVals.Add(highVal);
                    pRecSizes.Add(rectangleSize);
                    pRecColors.Add(rectangleColor);
                    pClassLabels.Add(classLabel);
                }
                else
                {
                    // Check for overlapping classes
                    bool lowMatch = false;
                    bool highMatch = false;
                    if (pBreakVals.Contains(lowVal)){ lowMatch = true; }
                    if (pBreakVals.Contains(highVal)){ highMatch = true; }

                    
                    if(lowMatch != highMatch)
                    {
                        int indx = -1;
                        double brkVal = -1;
                        int rectIndx = -1;

                        int indxMatch = -1;
                        if(lowMatch)
                        {
                            // Example: breaks [0,10] and a new class (10,20): 10 is at index 1, so
                            // 20 goes to index 2, giving [0,10,20], and the class data goes to
                            // index 1, spanning 10–20.
                            indxMatch = pBreakVals.IndexOf(lowVal);
                            brkVal = highVal;
                            indx = indxMatch + 1;
                            rectIndx = indxMatch;
                        }
                        else
                        {
                            // Example: breaks [0,10] and a new class (-5,0): 0 is at index 0, so
                            // -5 is inserted before it, giving [-5,0,10], and the class data goes
                            // to index 0.
                            indxMatch = pBreakVals.IndexOf(highVal);
                            brkVal = lowVal;
                            indx = indxMatch;
                            rectIndx = indxMatch;
                        }


                        pBreakVals.Insert(indx, brkVal);
                        pRecSizes.Insert(rectIndx, rectangleSize);
                        pRecColors.Insert(rectIndx, rectangleColor);
                        pClassLabels.Insert(rectIndx, classLabel);
                    }
                }
            }
        }

        /// <summary>
        /// Empties only the class lists; group text and boundaries are kept.
        /// </summary>
        public void clear()
        {
            pBreakVals.Clear();
            pRecColors.Clear();
            pRecSizes.Clear();
            pClassLabels.Clear();
        }

        public List<double> breakValues
        {
            // ToList returns a copy, so callers cannot change the legend through it.
            get { return pBreakVals.ToList(); }
        }

        public List<double> rectangleSizes
        {
            get { return pRecSizes.ToList(); }
        }

        public double classLowerBound(int classID)
        {
            // ElementAt throws for an id outside the break list.
            return pBreakVals.ElementAt(classID);
        }

        public double classUpperBound(int classID)
        {
            return pBreakVals.ElementAt(classID + 1);
        }

        public void createGroups(List<string> grpText, List<int> highClass)
        {
            // The caller's lists are kept by reference, not copied, so later changes to them
            // appear in the legend, and createGroups2 clears and refills whatever lists are held
            // here.
            pGrpText = grpText;
            pGrpHighClass = highClass;
        }

        /// <summary>
        /// Defines one boundary: classes 0 to grp1HighClass form the group labelled grp1Text, and
        /// the classes above form the group labelled grp2Text.
        /// </summary>
        public void createGroups2(string grp1Text, int grp1HighClass, string grp2Text)
        {
            pGrpText.Clear();
            pGrpHighClass.Clear();
            pGrpText.Add(grp1Text);
            pGrpText.Add(grp2Text);
            pGrpHighClass.Add(grp1HighClass);

        }

        /// <summary>
        /// Returns the class row under a point, or -1 when no data is ready, when the point is left
        /// of the symbol column's gap, or when it falls between rows; X is checked against the left
        /// edge only.
        /// </summary>
        public int classAtLocation(int X, int Y)
        {
            if (dataReady)
            {
                if (pBreakVals.Count > 1)
                {
                    if (X > classSymbolLeft - pGapSize)
                    {
                        int classID = -1;
                        int classTop = 0;
                        bool classFound = false;
                        Graphics g = this.CreateGraphics();
                        PaintEventArgs e = new PaintEventArgs(g, this.ClientRectangle);

                        // Tops shrink as the index grows, so the first class whose top is above Y
                        // is the only row that can contain Y. Example with gap 5, title height 30
                        // and two rows of height 20: class 1 starts at 41 and class 0 at 66. Y=70
                        // gives class 0, while Y=63 finds class 1 but lies below its bottom of 61,
                        // so the result is -1.
                        for (int i = 0; i < numClasses; i++)
                        {
                            if (classFound == false)
                            {
                                int thisClassTop = this.classTop(e, i);
                                if (thisClassTop < Y)
                                {
                                    classID = i;
                                    classTop = thisClassTop;
                                    classFound = true;
                                }
                            }
                        }
                        if (classID > -1)
                        {
                            int classBottom = classTop + classHeight(classID);


                            if (Y > classBottom)
                            {
                                classID = -1;
                            }
                        }

                        g.Dispose();
                        e.Dispose();

                        return classID;
                    }
                    else
                        {return -1;}
                }
                else
                {
                    return -1;
                }

            }
            else
            {
                return -1;
            }
        }

        public float titleFontSize
        {
            set
            {
                // Builds a new font of the same family at the given size in points.
                Font newFont = new Font(pTitleFont.FontFamily,value);
                pTitleFont = newFont;
            }
            get { return pTitleFont.SizeInPoints; }
        }

        public float labelFontSize
        {
            set
            {
                Font newFont = new Font(pLabelFont.FontFamily,value);
                pLabelFont = newFont;
            }
            get { return pLabelFont.SizeInPoints; }
        }

        /// <summary>
        /// Painting, hit testing and resizing do nothing until at least one class exists and the
        /// per-class lists have equal length, with exactly one more break than labels.
        /// </summary>
        protected bool dataReady
        {
            get
            {
                bool ready = true;
                if (pBreakVals == null){ready = false;}
                if (pClassLabels == null) { ready = false; }
                if (pRecColors == null) { ready = false; }
                if (pRecSizes == null) { ready = false; }

                if (ready)
                {
                    if (pBreakVals.Count <= 1) { ready = false; }
                    if (pClassLabels.Count <= 0) { ready = false; }
                    if (pRecColors.Count <= 0) { ready = false; }
                    if (pRecSizes.Count <= 0) { ready = false; }
                    
                    if (pBreakVals.Count != (pClassLabels.Count+1)) { ready = false; }
                    if (pClassLabels.Count != pRecColors.Count) { ready = false; }
                    if (pRecColors.Count != pRecSizes.Count) { ready = false; }
                }
                return ready;
            }
        }

        /// <summary>
        /// Returns the widest single word across all group texts, not the widest whole text, so the
        /// group column needs room only for its longest word and longer text wraps inside
        /// groupTextRec.
        /// </summary>
        protected int measureGroupLabelWidth()
        {
            int wid = 0;
            char[] delimeters = {' ', ',', '.', ':', '\t'};
            Graphics g = this.CreateGraphics();
            foreach (string grpTxt in pGrpText)
            {
                string[] words = grpTxt.Split(delimeters);
                foreach (string word in words)
                {
                    SizeF sz = g.MeasureString(word, pLabelFont);
                    if (sz.Width > wid)
                    {
                        wid = Convert.ToInt32(sz.Width);
                    }
                }
            }
            g.Dispose();

            return wid;

        }

        protected int measureClassLabelWidth()
        {
            int wid = 0;
            Graphics g = this.CreateGraphics();
            foreach (string lbl in pClassLabels)
            {
                SizeF sz = g.MeasureString(lbl, pLabelFont);
                if (sz.Width > wid)
                {
                    wid = Convert.ToInt32(sz.Width);
                }
            }
            g.Dispose();
            return wid;
        }

        protected int titleWidth()
        {
            // The group column, a symbol column as wide as the largest symbol and the label
            // column, with gaps between them. Max throws on an empty list, and every caller here
            // is reached only after dataReady has passed.
            int wid = pGrpLblWid + pGapSize + (int)pRecSizes.Max() + pGapSize + pClassLabelWidth;
            return wid;
        }

        protected int titleHeight()
        {
            Graphics g = this.CreateGraphics();
            // The title wraps at titleWidth, so a long title takes several lines and pushes every
            // row down.
            int hit = Convert.ToInt16(g.MeasureString(pTitle, pTitleFont, titleWidth()).Height);
            g.Dispose();
            return hit;
        }

        protected int numClasses
        {
            get { return pClassLabels.Count; }
        }

        /// <summary>
        /// Centres a symbol shorter than its label: with a label of 24 and a symbol of 10 this
        /// gives (24-10)/2 = 7, and a symbol taller than its label gets 0.
        /// </summary>
        protected int classSymbolGap(PaintEventArgs e, int classID)
        {
            int lblHit = labelHeight(classID);
            int symHit = nearestInt(pRecSizes[classID]);
            
            if (symHit > lblHit)
            {
                return 0;
            }
            else
            {
                return (lblHit - symHit) / 2;
            }

            
        }
        protected int classHeight(int classID)
        {
            int lblHit = labelHeight(classID);
            int symHit = nearestInt(pRecSizes[classID]);

            return Math.Max(lblHit, symHit);
        }

        protected int nearestInt(double value)
        {
            // Math.Round rounds halves to even, so 12.5 becomes 12 and 13.5 becomes 14.
            return Convert.ToInt16(Math.Round(value));
        }

        /// <summary>
        /// Rows stack upward from class 0: the top starts below the title and adds height plus gap
        /// for each higher-indexed class, then 1 + gap for each boundary whose highest class is
        /// this one or higher, which is the band the separator is drawn in.
        /// </summary>
        protected int classTop(PaintEventArgs e, int classID)
        {
            int cls = 1 + pGapSize + titleHeight() + pGapSize;

            for (int i = (numClasses - 1); i > classID; i--)
            {
                cls += classHeight(i) + pGapSize;
            }

            foreach (int highClassID in pGrpHighClass)
            {
                if (classID <= highClassID)
                {
                    cls += 1 + pGapSize;
                }
            }
            return cls;
        }
        protected int classSymbolLeft
        {
            get { return 1 + pGapSize + pGrpLblWid + pGapSize; }
        }
        protected int classLabelLeft
        {
            // Every label starts past the largest symbol, so labels line up whatever each symbol's
            // size.
            get { return classSymbolLeft + Convert.ToInt16(pRecSizes.Max()) + pGapSize; }
        }

        protected int separatorY(PaintEventArgs e, int highClassID)
        {
            // classTop of the boundary's highest class already includes that boundary's 1 + gap,
            // so stepping back gap + 1 leaves gap pixels between the line and the rows on each
            // side.
            int sep = classTop(e, highClassID) - pGapSize - 1;
            return sep;
        }

        protected Rectangle classHighlightRec(PaintEventArgs e, int classID)
        {
            if (classID > -1)
            {
                // Extends 2 pixels past the row on each side and covers both the symbol and label
                // columns.
                int top = classTop(e, classID) - 2;
                int width = Convert.ToInt16(pRecSizes.Max()) + pGapSize + pClassLabelWidth + 4;
                int left = classSymbolLeft - 2;
                int height = classHeight(classID) + 4;
                Rectangle r = new Rectangle(left, top, width, height);
                return r;
            }
            else
            {
                return new Rectangle(0, 0, 0, 0);
            }
        }

        protected Rectangle classSymbolRec(PaintEventArgs e, int classID)
        {
            int wid = Convert.ToInt16(pRecSizes[classID]);
            int top = classTop(e,classID) + classSymbolGap(e,classID);
            Rectangle r = new Rectangle(classSymbolLeft, top, wid, wid);
            return r;
        }

        protected RectangleF groupTextRec(PaintEventArgs e, int grpID)
        {
            int top;
            // An id equal to the boundary count is the topmost group, reaching up to the top class
            // row.
            if (grpID == pGrpHighClass.Count)
            {
                top = classTop(e, (numClasses - 1));
            }
            else
            {
                top = classTop(e, pGrpHighClass[grpID]);
            }
            int bottom;
            // Group 0 ends at the bottom of class 0, and every other group ends at the separator
            // below it.
            if (grpID == 0)
            {
                bottom = classTop(e, 0) + classHeight(0);
            }
            else
            {
                bottom = separatorY(e, pGrpHighClass[grpID - 1]);
            }

            int ht = bottom - top;
            int left = 1 + pGapSize;

            RectangleF r = new Rectangle(left, top, pGrpLblWid, ht);

            return r;
        }

        protected int labelHeight(int classID)
        {
            Graphics g = this.CreateGraphics();
            g.PageUnit = GraphicsUnit.Pixel;
            string infoLbl = pClassLabels[classID];
            // Wrapped at the label column width and measured with pTitleFont.
            int hit = (int)g.MeasureString(infoLbl, pTitleFont, pClassLabelWidth).Height;
            g.Dispose();
            return hit;
        }

        /// <summary>
        /// Widens the label and group columns to fit the measured text but never narrows them. It
        /// then sums the same pieces classTop uses, so the last row fits: border, title, each row
        /// plus gap, each boundary's 1 + gap and the bottom border.
        /// </summary>
        public void updateLegendSize()
        {
            if (dataReady)
            {
                int reqWid = 0;
                int reqHit = 0;

                int measuredLabelWidth = measureClassLabelWidth();
                if (pClassLabelWidth < measuredLabelWidth)
                {
                    pClassLabelWidth = measuredLabelWidth;
                }
                int measuredGroupWidth = measureGroupLabelWidth();
                if (pGrpLblWid < measuredGroupWidth)
                {
                    pGrpLblWid = measuredGroupWidth;
                }

                reqWid = 1 + pGapSize + titleWidth() + pGapSize + 1;
                reqHit = 1 + pGapSize + titleHeight() + pGapSize;

                for (int i = 0; i < pRecSizes.Count(); i++)
                {
                    reqHit += classHeight(i) + pGapSize;
                }

                for (int i = 0; i < pGrpHighClass.Count; i++)
                {
                    reqHit += 1 + pGapSize;
                }
                reqHit += 1;

                // Dock lets the parent set a docked control's size, so the size goes to the
                // containers instead.
                if (this.Dock == DockStyle.None)
                {
                    this.Width = reqWid;
                }
                else
                {
                    widContainer.Width = reqWid;
                }

                if (this.Dock == DockStyle.None)
                {
                    this.Height = reqHit;
                }
                else
                {
                    htContainer.Height = reqHit;
                }
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (dataReady)
            {
                SuspendLayout();
                updateLegendSize();
                base.OnPaint(e);
                // Highlights are painted before symbols and labels so these draw over them; when
                // both ids name one class, the mark's colour covers the highlight.
                if (pHighlightClassID > -1)
                {
                    highlightClass(e, pHighlightClassID, Color.LightYellow);
                }
                if (pMarkClassID > -1)
                {
                    highlightClass(e, pMarkClassID, Color.Yellow);
                }

                Pen border = new Pen(Color.Black);
                e.Graphics.DrawRectangle(border, new Rectangle(new Point(0, 0), new Size(Width - 1, Height - 1)));
                border.Dispose();

                drawTitle(e);
                for (int i = 0; i < numClasses; i++)
                {
                    drawClassSymbol(e, i);
                    drawClassLabel(e, i);
                } // next class

                foreach (int classID in pGrpHighClass)
                {
                    drawSeparator(e, classID);
                }

                for (int i = 0; i < pGrpText.Count; i++)
                {
                    drawGroupLabel(e, i);
                } // next group
                ResumeLayout();
                Console.WriteLine("got past ResumeLayout");

            }
        }

        protected void drawClassSymbol(PaintEventArgs e, int classID)
        {
            Pen pen = new Pen(Color.Black);
            Brush fill = new SolidBrush(pRecColors[classID]);

            Rectangle r = classSymbolRec(e, classID);
            e.Graphics.FillRectangle(fill, r);
            e.Graphics.DrawRectangle(pen, r);
            fill.Dispose();
            pen.Dispose();
        }
        protected void drawGroupLabel(PaintEventArgs e, int grpID)
        {

            Brush fill = new SolidBrush(Color.Black);
            RectangleF r = groupTextRec(e, grpID);
            StringFormat sf = new StringFormat();

            sf.Alignment = StringAlignment.Near;
            sf.LineAlignment = StringAlignment.Center;
            e.Graphics.DrawString(pGrpText[grpID], pLabelFont, fill, r, sf);
            sf.Dispose();
            fill.Dispose();
            
        }
        protected void drawClassLabel(PaintEventArgs e, int classID)
        {
            Brush fill = new SolidBrush(Color.Black);
            // Drawn at a point rather than in a rectangle, so the label does not wrap; it is
            // centred on the row's vertical midpoint.
            int classLabelTop = classTop(e, classID) + classHeight(classID) / 2;
            PointF location = new PointF(classLabelLeft, classLabelTop);
            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Near;
            sf.LineAlignment = StringAlignment.Center;
            e.Graphics.DrawString(pClassLabels[classID], pLabelFont, fill, location, sf);
            sf.Dispose();
            fill.Dispose();
        }

        protected void drawTitle(PaintEventArgs e)
        {
            Brush fill = new SolidBrush(Color.Black);
            Point loc = new Point(1 + pGapSize, 1 + pGapSize);
            Size sz = new Size(titleWidth(), titleHeight());
            Rectangle r = new Rectangle(loc, sz);
            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Far;
            sf.LineAlignment = StringAlignment.Center;
            e.Graphics.DrawString(pTitle, pTitleFont, fill, r, sf);
            sf.Dispose();
            fill.Dispose();
        }

        protected void drawSeparator(PaintEventArgs e, int highClassID)
        {
            Pen pen = new Pen(Color.Black);
            // The line runs from gap pixels inside the group text's right edge to gap pixels into
            // the label column.
            int X1 = classSymbolLeft - pGapSize * 2;
            int X2 = classLabelLeft + pGapSize;
            int Y = separatorY(e, highClassID);

            e.Graphics.DrawLine(pen, X1, Y, X2, Y);
            pen.Dispose();
        }

        protected void highlightClass(PaintEventArgs e, int classID, Color highlightColor)
        {
            if (classID > -1)
            {
                Brush clr = new SolidBrush(highlightColor);
                Rectangle r = classHighlightRec(e, classID);
                e.Graphics.FillRectangle(clr, r);
                clr.Dispose();
            }
        }
    }
}
