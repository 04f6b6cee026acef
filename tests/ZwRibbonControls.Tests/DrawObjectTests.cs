using System.Drawing;
using Xunit;
using ZwRibbonControls.CUIControls;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ZwRibbonControls.Tests
{
    // The image editor's drawing: its 160-unit grid scaled by 0.1 into the 16x16 button image.
    public class DrawObjectTests
    {
        [Fact]
        public void PointsLinesAndEllipsesLandOnTheSixteenPixelImage()
        {
            Bitmap bmp = new Bitmap(16, 16);
            Color red = Color.FromArgb(255, 255, 0, 0);
            Color blue = Color.FromArgb(255, 0, 0, 255);
            Color green = Color.FromArgb(255, 0, 128, 0);

            // a point in cell (5,7); a point in the first row falls outside (0, 15.5) and is not drawn
            new PointDrawObj { penColor = red, CurPoint = new PointF(55, 75) }.DrawScale(bmp, 0.1);
            new PointDrawObj { penColor = red, CurPoint = new PointF(55, 5) }.DrawScale(bmp, 0.1);
            Assert.Equal(red.ToArgb(), bmp.GetPixel(5, 7).ToArgb());
            Assert.Equal(0, bmp.GetPixel(5, 0).ToArgb());

            // a line across row 12
            new LineDrawObject { penColor = blue, start = new PointF(25, 125), stop = new PointF(135, 125) }.DrawScale(bmp, 0.1);
            for (int x = 3; x <= 12; x++)
                Assert.Equal(blue.ToArgb(), bmp.GetPixel(x, 12).ToArgb());
            Assert.Equal(0, bmp.GetPixel(8, 11).ToArgb());

            // an ellipse in the box (1,1)-(9,9): its outline, not its centre
            new EllipseDrawObject { penColor = green, rect = new Rectangle(15, 15, 80, 80) }.DrawScale(bmp, 0.1);
            Assert.Equal(green.ToArgb(), bmp.GetPixel(5, 1).ToArgb());
            Assert.Equal(0, bmp.GetPixel(5, 5).ToArgb());
        }
    }
}
