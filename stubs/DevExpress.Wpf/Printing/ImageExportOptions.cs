// Stand-in for DevExpress.XtraPrinting (not served): the image format asked of ChartControl.ExportToImage.
using System.Drawing.Imaging;

namespace DevExpress.XtraPrinting
{
    public class ImageExportOptions
    {
        public ImageExportOptions(ImageFormat format)
        {
            Format = format;
        }

        public ImageFormat Format { get; set; }
    }
}
