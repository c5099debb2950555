// Stand-in for System.Windows.Forms.DataVisualization.Charting, because Mono's implementation
// throws NotImplementedException (in Chart.BeginInit). Only the members this program uses exist.
// This file holds the Chart control and its drawing: titles on top, legend on the right, and the
// series as grouped columns (or lines) over one category per distinct X value.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;

namespace System.Windows.Forms.DataVisualization.Charting
{
    /// <summary>A chart control that draws its series in OnPaint, SaveImage and Printing.PrintPaint.</summary>
    public class Chart : Control, ISupportInitialize
    {
        private static readonly Color[] Palette =
        {
            Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(224, 64, 10),
            Color.FromArgb(5, 100, 146), Color.FromArgb(150, 150, 150), Color.FromArgb(26, 59, 105),
            Color.FromArgb(255, 220, 120), Color.FromArgb(18, 156, 221), Color.FromArgb(202, 107, 75),
            Color.FromArgb(0, 92, 219), Color.FromArgb(120, 170, 80), Color.FromArgb(80, 99, 129),
        };

        private bool initializing;

        public Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer |
                     ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            BackColor = Color.White;
            ChartAreas = new ChartAreaCollection(this);
            Legends = new LegendCollection(this);
            Series = new SeriesCollection(this);
            Titles = new TitleCollection(this);
            Printing = new PrintingManager(this);
        }

        public ChartAreaCollection ChartAreas { get; }
        public LegendCollection Legends { get; }
        public SeriesCollection Series { get; }
        public TitleCollection Titles { get; }
        public PrintingManager Printing { get; }

        void ISupportInitialize.BeginInit() { initializing = true; }

        void ISupportInitialize.EndInit() { initializing = false; Invalidate(); }

        /// <summary>Axis ranges are worked out again on every drawing, so this only redraws.</summary>
        public void ResetAutoValues()
        {
            Invalidate();
        }

        /// <summary>Draws the chart at the control's size into a bitmap and saves it.</summary>
        public void SaveImage(string imageFileName, ImageFormat format)
        {
            int w = Math.Max(1, Width), h = Math.Max(1, Height);
            using (var bmp = new Bitmap(w, h))
            {
                using (Graphics g = Graphics.FromImage(bmp))
                    Draw(g, new Rectangle(0, 0, w, h));
                bmp.Save(imageFileName, format);
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!initializing)
                Draw(e.Graphics, ClientRectangle);
        }

        /// <summary>Draws the whole chart into the given rectangle of g.</summary>
        internal void Draw(Graphics g, Rectangle bounds)
        {
            if (bounds.Width <= 0 || bounds.Height <= 0) return;
            GraphicsState state = g.Save();
            try
            {
                g.SetClip(bounds);
                g.SmoothingMode = SmoothingMode.AntiAlias;
                using (var back = new SolidBrush(BackColor))
                    g.FillRectangle(back, bounds);
                using (var titleFont = new Font(Font.FontFamily, Font.Size * 1.25f, FontStyle.Bold, Font.Unit))
                    DrawContent(g, bounds, Font, titleFont);
            }
            finally
            {
                g.Restore(state);
            }
        }

        private void DrawContent(Graphics g, RectangleF area, Font font, Font titleFont)
        {
            float fh = font.GetHeight(g);
            float pad = fh / 2;
            area.Inflate(-pad, -pad);

            // Titles, one centred line each.
            var centre = new StringFormat { Alignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter, FormatFlags = StringFormatFlags.NoWrap };
            foreach (Title t in Titles.Items)
            {
                float th = titleFont.GetHeight(g);
                g.DrawString(t.Text, titleFont, Brushes.Black, new RectangleF(area.X, area.Y, area.Width, th + 2), centre);
                area.Y += th + pad;
                area.Height -= th + pad;
            }

            // Every series is drawn in one plot area and, when the chart has any legend, listed in
            // one legend, whatever its ChartArea and Legend properties name; the real Chart draws
            // each series in the chart area and legend it names.
            List<Series> series = Series.Items;

            // Legend on the right: a colour box and the name of each series.
            if (Legends.Items.Count > 0 && series.Count > 0)
            {
                float box = fh * 0.8f, textW = 0;
                foreach (Series s in series)
                    textW = Math.Max(textW, g.MeasureString(s.Name, font).Width);
                float legendW = Math.Min(pad + box + pad / 2 + textW + pad, area.Width / 3);
                float legendH = pad + series.Count * (fh + 2) + pad / 2;
                var legend = new RectangleF(area.Right - legendW, area.Y, legendW, Math.Min(legendH, area.Height));
                g.DrawRectangle(Pens.Gray, legend.X, legend.Y, legend.Width, legend.Height);
                var left = new StringFormat { Trimming = StringTrimming.EllipsisCharacter, FormatFlags = StringFormatFlags.NoWrap };
                float y = legend.Y + pad / 2;
                for (int i = 0; i < series.Count && y + fh <= legend.Bottom; i++, y += fh + 2)
                {
                    using (var b = new SolidBrush(ColorOf(i)))
                        g.FillRectangle(b, legend.X + pad, y + (fh - box) / 2, box, box);
                    float tx = legend.X + pad + box + pad / 2;
                    g.DrawString(series[i].Name, font, Brushes.Black, new RectangleF(tx, y, legend.Right - tx, fh + 2), left);
                }
                area.Width -= legendW + pad;
            }

            // Categories: the distinct X values of all points, in ascending order.
            var categories = new SortedSet<double>();
            double min = 0, max = 0;
            foreach (Series s in series)
            {
                // Each distinct X value becomes one evenly spaced category, so X values 1, 2 and
                // 10 sit one slot apart. The real Chart places numeric X values along a scaled X
                // axis unless the series is indexed by X value.
                foreach (double x in s.Points.X) categories.Add(x);
                foreach (double v in s.Points.Y)
                {
                    if (double.IsNaN(v) || double.IsInfinity(v)) continue;
                    min = Math.Min(min, v);
                    max = Math.Max(max, v);
                }
            }
            var catIndex = new Dictionary<double, int>();
            var catLabels = new List<string>();
            foreach (double x in categories)
            {
                catIndex[x] = catLabels.Count;
                catLabels.Add(x.ToString("G", CultureInfo.CurrentCulture));
            }

            // Y axis: a "nice" step of 1, 2 or 5 times a power of ten, about five gridlines.
            if (max - min <= 0) max = min + 1;
            double rough = (max - min) / 5;
            double mag = Math.Pow(10, Math.Floor(Math.Log10(rough)));
            double norm = rough / mag;
            double step = (norm < 1.5 ? 1 : norm < 3 ? 2 : norm < 7 ? 5 : 10) * mag;
            double lo = Math.Floor(min / step) * step, hi = Math.Ceiling(max / step) * step;
            int ticks = (int)Math.Round((hi - lo) / step);

            var yLabels = new string[ticks + 1];
            float yLabelW = 0;
            for (int i = 0; i <= ticks; i++)
            {
                double v = lo + i * step;
                if (Math.Abs(v) < step * 1e-9) v = 0;
                yLabels[i] = v.ToString("G", CultureInfo.CurrentCulture);
                yLabelW = Math.Max(yLabelW, g.MeasureString(yLabels[i], font).Width);
            }

            var plot = new RectangleF(area.X + yLabelW + pad, area.Y + fh / 2, 0, 0);
            plot.Width = area.Right - plot.X - pad;
            plot.Height = area.Bottom - plot.Y - fh - pad;
            if (plot.Width < 4 || plot.Height < 4) return;

            Func<double, float> yOf = v => (float)(plot.Bottom - (v - lo) / (hi - lo) * plot.Height);

            // Gridlines and value labels.
            var right = new StringFormat { Alignment = StringAlignment.Far, LineAlignment = StringAlignment.Center };
            using (var grid = new Pen(Color.FromArgb(220, 220, 220)))
            {
                for (int i = 0; i <= ticks; i++)
                {
                    float y = yOf(lo + i * step);
                    g.DrawLine(grid, plot.X, y, plot.Right, y);
                    g.DrawString(yLabels[i], font, Brushes.Black, new RectangleF(area.X, y - fh, yLabelW + pad / 2, 2 * fh), right);
                }
            }

            int nCat = catLabels.Count;
            if (nCat > 0)
            {
                float slot = plot.Width / nCat;

                // Category labels, thinned out when they would overlap.
                float labelW = 0;
                foreach (string l in catLabels) labelW = Math.Max(labelW, g.MeasureString(l, font).Width);
                int every = Math.Max(1, (int)Math.Ceiling((labelW + pad) / slot));
                var top = new StringFormat { Alignment = StringAlignment.Center, FormatFlags = StringFormatFlags.NoWrap };
                for (int c = 0; c < nCat; c += every)
                {
                    float cx = plot.X + slot * (c + 0.5f);
                    g.DrawLine(Pens.Black, cx, plot.Bottom, cx, plot.Bottom + pad / 2);
                    g.DrawString(catLabels[c], font, Brushes.Black, cx, plot.Bottom + pad / 2, top);
                }

                // Columns: the column series share each category's slot side by side.
                int nColumns = 0;
                foreach (Series s in series) if (s.ChartType != SeriesChartType.Line) nColumns++;
                float groupW = slot * 0.8f, colW = nColumns > 0 ? groupW / nColumns : 0;
                float zero = yOf(Math.Max(lo, Math.Min(hi, 0)));
                int col = 0;
                for (int i = 0; i < series.Count; i++)
                {
                    Series s = series[i];
                    if (s.ChartType == SeriesChartType.Line) continue;
                    using (var b = new SolidBrush(ColorOf(i)))
                    {
                        for (int p = 0; p < s.Points.X.Count; p++)
                        {
                            double v = s.Points.Y[p];
                            if (double.IsNaN(v) || double.IsInfinity(v)) continue;
                            float x = plot.X + slot * catIndex[s.Points.X[p]] + (slot - groupW) / 2 + colW * col;
                            float y = yOf(v);
                            g.FillRectangle(b, x, Math.Min(y, zero), Math.Max(colW, 1), Math.Abs(zero - y));
                        }
                    }
                    col++;
                }

                // Lines through the category centres, drawn over the columns.
                for (int i = 0; i < series.Count; i++)
                {
                    Series s = series[i];
                    if (s.ChartType != SeriesChartType.Line || s.Points.X.Count == 0) continue;
                    var pts = new List<PointF>();
                    for (int p = 0; p < s.Points.X.Count; p++)
                    {
                        double v = s.Points.Y[p];
                        if (double.IsNaN(v) || double.IsInfinity(v)) continue;
                        pts.Add(new PointF(plot.X + slot * (catIndex[s.Points.X[p]] + 0.5f), yOf(v)));
                    }
                    using (var pen = new Pen(ColorOf(i), 2))
                    {
                        if (pts.Count > 1) g.DrawLines(pen, pts.ToArray());
                        else if (pts.Count == 1) g.DrawEllipse(pen, pts[0].X - 2, pts[0].Y - 2, 4, 4);
                    }
                }
            }

            // Axes.
            g.DrawLine(Pens.Black, plot.X, plot.Y, plot.X, plot.Bottom);
            g.DrawLine(Pens.Black, plot.X, plot.Bottom, plot.Right, plot.Bottom);
        }

        private static Color ColorOf(int index)
        {
            return Palette[index % Palette.Length];
        }
    }

    /// <summary>Printing support of a chart.</summary>
    public class PrintingManager
    {
        private readonly Chart chart;

        internal PrintingManager(Chart chart)
        {
            this.chart = chart;
        }

        /// <summary>Draws the chart into the given rectangle of g (e.g. a printer page).</summary>
        public void PrintPaint(Graphics graphics, Rectangle position)
        {
            chart.Draw(graphics, position);
        }
    }
}
