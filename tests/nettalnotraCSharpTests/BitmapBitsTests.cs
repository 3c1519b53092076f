/*
 * Checks that pixels read through BitmapBits.Data match the bitmap, and that a write through the
 * indexer reaches the bitmap once the using block disposes the wrapper.
 */
using System.Drawing;
using Xunit;
using net.talnotra.MyDocumentCreator;

namespace net.talnotra.Tests {
    public class BitmapBitsTests {
        [Fact]
        public void WritesThroughTheIndexerGoBackToTheBitmapOnDispose() {
            var bmp = new Bitmap(3, 2);
            bmp.SetPixel(2, 1, Color.FromArgb(200, 10, 20, 30));
            using (var bits = new BitmapBits(bmp)) {
                // Colours are compared via ToArgb, which compares only the packed value, while
                // Color equality also compares how the colour was made.
                Assert.Equal(Color.FromArgb(200, 10, 20, 30).ToArgb(), bits.Data[2, 1].ToArgb());
                bits.Data[0, 1] = Color.FromArgb(255, 1, 2, 3);
            }
            Assert.Equal(Color.FromArgb(255, 1, 2, 3).ToArgb(), bmp.GetPixel(0, 1).ToArgb());
            Assert.Equal(Color.FromArgb(200, 10, 20, 30).ToArgb(), bmp.GetPixel(2, 1).ToArgb());
        }
    }
}
