using System;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Reporting.WinForms;
using TORVONIXDataModel;
using TORVONIXReportGenerator;
using ZenleRio.UIControllers;
using ZenleRio.Validation;

namespace TORVONIXReport
{
    /// <summary>
    /// Shows the report of the project file named by the first command-line argument, with every
    /// valid calculation analysed. With no argument, or a file that can't be opened, the viewer
    /// stays empty.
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
            try
            {
                controller.OpenProject(fileName, false);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Open project", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }
            // Each calculation is analysed in turn as the active one, as the main window does, with
            // every input checked as if each page had been opened; one with errors is left out.
            string leftOut = "";
            foreach (LorvaraTORVONIXModelData model in controller.Models.ToList())
            {
                controller.ActiveModel = model;
                model.EnvironmentSettings.Slab_IsVisited = true;
                bool isValid, isFinished, hasWarnings;
                controller.CanAnalyseActiveModel(out isValid, out isFinished, out hasWarnings);
                if (isValid)
                    controller.AnalyseActiveModel();
                else
                    leftOut += model.Name + ": " + string.Join(" ", controller.ValidationResults[model].GetMsgs()
                        .Where(m => m.MsgType == LorvaraTORVONIXValidationMessageType.Error).Select(m => m.Msg)) + Environment.NewLine;
            }
            if (leftOut != "")
                MessageBox.Show("Not analysed and left out of the report:" + Environment.NewLine + leftOut, "Report", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);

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
