// Stand-in for the maker's update/registration service (TORVONIXRegistration.CMFRPU).
// The service is not rebuilt: an update check says that no update information is available.
using System.Windows.Forms;

namespace TORVONIXRegistration
{
    public class CMFRPU
    {
        public static CMFRPU Instance { get; } = new CMFRPU();

        /// <summary>
        /// The caller passes false for a check the user started; no other use of the flag is known.
        /// </summary>
        public void CheckForUpdate(bool flag)
        {
            MessageBox.Show("No update information is available.", "Check for update", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
    }
}
