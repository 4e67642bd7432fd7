/*
 * Draws a cross-section built from a top T piece and an inverted bottom T piece stacked along Y.
 * Top heights run from 0 and bottom heights from TopHeight, and both pieces are centred on
 * TopFlangeWidth / 2. UpdateGeometry clears every child and rebuilds the section from the public
 * fields. With a positive OpeningDiameter, a gap of that size is left in the webs around Y =
 * TopHeight, and two gray rectangles outline it.
 */
using System.Collections.Generic;
using System.Drawing;
using GLib.GDrawing.GElement;

namespace Lorvara.Graphics
{
	public class LorvaraGUniversalCrossSection : GCompositeElement
	{
        /// <summary>
        /// All dimensions are plain fields with no defaults, so they are 0 until set. Changes show
        /// only after UpdateGeometry.
        /// </summary>
        public double OpeningDiameter; 
        public double TopFlangeWidth; 
        public double TopFlangeThk; 
        public double TopWebThk; 
        public double TopHeight; 
        public double BotFlangeWidth; 
        public double BotFlangeThk; 
        public double BotWebThk; 
        public double BotHeight;
        /// <summary>
        /// When false and there is no opening, both outlines are left open at the web ends, so the
        /// two pieces read as one joined profile.
        /// </summary>
        public bool TwoParts = true;

        public void UpdateGeometry()
        {
            RemoveAllChildren();

            // The outline starts at the left web face at the opening edge, goes down to the
            // flange, around the flange (Y 0 to TopFlangeThk) and back up the right web face.
            // Example: TopHeight 300 and OpeningDiameter 100 end the web at Y 250.
            GPolyline plTop = new GPolyline();
            List<GLib.Vector3> topPts = new List<GLib.Vector3>();
            topPts.Add(new GLib.Vector3(TopFlangeWidth/2-TopWebThk/2,TopHeight-OpeningDiameter/2));
            topPts.Add(new GLib.Vector3(TopFlangeWidth / 2 - TopWebThk / 2, TopFlangeThk));
            topPts.Add(new GLib.Vector3(0, TopFlangeThk));
            topPts.Add(new GLib.Vector3(0, 0));
            topPts.Add(new GLib.Vector3(TopFlangeWidth, 0));
            topPts.Add(new GLib.Vector3(TopFlangeWidth, TopFlangeThk));
            topPts.Add(new GLib.Vector3(TopFlangeWidth / 2 + TopWebThk / 2, TopFlangeThk));
            topPts.Add(new GLib.Vector3(TopFlangeWidth / 2 + TopWebThk / 2, TopHeight - OpeningDiameter / 2));
            plTop.AddPoints(topPts.ToArray());
            // Both pieces take this element's own Brush.
            plTop.Brush = Brush;
            if(OpeningDiameter > 0 || TwoParts)
                plTop.Closed = true;
            AddChild(plTop);

            GPolyline plBot = new GPolyline();
            List<GLib.Vector3> botPts = new List<GLib.Vector3>();
            // The bottom piece spans TopHeight to TopHeight + BotHeight, and its flange forms the
            // last BotFlangeThk of that span.
            double YOffset = TopHeight + BotHeight;
            // The bottom web starts at TopHeight + OpeningDiameter / 2 (350 in the example) and
            // has its own thickness BotWebThk.
            botPts.Add(new GLib.Vector3(TopFlangeWidth / 2 - BotWebThk / 2, TopHeight + OpeningDiameter/2));
            botPts.Add(new GLib.Vector3(TopFlangeWidth / 2 - BotWebThk / 2, YOffset - BotFlangeThk));
            botPts.Add(new GLib.Vector3(TopFlangeWidth / 2 - BotFlangeWidth / 2, YOffset - BotFlangeThk));
            botPts.Add(new GLib.Vector3(TopFlangeWidth / 2 - BotFlangeWidth / 2, YOffset));
            botPts.Add(new GLib.Vector3(TopFlangeWidth / 2 + BotFlangeWidth/2, YOffset));
            botPts.Add(new GLib.Vector3(TopFlangeWidth / 2 + BotFlangeWidth/2, YOffset - BotFlangeThk));
            botPts.Add(new GLib.Vector3(TopFlangeWidth / 2 + BotWebThk / 2, YOffset - BotFlangeThk));
            botPts.Add(new GLib.Vector3(TopFlangeWidth / 2 + BotWebThk / 2, TopHeight + OpeningDiameter/2));
            plBot.AddPoints(botPts.ToArray());
            plBot.Brush = Brush;
            if (OpeningDiameter > 0 || TwoParts)
                plBot.Closed = true;
            AddChild(plBot);

            // With no opening the section is complete here, and no gap outlines are drawn.
            if(OpeningDiameter <= 0)
                return;

            // Outlines the gap above TopHeight at the top web's width: Y 250 to 300 in the
            // example.
            GPolyline plTopBorder = new GPolyline();
            plTopBorder.Pen = Pens.Gray;
            List<GLib.Vector3> TopBorderPts = new List<GLib.Vector3>();
            TopBorderPts.Add(new GLib.Vector3(TopFlangeWidth / 2 - TopWebThk / 2, TopHeight - OpeningDiameter / 2));
            TopBorderPts.Add(new GLib.Vector3(TopFlangeWidth / 2 - TopWebThk / 2, TopHeight ));
            TopBorderPts.Add(new GLib.Vector3(TopFlangeWidth / 2 + TopWebThk / 2, TopHeight));
            TopBorderPts.Add(new GLib.Vector3(TopFlangeWidth / 2 + TopWebThk / 2, TopHeight - OpeningDiameter / 2));
            plTopBorder.Closed = true;
            plTopBorder.AddPoints(TopBorderPts.ToArray());
            AddChild(plTopBorder);

            // Outlines the gap below TopHeight at the bottom web's width: Y 300 to 350 in the
            // example.
            GPolyline plbotBorder = new GPolyline();
            plbotBorder.Pen = Pens.Gray;
            List<GLib.Vector3> botBorderPts = new List<GLib.Vector3>();
            botBorderPts.Add(new GLib.Vector3(TopFlangeWidth / 2 - BotWebThk / 2, TopHeight));
            botBorderPts.Add(new GLib.Vector3(TopFlangeWidth / 2 - BotWebThk / 2, TopHeight + OpeningDiameter / 2));
            botBorderPts.Add(new GLib.Vector3(TopFlangeWidth / 2 + BotWebThk / 2, TopHeight + OpeningDiameter/2));
            botBorderPts.Add(new GLib.Vector3(TopFlangeWidth / 2 + BotWebThk / 2, TopHeight));
            plbotBorder.Closed = true;
            plbotBorder.AddPoints(botBorderPts.ToArray());
            AddChild(plbotBorder);
		}
	}
}
