// Stand-in for the lorvara_EC_CommonLib library
// (lorvara_EC_CommonLib.lorvaraEurocodeLibrary.EC_slab_member_check.EC_slab_PIM.pim_results_type),
// which cannot be had: the results record of the Eurocode slab member check, one value per element.
using System.Collections;

namespace lorvara_EC_CommonLib.lorvaraEurocodeLibrary.EC_slab_member_check
{
    public class EC_slab_PIM
    {
        public class pim_results_type
        {
            /// <summary>Element centroid positions from the left support (m).</summary>
            public ArrayList element_centroid_from_origin = new ArrayList();
            /// <summary>Design moment per element (kNm/m).</summary>
            public ArrayList M_des = new ArrayList();
            /// <summary>Design shear per element (kN/m).</summary>
            public ArrayList V_des = new ArrayList();
            /// <summary>Plastic moment resistance per element (kNm/m).</summary>
            public ArrayList M_plRd = new ArrayList();
        }
    }
}
