/*
 * Holds reinforcement inputs: a type choosing mesh or fibre, fibre dosage and type, and mesh
 * cover, yield, type and layer. FibreType may be null, which IsFibreTypeSelected handles.
 */
using TORVONIXShared.DataStructure;

namespace TORVONIXDataModel
{
    public class LorvaraTORVONIXReinforcementData
    {
        public LorvaraTORVONIXReinforcementType ReinforcementType { get; set; }
        public LorvaraTORVONIXFibreDosage FibreDosage { get; set; }
        public LorvaraTORVONIXFibreType FibreType { get; set; }
        public double MeshCover { get; set; }
        public double MeshYield { get; set; }
        public LorvaraTORVONIXMeshType MeshType { get; set; }
        public LorvaraTORVONIXMeshLayer MeshLayer { get; set; }
        public bool SlabEnabled { get; set; }
    }
}
