/*
 * Carries one fibre product: its identifier, its display name, six numeric coefficients, and the
 * name and dosage text of an associated synthetic fibre. The constructor sets them all once, and
 * they are read-only afterwards.
 */
namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// One fibre product as read from the data file; PleaseSelect stands for no choice and its ID
    /// and name belong to no product.
    /// </summary>
    public class LorvaraTORVONIXFibreType
    {
        public LorvaraTORVONIXFibreType(int id, string fibreTypeName, double c1, double g1, double m1, double c4, double g4, double m4, string associatedSynFibreName, string associatedSynFibreDosage)
        {
            this.ID = id;
            this.FibreTypeName = fibreTypeName;
            this.c1 = c1;
            this.g1 = g1;
            this.m1 = m1;
            this.c4 = c4;
            this.g4 = g4;
            this.m4 = m4;
            this.AssociatedSynFibreName = associatedSynFibreName;
            this.AssociatedSynFibreDosage = associatedSynFibreDosage;
        }

        /// <summary>
        /// Any display that falls back on ToString shows FibreTypeName, so PleaseSelect appears as
        /// "Please Select".
        /// </summary>
        public override string ToString()
        {
            return FibreTypeName;
        }

        public int ID { get; private set; }
        public string FibreTypeName { get; private set; }
        public double c1 { get; private set; }
        public double g1 { get; private set; }
        public double m1 { get; private set; }
        public double c4 { get; private set; }
        public double g4 { get; private set; }
        public double m4 { get; private set; }
        public string AssociatedSynFibreName { get; private set; }
        public string AssociatedSynFibreDosage { get; private set; }

        /// <summary>
        /// Its ID of -1 and its zero coefficients mark it as the placeholder, so a check for no
        /// choice can compare with this instance or test for ID -1.
        /// </summary>
        public static LorvaraTORVONIXFibreType PleaseSelect = new LorvaraTORVONIXFibreType(-1, "Please Select", 0, 0, 0, 0, 0, 0, "", "");
    }
}
