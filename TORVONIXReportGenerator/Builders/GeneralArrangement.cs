/*
 * Writes the general arrangement section: span layout, slab continuity, support width and deck
 * propping, all in one four-column table. The table is filled completely and only then handed to
 * the generator. When the report options ask for full output with drawings, the arrangement image
 * follows. Nothing here depends on the model being analysed.
 */
using TORVONIXReportGenerator.Core;
using TORVONIXDataModel;
using TORVONIXReportGenerator.Tables;
using TORVONIXShared.DataStructure;
using System;

namespace TORVONIXReportGenerator.Builders
{
    internal class GeneralArrangement
    {
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, TORVONIXDataModel.LorvaraTORVONIXModelData model)
        {
            reportGenerator.AddEmptyLine();
            reportGenerator.AddHeader1("3.General Arrangement");

            LorvaraTORVONIXCommonTable table = new LorvaraTORVONIXCommonTable();

            // A double span shows both side lengths and whether they are equal. Every other span
            // type shows a single length, with colons on its labels.
            if (model.SpanData.SpanType == LorvaraTORVONIXSpanType.DOUBLESPAN)
            {
                table.AddRow("Deck Profile Span Type", model.SpanData.SpanType.Label, 
                    "Equal Spans?", (model.IsEqualSpan()) ? "Yes" : "No");
                table.AddRow("Side 1 Span Length", $"{LorvaraReportHelper.FM(model.SpanData.SpanLength1)} m", 
                    "Side 2 Span Length", $"{LorvaraReportHelper.FM(model.SpanData.SpanLength2)} m");
            }
            else
            {
                table.AddRow("Deck Profile Span Type:", model.SpanData.SpanType.Label, 
                    "Span Length:", $"{LorvaraReportHelper.FM(model.SpanData.SpanLength1)} m");
            }

            // When continuity does not apply, the row keeps its place with a blank label and
            // value, so support width still lands in the right-hand pair.
            string continuityLabel = "";
            string continuity = "";
            if (model.IsSlabContinuityApplicable())
            {
                continuityLabel = "Concrete Slab Span Type";
                continuity = model.SlabData.Continuity.Label;
            }

            table.AddRow(continuityLabel, continuity, "Support Width", $"{model.SpanData.SupportWidth} mm");

            // The prop width is shown only when IsDeckProppingWidthApplicable is true; otherwise
            // only the propping number is listed.
            if (model.IsDeckProppingWidthApplicable())
            {
                table.AddRow("Deck Propping", model.SpanData.DeckProppingNumber.Label, 
                    "Deck Prop Width", $"{model.SpanData.DeckPropWidth} mm");
            }
            else
            {
                table.AddRow("Deck Propping", model.SpanData.DeckProppingNumber.Label, "", "", "");
            }

            reportGenerator.AddCommonTable(table);


            // Both option flags must be true. The image name joins the "GAImg" prefix with the
            // model GUID, the same prefix-plus-GUID pattern the other builders use for their own
            // images.
            if (LorvaraReportHelper.Options.PrintingFullOutput && LorvaraReportHelper.Options.PrintingGADrawing)
            {
                reportGenerator.AddImage(LorvaraReportHelper.CLSCompliant("GAImg" + model.GUID));
            }
        }
    }
}
