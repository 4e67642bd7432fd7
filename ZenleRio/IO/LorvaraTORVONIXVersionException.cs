using System;

namespace ZenleRio.IO
{
  /// <summary>
  /// Thrown when a project file was written in a newer format than this version can open.
  /// </summary>
  public class LorvaraTORVONIXVersionException : Exception
  {
    public LorvaraTORVONIXVersionException(string version, string buildNo)
      : base(string.Format("The file was created by a newer version of the software (version {0}, build {1}) and cannot be opened by this version.", version, buildNo))
    {
    }
  }
}
