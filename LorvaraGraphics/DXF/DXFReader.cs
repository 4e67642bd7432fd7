/*
 * Reads DXF entities from a file path, or from a stream whose text is first copied to a temporary
 * file and read by the path overload. That overload runs an importer into a fresh storage and
 * returns the storage's items.
 */
using GLib;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Lorvara.Graphics.DXF
{
  public class DXFReader
  {
    public bool Read(Stream stream, out List<DXFEntity> entities)
    {
      var readerStream = new StreamReader(stream);
      var sb = new StringBuilder(readerStream.ReadToEnd());
      string filePath = Path.GetTempFileName();
      var sw = new StreamWriter(filePath);
      sw.Write(sb.ToString());
      sw.Close();
      return Read(filePath, out entities);
    }
    public bool Read(string fileName, out List<DXFEntity> entities)
    {
      var eDXFImporter = new DXFImporter();
      var eDXFStorage = new DXFStorage();
      bool eCancel = false;
      eDXFImporter.Import(fileName, eDXFStorage, ref eCancel);
      entities = eDXFStorage.Items;
      // Returns the cancel flag as Import left it; it starts as false.
      return eCancel;
    }
  }
}
