// Stand-in for an outside library (the PrintingManager of System.Windows.Forms.DataVisualization.Charting),
// written from the program's caller (the console's PrintPage handler). Not the maker's code.
using System.Drawing;

namespace System.Windows.Forms.DataVisualization.Charting
{
  /// <summary>Draws a chart onto a printed page.</summary>
  public class PrintingManager
  {
    private readonly Chart chart_;

    internal PrintingManager(Chart chart)
    {
      chart_ = chart;
    }

    /// <summary>Draws the chart into <paramref name="position"/> of any Graphics (a page, an image).</summary>
    public void PrintPaint(Graphics graphics, Rectangle position)
    {
      chart_.Render(graphics, position);
    }
  }
}
