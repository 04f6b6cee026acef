/*
 * Defines shapes that paint themselves in penColor: a point snapped to a 10-pixel grid cell, a
 * line, and an ellipse outline. Each shape can draw at full size onto a BufferedGraphics, or
 * scaled onto a Panel or a Bitmap. The base class supplies empty virtual methods, so a variant
 * that a subclass does not override draws nothing; PointDrawObj, for example, has no Panel
 * variant. Every draw call creates and disposes its own pen or brush, so only the color and
 * geometry persist between calls.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Windows;

namespace ZwRibbonControls.CUIControls
{
    public abstract class DrawObject
    {
        public Color penColor { get; set; }

        public virtual void Draw(BufferedGraphics panel)
        {
        }
        public virtual void DrawScale(Panel panel, double scale)
        {
        }
        public virtual void DrawScale(Bitmap bt, double scale)
        {
        }
    }

    public class PointDrawObj : DrawObject
    {
        public PointF CurPoint { get; set; }
        public override void Draw(BufferedGraphics panel)
        {
            Rectangle newRect = new Rectangle();
            // Truncating X/10 and multiplying back snaps the point to the top-left of its 10x10
            // cell: (23.7, 41.2) fills the cell at (20, 40). Truncation goes toward zero, so -3
            // also lands in the cell at 0.
            newRect.X = System.Convert.ToInt32(Math.Truncate((double)(CurPoint.X / 10))) * 10;
            newRect.Y = System.Convert.ToInt32(Math.Truncate((double)(CurPoint.Y / 10))) * 10;
            newRect.Width = 10;
            newRect.Height = 10;
            SolidBrush sbrush = new SolidBrush(penColor);
            panel.Graphics.FillRectangle(sbrush, newRect);
            sbrush.Dispose();
        }

        public override void DrawScale(Bitmap bt, double scale)
        {
            PointF rePoint = CurPoint;
            rePoint.X *= (float)scale;
            rePoint.Y *= (float)scale;
            // The scaled point is shifted by half a pixel and then rounded by Convert.ToInt32,
            // which rounds halves to even: (35, 35) at scale 0.2 gives 7, then 6.5, then pixel 6.
            rePoint.X -= 0.5f;
            rePoint.Y -= 0.5f;
            // Only points that round to pixel indices 0 to 15 are written; anything at or below
            // zero, or at 15.5 and above, is dropped.
            if (rePoint.X > 0 && rePoint.Y > 0 && rePoint.X < 15.5f && rePoint.Y < 15.5f)
            {
                bt.SetPixel(Convert.ToInt32(rePoint.X), Convert.ToInt32(rePoint.Y), penColor);
            }
        }
    }

    public class LineDrawObject : DrawObject
    {
        public PointF start { get; set; }
        public PointF stop { get; set; }
        public override void Draw(BufferedGraphics panel)
        {
            Pen mypen = new Pen(penColor);
            panel.Graphics.DrawLine(mypen, start, stop);
            mypen.Dispose();
        }
        public override void DrawScale(Panel panel, double scale)
        {
            Graphics graphics = panel.CreateGraphics();
            Pen mypen = new Pen(penColor);
            // ScaleTransform scales the pen width along with the endpoints, unlike the Bitmap
            // variant, which scales the coordinates itself and keeps a one-pixel pen.
            graphics.ScaleTransform((float)scale, (float)scale);
            graphics.DrawLine(mypen, start, stop);
            mypen.Dispose();
            graphics.Dispose();
        }
        public override void DrawScale(Bitmap bt, double scale)
        {
            Graphics graphics = Graphics.FromImage(bt);
            Pen mypen = new Pen(penColor);
            PointF reStart = start;
            reStart.X *= (float)scale;
            reStart.Y *= (float)scale;
            // Both endpoints get the same half-pixel shift as PointDrawObj, so a point and a line
            // through it land on matching pixels.
            reStart.X -= 0.5f;
            reStart.Y -= 0.5f;
            PointF reStop = stop;
            reStop.X *= (float)scale;
            reStop.Y *= (float)scale;
            reStop.X -= 0.5f;
            reStop.Y -= 0.5f;
            graphics.DrawLine(mypen, reStart, reStop);
            mypen.Dispose();
            graphics.Dispose();
        }
    }

    public class EllipseDrawObject : DrawObject
    {
        public Rectangle rect { get; set; }
        public override void Draw(BufferedGraphics panel)
        {
            Pen mypen = new Pen(penColor);
            panel.Graphics.DrawEllipse(mypen, rect);
            mypen.Dispose();
        }
        public override void DrawScale(Panel panel, double scale)
        {
            Graphics graphics = panel.CreateGraphics();
            Pen mypen = new Pen(penColor);
            Rectangle reRect = rect;
            // Position gets the half-pixel shift before rounding but size does not: rect (10, 20,
            // 30, 40) at scale 0.5 becomes X 4, Y 10, width 15, height 20, since 4.5 and 9.5 round
            // to even.
            reRect.X = System.Convert.ToInt32(reRect.X * scale-0.5);
            reRect.Y = System.Convert.ToInt32(reRect.Y * scale-0.5);
            reRect.Width = System.Convert.ToInt32(reRect.Width * scale);
            reRect.Height = System.Convert.ToInt32(reRect.Height * scale);
            graphics.DrawEllipse(mypen, reRect);
            mypen.Dispose();
            graphics.Dispose();
        }
        public override void DrawScale(Bitmap bt, double scale)
        {
            Graphics graphics = Graphics.FromImage(bt);
            Pen mypen = new Pen(penColor);
            Rectangle reRect = rect;
            // Same rectangle scaling as the Panel variant, drawn into the bitmap through a
            // Graphics that is disposed afterwards.
            reRect.X = System.Convert.ToInt32(reRect.X * scale-0.5);
            reRect.Y = System.Convert.ToInt32(reRect.Y * scale-0.5);
            reRect.Width = System.Convert.ToInt32(reRect.Width * scale);
            reRect.Height = System.Convert.ToInt32(reRect.Height * scale);
            graphics.DrawEllipse(mypen, reRect);
            mypen.Dispose();
            graphics.Dispose();
        }
    }
}
