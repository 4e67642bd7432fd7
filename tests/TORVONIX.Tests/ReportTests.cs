/*
 * Builds a report from three calculations and inspects the report definition the generator writes
 * to a stream, together with the data sources it returns. The calculations are an analysed and an
 * unanalysed BS 5950 one plus an analysed Eurocode one with a point load. The reporting options
 * live in a static that each test sets before generating, since they decide what the definition
 * embeds.
 */
using System.Data;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Reporting.WinForms;
using TORVONIXDataModel;
using TORVONIXReportGenerator;
using TORVONIXShared.DataStructure;
using ZenleRio.UIControllers;
using Xunit;

namespace TORVONIX.Tests
{
    public class ReportTests
    {
        /// <summary>
        /// Namespace of the report definition elements, used to find sections, data sets and images
        /// in the generated XML.
        /// </summary>
        private static readonly XNamespace Rdl = "http://schemas.microsoft.com/sqlserver/reporting/2010/01/reportdefinition";

        /// <summary> An analysed BS 5950 calculation, an unanalysed one, and an analysed Eurocode one. </summary>
        private static LorvaraTORVONIXReportGenerator Generator(LocalReport localReport)
        {
            LorvaraTORVONIXProjectController bs = new LorvaraTORVONIXProjectController(null, null);
            bs.CreateNewProject();
            bs.DesignCode = LorvaraTORVONIXDesignCode.BS5950;
            bs.ReinforcementType = LorvaraTORVONIXReinforcementType.Mesh;
            // The second BS calculation is added after analysis, so it stays unanalysed.
            bs.AnalyseActiveModel();
            bs.AddNewModel("Calculation 2");
            LorvaraTORVONIXProjectController ec = new LorvaraTORVONIXProjectController(null, null);
            ec.CreateNewProject();
            ec.DesignCode = LorvaraTORVONIXDesignCode.Eurocode;
            ec.ReinforcementType = LorvaraTORVONIXReinforcementType.Mesh;
            ec.ApplyAddLoading = true;
            ec.PointLoadCount = 1;
            LorvaraTORVONIXPointLoad point = ec.ActiveModel.AdditionalPointLoads[0];
            // A point load with a live component of 10 and a 100 by 100 footprint at 1500 gives
            // the Eurocode calculation the punching shear result the report prints.
            point.LiveComponenet = 10;
            point.Width = point.Length = 100;
            point.Location = 1500;
            ec.AnalyseActiveModel();
            // Project is the BS project even though one reported calculation comes from the
            // Eurocode controller.
            return new LorvaraTORVONIXReportGenerator(localReport)
            {
                Project = bs.Project,
                FileName = "Test.cmfx",
                ReportedModels = new[] { bs.Models[0], bs.Models[1], ec.Models[0] }
            };
        }

        /// <summary> The report with the options' defaults, as the Full Report tab builds it. </summary>
        [Fact]
        public void ReportHasOneSectionPerAnalysedCalculationWithTablesBoundToTheirData()
        {
            LorvaraReportHelper.Options = new LorvaraTORVONIXReportingOptions();
            LocalReport localReport = new LocalReport();
            LorvaraTORVONIXReportGenerator gen = Generator(localReport);
            MemoryStream stream;
            ReportDataSource[] sources;
            gen.GenerateReport(out stream, out sources);

            XDocument doc = XDocument.Load(stream);
            // One section for each of the two analysed calculations.
            Assert.Equal(2, doc.Descendants(Rdl + "ReportSection").Count());
            string[] dataSets = doc.Descendants(Rdl + "DataSet").Select(d => (string)d.Attribute("Name")).ToArray();
            // The data sets in the definition match the returned sources name for name and in
            // order, and every DataSetName refers to one of them.
            Assert.Equal(dataSets, sources.Select(s => s.Name).ToArray());
            Assert.All(doc.Descendants(Rdl + "DataSetName"), n => Assert.Contains(n.Value, dataSets));
            // the calculation details table of each section states its design standard
            string[] cells = sources.SelectMany(s => ((DataTable)s.Value).Rows.Cast<DataRow>())
                .SelectMany(r => r.ItemArray).OfType<string>().ToArray();
            Assert.Contains(LorvaraTORVONIXDesignCode.BS5950.Label, cells);
            Assert.Contains(LorvaraTORVONIXDesignCode.Eurocode.Label, cells);
            Assert.Contains("2.40 kN/m²", cells);   // wet concrete weight, two decimals
            // the punching resistance printed is that of the control perimeter, which governs
            int punching = System.Array.IndexOf(cells, "Punching shear resistance ");
            Assert.Equal(LorvaraReportHelper.FM(gen.ReportedModels[2].GetAnalysisOutput().punch_nu_Rdc) + " N/mm²", cells[punching + 1]);
        }

        [Fact]
        public void ImagesAreEmbeddedAsTheOptionsSay()
        {
            LorvaraTORVONIXReportGenerator gen = Generator(new LocalReport());
            MemoryStream stream;
            ReportDataSource[] sources;

            LorvaraReportHelper.Options = new LorvaraTORVONIXReportingOptions();
            gen.GenerateReport(out stream, out sources);
            XDocument doc = XDocument.Load(stream);
            string[] embedded = doc.Descendants(Rdl + "EmbeddedImage").Select(i => (string)i.Attribute("Name")).ToArray();
            // Image names end with the calculation's GUID passed through CLSCompliant.
            string guid = LorvaraReportHelper.CLSCompliant(gen.ReportedModels[0].GUID.ToString());
            Assert.Contains("GAImg" + guid, embedded);
            Assert.Contains("MomentDiaImg" + guid, embedded);
            // Every Image element names an embedded image, and one shows the first calculation's
            // general arrangement picture.
            Assert.All(doc.Descendants(Rdl + "Image"), i => Assert.Contains(i.Element(Rdl + "Value").Value, embedded));
            Assert.Contains(doc.Descendants(Rdl + "Image"), i => i.Element(Rdl + "Value").Value == "GAImg" + guid);

            // without full output only the two logos are embedded
            LorvaraReportHelper.Options = new LorvaraTORVONIXReportingOptions { PrintingFullOutput = false };
            gen.GenerateReport(out stream, out sources);
            doc = XDocument.Load(stream);
            // Only the two logos are embedded, in this order.
            Assert.Equal(new[] { LorvaraReportHelper.TORVONIX_Logo3, LorvaraReportHelper.LORVARA_ReportLogo },
                doc.Descendants(Rdl + "EmbeddedImage").Select(i => (string)i.Attribute("Name")));
        }
    }
}
