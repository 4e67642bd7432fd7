/*
 * Maps an integer category Id from 1 to 5 to a shared instance, and back through Convert or the
 * implicit int conversion. Each instance carries a display Label and three psi combination factors
 * for variable actions. Code that needs a factor reads it from the instance, for example
 * Congregation.Europsf_psi2 gives 0.6, so the factor table lives only in these five fields.
 */
using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Category of the loaded area with its psi factors (BS EN 1990 Table NA.A1.1); stored and
    /// looked up by Id.
    /// </summary>
    public class LorvaraTORVONIXBuildingCategory
    {
        /// <summary>
        /// Returns the shared instance with this Id; any other value throws NotSupportedException.
        /// </summary>
        public static LorvaraTORVONIXBuildingCategory Convert(int id)
        {
            // Tests the Ids in order from 1 to 5. They are distinct, so only one branch can match,
            // and 0, negative values or values above 5 reach the throw.
            if (LorvaraTORVONIXBuildingCategory.Residential.Id == id)
            {
                return LorvaraTORVONIXBuildingCategory.Residential;
            }
            else if (LorvaraTORVONIXBuildingCategory.Office.Id == id)
            {
                return LorvaraTORVONIXBuildingCategory.Office;
            }
            else if (LorvaraTORVONIXBuildingCategory.Congregation.Id == id)
            {
                return LorvaraTORVONIXBuildingCategory.Congregation;
            }
            else if (LorvaraTORVONIXBuildingCategory.Shopping.Id == id)
            {
                return LorvaraTORVONIXBuildingCategory.Shopping;
            }
            else if (LorvaraTORVONIXBuildingCategory.Storage.Id == id)
            {
                return LorvaraTORVONIXBuildingCategory.Storage;
            }
            throw new NotSupportedException();
        }

        /// <summary>
        /// Lets a stored Id be assigned directly: the int 5 becomes Storage, with psi0 1.0, psi1
        /// 0.9 and psi2 0.8. An unknown Id throws during the assignment.
        /// </summary>
        public static implicit operator LorvaraTORVONIXBuildingCategory(int value)
        {
            return Convert(value);
        }

        public override string ToString()
        {
            return Label;
        }

        public string Label { get; private set; }
        public int Id { get; private set; }
        public double Europsf_psi0 { get; private set; }
        public double Europsf_psi1 { get; private set; }
        public double Europsf_psi2 { get; private set; }

        /// <summary>
        /// Residential and Office carry the same factors (0.7, 0.5 and 0.3), and Congregation and
        /// Shopping share theirs (0.7, 0.7 and 0.6), so each pair differs only in Label and Id.
        /// </summary>
        public static LorvaraTORVONIXBuildingCategory Residential = new LorvaraTORVONIXBuildingCategory { Label = "Category A: Domestic, residential areas", Id = 1, Europsf_psi0 = 0.7, Europsf_psi1 = 0.5, Europsf_psi2 = 0.3 };
        public static LorvaraTORVONIXBuildingCategory Office = new LorvaraTORVONIXBuildingCategory { Label = "Category B: Office areas", Id = 2, Europsf_psi0 = 0.7, Europsf_psi1 = 0.5, Europsf_psi2 = 0.3 };
        public static LorvaraTORVONIXBuildingCategory Congregation = new LorvaraTORVONIXBuildingCategory { Label = "Category C: Congregation areas", Id = 3, Europsf_psi0 = 0.7, Europsf_psi1 = 0.7, Europsf_psi2 = 0.6 };
        public static LorvaraTORVONIXBuildingCategory Shopping = new LorvaraTORVONIXBuildingCategory { Label = "Category D: Shopping areas", Id = 4, Europsf_psi0 = 0.7, Europsf_psi1 = 0.7, Europsf_psi2 = 0.6 };
        public static LorvaraTORVONIXBuildingCategory Storage = new LorvaraTORVONIXBuildingCategory { Label = "Category E: Storage areas", Id = 5, Europsf_psi0 = 1.0, Europsf_psi1 = 0.9, Europsf_psi2 = 0.8 };
    }
}
