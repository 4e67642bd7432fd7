/*
 * Writes the profile section of an analysed model: deck details, then deck-profile and composite
 * section properties, then the cross-section image when the options allow it. Values come from the
 * analysis output. Inertias are divided by 10000 so that a mm⁴/m value prints as cm⁴/m. Everything
 * after the early return sits in a keep-together container that SetDefaultContainer closes.
 */
using TORVONIXAnalysisOutput;
using TORVONIXDataModel;
using TORVONIXReportGenerator.Core;
using TORVONIXReportGenerator.Tables;
using TORVONIXShared.DataStructure;

namespace TORVONIXReportGenerator.Builders
{
    internal class Profile
    {
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, TORVONIXDataModel.LorvaraTORVONIXModelData model)
        {
            // The return comes before the container is opened, so no container is left open for
            // unanalysed models.
            if (!model.IsAnalysed()) return;

            LorvaraCMFGDAOutput dg = LorvaraReportHelper.GetAnalysisOutput(model);

            reportGenerator.AddEmptyLine();
            reportGenerator.StartKeepTogetherContainer();

            reportGenerator.AddHeader1("5.Profile");
            reportGenerator.AddHeader2("• Profile Details");


            LorvaraTORVONIXCommonTable table = new LorvaraTORVONIXCommonTable();

            table.AddRow("Profile Type", model.ProfileData.Name, 
                "Nominal Sheet Thickness", $"{LorvaraReportHelper.FM(dg.NominalSheetThk)} mm");
            table.AddRow("Profile Yield", $"{dg.DeckYield} N/mm²", 
                "Effective Sheet Thickness", $"{LorvaraReportHelper.FM(dg.DesignSheetThk)} mm");
            table.AddRow("Permanent Shuttering?", model.ProfileData.PermanentShuttering.Label, "", "");

            reportGenerator.AddCommonTable(table);

            reportGenerator.AddHeader2("• Section Properties");

            reportGenerator.AddText("*** Note - 1: All values of inertia are expressed in steel units");
            reportGenerator.AddText("*** Note - 2: Average inertia is used for deflection calculations for the composite stage");
            reportGenerator.AddText("*** Note - 3: Cracked dynamic inertia is used for natural frequency calculation");

            // The caption is positioned from the left edge of the details table, so it must be
            // read before table is replaced on the next line.
            reportGenerator.AddTableText("DECK PROFILE", table.ReportItem.Left);
            table = new LorvaraTORVONIXCommonTable();
            // For example, a deck_Ix of 1,500,000 becomes 150 before FM and is shown as cm4/m.
            table.AddRow("Sagging Inertia, Iy", $"{LorvaraReportHelper.FM(dg.deck_Ix / 10000.0)} cm4/m", 
                "Cross section area", $"{LorvaraReportHelper.FM(dg.deck_ap)} mm²/m");
            // Only Eurocode lists the effective cross section; other codes get a two-cell row with
            // hogging inertia only.
            if (model.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
            {
                table.AddRow("Hogging Inertia, Iy", $"{LorvaraReportHelper.FM(dg.deck_Ixh / 10000.0)} cm4/m",
                "Effective cross section", $"{LorvaraReportHelper.FM(dg.deck_ape)} mm²/m");
            }
            else
            {
                table.AddRow("Hogging Inertia, Iy", $"{LorvaraReportHelper.FM(dg.deck_Ixh / 10000.0)} cm4/m");
            }

            reportGenerator.AddCommonTable(table);

            // The caption again takes its left edge from the current table, here the deck-profile
            // table, before it is replaced.
            reportGenerator.AddTableText("COMPOSITE", table.ReportItem.Left);
            table = new LorvaraTORVONIXCommonTable();
            table.AddRow("Inertia, Iy - Uncracked", $"{LorvaraReportHelper.FM(dg.slab_Ixu / 10000.0)} cm4/m", 
                "Inertia, Iy - Cracked", $"{LorvaraReportHelper.FM(dg.slab_Ixc / 10000.0)} cm4/m");

            table.AddRow("Average inertia", $"{LorvaraReportHelper.FM(dg.AverageInertia / 10000.0)} cm4/m", 
                "Cracked inertia (dynamic)", $"{LorvaraReportHelper.FM(dg.deck_Ix_dyn / 10000.0)}  cm4/m");


            // The mk method shows Mr through FM and Kr fixed to six decimals, e.g. 0.0001234
            // prints "0.000123". Any other method labels the same ShearBondCoeff as Tau.
            if (model.DesignSettings.ShearDsignMethod == LorvaraTORVONIXShearDesignMethod.mk)
            {
                table.AddRow("Shear bond coefficient, Mr", $"{LorvaraReportHelper.FM(dg.ShearBondCoeff)}", 
                    "Shear bond coefficient, Kr", $"{dg.DeckKr:0.000000}");
            }
            else
            {
                table.AddRow("Shear bond coefficient, Tau", $"{LorvaraReportHelper.FM(dg.ShearBondCoeff)}", "", "");
            }
            

            table.AddRow("Concrete volume", $"{LorvaraReportHelper.FM(dg.ConcreteVolume)}  m³/m/m");

            reportGenerator.AddCommonTable(table);

            if (LorvaraReportHelper.Options.PrintingFullOutput && LorvaraReportHelper.Options.PrintingProfileDetails)
            {
                reportGenerator.AddHeader2("• Cross Section Details");
                reportGenerator.AddImage(LorvaraReportHelper.CLSCompliant("ProfileImg" + model.GUID));
            }

            // Closes the container opened above; it must stay the last step.
            reportGenerator.SetDefaultContainer();
        }
    }
}
