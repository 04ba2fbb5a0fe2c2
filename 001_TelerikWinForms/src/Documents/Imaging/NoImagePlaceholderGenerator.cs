/*
 * Builds a placeholder picture for a missing image: a bitmap of the requested size, at least 10 by
 * 10, filled with one opaque colour and framed by a one-pixel border in another. The cached "no
 * image" resource picture is copied into the top-left corner, two pixels in from the edges and
 * clipped to fit. The pixel array is encoded to PNG in memory through PngHelper and loaded back as
 * a BitmapImage.
 */
using System;
using System.IO;
using System.Linq;
using Telerik.WinForms.Documents.Utils;
using Telerik.Windows;
using Telerik.Windows.Media;
using Telerik.Windows.Media.Imaging;
using Telerik.WinControls.RichTextEditor.UI;
using System.Windows;

namespace Telerik.WinForms.Documents.Imaging
{
    public class NoImagePlaceholderGenerator
    {

        /// <summary>
        /// Each thread loads and keeps its own copy of the resource bitmap, so the lazy load in
        /// NoImage needs no locking.
        /// </summary>
        [ThreadStatic]
        private static RadBitmap noImage;

        private static RadBitmap NoImage
        {
            get
            {
                if ( noImage != null )
                {
                    return noImage;
                }

                var image = new BitmapImage();
                image.UriSource = TelerikUtils.GetResourceUri( "Images/no-image.png" );

                var radBitmap = new RadBitmap( image );

                noImage = radBitmap;

                return radBitmap;
            }
        }

        public static BitmapImage CreatePlaceholder( int width, int height )
        {
            // Clamping keeps the border loops and the later height - 4 and width - 4 positive; for
            // example, a requested width of 3 becomes 10.
            width = Math.Max( 10, width );
            height = Math.Max( 10, height );

            var pixels = new int[ width * height ];

            // Create border
            for ( int i = 0; i < width * height; i++ )
            {
                pixels[ i ] = unchecked( (int)0xffffffff );
            }

            for ( int x = 0; x < width; x++ )
            {
                pixels[ x ] = unchecked( (int)0xff555555 );
                pixels[ ( height - 1 ) * width + x ] = unchecked( (int)0xff555555 );
            }

            for ( int y = 0; y < height; y++ )
            {
                pixels[ y * width ] = unchecked( (int)0xff555555 );
                pixels[ y * width + width - 1 ] = unchecked( (int)0xff555555 );
            }

            var noImagePixels = NoImage.GetPixels();
            // The resource is clipped to the space inside the border; a 20 by 20 placeholder with
            // a larger resource copies 16 rows of 16 pixels.
            var imageHeight = Math.Min( NoImage.Height, height - 4 );
            var imageWidth = Math.Min( NoImage.Width, width - 4 );

            for ( int i = 0; i < imageHeight; i++ )
            {
                // Source rows step by the full resource width even when clipped, while destination
                // rows step by the placeholder width, offset past the border plus one pixel.
                Array.Copy( noImagePixels, i * NoImage.Width, pixels, ( i + 2 ) * width + 2, imageWidth );
            }

            var stream = new MemoryStream();
            var bitmap = new RadBitmap( width, height, pixels );
            PngHelper.Encode( bitmap, stream );

            // The encoder leaves the stream at its end, so it is rewound before the image reads
            // it.
            stream.Position = 0;
            var writeableBitmap = new BitmapImage();
            writeableBitmap.BeginInit();
            writeableBitmap.StreamSource = stream;
            writeableBitmap.EndInit();
            return writeableBitmap;
        }

    }
}
