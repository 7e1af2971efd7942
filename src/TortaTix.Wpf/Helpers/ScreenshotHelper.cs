/*
 * Renders a WPF visual into a bitmap, which is either saved as a PNG file or returned to the
 * caller. Both methods paint the element through a VisualBrush onto a DrawingVisual drawn at the
 * origin, so the image holds the element without the offset it has inside its parent. Rendering at
 * 96 DPI makes one device-independent unit become one pixel.
 */
using System;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows;
using System.Windows.Media.Imaging;
using System.IO;

namespace TortaTix.Wpf.Helpers
{
    public static class ScreenshotHelper
    {
        /// <summary>
        /// Does nothing for a null target or an empty file name. The target must be a
        /// FrameworkElement, and any existing file at fileName is overwritten.
        /// </summary>
        public static void CreateBitmapFromVisual(Visual target, string fileName)
        {
            if ((target == null) || string.IsNullOrEmpty(fileName))
            {
                return;
            }
            FrameworkElement element = (FrameworkElement)target;
            // Only the size of these bounds is used below, and it is replaced by the element's
            // actual size, falling back to its parent's size when the element reports zero; that
            // parent must also be a FrameworkElement.
            Rect bounds = VisualTreeHelper.GetDescendantBounds(target);
            // Pour un GetDescendantBounds qui ne rempli pas en hauteur et largeur le tableau
            bounds.Width = element.ActualWidth == 0 ? ((FrameworkElement)element.Parent).ActualWidth : element.ActualWidth;
            bounds.Height = element.ActualHeight == 0 ? ((FrameworkElement)element.Parent).ActualHeight : element.ActualHeight;

            // Sizes are cut to whole pixels, so 300.7 by 200.2 gives a 300 by 200 bitmap.
            RenderTargetBitmap renderBitmap = new RenderTargetBitmap((int)bounds.Width, (int)bounds.Height, 96, 96, PixelFormats.Pbgra32);

            DrawingVisual dv = new DrawingVisual();
            using (DrawingContext ctx = dv.RenderOpen())
            {
                VisualBrush vb = new VisualBrush(target);
                ctx.DrawRectangle(vb, null, new Rect(new Point(), bounds.Size));
            }

            renderBitmap.Render(dv);

            // PngBitmapEncoder est le plus adapté pour l'écriture d'une image.
            var image = new PngBitmapEncoder();
            image.Frames.Add(BitmapFrame.Create(renderBitmap));

            // On sauvegarde l'image, cela evitera les problemes de lockage 
            using (var fileStream = File.Create(fileName))
            {
                try
                {
                    // Encoding failures are logged and rethrown, and the using block still closes
                    // the file.
                    image.Save(fileStream);
                }
                catch (Exception ex)
                {
                    LogHelper.MessageError(ex);
                    throw;
                }
            }
        }

        public static RenderTargetBitmap GetImage(UserControl view)
        {
            var bounds = new Size(view.ActualWidth, view.ActualHeight);

            // Returns null instead of a bitmap when the view is under one unit in either
            // direction, as it is before layout has run, so callers must check for null.
            if (bounds.IsEmpty || bounds.Width < 1 || bounds.Height < 1) return null;

            var image = new RenderTargetBitmap((int)bounds.Width, (int)bounds.Height, 96, 96, PixelFormats.Pbgra32);
            var dv = new DrawingVisual();
            using (var ctx = dv.RenderOpen())
            {
                var vb = new VisualBrush(view);
                ctx.DrawRectangle(vb, null, new Rect(new Point(), bounds));
                ctx.Close();
            }

            image.Render(dv);

            return image;
        }
    }
}
