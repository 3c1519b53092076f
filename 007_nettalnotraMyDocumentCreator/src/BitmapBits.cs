/*
 * Copies a bitmap's pixels into a managed Color grid while the bitmap stays locked in 32-bit ARGB
 * form, and on disposal writes the grid back when its change flag is set. The constructor locks
 * the bitmap and fills the grid, and Dispose unlocks it, so the bitmap remains locked until this
 * object is disposed. Two static helpers instead lock, apply a per-pixel function in place and
 * unlock within one call: one for 32-bit ARGB and one for 24-bit RGB.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace net.talnotra.MyDocumentCreator {
    public class BitmapBits : IDisposable {
        private bool disposedValue;
        private Bitmap target;
        private BitmapData bitmapData;
        private Rectangle bounds;
        private int stride;
        private BitmapBitsData valueOfData;
        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        protected virtual void Dispose(bool disposing) {
            // 重複する呼び出しを検出するには
            if (!disposedValue) {
                if (disposing) {
                    // The grid is copied back only when the flag is set, which the indexer's
                    // setter does; otherwise the lock is released without writing, so the bitmap
                    // keeps its pixels.
                    if (valueOfData.dataChanged) {
                        UnlockBits();
                    } else {
                        UnlockBitsOnNoChange();
                    }
                }
            }
            // The flag is set on every call, so a second Dispose skips the unlock, which would
            // otherwise run on an already released lock.
            disposedValue = true;
        }
        public BitmapBits(Bitmap target) {
            if (target == null) {
                throw new ArgumentNullException("target");
            }
            this.target = target;
            LockBits();
        }
        private unsafe void LockBits() {
            bounds = new Rectangle(0, 0, target.Width, target.Height);
            // Locking as Format32bppArgb gives four bytes per pixel whatever the bitmap's own
            // format, laid out in memory as blue, green, red, alpha.
            bitmapData = target.LockBits(bounds, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
            stride = bitmapData.Stride;
            valueOfData = new BitmapBitsData(bounds.Width, bounds.Height);
            byte* scanLine = (byte*) bitmapData.Scan0;
            // Stride can exceed the pixel bytes of a row, and nOffset skips that padding after
            // each row so scanLine starts the next row correctly.
            int nOffset = stride - (bounds.Width * 4);
            for (int y = 0; y < bounds.Height; y++) {
                for (int x = 0; x < bounds.Width; x++) {
                    // Byte 3 is alpha and byte 0 is blue, matching the memory order of the locked
                    // format.
                    Color color = Color.FromArgb(scanLine[3], scanLine[2], scanLine[1], scanLine[0]);
                    // The grid is indexed column first, as [x, y].
                    valueOfData.data[x, y] = color;
                    scanLine += 4;
                }
                scanLine += nOffset;
            }
        }
        private unsafe void UnlockBits() {
            byte* scanLine = (byte*) bitmapData.Scan0;
            int nOffset = stride - (bounds.Width * 4);
            for (int y = 0; y < bounds.Height; y++) {
                for (int x = 0; x < bounds.Width; x++) {
                    Color color = valueOfData.data[x, y];
                    scanLine[3] = color.A;
                    scanLine[2] = color.R;
                    scanLine[1] = color.G;
                    scanLine[0] = color.B;
                    scanLine += 4;
                }
                scanLine += nOffset;
            }
            target.UnlockBits(bitmapData);
        }
        private void UnlockBitsOnNoChange() {
            target.UnlockBits(bitmapData);
        }
        /// <summary>
        /// ビットマップデータそのものを指すプロパティ。
        /// ビットマップデータを変更するには、このデータをインデックスを以て変更してください。
        /// </summary>
        public BitmapBitsData Data {
            get {
                // Returns the live instance, so writes through its indexer are what Dispose later
                // copies back into the bitmap.
                return this.valueOfData;
            }
        }
        /// <summary>
        /// Reads each pixel, passes its position and color to operation, and stores the returned
        /// color at the same place, all under a single lock.
        /// </summary>
        public static unsafe void OperateOnLock32bitArgb(Bitmap target, Func<Point, Color, Color> operation) {
            Rectangle bounds = new Rectangle(0, 0, target.Width, target.Height);
            BitmapData bitmapData = target.LockBits(bounds, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
            int stride = bitmapData.Stride;
            byte* scanLine = (byte*) bitmapData.Scan0;
            int nOffset = stride - (bounds.Width * 4);
            for (int y = 0; y < bounds.Height; y++) {
                for (int x = 0; x < bounds.Width; x++) {
                    Color color = Color.FromArgb(scanLine[3], scanLine[2], scanLine[1], scanLine[0]);
                    Color newColor = operation(new Point(x, y), color);
                    scanLine[3] = newColor.A;
                    scanLine[2] = newColor.R;
                    scanLine[1] = newColor.G;
                    scanLine[0] = newColor.B;
                    scanLine += 4;
                }
                scanLine += nOffset;
            }
            target.UnlockBits(bitmapData);
        }
        public static unsafe void OperateOnLock24bitRgb(Bitmap target, Func<Point, Color, Color> operation) {
            Rectangle bounds = new Rectangle(0, 0, target.Width, target.Height);
            BitmapData bitmapData = target.LockBits(bounds, ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb);
            int stride = bitmapData.Stride;
            byte* scanLine = (byte*) bitmapData.Scan0;
            // Three bytes per pixel here: with a width of 5 there are 15 data bytes, so if the
            // stride is 16, nOffset is 1.
            int nOffset = stride - (bounds.Width * 3);
            for (int y = 0; y < bounds.Height; y++) {
                for (int x = 0; x < bounds.Width; x++) {
                    // Alpha is fixed at 255 because this format has no alpha byte, and any alpha
                    // that operation returns is dropped when the pixel is written.
                    Color color = Color.FromArgb(255, scanLine[2], scanLine[1], scanLine[0]);
                    Color newColor = operation(new Point(x, y), color);
                    scanLine[2] = newColor.R;
                    scanLine[1] = newColor.G;
                    scanLine[0] = newColor.B;
                    scanLine += 3;
                }
                scanLine += nOffset;
            }
            target.UnlockBits(bitmapData);
        }
    }
    /// <summary>
    /// Holds a width-by-height color grid, plus a flag telling BitmapBits whether to write it back.
    /// </summary>
    public class BitmapBitsData {
        internal Color[,] data;
        internal bool dataChanged;
        internal BitmapBitsData(int width, int height) {
            data = new Color[width, height];
        }
        public Color this[int x, int y] {
            get {
                return this.data[x, y];
            }
            set {
                this.data[x, y] = value;
                // Any set raises the flag, even one that stores the color already present.
                this.dataChanged = true;
            }
        }
    }
}
