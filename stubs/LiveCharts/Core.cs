// Stand-in for the LiveCharts 0.9 core types (namespace LiveCharts): SeriesCollection, ChartValues(Of T),
// LegendLocation and the zoom/pan options. They hold the series and values the parts give them.
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace LiveCharts
{
    public enum LegendLocation { None, Top, Bottom, Left, Right }
    public enum ZoomingOptions { None, X, Y, Xy }
    public enum PanningOptions { Unset, None, X, Y, Xy }

    /// <summary>Values of one series.</summary>
    public interface IChartValues : IList
    {
        IEnumerable<double> AsDoubles();
    }

    /// <summary>A series as the charts see it.</summary>
    public interface ISeriesView
    {
        string Title { get; set; }
        IChartValues Values { get; set; }
    }

    public class ChartValues<T> : ObservableCollection<T>, IChartValues
    {
        public ChartValues() { }
        public ChartValues(IEnumerable<T> values) : base(values) { }

        public void AddRange(IEnumerable<T> values)
        {
            foreach (var v in values) Add(v);
        }

        public IEnumerable<double> AsDoubles()
        {
            foreach (var v in this)
            {
                double d;
                if (v is System.IConvertible c) { try { d = c.ToDouble(System.Globalization.CultureInfo.InvariantCulture); } catch { d = double.NaN; } }
                else d = double.NaN;
                yield return d;
            }
        }
    }

    public class SeriesCollection : ObservableCollection<ISeriesView>
    {
    }
}
