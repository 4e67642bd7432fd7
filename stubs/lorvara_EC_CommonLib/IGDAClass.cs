// Stand-in for the lorvara_EC_CommonLib library (lorvara_EC_CommonLib.lorvaraEurocodeTypes.IGDAClass),
// which cannot be had: the interface the PRISAVIA engine class implements.
namespace lorvara_EC_CommonLib.lorvaraEurocodeTypes
{
    public interface IGDAClass
    {
        float cs_RaMaxEndReacplastic { get; set; }
        float cs_sigma_sag_sls { get; set; }
        float cs_sigma_hog_sls { get; set; }
    }
}
