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
            // the user's choices; the mesh + deck method needs the mesh continuous over a support
            model.ReinforcementData.ReinforcementType = LorvaraTORVONIXReinforcementType.Mesh;
            model.SlabData.Continuity = LorvaraTORVONIXSlabContinuity.ENDSPAN;

            LorvaraCMFGDAOutput output = new LorvaraCMFGDAController().Analyse(model);

            var uf = Assert.Single(output.FireStage.UnityFactors);
            Assert.Equal(LorvaraTORVONIXUnityFactorType.Fire, uf.Type);
            Assert.True(output.fire_Mr > 0);
            Assert.True(uf.Value > 0);
            Assert.Equal(output.fire_Ma / output.fire_Mr, uf.Value, 4);
        }
    }
}
