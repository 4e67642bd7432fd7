/*
 * Writes the loading details section for an analysed model. Load values come from the model's
 * analysis output and are shown with a kN/m² suffix through Frm. Three sub-sections follow, for
 * parallel, perpendicular and point loads. Each prints a table of the model's additional loads
 * only when additional loading is switched on and that list has entries; otherwise it prints "Not
 * applied". Column headings switch between BS5950 wording and the wording used by other codes.
 */
using TORVONIXAnalysisOutput;
using TORVONIXDataModel;
using TORVONIXReportGenerator.Core;
using TORVONIXReportGenerator.Tables;
using TORVONIXShared.DataStructure;

namespace TORVONIXReportGenerator.Builders
{
    internal class LoadingDetails
    {
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, TORVONIXDataModel.LorvaraTORVONIXModelData model)
        {
            // For an unanalysed model the whole section, heading included, is left out.
            if (!model.IsAnalysed()) return;
            LorvaraCMFGDAOutput dg = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader1("4.Loading Details");

            LorvaraTORVONIXCommonTable table = new LorvaraTORVONIXCommonTable();

            table.AddRow("Concrete weight (wet)", Frm(dg.WetConcreteWeight),
                "Concrete weight (dry)", Frm(dg.DryConcreteWeight));

            table.AddRow("Decking self weight", Frm(dg.DeckSelfWeight),
                "Imposed (occupancy)", Frm(dg.Imposed));

            table.AddRow("Reinforcement self weight", Frm(dg.ReinfSelfWeight),
                "Ceilings / services", Frm(dg.CeilingAndServices));

            table.AddRow("Construction load", Frm(dg.lLoad_ilc),
                "Finishes", Frm(dg.Finishes));

            // Outside Eurocode the patch pair stays blank, so Partitions keeps its place in the
            // right-hand columns.
            string patchLabel = "";
            string patch = "";
            if (model.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
            {
                patchLabel = "Construction load patch";
                patch = Frm(dg.lLoad_ilc);
            }

            table.AddRow(patchLabel, patch, "Partitions", Frm(dg.Partitions));

            // Screed weight sits alone in the right-hand pair, with a blank left pair.
            table.AddRow("", "", "Screed self weight", Frm(dg.Screeds));

            reportGenerator.AddCommonTable(table);
            // Both distributed-load tables use these kN/m headings. The point-load branch
            // reassigns them to kN.
            string LiveStr = $"{((model.DesignCode == LorvaraTORVONIXDesignCode.BS5950) ? "Live" : "Variable")}  (kN/m)";
            string SDeadStr = $"{((model.DesignCode == LorvaraTORVONIXDesignCode.BS5950) ? "Super-dead" : "Permanent")}  (kN/m)";

            //Distributed Loading
            reportGenerator.AddHeader2("• Parallel Loading");

            if (model.ApplyAddLoading && model.AdditionalParallelLoads.Count > 0)
            {
                LorvaraTORVONIXCommonTable tbl1 = new LorvaraTORVONIXCommonTable();
                // Seven equal column widths, one for each cell of the heading row below.
                tbl1.ColWidths = new double[] { 0.75, 0.75, 0.75, 0.75, 0.75, 0.75, 0.75 };
                reportGenerator.AddCommonTable(tbl1);

                tbl1.AddRow("Name", SDeadStr, LiveStr, "Width   (mm)", "Finishes Thk. (mm)", 
                    "Start Distance (mm)", "End Distance (mm)");

                foreach (LorvaraTORVONIXParallelLoad load in model.AdditionalParallelLoads)
                {
                    // Unlike the summary table above, these values are written with plain ToString
                    // rather than through FM.
                    tbl1.AddRow(load.Name, load.SuperDeadComponent.ToString(), load.LiveComponenet.ToString(),
                        load.Width.ToString(), load.Thickness.ToString(),
                        load.StartDistance.ToString(), load.EndDistance.ToString());
                }
            }
            else
            {
                reportGenerator.AddText("Not applied");
            }

            //Distributed Loading
            reportGenerator.AddHeader2("• Perpendicular Loading");

            // The perpendicular table has a single location column instead of start and end
            // distances.
            if (model.ApplyAddLoading && model.AdditionalPerpendicularLoads.Count > 0)
            {
                LorvaraTORVONIXCommonTable tbl2 = new LorvaraTORVONIXCommonTable();
                tbl2.ColWidths = new double[] { 0.75, 0.75, 0.75, 0.75, 0.75, 0.75 };
                reportGenerator.AddCommonTable(tbl2);

                tbl2.AddRow("Name", SDeadStr, LiveStr, "Width   (mm)", "Finishes Thk. (mm)", "Location (mm)", "");

                foreach (LorvaraTORVONIXPerpendicularLoad load in model.AdditionalPerpendicularLoads)
                {
                    tbl2.AddRow(load.Name,
                        load.SuperDeadComponent.ToString(), load.LiveComponenet.ToString(),
                        load.Width.ToString(), load.Thickness.ToString(), 
                        load.Location.ToString(), "");
                }
            }
            else
            {
                reportGenerator.AddText("Not applied");
            }

            reportGenerator.AddHeader2("• Point Loading");

            if (model.ApplyAddLoading && model.AdditionalPointLoads.Count > 0)
            {
                // Reassigning the headings here, after both distributed-load tables are built,
                // switches only the point-load heading to kN.
                LiveStr = $"{((model.DesignCode == LorvaraTORVONIXDesignCode.BS5950) ? "Live" : "Variable")}  (kN)";
                SDeadStr = $"{((model.DesignCode == LorvaraTORVONIXDesignCode.BS5950) ? "Super-dead" : "Permanent")}  (kN)";

                LorvaraTORVONIXCommonTable tbl3 = new LorvaraTORVONIXCommonTable();
                tbl3.ColWidths = new double[] { 0.75, 0.75, 0.75, 0.75, 0.75, 0.75, 0.75 };
                reportGenerator.AddCommonTable(tbl3);

                tbl3.AddRow("Name", SDeadStr, LiveStr, "Width   (mm)", "Length (mm)", 
                    "Finishes Thk. (mm)", "Location (mm)");

                foreach (LorvaraTORVONIXPointLoad load in model.AdditionalPointLoads)
                {
                    tbl3.AddRow(load.Name, load.SuperDeadComponent.ToString(), load.LiveComponenet.ToString(),
                        load.Width.ToString(), load.Length.ToString(), load.Thickness.ToString(),
                        load.Location.ToString());
                }
            }
            else
            {
                reportGenerator.AddText("Not applied");
            }

            // The loading diagram needs all four conditions: the additional-loading flag,
            // HasAppliedAddLoads, full output, and the diagram option.
            if (model.ApplyAddLoading && model.HasAppliedAddLoads())
            {
                if (LorvaraReportHelper.Options.PrintingFullOutput && LorvaraReportHelper.Options.PrintingAddLoadDia)
                {
                    reportGenerator.AddHeader2("• Loading Diagram");
                    reportGenerator.AddImage(LorvaraReportHelper.CLSCompliant("LoadingImg" + model.GUID));
                }
            }
        }

        /// <summary>
        /// Appends the kN/m² unit to the FM result; every load in the summary table goes through
        /// this.
        /// </summary>
        private static string Frm(double value)
        {
            return $"{LorvaraReportHelper.FM(value)} kN/m²";
        }
    }


}
