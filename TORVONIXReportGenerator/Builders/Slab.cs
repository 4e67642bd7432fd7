/*
 * Writes the slab section of an analysed model in one table: concrete, reinforcement, bar, stud
 * and screed data, followed by the slab drawing when the options allow it. All of it sits inside a
 * keep-together container that is closed at the end. Reinforcement rows depend on the
 * reinforcement type: mesh shows mesh data, anything else shows fibre dosages worded by design
 * code and by whether an associated synthetic fibre is set. Values come from model inputs, though
 * the section is still skipped for unanalysed models.
 */
using TORVONIXDataModel;
using TORVONIXReportGenerator.Core;
using TORVONIXReportGenerator.Tables;
using TORVONIXShared.DataStructure;

namespace TORVONIXReportGenerator.Builders
{
    internal class Slab
    {
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, TORVONIXDataModel.LorvaraTORVONIXModelData model)
        {
            if (!model.IsAnalysed()) return;
            reportGenerator.AddEmptyLine();
            reportGenerator.StartKeepTogetherContainer();
            reportGenerator.AddHeader1("6.Slab");
            reportGenerator.AddHeader2("• Slab Details");


            LorvaraTORVONIXCommonTable table = new LorvaraTORVONIXCommonTable();
            table.AddRow("Concrete Grade", model.SlabData.ConcreteGrade.Label, "Slab Depth", $"{model.SlabData.Depth} mm");
            table.AddRow("Concrete Type", model.SlabData.ConcreteType.Label, "Modular Ratio", $"{model.SlabData.ModularRatio}");
            table.AddRow("Wet Density", $"{model.SlabData.WetDensity} kg/m³", "Dry Density", $"{model.SlabData.DryDensity} kg/m³");
            // Any reinforcement type other than Mesh takes the fibre path.
            if (model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Mesh)
            {
                table.AddRow("Mesh Type", model.ReinforcementData.MeshType.Label, "Mesh Cover", $"{model.ReinforcementData.MeshCover}");
                table.AddRow("Mesh Layer", model.ReinforcementData.MeshLayer.Label, "Mesh Yield Stress", $"{model.ReinforcementData.MeshYield} N/mm²");
            }
            else
            {

                if (model.IsEurocode())
                {
                    // Check if additional synthetic fibre
                    if (!string.IsNullOrWhiteSpace(model.ReinforcementData.FibreType.AssociatedSynFibreName) &&
                        !string.IsNullOrWhiteSpace(model.ReinforcementData.FibreType.AssociatedSynFibreDosage)
                        )
                    {
                        // Both the name and the dosage must be non-blank. The synthetic fibre then
                        // takes the left pair and the main fibre moves to the right pair.
                        table.AddRow(model.ReinforcementData.FibreType.AssociatedSynFibreName + " Dosage",
                            model.ReinforcementData.FibreType.AssociatedSynFibreDosage + " kg/m³", 
                            model.ReinforcementData.FibreType.FibreTypeName + " Dosage", $"{model.ReinforcementData.FibreDosage} kg/m³");
                    }
                    else
                    {
                        // Without an associated synthetic fibre, a two-cell row holds only the
                        // main fibre dosage.
                        table.AddRow(model.ReinforcementData.FibreType.FibreTypeName + " Dosage", $"{model.ReinforcementData.FibreDosage} kg/m³");
                    }
                }
                else
                {
                    // Outside Eurocode, both fibre labels and the left dosage are fixed text; only
                    // the right dosage comes from the model.
                    table.AddRow("Fibremesh 150 Dosage", $"{0.9} kg/m³", 
                        "Sika Novocon FE-1050 Dosage", $"{model.ReinforcementData.FibreDosage} kg/m³");
                }
            }
            
            // When a bar diameter is set, a second row puts the axis distance in the right-hand
            // pair.
            if (model.BarData.Diameter == LorvaraTORVONIXBarDiameter.None)
            {
                table.AddRow("Bar Reinforcement", "None","","");
            }
            else
            {
                table.AddRow("Bar Diameter", $"{model.BarData.Diameter} mm", "Bar Yield Stress", $"{model.BarData.Yield} N/mm²");
                table.AddRow("", "", "Axis Distance", $"{model.BarData.AxisDistance} mm");
            }
            
            // When end anchorage is not accounted for, the stud count and diameter show N/A
            // instead of model values.
            if (!model.StutData.StudAccount)
            {
                table.AddRow("Account for End Anchorage", "No", "Number of Studs per Rib", $"N/A");
                table.AddRow("Stud Diameter", $"N/A","","");
            }
            else
            {
                table.AddRow("Account for End Anchorage", "Yes", "Number of Studs per Rib", $"{model.StutData.Num}");
                table.AddRow("Stud Diameter", $"{model.StutData.Diameter} mm");
            }

            table.AddRow("Screed Depth", $"{model.UDLLoadingData.ScreedDepth} mm", "Screed Density", $"{model.UDLLoadingData.ScreedDensity} kg/m³");


            reportGenerator.AddCommonTable(table);

            if (LorvaraReportHelper.Options.PrintingFullOutput && LorvaraReportHelper.Options.PrintingSlabDrawing)
            {
                reportGenerator.AddHeader2("• Slab Drawing");
                reportGenerator.AddImage(LorvaraReportHelper.CLSCompliant("SlabImg" + model.GUID));
            }

            // Closes the container opened at the start of the section.
            reportGenerator.SetDefaultContainer();
        }
    }
}
