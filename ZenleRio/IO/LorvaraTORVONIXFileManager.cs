using System;
using System.Xml.Linq;

using TORVONIXDataModel;

namespace ZenleRio.IO
{
  /// <summary>
  /// A manager class for saving and opening projects (.CMC and cmc.bin files)
  /// </summary>
  public class LorvaraTORVONIXFileManager
  {
    #region Methods

    /// <summary>
    /// Opens a project given its path, if the project cannot be open due to version
    /// incompatibility an exception will be thrown.
    /// </summary>
    /// <param name="filePath">The path of the project file</param>
    public LorvaraTORVONIXProject Open(string filePath)
    {
      // The legacy check has to run first, because a legacy file may lack the VERSION and BuildNo
      // elements read below.
      if (PreDotNetFormat(filePath))
      {
        return LorvaraTORVONIXOldFormatHelper.Instance.ReadOldFormatFile(filePath);
      }

      if (!CanOpenProject(filePath)) //if version can't be open throw exception
      {
        // Each check reloads the whole file, so one Open parses it up to three times.
        XElement root = XElement.Load(filePath);
        string version = root.Element("VERSION").Value;
        string buildNo = root.Element("BuildNo").Value;
        throw new LorvaraTORVONIXVersionException(version, buildNo);
      }

      return LorvaraCMDProjectSerializer.Instance.Deserialize(filePath);
    }

    /// <summary>
    /// A method that saves the given project into the exact given path making sure
    /// data is saved properly
    /// </summary>
    /// <param name="project">The project to save</param>
    /// <param name="filePath">The path to save the project into</param>
    public void Save(LorvaraTORVONIXProject project, string filePath)
    {
      //serialize with the new data contract serializer
      LorvaraCMDProjectSerializer.Instance.Serialize(project, filePath);
    }

    /// <summary>
    /// checks if the project can be open in the current version of the program,
    /// newer format versions of cmc.bin files can't be open in this version.
    /// </summary>
    /// <param name="filePath">Path of the cmc.bin file</param>
    private bool CanOpenProject(string filePath)
    {
      // If the FormatVersion element is missing, this throws NullReferenceException instead of
      // returning false.
      XElement root = XElement.Load(filePath);
      string format = root.Element("FormatVersion").Value;

      if (IsOlderOrEqualFormat(format))   return true;

      return false;
    }

    /// <summary> Determines if a file is a pre dot net format </summary>
    private bool PreDotNetFormat(string filePath)
    {
      XElement root = XElement.Load(filePath);
      string format = root.Element("FormatVersion").Value;

      // Only the part before the first dot counts, so "1.9.4" reads as 1 and is treated as legacy.
      // Anything from 2 upward goes to the current serializer.
      string[] splits = format.Split('.');               // first split by dot and check the first bit!
      string frtVersion = splits[0];

      if (double.Parse(frtVersion) >= 2)  
        return false;
      
      return true;
    }
    /// <summary>
    /// Checks if the passed format version is older than or equal to
    /// the current format version
    /// </summary>
    /// <param name="version"> The Format version to compare with </param>
    private static bool IsOlderOrEqualFormat(string version)
    {
      // The string is compared as a version, part by part, so "3.0.1" and "3.10" are both above
      // 3.0 and are refused.
      Version parsed = Version.Parse(version.Contains(".") ? version : version + ".0");
      if (parsed <= new Version(3, 0)) return true;

      return false;
    }

    #endregion Methods
  }
}
