/*
 * Turns the shapes built for text decorations into polyline drawing calls on a PDF contents
 * writer. A path is handled one figure at a time. Each figure becomes the start point plus the end
 * point of each line segment, and is drawn with one DrawLines call. Any other geometry or segment
 * type throws NotSupportedException. A line becomes a two-point polyline, dashed when it has a
 * dash array.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf
{
    class PdfUIElementPainter
    {
        public static void Paint(PdfContentsWriter writer, Path path)
        {
            if (!(path.Data is PathGeometry))
            {
                throw new NotSupportedException("Only PathGeometry is supported");
            }

            PathGeometry geometry = (PathGeometry)path.Data;
            // Each figure is drawn with its own DrawLines call, so separate figures are never
            // joined into one polyline.
            foreach (var figure in geometry.Figures)
            {
                var points = new List<Point>();
                points.Add(figure.StartPoint);
                foreach (var segment in figure.Segments)
                {
                    if (segment is LineSegment)
                    {
                        LineSegment lineSegment = (LineSegment)segment;
                        points.Add(lineSegment.Point);
                    }
                    else
                    {
                        throw new NotSupportedException("PathSegment type is not supported: " + segment.GetType().Name);
                    }
                }

                writer.DrawLines((Color)((System.Drawing.SolidBrush)path.Stroke).Color, path.StrokeThickness, points.ToArray());
            }
        }

        public static void Paint(PdfContentsWriter writer, Line line)
        {
            if (!(line.Stroke is System.Drawing.SolidBrush))
            {
                throw new NotSupportedException("Only SolidColorBrush Line.Stroke is supported!");
            }
            var brush = (System.Drawing.SolidBrush)line.Stroke;
            var color = (Color)brush.Color;

            Point[] points = new Point[] 
            { 
                new Point(line.X1, line.Y1), 
                new Point(line.X2, line.Y2) 
            };

            // A null dash array gives a solid stroke. Otherwise the dash pattern and its offset go
            // to the dashed DrawLines overload.
            if (line.StrokeDashArray != null)
            {
                writer.DrawLines(color, line.StrokeThickness, line.StrokeDashArray.ToArray(), line.StrokeDashOffset, points);
            }
            else
            {
                writer.DrawLines(color, line.StrokeThickness, points);
            }
        }
    }
}
