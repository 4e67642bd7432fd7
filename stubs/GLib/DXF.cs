// Stand-in for the outside GLib drawing library (GLib DXF import): a small ASCII DXF reader that
// collects LINE, ARC, CIRCLE and LWPOLYLINE entities of the ENTITIES section.
using System.Collections.Generic;
using System.Globalization;
using System.IO;

namespace GLib
{
    public class DXFEntity
    {
        /// <summary>LINE, ARC, CIRCLE or LWPOLYLINE.</summary>
        public string Type { get; set; }
        /// <summary>Line ends, centre, or polyline vertices.</summary>
        public List<Vector3> Points { get; } = new List<Vector3>();
        public double Radius { get; set; }
        public double StartAngle { get; set; }
        public double EndAngle { get; set; }
    }

    public class DXFStorage
    {
        public List<DXFEntity> Items { get; } = new List<DXFEntity>();
    }

    public class DXFImporter
    {
        private static readonly string[] s_Kinds = { "LINE", "ARC", "CIRCLE", "LWPOLYLINE" };

        public void Import(string fileName, DXFStorage storage, ref bool cancel)
        {
            string[] lines = File.ReadAllLines(fileName);
            bool inEntities = false;
            DXFEntity current = null;
            double x = 0;
            for (int i = 0; i + 1 < lines.Length && !cancel; i += 2)
            {
                string code = lines[i].Trim();
                string value = lines[i + 1].Trim();
                if (code == "2" && value == "ENTITIES") inEntities = true;
                if (code != "0" && current == null) continue;
                double number;
                double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out number);
                switch (code)
                {
                    case "0":
                        if (value == "ENDSEC") inEntities = false;
                        current = inEntities && System.Array.IndexOf(s_Kinds, value) >= 0 ? new DXFEntity { Type = value } : null;
                        if (current != null) storage.Items.Add(current);
                        break;
                    case "10": case "11": x = number; break;
                    case "20": case "21": current.Points.Add(new Vector3(x, number)); break;
                    case "40": current.Radius = number; break;
                    case "50": current.StartAngle = number; break;
                    case "51": current.EndAngle = number; break;
                }
            }
        }
    }
}
