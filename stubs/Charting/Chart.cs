// Stand-in for an outside library (the Chart control of System.Windows.Forms.DataVisualization.Charting,
// whose Mono copy throws NotImplementedException), written from the program's callers. Not the maker's
// code. It holds what the code sets and draws it plainly with GDI+: the titles, the legend, each chart
// area's axes with their titles, and columns, lines, points and box plots in each series' colour.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;

namespace System.Windows.Forms.DataVisualization.Charting
{
  /// <summary>The file format of <see cref="Chart.SaveImage(string, ChartImageFormat)"/>.</summary>
  public enum ChartImageFormat
  {
    /// <summary>
    /// The stub's format list ends at Gif, while the library's ChartImageFormat also has Emf,
    /// EmfDual and EmfPlus, so callers here can save only raster images.
    /// </summary>
    Jpeg,
    Png,
    Bmp,
    Tiff,
    Gif
  }

  /// <summary>A chart control: titles, legends, chart areas and series, drawn whenever it is painted.</summary>
  public class Chart : Control, ISupportInitialize
  {
    // Colours for series that set none, taken in turn by the series' position in the chart.
    private static readonly Color[] SeriesColors =
    {
      Color.RoyalBlue, Color.OrangeRed, Color.ForestGreen, Color.Goldenrod, Color.MediumPurple, Color.Teal,
      Color.Crimson, Color.SaddleBrown, Color.DeepPink, Color.SlateGray, Color.Olive, Color.DarkOrange
    };

    private static readonly Color GridColor = Color.FromArgb(215, 215, 215);

    private int initializing_;
    private bool redrawPending_;

    public Chart()
    {
      SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer
        | ControlStyles.ResizeRedraw, true);
      BackColor = Color.White;
      ChartAreas = new ChartAreaCollection(this);
      Legends = new LegendCollection(this);
      Series = new SeriesCollection(this);
      Titles = new TitleCollection(this);
      DataManipulator = new DataManipulator(this);
      Printing = new PrintingManager(this);
    }

    protected override Size DefaultSize => new Size(300, 300);

    public ChartAreaCollection ChartAreas { get; }
    public LegendCollection Legends { get; }
    public SeriesCollection Series { get; }
    public TitleCollection Titles { get; }
    public DataManipulator DataManipulator { get; }
    public PrintingManager Printing { get; }

    public void BeginInit()
    {
      initializing_++;
    }

    public void EndInit()
    {
      if (initializing_ > 0)
        initializing_--;
      Redraw();
    }

    /// <summary>Asks for one repaint after a change (many changes in a row give one repaint).</summary>
    internal void Redraw()
    {
      if (initializing_ > 0 || redrawPending_ || !IsHandleCreated)
        return;
      redrawPending_ = true;
      Invalidate();
    }

    protected override void OnPaint(PaintEventArgs e)
    {
      redrawPending_ = false;
      base.OnPaint(e);
      Render(e.Graphics, ClientRectangle);
    }

    public void SaveImage(string imageFileName, ChartImageFormat format)
    {
      using (Bitmap bitmap = DrawBitmap())
        bitmap.Save(imageFileName, ToImageFormat(format));
    }

    public void SaveImage(Stream imageStream, ChartImageFormat format)
    {
      using (Bitmap bitmap = DrawBitmap())
        bitmap.Save(imageStream, ToImageFormat(format));
    }

    private static ImageFormat ToImageFormat(ChartImageFormat format)
    {
      switch (format)
      {
        case ChartImageFormat.Jpeg: return ImageFormat.Jpeg;
        case ChartImageFormat.Bmp: return ImageFormat.Bmp;
        case ChartImageFormat.Tiff: return ImageFormat.Tiff;
        case ChartImageFormat.Gif: return ImageFormat.Gif;
        default: return ImageFormat.Png;
      }
    }

    /// <summary>The chart drawn at its own size into a new bitmap.</summary>
    private Bitmap DrawBitmap()
    {
      var bitmap = new Bitmap(Math.Max(1, Width), Math.Max(1, Height));
      using (Graphics g = Graphics.FromImage(bitmap))
        Render(g, new Rectangle(0, 0, bitmap.Width, bitmap.Height));
      return bitmap;
    }

    /// <summary>Draws the whole chart into <paramref name="bounds"/> (the screen, an image or a printed page).</summary>
    internal void Render(Graphics g, Rectangle bounds)
    {
      GraphicsState state = g.Save();
      try
      {
        using (var back = new SolidBrush(BackColor.IsEmpty || BackColor.A == 0 ? Color.White : BackColor))
          g.FillRectangle(back, bounds);
        g.SmoothingMode = SmoothingMode.AntiAlias;
        RenderContent(g, bounds);
      }
      catch (Exception ex)
      {
        g.DrawString("The chart could not be drawn: " + ex.Message, Font, Brushes.Red, bounds);
      }
      finally
      {
        g.Restore(state);
      }
    }

    private void RenderContent(Graphics g, Rectangle bounds)
    {
      RectangleF rest = RectangleF.Inflate(bounds, -6, -6);
      using (var titleFont = new Font(Font.FontFamily, Font.Size + 1.5f, FontStyle.Bold))
      {
        foreach (Title title in Titles)
          rest = DrawTitle(g, title, titleFont, rest);
      }
      foreach (Legend legend in Legends)
        rest = DrawLegend(g, legend, rest);
      if (ChartAreas.Count == 0 || rest.Width < 20 || rest.Height < 20)
        return;
      float height = rest.Height / ChartAreas.Count;
      for (int i = 0; i < ChartAreas.Count; i++)
        DrawArea(g, ChartAreas[i], new RectangleF(rest.X, rest.Y + i * height, rest.Width, height));
    }

    internal Color ColorOf(Series series)
    {
      if (!series.Color.IsEmpty)
        return series.Color;
      int index = Math.Max(0, Series.IndexOf(series));
      // A series with no colour of its own takes the entry at its position in this fixed list,
      // wrapping after twelve; the library instead takes colours from the chart's Palette, which
      // is BrightPastel by default, so the colours drawn here differ from the library's.
      return SeriesColors[index % SeriesColors.Length];
    }

    private ChartArea AreaOf(Series series)
    {
      if (ChartAreas.Count == 0)
        return null;
      return string.IsNullOrEmpty(series.ChartArea) ? ChartAreas[0] : ChartAreas.FindByName(series.ChartArea);
    }

    private Legend LegendOf(Series series)
    {
      if (Legends.Count == 0)
        return null;
      return string.IsNullOrEmpty(series.Legend) ? Legends[0] : Legends.FindByName(series.Legend);
    }

    // ---------------------------------------------------------------- titles and legend

    private static RectangleF DrawTitle(Graphics g, Title title, Font font, RectangleF rest)
    {
      if (string.IsNullOrEmpty(title.Text))
        return rest;
      SizeF size = g.MeasureString(title.Text, font, (int)Math.Max(1, rest.Width));
      float h = size.Height;
      RectangleF box;
      if (title.Docking == Docking.Bottom)
      {
        box = new RectangleF(rest.X, rest.Bottom - h, rest.Width, h);
        rest.Height -= h + 2;
      }
      else
      {
        box = new RectangleF(rest.X, rest.Y, rest.Width, h);
        rest.Y += h + 2;
        rest.Height -= h + 2;
      }
      using (var format = new StringFormat { LineAlignment = StringAlignment.Center })
      {
        format.Alignment = HorizontalOf(title.Alignment);
        g.DrawString(title.Text, font, Brushes.Black, box, format);
      }
      return rest;
    }

    private static StringAlignment HorizontalOf(ContentAlignment alignment)
    {
      switch (alignment)
      {
        case ContentAlignment.TopLeft:
        case ContentAlignment.MiddleLeft:
        case ContentAlignment.BottomLeft:
          return StringAlignment.Near;
        case ContentAlignment.TopRight:
        case ContentAlignment.MiddleRight:
        case ContentAlignment.BottomRight:
          return StringAlignment.Far;
        default:
          return StringAlignment.Center;
      }
    }

    private RectangleF DrawLegend(Graphics g, Legend legend, RectangleF rest)
    {
      if (!legend.Enabled)
        return rest;
      List<Series> entries = Series.Where(s => s.Enabled && LegendOf(s) == legend).ToList();
      if (entries.Count == 0)
        return rest;
      const float swatch = 18f;
      float lineHeight = Font.GetHeight(g) + 3;
      string[] texts = entries.Select(s => string.IsNullOrEmpty(s.LegendText) ? s.Name : s.LegendText).ToArray();
      float[] widths = texts.Select(t => g.MeasureString(t, Font).Width).ToArray();
      RectangleF box;
      bool across = legend.Docking == Docking.Top || legend.Docking == Docking.Bottom;
      if (across)
      {
        float width = Math.Min(rest.Width, widths.Sum(w => w + swatch + 12) + 8);
        float height = lineHeight + 8;
        float x = rest.X + (rest.Width - width) / 2;
        if (legend.Docking == Docking.Top)
        {
          box = new RectangleF(x, rest.Y, width, height);
          rest.Y += height + 4;
        }
        else
        {
          box = new RectangleF(x, rest.Bottom - height, width, height);
        }
        rest.Height -= height + 4;
      }
      else
      {
        float width = Math.Min(rest.Width / 2, widths.Max() + swatch + 14);
        float height = Math.Min(rest.Height, entries.Count * lineHeight + 8);
        if (legend.Docking == Docking.Left)
        {
          box = new RectangleF(rest.X, rest.Y, width, height);
          rest.X += width + 4;
        }
        else
        {
          box = new RectangleF(rest.Right - width, rest.Y, width, height);
        }
        rest.Width -= width + 4;
      }

      if (!legend.BackColor.IsEmpty)
        using (var back = new SolidBrush(legend.BackColor))
          g.FillRectangle(back, box);
      if (legend.BorderDashStyle != ChartDashStyle.NotSet && legend.BorderWidth > 0)
        using (Pen border = DashedPen(Color.Black, legend.BorderWidth, legend.BorderDashStyle))
          g.DrawRectangle(border, box.X, box.Y, box.Width, box.Height);

      GraphicsState state = g.Save();
      g.SetClip(box);
      float ex = box.X + 4, ey = box.Y + 4;
      for (int i = 0; i < entries.Count; i++)
      {
        DrawSwatch(g, entries[i], new RectangleF(ex, ey + 2, swatch, lineHeight - 4));
        g.DrawString(texts[i], Font, Brushes.Black, ex + swatch + 4, ey + 1);
        if (across)
          ex += widths[i] + swatch + 12;
        else
          ey += lineHeight;
      }
      g.Restore(state);
      return rest;
    }

    private void DrawSwatch(Graphics g, Series series, RectangleF r)
    {
      Color color = ColorOf(series);
      switch (series.ChartType)
      {
        case SeriesChartType.Line:
        case SeriesChartType.FastLine:
          using (var pen = new Pen(color, 2f))
            g.DrawLine(pen, r.Left, r.Top + r.Height / 2, r.Right, r.Top + r.Height / 2);
          break;
        case SeriesChartType.Point:
          using (var brush = new SolidBrush(color))
            g.FillEllipse(brush, r.Left + r.Width / 2 - 3.5f, r.Top + r.Height / 2 - 3.5f, 7, 7);
          break;
        default:
          using (var brush = new SolidBrush(color))
            g.FillRectangle(brush, r.Left + 2, r.Top, r.Width - 4, r.Height);
          break;
      }
    }

    private static Pen DashedPen(Color color, float width, ChartDashStyle style)
    {
      var pen = new Pen(color, width);
      switch (style)
      {
        case ChartDashStyle.Dash: pen.DashStyle = DashStyle.Dash; break;
        case ChartDashStyle.DashDot: pen.DashStyle = DashStyle.DashDot; break;
        case ChartDashStyle.DashDotDot: pen.DashStyle = DashStyle.DashDotDot; break;
        case ChartDashStyle.Dot: pen.DashStyle = DashStyle.Dot; break;
      }
      return pen;
    }

    // ---------------------------------------------------------------- chart areas

    /// <summary>A box plot's statistics, from the values of the series that it names.</summary>
    private sealed class Box
    {
      public double Low, High, BoxLow, BoxHigh, Median, Average;
      public List<double> Unusual = new List<double>();
    }

    /// <summary>An axis's range and the step between its labels.</summary>
    private struct AxisScale
    {
      public double Min, Max, Step;

      public float ToPixel(double v, float start, float length, bool upward)
      {
        double f = (v - Min) / (Max - Min);
        double p = upward ? start + length - f * length : start + f * length;
        return (float)Math.Max(-1e5, Math.Min(1e5, p));
      }

      public IEnumerable<double> Ticks()
      {
        double first = Math.Ceiling(Min / Step - 1e-9) * Step;
        for (int k = 0; k < 1000; k++)
        {
          double v = first + k * Step;
          if (v > Max + Step * 1e-9)
            yield break;
          yield return Math.Abs(v) < Step * 1e-9 ? 0.0 : v;
        }
      }
    }

    /// <summary>Points added without X values (AddY, DataBindY) are placed at 1, 2, 3, ...</summary>
    private static bool IsIndexed(Series series)
    {
      return series.Points.Count > 0 && series.Points.All(p => p.XValue == 0.0);
    }

    private static double XOf(Series series, int index, bool indexed)
    {
      return indexed ? index + 1 : series.Points[index].XValue;
    }

    private static double YOf(DataPoint point)
    {
      return point.YValues.Length > 0 ? point.YValues[0] : double.NaN;
    }

    private static bool IsFinite(double v) => !double.IsNaN(v) && !double.IsInfinity(v);

    /// <summary>The smallest distance between neighbouring X values (1 when there is none).</summary>
    private static double Spacing(Series series, bool indexed)
    {
      if (indexed || series.Points.Count < 2)
        return 1.0;
      double[] xs = series.Points.Select(p => p.XValue).Where(IsFinite).OrderBy(x => x).ToArray();
      double best = double.MaxValue;
      for (int i = 1; i < xs.Length; i++)
        if (xs[i] > xs[i - 1])
          best = Math.Min(best, xs[i] - xs[i - 1]);
      return best == double.MaxValue ? 1.0 : best;
    }

    private List<Box> BoxesOf(Series series)
    {
      var boxes = new List<Box>();
      double whisker = series.CustomDouble("BoxPlotWhiskerPercentile", 10);
      double box = series.CustomDouble("BoxPlotPercentile", 25);
      bool unusual = series.CustomBool("BoxPlotShowUnusualValues", false);
      foreach (string name in series["BoxPlotSeries"].Split(';').Select(n => n.Trim()).Where(n => n.Length > 0))
      {
        Series source = Series.FindByName(name);
        if (source == null)
          continue;
        double[] values = source.Points.Select(YOf).Where(IsFinite).OrderBy(v => v).ToArray();
        if (values.Length == 0)
          continue;
        var b = new Box
        {
          Low = Percentile(values, whisker),
          High = Percentile(values, 100 - whisker),
          BoxLow = Percentile(values, box),
          BoxHigh = Percentile(values, 100 - box),
          Median = Percentile(values, 50),
          Average = values.Average()
        };
        if (unusual)
          b.Unusual.AddRange(values.Where(v => v < b.Low || v > b.High));
        boxes.Add(b);
      }
      return boxes;
    }

    /// <summary>The p-th percentile (0-100) of sorted values, interpolating between neighbours.</summary>
    private static double Percentile(double[] sorted, double p)
    {
      double pos = Math.Max(0, Math.Min(100, p)) / 100.0 * (sorted.Length - 1);
      int lo = (int)Math.Floor(pos);
      int hi = Math.Min(sorted.Length - 1, lo + 1);
      return sorted[lo] + (pos - lo) * (sorted[hi] - sorted[lo]);
    }

    private static double NiceStep(double raw)
    {
      if (!(raw > 0) || double.IsInfinity(raw))
        return 1.0;
      double magnitude = Math.Pow(10, Math.Floor(Math.Log10(raw)));
      double f = raw / magnitude;
      double nice = f < 1.5 ? 1 : f < 3 ? 2 : f < 7 ? 5 : 10;
      return nice * magnitude;
    }

    /// <summary>
    /// The axis range: Minimum and Maximum where the code set them, else the data's range (widened by
    /// <paramref name="pad"/>, from zero where <paramref name="fromZero"/>, and to whole steps where
    /// <paramref name="round"/>).
    /// </summary>
    private static AxisScale MakeScale(Axis axis, double dataMin, double dataMax, double pad, bool fromZero, bool round,
      bool wholeSteps, float lengthPx, float pxPerLabel)
    {
      bool autoMin = double.IsNaN(axis.Minimum), autoMax = double.IsNaN(axis.Maximum);
      double lo = dataMin, hi = dataMax;
      if (!IsFinite(lo) || !IsFinite(hi))
      {
        lo = 0.0;
        hi = 1.0;
      }
      else
      {
        lo -= pad;
        hi += pad;
        if (fromZero)
        {
          lo = Math.Min(lo, 0.0);
          hi = Math.Max(hi, 0.0);
        }
      }
      if (!autoMin)
        lo = axis.Minimum;
      if (!autoMax)
        hi = axis.Maximum;
      if (!(hi > lo))
      {
        double widen = lo == 0.0 ? 1.0 : Math.Abs(lo) * 0.1;
        if (autoMax)
          hi = lo + widen;
        else if (autoMin)
          lo = hi - widen;
        else
          hi = lo + widen;
      }
      int labels = Math.Max(2, (int)(lengthPx / pxPerLabel));
      double step = NiceStep((hi - lo) / labels);
      if (wholeSteps)
        step = Math.Max(1.0, Math.Round(step));
      if (round)
      {
        if (autoMin)
          lo = Math.Floor(lo / step + 1e-9) * step;
        if (autoMax)
          hi = Math.Ceiling(hi / step - 1e-9) * step;
      }
      return new AxisScale { Min = lo, Max = hi, Step = step };
    }

    private static string Label(double v, Axis axis)
    {
      string format = axis.LabelStyle.Format;
      if (string.IsNullOrEmpty(format))
        return v.ToString("G6", CultureInfo.CurrentCulture);
      try
      {
        return format.Contains("{") ? string.Format(CultureInfo.CurrentCulture, format, v)
          : v.ToString(format, CultureInfo.CurrentCulture);
      }
      catch (FormatException)
      {
        return v.ToString("G6", CultureInfo.CurrentCulture);
      }
    }

    private void DrawArea(Graphics g, ChartArea area, RectangleF rect)
    {
      List<Series> shown = Series.Where(s => s.Enabled && AreaOf(s) == area).ToList();

      // The data's range on each axis.
      double xMin = double.NaN, xMax = double.NaN, yMin = double.NaN, yMax = double.NaN, pad = 0.0;
      bool wholeX = shown.Count > 0;
      var boxesOf = new Dictionary<Series, List<Box>>();
      void IncludeX(double x)
      {
        xMin = double.IsNaN(xMin) ? x : Math.Min(xMin, x);
        xMax = double.IsNaN(xMax) ? x : Math.Max(xMax, x);
      }
      void IncludeY(double y)
      {
        if (!IsFinite(y))
          return;
        yMin = double.IsNaN(yMin) ? y : Math.Min(yMin, y);
        yMax = double.IsNaN(yMax) ? y : Math.Max(yMax, y);
      }
      foreach (Series s in shown)
      {
        if (s.ChartType == SeriesChartType.BoxPlot)
        {
          List<Box> boxes = BoxesOf(s);
          boxesOf[s] = boxes;
          for (int i = 0; i < boxes.Count; i++)
          {
            IncludeX(i + 1);
            IncludeY(boxes[i].Low);
            IncludeY(boxes[i].High);
            boxes[i].Unusual.ForEach(IncludeY);
          }
          if (boxes.Count > 0)
            pad = Math.Max(pad, 0.5);
          continue;
        }
        bool indexed = IsIndexed(s);
        wholeX &= indexed;
        for (int i = 0; i < s.Points.Count; i++)
        {
          double x = XOf(s, i, indexed), y = YOf(s.Points[i]);
          if (!IsFinite(x) || !IsFinite(y))
            continue;
          IncludeX(x);
          IncludeY(y);
        }
        if (s.ChartType == SeriesChartType.Column && s.Points.Count > 0)
          pad = Math.Max(pad, Spacing(s, indexed) / 2);
      }

      using (var titleFont = new Font(Font.FontFamily, Font.Size, FontStyle.Bold))
      {
        float fontHeight = Font.GetHeight(g);
        float yTitleWidth = string.IsNullOrEmpty(area.AxisY.Title) ? 0 : titleFont.GetHeight(g) + 4;
        float xTitleHeight = string.IsNullOrEmpty(area.AxisX.Title) ? 0 : titleFont.GetHeight(g) + 4;

        // The plot's size depends on the width of the Y labels, which depend on the Y scale: a first
        // guess, then the final layout.
        var plot = new RectangleF(rect.X + yTitleWidth + 50, rect.Y + fontHeight / 2 + 2,
          rect.Width - yTitleWidth - 60, rect.Height - xTitleHeight - fontHeight - 12);
        AxisScale xs = default, ys = default;
        for (int pass = 0; pass < 2; pass++)
        {
          ys = MakeScale(area.AxisY, yMin, yMax, 0.0, true, true, false, Math.Max(1, plot.Height), 40);
          xs = MakeScale(area.AxisX, xMin, xMax, pad, false, area.AxisX.IsMarginVisible, wholeX,
            Math.Max(1, plot.Width), 80);
          float labelWidth = ys.Ticks().Select(v => g.MeasureString(Label(v, area.AxisY), Font).Width)
            .DefaultIfEmpty(0).Max();
          float lastX = g.MeasureString(Label(xs.Max, area.AxisX), Font).Width;
          float left = rect.X + yTitleWidth + labelWidth + 6;
          float right = rect.Right - Math.Max(8, lastX / 2);
          float top = rect.Y + fontHeight / 2 + 2;
          float bottom = rect.Bottom - xTitleHeight - fontHeight - 6;
          plot = new RectangleF(left, top, Math.Max(1, right - left), Math.Max(1, bottom - top));
        }
        if (plot.Width < 10 || plot.Height < 10)
          return;

        DrawAxes(g, area, plot, xs, ys, titleFont, yTitleWidth, rect);

        GraphicsState state = g.Save();
        g.SetClip(plot);
        foreach (Series s in shown)
          DrawSeries(g, s, plot, xs, ys, boxesOf.TryGetValue(s, out List<Box> b) ? b : null);
        g.Restore(state);
      }
    }

    private void DrawAxes(Graphics g, ChartArea area, RectangleF plot, AxisScale xs, AxisScale ys, Font titleFont,
      float yTitleWidth, RectangleF rect)
    {
      float fontHeight = Font.GetHeight(g);
      using (var grid = new Pen(GridColor))
      using (var near = new StringFormat { Alignment = StringAlignment.Far, LineAlignment = StringAlignment.Center })
      using (var centre = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Near })
      {
        foreach (double v in ys.Ticks())
        {
          float y = ys.ToPixel(v, plot.Top, plot.Height, true);
          g.DrawLine(grid, plot.Left, y, plot.Right, y);
          g.DrawLine(Pens.Black, plot.Left - 4, y, plot.Left, y);
          g.DrawString(Label(v, area.AxisY), Font, Brushes.Black, plot.Left - 5, y, near);
        }

        // X labels: every label where they fit, else every second, third, ...
        double[] xTicks = xs.Ticks().ToArray();
        float widest = xTicks.Select(v => g.MeasureString(Label(v, area.AxisX), Font).Width).DefaultIfEmpty(0).Max();
        float stepPx = xTicks.Length > 1 ? (float)(plot.Width * xs.Step / (xs.Max - xs.Min)) : plot.Width;
        int every = Math.Max(1, (int)Math.Ceiling((widest + 6) / Math.Max(1, stepPx)));
        for (int i = 0; i < xTicks.Length; i++)
        {
          float x = xs.ToPixel(xTicks[i], plot.Left, plot.Width, false);
          g.DrawLine(grid, x, plot.Top, x, plot.Bottom);
          g.DrawLine(Pens.Black, x, plot.Bottom, x, plot.Bottom + 4);
          if (i % every == 0)
            g.DrawString(Label(xTicks[i], area.AxisX), Font, Brushes.Black, x, plot.Bottom + 5, centre);
        }

        g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom);
        g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom);
        if (area.BorderDashStyle != ChartDashStyle.NotSet && area.BorderWidth > 0)
          using (Pen border = DashedPen(Color.Black, area.BorderWidth, area.BorderDashStyle))
            g.DrawRectangle(border, plot.X, plot.Y, plot.Width, plot.Height);

        if (!string.IsNullOrEmpty(area.AxisX.Title))
          g.DrawString(area.AxisX.Title, titleFont, Brushes.Black,
            new RectangleF(plot.Left, plot.Bottom + fontHeight + 8, plot.Width, titleFont.GetHeight(g) + 2), centre);
        if (!string.IsNullOrEmpty(area.AxisY.Title))
        {
          GraphicsState state = g.Save();
          g.TranslateTransform(rect.X + yTitleWidth / 2, plot.Top + plot.Height / 2);
          g.RotateTransform(-90);
          using (var middle = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
            g.DrawString(area.AxisY.Title, titleFont, Brushes.Black, new RectangleF(-plot.Height / 2, -yTitleWidth / 2,
              plot.Height, yTitleWidth), middle);
          g.Restore(state);
        }
      }
    }

    private void DrawSeries(Graphics g, Series s, RectangleF plot, AxisScale xs, AxisScale ys, List<Box> boxes)
    {
      Color color = ColorOf(s);
      bool indexed = IsIndexed(s);
      float Px(double x) => xs.ToPixel(x, plot.Left, plot.Width, false);
      float Py(double y) => ys.ToPixel(y, plot.Top, plot.Height, true);

      switch (s.ChartType)
      {
        case SeriesChartType.Line:
        case SeriesChartType.FastLine:
        {
          using (var pen = new Pen(color, s.ChartType == SeriesChartType.Line ? 2f : 1f))
          {
            var run = new List<PointF>();
            for (int i = 0; i <= s.Points.Count; i++)
            {
              double x = i < s.Points.Count ? XOf(s, i, indexed) : double.NaN;
              double y = i < s.Points.Count ? YOf(s.Points[i]) : double.NaN;
              if (IsFinite(x) && IsFinite(y))
              {
                run.Add(new PointF(Px(x), Py(y)));
                continue;
              }
              if (run.Count > 1)
                g.DrawLines(pen, run.ToArray());
              run.Clear();
            }
          }
          break;
        }
        case SeriesChartType.Point:
        {
          for (int i = 0; i < s.Points.Count; i++)
          {
            double x = XOf(s, i, indexed), y = YOf(s.Points[i]);
            if (!IsFinite(x) || !IsFinite(y))
              continue;
            using (var brush = new SolidBrush(color))
              g.FillEllipse(brush, Px(x) - 3.5f, Py(y) - 3.5f, 7, 7);
          }
          break;
        }
        case SeriesChartType.BoxPlot:
        {
          if (boxes == null)
            break;
          bool showMedian = s.CustomBool("BoxPlotShowMedian", true);
          bool showAverage = s.CustomBool("BoxPlotShowAverage", true);
          using (var pen = new Pen(Color.Black, 1.5f))
          using (var fill = new SolidBrush(Color.FromArgb(110, color)))
          using (var averagePen = new Pen(Color.Black, 1f) { DashStyle = DashStyle.Dash })
          using (var dot = new SolidBrush(color))
          {
            for (int i = 0; i < boxes.Count; i++)
            {
              Box b = boxes[i];
              float cx = Px(i + 1), half = Math.Abs(Px(i + 1.3) - cx);
              float top = Py(b.BoxHigh), bottom = Py(b.BoxLow);
              g.DrawLine(pen, cx, Py(b.High), cx, top);
              g.DrawLine(pen, cx, bottom, cx, Py(b.Low));
              g.DrawLine(pen, cx - half / 2, Py(b.High), cx + half / 2, Py(b.High));
              g.DrawLine(pen, cx - half / 2, Py(b.Low), cx + half / 2, Py(b.Low));
              g.FillRectangle(fill, cx - half, top, 2 * half, Math.Max(1, bottom - top));
              g.DrawRectangle(pen, cx - half, top, 2 * half, Math.Max(1, bottom - top));
              if (showMedian)
                g.DrawLine(pen, cx - half, Py(b.Median), cx + half, Py(b.Median));
              if (showAverage)
                g.DrawLine(averagePen, cx - half, Py(b.Average), cx + half, Py(b.Average));
              foreach (double u in b.Unusual)
                g.FillEllipse(dot, cx - 3, Py(u) - 3, 6, 6);
            }
          }
          break;
        }
        default:
        {
          double width = Spacing(s, indexed) * s.CustomDouble("PointWidth", 0.8);
          float baseline = Py(Math.Max(ys.Min, Math.Min(ys.Max, 0.0)));
          for (int i = 0; i < s.Points.Count; i++)
          {
            double x = XOf(s, i, indexed), y = YOf(s.Points[i]);
            if (!IsFinite(x) || !IsFinite(y))
              continue;
            float left = Px(x - width / 2), right = Px(x + width / 2), top = Py(y);
            var bar = RectangleF.FromLTRB(left, Math.Min(top, baseline), Math.Max(right, left + 1),
              Math.Max(top, baseline));
            using (var brush = new SolidBrush(color))
              g.FillRectangle(brush, bar);
            if (bar.Width > 3)
              using (var edge = new Pen(ControlPaint.Dark(color)))
                g.DrawRectangle(edge, bar.X, bar.Y, bar.Width, bar.Height);
          }
          break;
        }
      }
    }
  }
}
