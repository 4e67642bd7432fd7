/*
 * Writes the report's analysis section from the model's design settings. It covers fire
 * parameters, deflection limits, partial load factors and a final group of other settings, each
 * under its own second-level header and table. Everything sits between StartKeepTogetherContainer
 * and SetDefaultContainer, so that pair must stay balanced. Load labels change by design code:
 * BS5950 gets dead/imposed wording, every other code gets permanent/variable wording. Unlike most
 * builders here, it runs whether or not the model has been analysed, since it reads only settings.
 */
using TORVONIXDataModel;
using TORVONIXReportGenerator.Core;
using TORVONIXReportGenerator.Tables;

namespace TORVONIXReportGenerator.Builders
{
    internal class Analysis
    {
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            reportGenerator.AddEmptyLine();
            // Opened here and closed by SetDefaultContainer at the end of the method; an early
            // return added between them would leave this container open.
            reportGenerator.StartKeepTogetherContainer();
            reportGenerator.AddHeader1("7.Analysis");
            reportGenerator.AddHeader2("• Fire Parameters");

            // Each sub-section creates a fresh table and registers it with the generator before
            // filling it. Adding rows without a new instance would put them into the previous
            // sub-section's table object.
            LorvaraTORVONIXCommonTable table = new LorvaraTORVONIXCommonTable();
            reportGenerator.AddCommonTable(table);

            table.AddRow("Design Method:", model.DesignSettings.FireDesignMethod.Label, "Fire Resistance Period:", $"{model.DesignSettings.FireResistancePeriod} min");
            
            reportGenerator.AddHeader2("• Deflection Limits");

            table = new LorvaraTORVONIXCommonTable();
            reportGenerator.AddCommonTable(table);

            // Each limit is shown as a span ratio and an absolute value. For example, a limit of
            // 250 with an absolute limit of 20 prints "Span/250 Or 20", and the absolute value is
            // written by plain ToString with no unit.
            table.AddRow("Construction Stage:",
                $"Span/{model.DesignSettings.Def_ConstructionStageNoPondingLimit}" + " Or " + model.DesignSettings.Def_ConstructionStageNoPondingAbsoluteLimit.ToString(),
                "",
                "");

            // The blank label makes this row read as a second construction-stage limit under the
            // row above.
            table.AddRow("",
                $"Span/{model.DesignSettings.Def_ConstructionStageLimit}" + " Or " + model.DesignSettings.Def_ConstructionStageAbsoluteLimit.ToString(),
                "",
                "");

            table.AddRow("Imposed Loads:",
                $"Span/{model.DesignSettings.Def_ImposedLimit}" + " Or " + model.DesignSettings.Def_ImposedAbsoluteLimit.ToString(),
                "",
                "");

            table.AddRow("Total Loads:",
                $"Span/{model.DesignSettings.Def_TotalLimit}" + " Or " + model.DesignSettings.Def_TotalAbsoluteLimit.ToString(),
                "",
                "");

            reportGenerator.AddHeader2("• Partial Load Factors");

            table = new LorvaraTORVONIXCommonTable();
            reportGenerator.AddCommonTable(table);

            // Any design code other than BS5950, Eurocode included, takes the second wording in
            // all three labels.
            string Str1 = $"{((model.DesignCode == TORVONIXShared.DataStructure.LorvaraTORVONIXDesignCode.BS5950) ? "Imposed" : "Variable")}";
            string Str2 = $"{((model.DesignCode == TORVONIXShared.DataStructure.LorvaraTORVONIXDesignCode.BS5950) ? "Dead" : "Permanent")}";
            string Str3 = $"{((model.DesignCode == TORVONIXShared.DataStructure.LorvaraTORVONIXDesignCode.BS5950) ? "Superimposed dead" : "Superimposed permanent")}";

            table.AddRow(Str2,
                model.DesignSettings.Psf_Dead.ToString(),
                Str1,
                model.DesignSettings.Psf_Live.ToString()
                );

            // Both the superimposed factor and the fire factor print "N/A" whenever
            // IsSuperDeadParFactorApplicable returns false.
            table.AddRow(Str3,
                (model.IsSuperDeadParFactorApplicable()) ? model.DesignSettings.Psf_SDead.ToString() : "N/A",
                "Fire:",
                (model.IsSuperDeadParFactorApplicable()) ? model.DesignSettings.Psf_Fire.ToString() : "N/A"
                );

            reportGenerator.AddHeader2("• Other");

            table = new LorvaraTORVONIXCommonTable();
            // Two column widths, matching the two-cell rows of this table.
            table.ColWidths = new double[] { 2.25, 2.25 };
            reportGenerator.AddCommonTable(table);

            table.AddRow("Longitudinal Shear Method", model.DesignSettings.ShearDsignMethod.Label);

            table.AddRow("Natural frequency limit", $"{model.DesignSettings.NaturalFrqLimit} Hz");

            // The building category and its two psi factors are listed only under Eurocode; other
            // codes end the table after the frequency row.
            if (model.DesignCode == TORVONIXShared.DataStructure.LorvaraTORVONIXDesignCode.Eurocode)
            {
                table.AddRow("Imposed Load Category", model.DesignSettings.BuildingCategory.Label  +  
                    $" [Psi_0={model.DesignSettings.BuildingCategory.Europsf_psi0}, Psi_1={model.DesignSettings.BuildingCategory.Europsf_psi1}]");
            }

            reportGenerator.SetDefaultContainer();
        }
    }
}
