using System;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Reporting.WinForms;
using TORVONIXDataModel;
using TORVONIXReportGenerator;
using ZenleRio.UIControllers;

namespace TORVONIXReport
{
    /// <summary>
    /// Shows the report of the project file named by the first command-line argument, with every
    /// calculation analysed and every report option on. With no argument the viewer stays empty.
    /// </summary>
    public class frmMain : Form
    {
        private readonly ReportViewer reportViewer;

        public frmMain()
        {
            Text = "Report";
            Width = 1000;
            Height = 700;
            reportViewer = new ReportViewer { Dock = DockStyle.Fill };
            Controls.Add(reportViewer);
            Load += frmMain_Load;
        }

        private void frmMain_Load(object sender, EventArgs e)
        {
            string[] args = Environment.GetCommandLineArgs();
            if (args.Length < 2) return;
            string fileName = args[1];

            LorvaraTORVONIXProjectController controller = new LorvaraTORVONIXProjectController(null, null);
            controller.OpenProject(fileName, false);
            // Each valid calculation is analysed in turn as the active one, as the main window does;
            // AnalyseAllModels would also skip calculations whose input pages were not all visited.
            foreach (LorvaraTORVONIXModelData model in controller.Models.ToList())
            {
                controller.ActiveModel = model;
                bool isValid, isFinished, hasWarnings;
                controller.CanAnalyseActiveModel(out isValid, out isFinished, out hasWarnings);
                if (isValid)
                    controller.AnalyseActiveModel();
            }

            LorvaraReportHelper.Options = new LorvaraTORVONIXReportingOptions
            {
                Precision = 2,
                PrintingFullOutput = true,
                PrintingConsStage = true,
                PrintingNormalStage = true,
                PrintingGraphs = true,
                PrintingTabular = true,
                PrintingAddLoadDia = true,
                PrintingSlabDrawing = true,
                PrintingGADrawing = true,
                PrintingProfileDetails = true
            };

            LorvaraTORVONIXReportGenerator gen = new LorvaraTORVONIXReportGenerator(reportViewer.LocalReport);
            gen.Project = controller.Project;
            gen.FileName = fileName;
            gen.ReportedModels = controller.Models.Where(m => m.IsAnalysed()).ToArray();
            gen.Run();

            reportViewer.SetDisplayMode(DisplayMode.PrintLayout);
            reportViewer.ZoomMode = ZoomMode.FullPage;
            reportViewer.RefreshReport();
        }
    }
}
