using System;
using System.Linq;
using TORVONIXAnalysisOutput;
using TORVONIXShared.DataStructure;
using Xunit;
using ZenleRio;
using ZenleRio.UIControllers;

namespace TORVONIX.Tests
{
    /// <summary> The normal stage and fire check of a default calculation, from the controller to the analysis output </summary>
    public class AnalysisOutputTests
    {
        [Theory]
        [InlineData(0)]
        [InlineData(1)]
        public void NormalStageAndFireReachTheOutput(int code)
        {
            var designCode = code == 0 ? LorvaraTORVONIXDesignCode.BS5950 : LorvaraTORVONIXDesignCode.Eurocode;
            var model = LorvaraTORVONIXModelFactory.CreateModel("Calculation 1", LorvaraTORVONIXCurVersion.TORVONIX, LorvaraTORVONIXLocale.UK, designCode);
            // the user's choices; the mesh + deck fire method needs the mesh continuous over a support
            model.ReinforcementData.ReinforcementType = LorvaraTORVONIXReinforcementType.Mesh;
            model.SlabData.Continuity = LorvaraTORVONIXSlabContinuity.ENDSPAN;

            LorvaraCMFGDAOutput output = new LorvaraCMFGDAController().Analyse(model);

            Func<LorvaraTORVONIXUnityFactorType, double> uf = t => output.NormalStage.UnityFactors.Single(u => u.Type == t).Value;
            Assert.True(output.ns_Map > 0 && output.ns_MrP > 0);
            Assert.True(output.ns_Vr > 0);
            Assert.True(output.ns_Map / output.ns_MrP <= uf(LorvaraTORVONIXUnityFactorType.SlabBending) + 1e-4);
            Assert.Equal(output.ns_Va / output.ns_Vr, uf(LorvaraTORVONIXUnityFactorType.SlabVerticalShear), 4);
            double imposed = output.ServiceabilityStage.UnityFactors.Single(u => u.Type == LorvaraTORVONIXUnityFactorType.ImposedDef).Value;
            Assert.Equal(output.ns_def / Math.Min(output.slab_Leff * 1000 / output.lLoad_idL, output.lLoad_idLA), imposed, 4);

            // the moment diagram peaks (sagging negative) at the design moment, the deflection at the total deflection
            Assert.Equal(51, output.BendingMomentDiagramData.Yi.Count);
            Assert.Equal(-output.ns_Map, output.BendingMomentDiagramData.MinY, 2);
            Assert.Equal(-(output.ns_def + output.ns_defA + output.ns_defpr), output.DeflectionDiagramData.MinY, 2);

            var fire = Assert.Single(output.FireStage.UnityFactors);
            Assert.Equal(LorvaraTORVONIXUnityFactorType.Fire, fire.Type);
            Assert.True(output.fire_Mr > 0 && fire.Value > 0);
            Assert.Equal(output.fire_Ma / output.fire_Mr, fire.Value, 4);
        }
    }
}
