/*
 * Holds a design stage's unity factor outputs and summarizes them as the largest applicable factor
 * and an overall pass flag; factors not applicable are skipped by both.
 */
using TORVONIXShared;
using System.Collections.Generic;
using System.Linq;

namespace TORVONIXAnalysisOutput
{
    public class LorvaraTORVONIXDesignStageOutput
    {
        public LorvaraTORVONIXDesignStageOutput()
        {
            UnityFactors = new List<LorvaraTORVONIXUnityFactorOutput>();
        }

        /// <summary>
        /// Gets or Sets the list of Unity Factors
        /// </summary>
        public List<LorvaraTORVONIXUnityFactorOutput> UnityFactors { get; set; }

        /// <summary>
        /// Finds the applicable Unity Factor with the Largest value.
        /// </summary>
        public LorvaraTORVONIXUnityFactorOutput MaxUnityFactor
        {
            get
            {
                // With no applicable factors, including an empty list, a placeholder carrying
                // double.MinValue is returned instead of null.
                if (UnityFactors.All(UF => !UF.IsApplicable))
                    return new LorvaraTORVONIXUnityFactorOutput("UnDefined", double.MinValue, LorvaraTORVONIXUnityFactorType.UnDefined,false);
                else
                {
                    // Seeds the maximum with the first applicable entry.
                    LorvaraTORVONIXUnityFactorOutput maxUF = UnityFactors.First(UF => UF.IsApplicable);

                    for (int i = 1; i < UnityFactors.Count; i++)
                    {
                        if (!UnityFactors[i].IsApplicable)
                            continue;

                        // The strict comparison keeps the earliest of equal maxima, e.g. values
                        // 0.8, 0.9, 0.9 return the second entry.
                        if (UnityFactors[i].Value > maxUF.Value)
                            maxUF = UnityFactors[i];
                    }
                    return maxUF;
                }
            }
        }

        /// <summary>
        /// Get true if all applicable UnityFactors passed
        /// </summary>
        public bool Passed
        {
            get
            {
                // This is true when the list is empty or no factor is applicable.
                return UnityFactors.All(UF => !UF.IsApplicable || UF.Passed);
            }
        }
    }
}
