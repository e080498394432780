/*
 * Draws an image with one colour made see-through. The colour of the pixel at (1,1) is treated as
 * the background and remapped to fully transparent while drawing. The shorter overload forwards to
 * the sized one, using the image's own size.
 */
using System.Drawing;
using System.Drawing.Imaging;

namespace FlowCtl
{
    class GraphicsUtil
    {
        ///<summary>
        /// 绘制透明背景的图片
        ///</summary>
        public static void DrawTransparentImage(Graphics g, Image image, int x, int y)
        {
            DrawTransparentImage(g, image, x, y, image.Width, image.Height);
        }

        ///<summary>
        /// 绘制透明背景的图片
        ///</summary>
        public static void DrawTransparentImage(Graphics g, Image image, int x, int y, int width, int height)
        {
            ImageAttributes attributes = new ImageAttributes();
            Bitmap bitmap = new Bitmap(image);

            // Pixel (1,1) must exist, so the image has to be at least 2×2. It is read from a
            // throwaway Bitmap copy that is disposed straight away.
            Color transparentColor = bitmap.GetPixel(1, 1);
            bitmap.Dispose();

            ColorMap colorMap = new ColorMap();

            // Alpha is forced to 255, so only fully opaque pixels with exactly this RGB match the
            // remap.
            colorMap.OldColor = Color.FromArgb(255, transparentColor.R, transparentColor.G, transparentColor.B);
            colorMap.NewColor = Color.FromArgb(0, 0, 0, 0);

            ColorMap[] remapTable = { colorMap };

            attributes.SetRemapTable(remapTable);

            Rectangle destRect = new Rectangle(x, y, width, height);
            // The source rectangle starts at (0,0) with destRect's width and height, so the image
            // is cropped to that size rather than scaled.
            g.DrawImage(image, destRect, 0, 0, width, height, GraphicsUnit.Pixel, attributes);
            attributes.Dispose();
        }
    }
}
