// Stand-in for an outside library (the PrintingManager of System.Windows.Forms.DataVisualization.Charting),
// written from the program's needs (page setup, print preview and print of a chart). Not the maker's code.
using System;
using System.Drawing;
using System.Drawing.Printing;

namespace System.Windows.Forms.DataVisualization.Charting
{
  /// <summary>Prints a chart on one page, inside the page's margins.</summary>
  public class PrintingManager
  {
    private readonly Chart chart_;
    private PrintDocument document_;

    internal PrintingManager(Chart chart)
    {
      chart_ = chart;
    }

    /// <summary>The document that prints the chart; a document set here gets the chart drawn on its pages.</summary>
    public PrintDocument PrintDocument
    {
      get
      {
        if (document_ == null)
          PrintDocument = new PrintDocument();
        return document_;
      }
      set
      {
        if (document_ != null)
          document_.PrintPage -= OnPrintPage;
        document_ = value;
        if (document_ != null)
          document_.PrintPage += OnPrintPage;
      }
    }

    private void OnPrintPage(object sender, PrintPageEventArgs e)
    {
      PrintPaint(e.Graphics, e.MarginBounds);
      e.HasMorePages = false;
    }

    /// <summary>Draws the chart into <paramref name="position"/> of any Graphics (a page, an image).</summary>
    public void PrintPaint(Graphics graphics, Rectangle position)
    {
      chart_.Render(graphics, position);
    }

    public void PageSetup()
    {
      using (var dialog = new PageSetupDialog { Document = PrintDocument })
        dialog.ShowDialog(chart_.FindForm());
    }

    public void PrintPreview()
    {
      using (var dialog = new PrintPreviewDialog { Document = PrintDocument })
        dialog.ShowDialog(chart_.FindForm());
    }

    public void Print(bool showPrintDialog)
    {
      if (showPrintDialog)
      {
        using (var dialog = new PrintDialog { Document = PrintDocument, UseEXDialog = true })
          if (dialog.ShowDialog(chart_.FindForm()) != DialogResult.OK)
            return;
      }
      PrintDocument.Print();
    }
  }
}
