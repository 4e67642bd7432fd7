/*
 * Turns the results of several models into one report definition held in memory, then loads that
 * definition and its data into a WinForms LocalReport. GenerateReport starts a fresh Report,
 * clears the data sources, embeds each model's drawings and the logos, and then calls Build. Build
 * runs the section builders per model, and they call back into the Add helpers here. Those helpers
 * place items in whichever container is current and register each table's dataset and data source
 * under a single name. The definition is saved to a rewound MemoryStream, and ViewReport gives
 * that stream and the collected sources to the LocalReport.
 */
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.IO;
using System.Linq;
using TORVONIXAnalysisOutput;
using TORVONIXDataModel;
using TORVONIXDataResources;
using BrisaTro;
using Microsoft.Reporting.WinForms;
using TORVONIXReportGenerator.Builders;
using TORVONIXReportGenerator.Core;
using TORVONIXReportGenerator.Tables;
using TORVONIXShared;
using TORVONIXShared.DataStructure;
using TORVONIXReportGenerator.Builders.EC;
using TORVONIXReportGenerator.Builders.BS;
using Point = TORVONIXReportGenerator.Core.Point;

namespace TORVONIXReportGenerator
{
    /// <summary>
    /// Builds one report definition in memory, with one section per analysed model, and loads it
    /// into the given LocalReport. Every text and image helper places items by reading and
    /// advancing the static LorvaraReportHelper.TOP, so all builds share one vertical cursor.
    /// </summary>
    public class LorvaraTORVONIXReportGenerator
    {
        private readonly LocalReport m_LocalReport;
        /// <summary>
        /// This is the same collection object as the LocalReport's DataSources, so clearing or
        /// adding here changes the LocalReport directly.
        /// </summary>
        private readonly ReportDataSourceCollection DataSources;
        /// <summary>
        /// Replaced by a new Report at the start of every GenerateReport.
        /// </summary>
        private TORVONIXReportGenerator.Core.Report Report = new TORVONIXReportGenerator.Core.Report();
        /// <summary>
        /// Holds the images added through AddEmbeddedImage. Unlike Report, it is kept across
        /// GenerateReport calls and copied into each new Report.
        /// </summary>
        private EmbeddedImages m_EmbeddedImages;
        /// <summary>
        /// The target of every Add helper. It is either the current section's body or, between
        /// StartKeepTogetherContainer and SetDefaultContainer, a keep-together rectangle.
        /// </summary>
        private ReportItemsContainer m_CurrentItemsContainer;
        private Body CurrentBody;

        public LorvaraTORVONIXReportGenerator(LocalReport localReport)
        {
            if (localReport == null)
            {
                throw new ArgumentNullException("localReport");
            }
            m_LocalReport = localReport;
            DataSources = localReport.DataSources;
            m_EmbeddedImages = new EmbeddedImages();
        }

        public LorvaraTORVONIXProject Project { get; set; }
        public String FileName { get; set; }
        public LorvaraTORVONIXModelData[] ReportedModels { get; set; }                

        public virtual void Run()
        {
            MemoryStream stream;
            ReportDataSource[] dataSources;
            GenerateReport(out stream, out dataSources);
            ViewReport(stream, dataSources);
        }

        /// <summary>
        /// Any image with the same name is removed first, so a later call with a name replaces the
        /// earlier image.
        /// </summary>
        public void AddEmbeddedImage(System.Drawing.Image image, String imageName)
        {            
            m_EmbeddedImages.Remove(imageName);
            m_EmbeddedImages.Collection.Add(new TORVONIXReportGenerator.Core.EmbeddedImage(image, imageName));
        }

        /// <summary>
        /// The steps must stay in this order. Report is replaced first so nothing from an earlier
        /// run remains. Images are embedded before Build because AddImage only places names that
        /// are already embedded. The stream is rewound so a reader starts at the beginning.
        /// </summary>
        public void GenerateReport(out MemoryStream stream, out ReportDataSource[] reportDataSources)
        {
            Report = new TORVONIXReportGenerator.Core.Report();
            DataSources.Clear();
            CreateEmbeddedImages();
            foreach (TORVONIXReportGenerator.Core.EmbeddedImage image in m_EmbeddedImages.Collection)
            {
                Report.AddEmbeddedImage(image);
            }
            Build();
            stream = new MemoryStream();
            Report.Element.Save(stream);
            stream.Position = 0;
            // ToArray copies the sources into a separate array, so they survive ViewReport
            // clearing the shared collection.
            reportDataSources = DataSources.ToArray();
        }

        /// <summary>
        /// DataSources is this LocalReport's own collection, so clearing it and re-adding from the
        /// array puts back the same sources. The stream is rewound again in case it was read after
        /// GenerateReport.
        /// </summary>
        public void ViewReport(MemoryStream stream, ReportDataSource[] dataSources )
        {            
            stream.Position = 0L;
            m_LocalReport.DataSources.Clear();
            foreach (var item in dataSources)
            {
                m_LocalReport.DataSources.Add(item);
            }
            m_LocalReport.LoadReportDefinition(stream);
        }

        /// <summary>
        /// Each analysed model becomes its own report section, with a header naming the model and a
        /// footer naming the file. The builders below fill it in this fixed order. Models that are
        /// not analysed get no section at all.
        /// </summary>
        private void Build()
        {            
            for (int i = 0; i < ReportedModels.Length; i++)
            {
                LorvaraTORVONIXModelData selectedModel = ReportedModels[i];

                //checking before reporting the selected model
                if (!selectedModel.IsAnalysed())
                    continue;

                //setting position to top now is the start of the page
                LorvaraReportHelper.TOP = i == 0 ? 0.0 : 0.001;                

                // The cursor set just above is 0.0 only for index 0. If the first model is
                // skipped, the first section that is reported starts at 0.001. Each section gets a
                // new Body, and the Add helpers reach it through m_CurrentItemsContainer.
                CurrentBody = new Body();
                Core.ReportSection tbl = new Core.ReportSection(CurrentBody, CreatePageHeader(selectedModel.Name), CreatePageFooter(FileName), 0.5, 0.5);                
                Report.AddReportSection(tbl);

                m_CurrentItemsContainer = CurrentBody;               
                TORVONIXReportGenerator.Builders.Header.Build(this, selectedModel);
                TORVONIXReportGenerator.Builders.ModelDetails.Build(this, selectedModel, Project.Details, Project.Name);                
                TORVONIXReportGenerator.Builders.OverallSummary.Build(this, selectedModel);
                TORVONIXReportGenerator.Builders.GeneralArrangement.Build(this, selectedModel);
                TORVONIXReportGenerator.Builders.LoadingDetails.Build(this, selectedModel);                
                TORVONIXReportGenerator.Builders.Profile.Build(this, selectedModel);
                TORVONIXReportGenerator.Builders.Slab.Build(this, selectedModel);
                TORVONIXReportGenerator.Builders.Analysis.Build(this, selectedModel);                                
                // Eurocode models use the EC stage builders; every other design code uses the BS
                // ones.
                if (selectedModel.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
                {
                    LorvaraCMFECConstructionStage.Build(this, selectedModel);
                    LorvaraCMFECNormalStage.Build(this, selectedModel);
                }
                else
                {
                    LorvaraCMFBSConstructionStage.Build(this, selectedModel);
                    LorvaraCMFBSNormalStage.Build(this, selectedModel);
                }
                TORVONIXReportGenerator.Builders.GraphicalResults.Build(this, selectedModel);
                TORVONIXReportGenerator.Builders.TabularResults.Build(this, selectedModel);                
            }
        }

        /// <summary>
        /// An empty common table carries the page break. Because it goes through AddCommonTable, it
        /// still adds a dataset and a data source. With resetPageNumber, the page number in the
        /// header restarts, while the overall number in the footer keeps counting.
        /// </summary>
        internal void AddPageBreak(BreakLocation location, bool resetPageNumber)
        {
            LorvaraTORVONIXCommonTable tbl = new LorvaraTORVONIXCommonTable();
            AddCommonTable(tbl);
            tbl.ReportItem.PageBreak = new TORVONIXReportGenerator.Core.PageBreak(location, resetPageNumber);
        }

        internal void AddPageBreak(bool resetPageNumber)
        {
            AddPageBreak(BreakLocation.End, resetPageNumber);
        }
        
        /// <summary>
        /// Builds a header band 0.5 inch tall. A rule sits at 0.4 inch, the page number and total
        /// are right-aligned in a box starting at 5.6 inch, and the model name is on the left. The
        /// name is prefixed with Calculation Name: and passed through PathCompactPathEx with a
        /// limit of 75.
        /// </summary>
        internal PageHeader CreatePageHeader(String modelName)
        {
            PageHeader header = new TORVONIXReportGenerator.Core.PageHeader();
            Double height = 0.5;
     
            //add line
            Line line = new Line();
            line.Top =  new Inch(height - 0.1);
            line.Height = new Inch(0.001);
            line.Width = new Inch(7.21);
            header.AddReportItem(line);

            //add pageNo textbox
            TextRun textRun = new TextRun
            {
                Value =  Expression.ReplaceSingleQuoteWithDoubleQuote("='Page ' & Globals.PageNumber &  ' of '  & Globals.TotalPages"),
                FontSize = new Point(10),
                FontFamily = LorvaraReportHelper.FONTFAMILY,                
            };
            Paragraph paragraph = new Paragraph(new TextRuns(textRun))
            {                
                TextAlign = TORVONIXReportGenerator.Core.TextAlign.Right
            };
            Textbox textbox = new Textbox(paragraph)
            {                
                TextboxStyle = new TextboxStyle() { VerticalAlign = VerticalAlign.Middle },
            };
            textbox.Top = new Inch(0);
            textbox.Height = new Inch(height);
            textbox.Left = new Inch(5.6);
            header.AddReportItem(textbox);

            //add model name
            textRun = new TextRun
            {
                Value = LorvaraTORVONIXSharedFun.PathCompactPathEx("Calculation Name:" + modelName, 75),
                FontSize = new Point(9),
                FontFamily = LorvaraReportHelper.FONTFAMILY,                
            };

            paragraph = new Paragraph(new TextRuns(textRun))
            {                
                TextAlign = TORVONIXReportGenerator.Core.TextAlign.Left
            };
            textbox = new Textbox(paragraph)
            {
                TextboxStyle = new TextboxStyle() { VerticalAlign = VerticalAlign.Middle },
            };
            textbox.Top = new Inch(0);
            textbox.Height = new Inch(height);
            header.AddReportItem(textbox);            

            return header;
        }

        /// <summary>
        /// Builds the footer band. A rule sits at 0.1 inch, the page count for the whole report
        /// starts at 3.605 inch, the version text is on the left, and the engine label starts at
        /// 5.2 inch. The file name comes from the FileName property. Its box is 0.7 inch tall and
        /// bottom-aligned, while the version box is 0.5 inch and middle-aligned, so the two texts
        /// sit at different heights in the same left area.
        /// </summary>
        internal PageFooter CreatePageFooter(String fileName)
        {
            PageFooter footer = new TORVONIXReportGenerator.Core.PageFooter();
            Double height = 0.5;

            //add line
            Line line = new Line();
            line.Top = new Inch(0.1);
            line.Height = new Inch(0.001);
            line.Width = new Inch(7.21);
            footer.AddReportItem(line);

            //page no
            TextRun textRun = new TextRun
            {
                Value = Expression.ReplaceSingleQuoteWithDoubleQuote("='Page ' & Globals.OverallPageNumber &  ' of '  & Globals.OverallTotalPages"),
                FontSize = new Point(10),
                FontFamily = LorvaraReportHelper.FONTFAMILY,                
            };
            Paragraph paragraph = new Paragraph(new TextRuns(textRun))
            {                
                TextAlign = TORVONIXReportGenerator.Core.TextAlign.Left
            };
            Textbox textbox = new Textbox(paragraph)
            {                
                TextboxStyle = new TextboxStyle() { VerticalAlign = VerticalAlign.Middle },
            };
            textbox.Top = new Inch(0);
            textbox.Height = new Inch(height);
            textbox.Left = new Inch(3.605);
            footer.AddReportItem(textbox);

            //version and date
            textRun = new TextRun
            {
                Value = String.Format("TORVONIX Deck Software Version {0} Build {1}", LorvaraTORVONIXVersion.VERSION, LorvaraTORVONIXVersion.BuildNo),
                FontSize = new Point(8),
                FontFamily = LorvaraReportHelper.FONTFAMILY,                
            };
            paragraph = new Paragraph(new TextRuns(textRun))
            {                
                TextAlign = TORVONIXReportGenerator.Core.TextAlign.Left
            };
            textbox = new Textbox(paragraph)
            {                
                TextboxStyle = new TextboxStyle() { VerticalAlign = VerticalAlign.Middle },
            };
            textbox.Top = new Inch(0);
            textbox.Height = new Inch(height);
            footer.AddReportItem(textbox);

            //Report Engine
            textRun = new TextRun
            {
                Value = "Report Engine 1.0",
                FontSize = new Point(8),
                FontFamily = LorvaraReportHelper.FONTFAMILY,                
            };
            paragraph = new Paragraph(new TextRuns(textRun))
            {                
                TextAlign = TORVONIXReportGenerator.Core.TextAlign.Right
            };
            textbox = new Textbox(paragraph)
            {                
                TextboxStyle = new TextboxStyle() { VerticalAlign = VerticalAlign.Middle },
            };
            textbox.Top = new Inch(0);
            textbox.Height = new Inch(height);
            textbox.Left = new Inch(5.2);
            footer.AddReportItem(textbox);
            

            //file name
            textRun = new TextRun
            {
                Value = String.Format("File Name: {0}", FileName),
                FontSize = new Point(8),
                Color="DarkGray",
                FontFamily = LorvaraReportHelper.FONTFAMILY,                
            };
            paragraph = new Paragraph(new TextRuns(textRun))
            {                
                TextAlign = TORVONIXReportGenerator.Core.TextAlign.Left
            };
            textbox = new Textbox(paragraph)
            {                
                TextboxStyle = new TextboxStyle() { VerticalAlign = VerticalAlign.Bottom },
            };
            textbox.Top = new Inch(0);
            textbox.Height = new Inch(height+0.2);
            footer.AddReportItem(textbox);

            return footer;    
        }

        /// <summary>
        /// Ends a keep-together block. The cursor moves to the block's bottom in body coordinates
        /// and later items go to the body again. For example, a rectangle at Top 3.0 with Height
        /// 1.25 leaves TOP at 4.25. This reads the current container's Top and Height, so both must
        /// be set by the time it is called.
        /// </summary>
        internal void SetDefaultContainer()
        {
            LorvaraReportHelper.TOP = m_CurrentItemsContainer.Top.Value + m_CurrentItemsContainer.Height.Value;
            m_CurrentItemsContainer = CurrentBody;
        }

        /// <summary>
        /// Starts a block placed in the body as one rectangle at the current cursor. The cursor
        /// resets to 0.0 because the items added next are positioned inside the rectangle. Close
        /// the block with SetDefaultContainer.
        /// </summary>
        internal void StartKeepTogetherContainer()
        {

            TORVONIXReportGenerator.Core.Rectangle rectangle = new TORVONIXReportGenerator.Core.Rectangle();
            CurrentBody.AddReportItem(rectangle);
            m_CurrentItemsContainer = rectangle;
            rectangle.Top = new Inch(LorvaraReportHelper.TOP);
            LorvaraReportHelper.TOP = 0.0;
        }

        /// <summary>
        /// The template is built before registration, and registration reads the table's
        /// ReportItem, DataSet and Data.
        /// </summary>
        internal void AddCommonTable(LorvaraTORVONIXCommonTable tbl)
        {            
            tbl.BuildTableTemplate();
            AddTable(tbl);
        }

        /// <summary>
        /// The data source takes the dataset's name, which is how the LocalReport ties the runtime
        /// data to the dataset in the saved definition. Unlike the text helpers, this does not move
        /// the cursor.
        /// </summary>
        internal void AddTable(LorvaraTORVONIXBasicReportTable tbl)
        {
            m_CurrentItemsContainer.AddReportItem(tbl.ReportItem);
            Report.AddDataSet(tbl.DataSet);
            DataSources.Add(new ReportDataSource(tbl.DataSet.Name, tbl.Data));
        }

        /// <summary>
        /// An empty bold line that moves the cursor down 0.25 inch.
        /// </summary>
        internal void AddEmptyLine()
        {
            AddHeader1("");
        }

        /// <summary>
        /// Places bold text at the container's left edge in the default font size, in a box 0.25
        /// inch tall. The cursor moves down by that height, so consecutive calls stack without
        /// overlapping.
        /// </summary>
        internal ReportItem AddHeader1(String text)
        {
            TextRun textRun = new TextRun
            {
                Value = text,
                FontWeight = FontWeight.Bold,
                FontFamily = LorvaraReportHelper.FONTFAMILY,
                
            };
            Paragraph paragraph = new Paragraph(new TextRuns(textRun))
            {                
                TextAlign = TORVONIXReportGenerator.Core.TextAlign.Left
            };
            Textbox textbox = new Textbox(paragraph)
            {
                
                TextboxStyle = new TextboxStyle() { VerticalAlign = VerticalAlign.Middle },
            };

            textbox.Top = new Inch(LorvaraReportHelper.TOP);
            textbox.Height = new Inch(0.25);
            LorvaraReportHelper.TOP += textbox.Height.Value;
            m_CurrentItemsContainer.AddReportItem(textbox);
            return textbox;
        }

        /// <summary>
        /// The same as AddHeader1, but indented 0.1 inch.
        /// </summary>
        internal ReportItem AddHeader2(String text)
        {
            TextRun textRun = new TextRun
            {
                Value = text,
                FontWeight = FontWeight.Bold,
                FontFamily = LorvaraReportHelper.FONTFAMILY,
                
            };
            Paragraph paragraph = new Paragraph(new TextRuns(textRun))
            {                
                TextAlign = TORVONIXReportGenerator.Core.TextAlign.Left
            };
            Textbox textbox = new Textbox(paragraph)
            {                
                TextboxStyle = new TextboxStyle() { VerticalAlign = VerticalAlign.Middle },
            };

            textbox.Top = new Inch(LorvaraReportHelper.TOP);
            textbox.Height = new Inch(0.25);            
            textbox.Left = new Inch(0.1);
            LorvaraReportHelper.TOP += textbox.Height.Value;
            m_CurrentItemsContainer.AddReportItem(textbox);
            return textbox;
        }

        /// <summary>
        /// Places plain text in the default font size at the given left edge, then advances the
        /// cursor by 0.25 inch.
        /// </summary>
        internal void AddTableText(String text, Inch left)
        {
            TextRun textRun = new TextRun
            {
                Value = text,
                FontFamily = LorvaraReportHelper.FONTFAMILY,
                
            };
            Paragraph paragraph = new Paragraph(new TextRuns(textRun))
            {                
                TextAlign = TORVONIXReportGenerator.Core.TextAlign.Left
            };
            Textbox textbox = new Textbox(paragraph)
            {                
                TextboxStyle = new TextboxStyle() { VerticalAlign = VerticalAlign.Middle },
            };

            textbox.Top = new Inch(LorvaraReportHelper.TOP);
            textbox.Height = new Inch(0.25);
            textbox.Left = left;
            LorvaraReportHelper.TOP += textbox.Height.Value;
            m_CurrentItemsContainer.AddReportItem(textbox);
            
        }

        /// <summary>
        /// Uses DEFAULT_LEFT, which is 0.1 inch.
        /// </summary>
        internal void AddText(String text)
        {
            AddText(text, new Inch(LorvaraReportHelper.DEFAULT_LEFT));
        }

        /// <summary>
        /// Places 9-point text in a box 0.25 inch tall. With TOP at 2.0, the box spans 2.0 to 2.25
        /// and TOP becomes 2.25.
        /// </summary>
        internal void AddText(String text, Inch left)
        {
            TextRun textRun = new TextRun
            {
                FontSize = new Point(9),
                FontFamily = LorvaraReportHelper.FONTFAMILY,
                Value = text
            };
            Paragraph paragraph = new Paragraph(new TextRuns(textRun))
            {                
                TextAlign = TORVONIXReportGenerator.Core.TextAlign.Left
            };
            Textbox textbox = new Textbox(paragraph)
            {                
                TextboxStyle = new TextboxStyle() { VerticalAlign = VerticalAlign.Middle },
            };

            textbox.Top = new Inch(LorvaraReportHelper.TOP);
            textbox.Height = new Inch(0.25);
            textbox.Left = left;
            LorvaraReportHelper.TOP += textbox.Height.Value;
            m_CurrentItemsContainer.AddReportItem(textbox);
            
        }

        internal void AddImage(String imgName)        
        {
            // A name that is not embedded, for example because an option kept CreateEmbeddedImages
            // from drawing it, places nothing and leaves the cursor where it is.
            if (Report.EmbeddedImages.Find(imgName) == null) return;

            TORVONIXReportGenerator.Core.Image image = new TORVONIXReportGenerator.Core.Image(Source.Embedded, imgName)
            {
                Top = new Inch(LorvaraReportHelper.TOP)                
            };
            // The height comes from the embedded image, and the cursor advances by the same
            // amount.
            Inch height = Report.EmbeddedImages.Find(imgName).Height;
            image.Height = height;
            LorvaraReportHelper.TOP += height.Value;
            m_CurrentItemsContainer.AddReportItem(image);
        }

        /// <summary>
        /// Draws each model's pictures and embeds them in Report, named by a prefix plus the model
        /// GUID with its hyphens removed. Every per-model image needs PrintingFullOutput and its
        /// own option. The loading image also needs applied additional loads, and the three
        /// diagrams also need an analysed model without permanent shuttering.
        /// </summary>
        internal void CreateEmbeddedImages()
        {
            foreach (LorvaraTORVONIXModelData data in ReportedModels)
            {
                LorvaraCMFGDAOutput analysisOutput = LorvaraReportHelper.GetAnalysisOutput(data);

                //SECTION DIAGRAM
                LorvaraTORVONIXCrossSectionGraph csGraph = new LorvaraTORVONIXCrossSectionGraph();
                csGraph.Width = 300;
                csGraph.Height = 200;
                csGraph.UpdateView(data);

                if (LorvaraReportHelper.Options.PrintingFullOutput == true && LorvaraReportHelper.Options.PrintingSlabDrawing == true)
                {
                    Report.AddEmbeddedImage(new TORVONIXReportGenerator.Core.EmbeddedImage(csGraph.ToImage(), LorvaraReportHelper.CLSCompliant(LorvaraReportHelper.SlabImg + data.GUID)));
                }

                //G.A DIAGRAM
                if (LorvaraReportHelper.Options.PrintingFullOutput == true && LorvaraReportHelper.Options.PrintingGADrawing == true)
                {
                    LorvaraTORVONIXGeneralArrangementGraph gaGraph = new LorvaraTORVONIXGeneralArrangementGraph();
                    gaGraph.Size = new System.Drawing.Size(500, 150);
                    gaGraph.UpdateView(data, 0.8f);
                    System.Drawing.Image gaImage = gaGraph.ToImage();

                    Report.AddEmbeddedImage(new TORVONIXReportGenerator.Core.EmbeddedImage(gaImage, LorvaraReportHelper.CLSCompliant(LorvaraReportHelper.GAImg + data.GUID)));
                }

                if (LorvaraReportHelper.Options.PrintingFullOutput == true && LorvaraReportHelper.Options.PrintingProfileDetails == true)
                {
                    // The thumbnail file name comes from the profile depth and ten times the
                    // thickness, padded to two digits. A depth of 60 and a thickness of 0.9 give
                    // MetFloor60_09l.gif.
                    String profileDepth = data.GetProfileDepth().ToString();
                    String profileTHK = String.Format("{0:00}", (data.ProfileData.Thk * 10));
                    String fileName = String.Format("TORVONIXStyle;component/images/MetFloor{0}_{1}l.gif", profileDepth, profileTHK);

                    Bitmap profileThumbnail = new Bitmap(LorvaraTORVONIXSharedFun.GetResourceStream(fileName));
                    profileThumbnail.MakeTransparent();

                
                    // A new bitmap of the same size gets a white outline along its edges, and the
                    // thumbnail is then drawn over it. This copy is the one that is embedded.
                    Bitmap bitmap = new Bitmap(profileThumbnail.Size.Width, profileThumbnail.Size.Height);
                    System.Drawing.Graphics g = System.Drawing.Graphics.FromImage(bitmap);
                    g.DrawRectangle(new System.Drawing.Pen(new System.Drawing.SolidBrush(System.Drawing.Color.White)), 0, 0, bitmap.Width, bitmap.Height); //Draw border
                    g.DrawImage(profileThumbnail, 0, 0);

                    Report.AddEmbeddedImage(new TORVONIXReportGenerator.Core.EmbeddedImage(bitmap, LorvaraReportHelper.CLSCompliant(LorvaraReportHelper.ProfileImg + data.GUID)));
                }

                //CONSTRUCTION LOADING
                if(data.ApplyAddLoading && data.HasAppliedAddLoads() && LorvaraReportHelper.Options.PrintingFullOutput == true && LorvaraReportHelper.Options.PrintingAddLoadDia == true)
                {
                    LorvaraTORVONIXAddLoadsGraph appAddLoadsGraph = new LorvaraTORVONIXAddLoadsGraph();
                    appAddLoadsGraph.Width = 350;
                    appAddLoadsGraph.Height = 250;
                    appAddLoadsGraph.UpdateView(data);
                    Report.AddEmbeddedImage(new TORVONIXReportGenerator.Core.EmbeddedImage(appAddLoadsGraph.ToImage(), LorvaraReportHelper.CLSCompliant(LorvaraReportHelper.LoadingImg + data.GUID)));
                }

                if (data.IsAnalysed() && data.ProfileData.PermanentShuttering == false && LorvaraReportHelper.Options.PrintingFullOutput == true && LorvaraReportHelper.Options.PrintingGraphs == true)
                {
                    // The moment, shear and deflection diagrams are labelled kNm, kN and mm.
                    Report.AddEmbeddedImage(new TORVONIXReportGenerator.Core.EmbeddedImage(ImageUtilities.DiaImg(analysisOutput.BendingMomentDiagramData, "kNm"), LorvaraReportHelper.CLSCompliant(LorvaraReportHelper.MomentDiaImg + data.GUID)));
                    Report.AddEmbeddedImage(new TORVONIXReportGenerator.Core.EmbeddedImage(ImageUtilities.DiaImg(analysisOutput.ShearDiagramData, "kN"), LorvaraReportHelper.CLSCompliant(LorvaraReportHelper.ShearDiaImg + data.GUID)));
                    Report.AddEmbeddedImage(new TORVONIXReportGenerator.Core.EmbeddedImage(ImageUtilities.DiaImg(analysisOutput.DeflectionDiagramData, "mm"), LorvaraReportHelper.CLSCompliant(LorvaraReportHelper.DefDiaImg + data.GUID))); 
                }
            }

            // The logos use fixed names with no GUID, so they are added once and shared by all
            // sections.
            Report.AddEmbeddedImage(new TORVONIXReportGenerator.Core.EmbeddedImage(LorvaraTORVONIXResourceManager.TORVONIX_Logo3(), LorvaraReportHelper.TORVONIX_Logo3));

            Report.AddEmbeddedImage(new TORVONIXReportGenerator.Core.EmbeddedImage(LorvaraTORVONIXResourceManager.LORVARA_ReportLogo(), LorvaraReportHelper.LORVARA_ReportLogo));
        }
    }

    /// <summary>
    /// Read through the static LorvaraReportHelper.Options, so every build sees the same settings.
    /// </summary>
    public class LorvaraTORVONIXReportingOptions
    {
        /// <summary>The full report: two decimals and every part printed.</summary>
        public LorvaraTORVONIXReportingOptions()
        {
            Precision = 2;
            PrintingFullOutput = PrintingConsStage = PrintingNormalStage = PrintingGraphs = PrintingTabular = true;
            PrintingAddLoadDia = PrintingSlabDrawing = PrintingGADrawing = PrintingProfileDetails = true;
        }

        /// <summary>
        /// FM uses 0 to 6 decimals; any other value formats with two.
        /// </summary>
        public Int32 Precision { get; set; }
        /// <summary>
        /// Together with the matching option below, this gates every per-model image in
        /// CreateEmbeddedImages; the logos do not depend on it.
        /// </summary>
        public Boolean PrintingFullOutput { get; set; }
        public Boolean PrintingConsStage { get; set; }
        public Boolean PrintingNormalStage { get; set; }
        public Boolean PrintingGraphs { get; set; }
        public Boolean PrintingTabular { get; set; }
        public Boolean PrintingAddLoadDia { get; set; }
        public Boolean PrintingSlabDrawing { get; set; }
        public Boolean PrintingGADrawing { get; set; }
        public Boolean PrintingProfileDetails { get; set; }
    }
}
