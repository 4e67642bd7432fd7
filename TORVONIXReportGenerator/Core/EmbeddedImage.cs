using System;
using System.Collections.ObjectModel;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// An image stored in the report as PNG. The name must be CLS-compliant.
    /// </summary>
    public class EmbeddedImage : IElement
    {
        private readonly byte[] m_Png;

        public EmbeddedImage(System.Drawing.Image image, string name)
        {
            Name = name;
            // A resolution of 0 or less counts as 96 dpi.
            double dpi = image.VerticalResolution > 0 ? image.VerticalResolution : 96;
            Height = new Inch(image.Height / dpi);
            using (MemoryStream stream = new MemoryStream())
            {
                image.Save(stream, ImageFormat.Png);
                m_Png = stream.ToArray();
            }
        }

        public string Name { get; }

        /// <summary>
        /// The natural height of the image.
        /// </summary>
        public Inch Height { get; }

        public XElement Element
        {
            get
            {
                return Rdl.E("EmbeddedImage", new XAttribute("Name", Name),
                    Rdl.E("MIMEType", "image/png"),
                    Rdl.E("ImageData", Convert.ToBase64String(m_Png)));
            }
        }
    }

    public class EmbeddedImages : IElement
    {
        private readonly Collection<EmbeddedImage> m_Collection = new Collection<EmbeddedImage>();

        public Collection<EmbeddedImage> Collection
        {
            get { return m_Collection; }
        }

        /// <summary>
        /// Null when no image has the name.
        /// </summary>
        public EmbeddedImage Find(string name)
        {
            return Collection.FirstOrDefault(i => i.Name == name);
        }

        public void Remove(string name)
        {
            EmbeddedImage image = Find(name);
            if (image != null) Collection.Remove(image);
        }

        /// <summary>
        /// Null when empty: RDL wants at least one EmbeddedImage.
        /// </summary>
        public XElement Element
        {
            get { return Collection.Count == 0 ? null : Rdl.E("EmbeddedImages", Collection.Select(i => i.Element)); }
        }
    }
}
