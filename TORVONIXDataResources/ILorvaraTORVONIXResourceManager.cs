using System.Collections.Generic;
using TORVONIXShared.DataStructure;
using System.IO;

namespace TORVONIXDataResources
{
    /// <summary>
    /// Provides an interface for accessing TORVONIX resources like an profile instance for
    /// preset values or a stream for accessing a fibre data file.
    /// </summary>
    public interface ILorvaraTORVONIXResourceManager
    {
        /// <summary>
        /// Finds the profile instance for given name, grade and gauge.
        /// </summary>
        /// <param name="name">Name of the profile.</param>
        /// <param name="grade">Grade of the profile.</param>
        /// <param name="gauge">Gauge of the profile. in mm</param>
        /// <returns></returns>
        LorvaraTORVONIXProfileInstance FindProfile(string name, string grade, double gauge, LorvaraTORVONIXDesignCode designCode);
        /// <summary>
        /// Returns a float list with fire data values.
        /// </summary>
        /// <returns></returns>
        List<float> GetFireData();
        /// <summary>
        /// Returns a stream for accessing a fibre data file for a profile with a specified fibre dosage.
        /// </summary>
        /// <param name="profileName">the name of the desied profile</param>
        /// <param name="FibreDosage">the desired fibre dosage</param>
        /// <returns></returns>
        Stream GetFibreStream(string profileName, double FibreDosage);
    }
}
