namespace Telerik.Windows.Media.Imaging
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Represents the codec manager class with all <see cref="IImageEncoder"/> and <see cref="IImageDecoder"/> implementations.
    /// </summary>
    public static class ImageCodecManager
    {
        /// <summary>
        /// Registration order is kept. Name lookups return the first match in this order, and
        /// extension lookups use it to break ties.
        /// </summary>
        private static readonly List<ImageEncoderInfo> encoders = new List<ImageEncoderInfo>();
        private static readonly List<ImageDecoderInfo> decoders = new List<ImageDecoderInfo>();
        /// <summary>
        /// Extensions are stored exactly as codecs report them, so entries that differ only in case
        /// or in a leading dot are kept separately.
        /// </summary>
        private static readonly HashSet<string> supportedDecoderExtensions = new HashSet<string>();
        private static readonly HashSet<string> supportedEncoderExtensions = new HashSet<string>();

        /// <summary>
        /// Gets all registered encoders.
        /// </summary>
        /// <value>The encoders.</value>
        public static IEnumerable<IImageEncoder> Encoders
        {
            get
            {
                // The sequence is lazy over the live list. Registering a codec while it is being
                // enumerated makes the enumeration throw InvalidOperationException.
                return encoders.Select(info => info.Encoder);
            }
        }

        /// <summary>
        /// Gets all registered decoders.
        /// </summary>
        /// <value>The decoders.</value>
        public static IEnumerable<IImageDecoder> Decoders
        {
            get
            {
                return decoders.Select(info => info.Decoder);
            }
        }

        /// <summary>
        /// Gets all supported decoder extensions.
        /// </summary>
        public static IEnumerable<string> SupportedDecoderExtensions
        {
            get { return supportedDecoderExtensions; }
        }

        /// <summary>
        /// Gets all supported encoder extensions.
        /// </summary>
        public static IEnumerable<string> SupportedEncoderExtensions
        {
            get { return supportedEncoderExtensions; }
        }

        /// <summary>
        /// A codec registered twice gets two entries, but its extensions are added only once
        /// because the set ignores duplicates.
        /// </summary>
        internal static void RegisterEncoderInternal<TEncoder>(TEncoder encoder, bool isDefault) where TEncoder : IImageEncoder
        {
            if (encoder == null)
            {
                throw new ArgumentNullException("encoder");
            }

            encoders.Add(new ImageEncoderInfo(encoder, isDefault));

            foreach (var ext in encoder.SupportedExtensions)
            {
                supportedEncoderExtensions.Add(ext);
            }
        }

        internal static void RegisterDecoderInternal<TDecoder>(TDecoder decoder, bool isDefault) where TDecoder : IImageDecoder
        {
            if (decoder == null)
            {
                throw new ArgumentNullException("decoder");
            }

            decoders.Add(new ImageDecoderInfo(decoder, isDefault));

            foreach (var ext in decoder.SupportedExtensions)
            {
                supportedDecoderExtensions.Add(ext);
            }
        }
        
        /// <summary>
        /// Registers an encoder.
        /// </summary>
        /// <typeparam name="TEncoder">The type of the encoder.</typeparam>
        /// <param name="encoder">The encoder.</param>
        public static void RegisterEncoder<TEncoder>(TEncoder encoder)
            where TEncoder : IImageEncoder
        {
            RegisterEncoderInternal(encoder, false);
        }

        /// <summary>
        /// Registers a decoder.
        /// </summary>
        /// <typeparam name="TDecoder">The type of the decoder.</typeparam>
        /// <param name="decoder">The decoder.</param>
        public static void RegisterDecoder<TDecoder>(TDecoder decoder)
            where TDecoder : IImageDecoder
        {
            RegisterDecoderInternal(decoder, false);
        }
        
        /// <summary>
        /// Gets the first registered decoder that supports the specified extension.
        /// </summary>
        /// <param name="extension">The extension.</param>
        public static IImageDecoder GetDecoderByExtension(string extension)
        {
            // The extension must not be null. Leading dots are dropped on both sides and case is
            // ignored, so "png", ".PNG" and "..png" all match a codec that reports ".png".
            extension = extension.TrimStart('.');
            
            // OrderBy sorts false before true, so codecs registered through the public methods win
            // over default ones. The sort is stable, so within each group the earlier registration
            // wins. Returns null if nothing matches.
            IImageDecoder decoder = decoders
                .Where(info => info.Decoder.SupportedExtensions.Any(s => string.Equals(s.TrimStart('.'), extension, StringComparison.OrdinalIgnoreCase)))
                .OrderBy(info => info.IsDefault)
                .Select(info => info.Decoder)
                .FirstOrDefault();

            return decoder;
        }

        /// <summary>
        /// Gets the first registered encoder that supports the specified extension.
        /// </summary>
        /// <param name="extension">The extension.</param>
        public static IImageEncoder GetEncoderByExtension(string extension)
        {
            extension = extension.TrimStart('.');

            // Uses the same matching and ordering rules as GetDecoderByExtension.
            IImageEncoder encoder = encoders
                .Where(info => info.Encoder.SupportedExtensions.Any(s => string.Equals(s.TrimStart('.'), extension, StringComparison.OrdinalIgnoreCase)))
                .OrderBy(info => info.IsDefault)
                .Select(info => info.Encoder)
                .FirstOrDefault();

            return encoder;
        }

        /// <summary>
        /// Gets the decoder by its name.
        /// </summary>
        /// <param name="decoderName">Name of the decoder.</param>
        public static IImageDecoder GetDecoderByName(string decoderName)
        {
            // Names are compared ordinally and case-sensitively, and IsDefault is ignored. The
            // first registered match wins, or null is returned.
            var decoder = Decoders.Where(dec => dec.Name == decoderName).FirstOrDefault();
            return decoder;
        }

        /// <summary>
        /// Gets the encoder by its name.
        /// </summary>
        /// <param name="encoderName">Name of the encoder.</param>
        public static IImageEncoder GetEncoderByName(string encoderName)
        {
            var encoder = Encoders.Where(enc => enc.Name == encoderName).FirstOrDefault();
            return encoder;
        }

        #region ImageEncoderInfo/ImageDecoderInfo

        /// <summary>
        /// Pairs a codec with whether it was registered as a default. Defaults rank after other
        /// matches in the extension lookups.
        /// </summary>
        private class ImageEncoderInfo
        {
            public bool IsDefault { get; private set; }
            public IImageEncoder Encoder { get; private set; }

            public ImageEncoderInfo(IImageEncoder imageEncoder, bool isDefault)
            {
                this.IsDefault = isDefault;
                this.Encoder = imageEncoder;
            }
        }

        private class ImageDecoderInfo
        {
            public bool IsDefault { get; private set; }
            public IImageDecoder Decoder { get; private set; }

            public ImageDecoderInfo(IImageDecoder imageDecoder, bool isDefault)
            {
                this.IsDefault = isDefault;
                this.Decoder = imageDecoder;
            }
        }

        #endregion
    }
}
