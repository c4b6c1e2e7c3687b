// Stand-in for an outside library (the chart elements of System.Windows.Forms.DataVisualization.Charting:
// chart areas with their axes, series with their points, legends, titles and the named collections
// that hold them), written from the program's callers. Not the maker's code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Globalization;
using System.Linq;

namespace System.Windows.Forms.DataVisualization.Charting
{
  /// <summary>How a series is drawn.</summary>
  public enum SeriesChartType
  {
    Point,
    Line,
    FastLine,
    Column,
    BoxPlot
  }

  /// <summary>Line style of a border.</summary>
  public enum ChartDashStyle
  {
    NotSet,
    Dash,
    DashDot,
    DashDotDot,
    Dot,
    Solid
  }

  /// <summary>The side of the chart that a legend or a title is placed on.</summary>
  public enum Docking
  {
    Top,
    Right,
    Bottom,
    Left
  }

  /// <summary>Something that belongs to a chart; a change to it redraws the chart.</summary>
  public abstract class ChartElement
  {
    internal Chart Owner;

    internal virtual Chart OwnerChart => Owner;

    protected void Changed()
    {
      OwnerChart?.Redraw();
    }
  }

  /// <summary>A chart element looked up by its name.</summary>
  public abstract class ChartNamedElement : ChartElement
  {
    private string name_ = "";

    public string Name
    {
      get => name_;
      set
      {
        name_ = value ?? "";
        Changed();
      }
    }

    public override string ToString() => Name;
  }

  /// <summary>
  /// A collection of named elements: a name is unique in it, and the string indexer finds an element by
  /// name (ArgumentException when there is none).
  /// </summary>
  public class ChartNamedElementCollection<T> : Collection<T> where T : ChartNamedElement
  {
    private readonly Chart chart_;
    private readonly string prefix_;

    internal ChartNamedElementCollection(Chart chart, string prefix)
    {
      chart_ = chart;
      prefix_ = prefix;
    }

    public T this[string name]
    {
      get
      {
        T item = FindByName(name);
        if (item == null)
          throw new ArgumentException(string.Format(CultureInfo.InvariantCulture,
            "A chart element with the name '{0}' could not be found in the '{1}'.", name, GetType().Name));
        return item;
      }
    }

    public T FindByName(string name)
    {
      foreach (T item in this)
        if (item.Name == name)
          return item;
      return null;
    }

    public int IndexOf(string name)
    {
      for (int i = 0; i < Count; i++)
        if (this[i].Name == name)
          return i;
      return -1;
    }

    protected override void InsertItem(int index, T item)
    {
      Admit(item, -1);
      base.InsertItem(index, item);
      chart_?.Redraw();
    }

    protected override void SetItem(int index, T item)
    {
      Admit(item, index);
      this[index].Owner = null;
      base.SetItem(index, item);
      chart_?.Redraw();
    }

    protected override void RemoveItem(int index)
    {
      this[index].Owner = null;
      base.RemoveItem(index);
      chart_?.Redraw();
    }

    protected override void ClearItems()
    {
      foreach (T item in this)
        item.Owner = null;
      base.ClearItems();
      chart_?.Redraw();
    }

    private void Admit(T item, int replacing)
    {
      if (item == null)
        throw new ArgumentNullException(nameof(item));
      if (string.IsNullOrEmpty(item.Name))
      {
        int n = Count + 1;
        while (FindByName(prefix_ + n) != null)
          n++;
        item.Name = prefix_ + n;
      }
      int existing = IndexOf(item.Name);
      if (existing >= 0 && existing != replacing)
        throw new ArgumentException(string.Format(CultureInfo.InvariantCulture,
          "A chart element with the name '{0}' already exists in the '{1}'.", item.Name, GetType().Name));
      item.Owner = chart_;
    }
  }

  public class ChartAreaCollection : ChartNamedElementCollection<ChartArea>
  {
    internal ChartAreaCollection(Chart chart) : base(chart, "ChartArea") { }
  }

  public class LegendCollection : ChartNamedElementCollection<Legend>
  {
    internal LegendCollection(Chart chart) : base(chart, "Legend") { }
  }

  public class TitleCollection : ChartNamedElementCollection<Title>
  {
    internal TitleCollection(Chart chart) : base(chart, "Title") { }
  }

  public class SeriesCollection : ChartNamedElementCollection<Series>
  {
    internal SeriesCollection(Chart chart) : base(chart, "Series") { }

    /// <summary>Adds a new series of that name and returns it.</summary>
    public Series Add(string name)
    {
      var series = new Series(name);
      Add(series);
      return series;
    }
  }

  /// <summary>The format of an axis's labels (a .NET numeric format such as "0.000").</summary>
  public class LabelStyle : ChartElement
  {
    private readonly Axis axis_;
    private string format_ = "";

    internal LabelStyle(Axis axis)
    {
      axis_ = axis;
    }

    internal override Chart OwnerChart => axis_.OwnerChart;

    public string Format
    {
      get => format_;
      set
      {
        format_ = value ?? "";
        Changed();
      }
    }
  }

  /// <summary>
  /// One axis of a chart area. Minimum, Maximum and Interval are NaN when the chart chooses them from
  /// the data.
  /// </summary>
  public class Axis : ChartElement
  {
    private readonly ChartArea area_;
    private string title_ = "";
    private double minimum_ = double.NaN;
    private double maximum_ = double.NaN;
    private bool isMarginVisible_ = true;

    internal Axis(ChartArea area)
    {
      area_ = area;
      LabelStyle = new LabelStyle(this);
    }

    internal override Chart OwnerChart => area_.OwnerChart;

    public LabelStyle LabelStyle { get; }

    public string Title
    {
      get => title_;
      set
      {
        title_ = value ?? "";
        Changed();
      }
    }

    public double Minimum
    {
      get => minimum_;
      set
      {
        minimum_ = value;
        Changed();
      }
    }

    public double Maximum
    {
      get => maximum_;
      set
      {
        maximum_ = value;
        Changed();
      }
    }

    /// <summary>When true, an axis chosen from the data is widened to round numbers.</summary>
    public bool IsMarginVisible
    {
      get => isMarginVisible_;
      set
      {
        isMarginVisible_ = value;
        Changed();
      }
    }
  }

  /// <summary>The plotting area: an X and a Y axis and an optional border.</summary>
  public class ChartArea : ChartNamedElement
  {
    private int borderWidth_ = 1;
    private ChartDashStyle borderDashStyle_ = ChartDashStyle.NotSet;

    public ChartArea()
    {
      AxisX = new Axis(this);
      AxisY = new Axis(this);
    }

    public Axis AxisX { get; }
    public Axis AxisY { get; }

    public int BorderWidth
    {
      get => borderWidth_;
      set
      {
        borderWidth_ = value;
        Changed();
      }
    }

    public ChartDashStyle BorderDashStyle
    {
      get => borderDashStyle_;
      set
      {
        borderDashStyle_ = value;
        Changed();
      }
    }
  }

  /// <summary>The key that names each enabled series beside its colour.</summary>
  public class Legend : ChartNamedElement
  {
    private bool enabled_ = true;
    private Docking docking_ = Docking.Right;
    private Color backColor_ = Color.Empty;
    private int borderWidth_ = 1;
    private ChartDashStyle borderDashStyle_ = ChartDashStyle.NotSet;

    public bool Enabled
    {
      get => enabled_;
      set
      {
        enabled_ = value;
        Changed();
      }
    }

    public Docking Docking
    {
      get => docking_;
      set
      {
        docking_ = value;
        Changed();
      }
    }

    public Color BackColor
    {
      get => backColor_;
      set
      {
        backColor_ = value;
        Changed();
      }
    }

    public int BorderWidth
    {
      get => borderWidth_;
      set
      {
        borderWidth_ = value;
        Changed();
      }
    }

    public ChartDashStyle BorderDashStyle
    {
      get => borderDashStyle_;
      set
      {
        borderDashStyle_ = value;
        Changed();
      }
    }
  }

  /// <summary>A line of text docked at the top (or another side) of the chart.</summary>
  public class Title : ChartNamedElement
  {
    private string text_ = "";
    private Docking docking_ = Docking.Top;
    private ContentAlignment alignment_ = ContentAlignment.MiddleCenter;
    private bool isDockedInsideChartArea_ = true;

    public string Text
    {
      get => text_;
      set
      {
        text_ = value ?? "";
        Changed();
      }
    }

    public Docking Docking
    {
      get => docking_;
      set
      {
        docking_ = value;
        Changed();
      }
    }

    /// <summary>Only the horizontal part (left, centre, right) is used.</summary>
    public ContentAlignment Alignment
    {
      get => alignment_;
      set
      {
        alignment_ = value;
        Changed();
      }
    }

    /// <summary>Held as set; every title is drawn outside the plotting area.</summary>
    public bool IsDockedInsideChartArea
    {
      get => isDockedInsideChartArea_;
      set
      {
        isDockedInsideChartArea_ = value;
        Changed();
      }
    }
  }

  /// <summary>One point: an X value and one or more Y values.</summary>
  public class DataPoint
  {
    public DataPoint(double xValue, double yValue)
    {
      XValue = xValue;
      YValues = new[] { yValue };
    }

    public DataPoint(double xValue, double[] yValues)
    {
      XValue = xValue;
      YValues = yValues ?? new double[] { 0.0 };
    }

    public double XValue { get; }

    public double[] YValues { get; }
  }

  /// <summary>
  /// The points of a series. Points added with AddY or DataBindY have the X value 0 and are drawn at
  /// their position (1, 2, 3, ...).
  /// </summary>
  public class DataPointCollection : Collection<DataPoint>
  {
    private readonly Series series_;

    internal DataPointCollection(Series series)
    {
      series_ = series;
    }

    public int AddXY(double xValue, double yValue)
    {
      Add(new DataPoint(xValue, yValue));
      return Count - 1;
    }

    public int AddY(double yValue)
    {
      Add(new DataPoint(0.0, yValue));
      return Count - 1;
    }

    /// <summary>Replaces the points with one point a value of the first sequence (more sequences give more Y values).</summary>
    public void DataBindY(params IEnumerable[] yValue)
    {
      if (yValue == null || yValue.Length == 0)
        throw new ArgumentException("No Y values to bind.", nameof(yValue));
      List<object>[] columns = yValue.Select(e => e.Cast<object>().ToList()).ToArray();
      Clear();
      int n = columns.Min(c => c.Count);
      for (int i = 0; i < n; i++)
        Add(new DataPoint(0.0, columns.Select(c => ToDouble(c[i])).ToArray()));
    }

    protected override void InsertItem(int index, DataPoint item)
    {
      if (item == null)
        throw new ArgumentNullException(nameof(item));
      base.InsertItem(index, item);
      series_.OwnerChart?.Redraw();
    }

    protected override void SetItem(int index, DataPoint item)
    {
      if (item == null)
        throw new ArgumentNullException(nameof(item));
      base.SetItem(index, item);
      series_.OwnerChart?.Redraw();
    }

    protected override void RemoveItem(int index)
    {
      base.RemoveItem(index);
      series_.OwnerChart?.Redraw();
    }

    protected override void ClearItems()
    {
      base.ClearItems();
      series_.OwnerChart?.Redraw();
    }

    internal static double ToDouble(object value)
    {
      if (value == null || value is DBNull)
        return double.NaN;
      if (value is DateTime date)
        return date.ToOADate();
      return Convert.ToDouble(value, CultureInfo.CurrentCulture);
    }
  }

  /// <summary>
  /// A named sequence of points drawn in one colour and one chart type. The string indexer reads and
  /// writes a named custom property (such as "PointWidth" or the "BoxPlot..." settings).
  /// </summary>
  public class Series : ChartNamedElement
  {
    private readonly Dictionary<string, string> custom_ = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    private Color color_ = Color.Empty;
    private SeriesChartType chartType_ = SeriesChartType.Column;
    private string chartArea_ = "";
    private string legend_ = "";
    private string legendText_ = "";
    private bool enabled_ = true;

    public Series()
    {
      Points = new DataPointCollection(this);
    }

    public Series(string name) : this()
    {
      Name = name;
    }

    public DataPointCollection Points { get; }

    /// <summary>The series' colour; Color.Empty lets the chart pick one.</summary>
    public Color Color
    {
      get => color_;
      set
      {
        color_ = value;
        Changed();
      }
    }

    public string this[string name]
    {
      get => custom_.TryGetValue(name, out string value) ? value : "";
      set
      {
        if (value == null)
          custom_.Remove(name);
        else
          custom_[name] = value;
        Changed();
      }
    }

    internal double CustomDouble(string name, double fallback)
    {
      return double.TryParse(this[name], NumberStyles.Float, CultureInfo.InvariantCulture, out double v) ? v : fallback;
    }

    internal bool CustomBool(string name, bool fallback)
    {
      return bool.TryParse(this[name], out bool v) ? v : fallback;
    }

    public SeriesChartType ChartType
    {
      get => chartType_;
      set
      {
        chartType_ = value;
        Changed();
      }
    }

    /// <summary>The name of the chart area; empty means the chart's first area.</summary>
    public string ChartArea
    {
      get => chartArea_;
      set
      {
        chartArea_ = value ?? "";
        Changed();
      }
    }

    /// <summary>The name of the legend; empty means the chart's first legend.</summary>
    public string Legend
    {
      get => legend_;
      set
      {
        legend_ = value ?? "";
        Changed();
      }
    }

    /// <summary>The text shown in the legend; empty means the series name.</summary>
    public string LegendText
    {
      get => legendText_;
      set
      {
        legendText_ = value ?? "";
        Changed();
      }
    }

    /// <summary>A disabled series is neither drawn nor listed in the legend.</summary>
    public bool Enabled
    {
      get => enabled_;
      set
      {
        enabled_ = value;
        Changed();
      }
    }
  }
}

