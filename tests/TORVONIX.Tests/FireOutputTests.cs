using System;
using TORVONIXAnalysisOutput;
using TORVONIXShared.DataStructure;
using Xunit;
using ZenleRio;
using ZenleRio.UIControllers;

namespace TORVONIX.Tests
{
    /// <summary> The fire check of a default calculation, from the controller to the analysis output </summary>
    public class FireOutputTests
    {
        [Theory]
        [InlineData(0)]
        [InlineData(1)]
        public void FireUnityFactorReachesTheOutput(int code)
        {
            var designCode = code == 0 ? LorvaraTORVONIXDesignCode.BS5950 : LorvaraTORVONIXDesignCode.Eurocode;
            var model = LorvaraTORVONIXModelFactory.CreateModel("Calculation 1", LorvaraTORVONIXCurVersion.TORVONIX, LorvaraTORVONIXLocale.UK, designCode);
            model.ReinforcementData.ReinforcementType = LorvaraTORVONIXReinforcementType.Mesh; // the user's choice

            LorvaraCMFGDAOutput output = new LorvaraCMFGDAController().Analyse(model);

            var uf = Assert.Single(output.FireStage.UnityFactors);
            Assert.Equal(LorvaraTORVONIXUnityFactorType.Fire, uf.Type);
            Assert.True(output.fire_Mr > 0, string.Format("Ma={0} Mr={1} Ms={2} Mh={3} meth={4} cont={5} bar={6} mesh={7} prd={8} err={9} uf={10}", output.fire_Ma, output.fire_Mr, output.fire_Msag, output.fire_Mhog, model.DesignSettings.FireDesignMethod, model.SlabData.Continuity, model.BarData.Diameter, model.ReinforcementData.MeshType, model.DesignSettings.FireResistancePeriod, output.ErrorMessage, uf.Value));
            Assert.True(uf.Value > 0);
            Assert.Equal(output.fire_Ma / output.fire_Mr, uf.Value, 4);
        }
    }
}
