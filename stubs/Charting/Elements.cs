// Stand-in for System.Windows.Forms.DataVisualization.Charting, because Mono's implementation
// throws NotImplementedException (in Chart.BeginInit). Only the members this program uses exist.
// This file holds the chart elements and their collections; Chart.cs holds the control and drawing.
using System.Collections.Generic;

namespace System.Windows.Forms.DataVisualization.Charting
{
    /// <summary>How a series is drawn.</summary>
    public enum SeriesChartType
    {
        Line = 3,
        Column = 10,
    }

    /// <summary>Elements whose Name must be unique within their collection.</summary>
    internal interface INamedElement
    {
        string Name { get; set; }
    }

    /// <summary>The plot area. Only its name is kept; all series are drawn in one area.</summary>
    public class ChartArea : INamedElement
    {
        public string Name { get; set; } = "";
    }

    /// <summary>The legend. Only its name is kept; when a chart has any legend, every series is listed.</summary>
    public class Legend : INamedElement
    {
        public string Name { get; set; } = "";
    }

    /// <summary>A chart title, drawn centred above the plot.</summary>
    public class Title
    {
        public string Text { get; set; } = "";
    }

    /// <summary>One data series: a name, a chart type and its (x, y) points.</summary>
    public class Series : INamedElement
    {
        private SeriesChartType chartType = SeriesChartType.Column;

        public Series()
        {
            Points = new DataPointCollection(this);
        }

        public string Name { get; set; } = "";

        /// <summary>Name of the chart area the series belongs to (kept, not used for drawing).</summary>
        public string ChartArea { get; set; } = "";

        /// <summary>Name of the legend the series belongs to (kept, not used for drawing).</summary>
        public string Legend { get; set; } = "";

        public SeriesChartType ChartType
        {
            get { return chartType; }
            set { chartType = value; Owner?.Invalidate(); }
        }

        public DataPointCollection Points { get; }

        internal Chart Owner;
    }

    /// <summary>The points of a series, in the order they were added.</summary>
    public class DataPointCollection
    {
        internal readonly List<double> X = new List<double>();
        internal readonly List<double> Y = new List<double>();
        private readonly Series series;

        internal DataPointCollection(Series series)
        {
            this.series = series;
        }

        /// <summary>Adds a point and returns its index.</summary>
        public int AddXY(double xValue, double yValue)
        {
            X.Add(xValue);
            Y.Add(yValue);
            series.Owner?.Invalidate();
            return X.Count - 1;
        }
    }

    /// <summary>
    /// Base of the chart's collections. Adding a named element with an empty name gives it a
    /// unique one; adding one whose name is already present throws ArgumentException.
    /// </summary>
    public abstract class ChartElementCollection<T> where T : class
    {
        internal readonly List<T> Items = new List<T>();
        internal readonly Chart Owner;

        internal ChartElementCollection(Chart owner)
        {
            Owner = owner;
        }

        public void Add(T item)
        {
            if (item == null) throw new ArgumentNullException(nameof(item));
            if (item is INamedElement named)
            {
                if (string.IsNullOrEmpty(named.Name))
                {
                    int n = Items.Count + 1;
                    while (Contains(typeof(T).Name + n)) n++;
                    named.Name = typeof(T).Name + n;
                }
                else if (Contains(named.Name))
                {
                    throw new ArgumentException(
                        "A " + typeof(T).Name + " named '" + named.Name + "' already exists in the collection.",
                        nameof(item));
                }
            }
            Items.Add(item);
            if (item is Series s) s.Owner = Owner;
            Owner.Invalidate();
        }

        public void Clear()
        {
            foreach (T item in Items)
                if (item is Series s) s.Owner = null;
            Items.Clear();
            Owner.Invalidate();
        }

        private bool Contains(string name)
        {
            foreach (T item in Items)
                if (((INamedElement)item).Name == name) return true;
            return false;
        }
    }

    public sealed class ChartAreaCollection : ChartElementCollection<ChartArea>
    {
        internal ChartAreaCollection(Chart owner) : base(owner) { }
    }

    public sealed class LegendCollection : ChartElementCollection<Legend>
    {
        internal LegendCollection(Chart owner) : base(owner) { }
    }

    public sealed class SeriesCollection : ChartElementCollection<Series>
    {
        internal SeriesCollection(Chart owner) : base(owner) { }
    }

    public sealed class TitleCollection : ChartElementCollection<Title>
    {
        internal TitleCollection(Chart owner) : base(owner) { }

        /// <summary>Adds a title with the given text and returns it.</summary>
        public Title Add(string text)
        {
            var title = new Title { Text = text ?? "" };
            Add(title);
            return title;
        }
    }
}
