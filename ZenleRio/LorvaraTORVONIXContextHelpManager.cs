/*
 * Builds the rich-text help shown for each input of a floor-deck design form. Every public
 * FlowDocument property assembles a fresh document on each read, and most pick their wording from
 * the current ProjectController.ActiveModel (design code, span type, profile, reinforcement,
 * studs, fire method). Plain entries go straight to CreateTooltip, which lays out a bold italic
 * heading above a circle-bulleted list. Entries with numeric limits go through
 * CreateTooltipUsingDefaults, which looks up a range in the shared resource defaults by a field
 * key and turns its bounds, typical values and default into extra bullet lines. RelatedLinks
 * instead builds a list of hyperlinks through AddLink, whose click handler launches the target,
 * and ProjectController must be assigned before any model-dependent property is read.
 */
namespace ZenleRio
{
	using TORVONIXDataResources;
	using TORVONIXShared;
	using TORVONIXShared.DataStructure;
	using System;
	using System.Collections.Generic;
	using System.Diagnostics;
	using System.Linq.Expressions;
	using System.Windows;
	using System.Windows.Controls;
	using System.Windows.Documents;
	using System.Windows.Media;
	using LORVARADataModel = TORVONIXDataModel;
	using ZenleRio.UIControllers;

	/// <summary>
	/// Exposes one read-only FlowDocument per form field. None of the properties cache, so each
	/// read rebuilds the document from the model's current state, and the wording follows changes
	/// such as a switched design code.
	/// </summary>
	public class LorvaraTORVONIXContextHelpManager : LorvaraTORVONIXNotifyPropertyObserver
	{
		/// <summary>
		/// Source of ActiveModel and of Profile_IsExpanded. Nearly every getter dereferences it, so
		/// it has to be set before the help properties are read.
		/// </summary>
		public LorvaraTORVONIXProjectController ProjectController { get; set; }

		#region Constructor

		/// <summary>
		/// Only the brush colour is set here; that brush is then shared as the text colour of every
		/// document this instance builds through CreateTooltip.
		/// </summary>
		public LorvaraTORVONIXContextHelpManager()
		{
			this.m_Brush.Color = Color.FromArgb(255, 19, 63, 150);
		}

		#endregion

		#region Members
		/// <summary>
		/// Top and bottom margin of 2 with no side margin, used for headings, list items, lists and
		/// link paragraphs so the entries stay tightly stacked.
		/// </summary>
		Thickness thk1 = new Thickness(0, 2, 0, 2);

		/// <summary>
		/// Foreground for every tooltip document; one brush instance is reused rather than one per
		/// document.
		/// </summary>
		SolidColorBrush m_Brush = new SolidColorBrush();

		#endregion

		#region Property Utils

		/// <summary>
		/// Rebuilt on every read, so the profile-specific links follow the current profile and the
		/// expansion state of the profile section.
		/// </summary>
		public FlowDocument RelatedLinks
		{
			get
			{
				return CreateRelatedLinks();
			}
		}
		#endregion

		#region Calculation Input

		/// <summary>
		/// Static text; it does not depend on the model, so it needs no ProjectController.
		/// </summary>
		public FlowDocument ActiveModelName
		{
			get
			{
				return this.CreateTooltip("Calculation Name",
					"Please enter a unique name");
			}
		}
		#endregion

		#region Span Data

		/// <summary>
		/// Side 1 adds a note on how multi-span decks are analysed, while Side 2 below carries only
		/// the definition.
		/// </summary>
		public FlowDocument SpanLength1
		{
			get
			{
				return this.CreateTooltip("Span Length - Side 1 (m)",
					"The distance between centres of permanent supports  ",
					" Multi-spans deck is analysed as the internal bay of three or more continuous equal spans");
			}
		}
		public FlowDocument SpanLength2
		{
			get
			{
				return this.CreateTooltip("Span Length - Side 2 (m)",
					"The distance between centres of permanent supports");
			}
		}

		public FlowDocument EqualSpans
		{
			get
			{
				// The second bullet states that multi-span sets this box by default; the text does
				// not itself read the span type.
				return this.CreateTooltip("Equal Spans",
					"Check this box to set equal double spans",
					"For multiple spans this box is checked by default and deck is analysed as the internal bay of three or more continuous equal spans");
			}
		}

		public FlowDocument SupportWidth
		{
			get
			{
				return this.CreateTooltip("Support Width (m)",
					"Width of permanent supports ");
			}
		}

		public FlowDocument DeckPropWidth
		{
			get
			{
				return this.CreateTooltip("Deck Prop Width (mm)",
					"The width of the temporary prop(s)");
			}
		}

		/// <summary>
		/// Text is chosen by the current propping count. A value other than the three handled ones
		/// yields an empty document rather than null, so a bound viewer still receives a document.
		/// </summary>
		public FlowDocument DeckProppingNumber
		{
			get
			{
				if (LorvaraTORVONIXDeckProppingNumber.NOPROPS == ProjectController.ActiveModel.SpanData.DeckProppingNumber)
				{
					return this.CreateTooltip("Deck Propping: No Props",
						"The deck is un-propped during the construction condition");
				}
				else if (LorvaraTORVONIXDeckProppingNumber.ONEPROPS == ProjectController.ActiveModel.SpanData.DeckProppingNumber)
				{
					return this.CreateTooltip("Deck Propping: 1 Prop",
						"The deck is supported by a single central prop during the construction stage");
				}
				else if (LorvaraTORVONIXDeckProppingNumber.TWOPROPS == ProjectController.ActiveModel.SpanData.DeckProppingNumber)
				{
					return CreateTooltip("Deck Propping: 2 Props",
						"The deck is supported by two props dividing the span into thirds during the construction stage");
				}
				return new FlowDocument();
			}
		}

		/// <summary>
		/// Text follows the slab continuity. Single and end types note that they are unavailable
		/// with permanent shuttering, and an unhandled value gives an empty document.
		/// </summary>
		public FlowDocument SlabContinuity
		{
			get
			{
				if (LorvaraTORVONIXSlabContinuity.SINGLESPAN == ProjectController.ActiveModel.SlabData.Continuity)
				{
					return this.CreateTooltip("Concrete Slab Span Type: Single",
						"The concrete slab is assumed to be discontinuous over both supports at the Normal stage and Fire Limit State",
						"Available for Single type of Deck Profile Span only",
						"Not available when Permanent Shuttering (Shutter) is set to Yes");
				}
				else if (LorvaraTORVONIXSlabContinuity.INTERNALSPAN == ProjectController.ActiveModel.SlabData.Continuity)
				{
					return this.CreateTooltip("Concrete Slab Span Type: Internal",
						"Mesh continuity over both supports is taken into account at the Fire Limit State",
						"Mesh continuity is not taken into account at ULS for the normal stage");
				}
				else if (LorvaraTORVONIXSlabContinuity.ENDSPAN == ProjectController.ActiveModel.SlabData.Continuity)
				{
					return this.CreateTooltip("Concrete Slab Span Type: End",
						"Mesh continuity over one support is taken into account at the Fire Limit State",
						"Mesh continuity is not taken into account at ULS for the normal stage",
						"Not available when Permanent Shuttering (Shutter) is set to Yes");
				}
				return new FlowDocument();
			}
		}
		/// <summary>
		/// Text follows the deck span type; multi-span repeats the internal-bay analysis note used
		/// by SpanLength1, and an unhandled value gives an empty document.
		/// </summary>
		public FlowDocument SpanType
		{
			get
			{
				if (LorvaraTORVONIXSpanType.SINGLESPAN == ProjectController.ActiveModel.SpanData.SpanType)
				{
					return this.CreateTooltip("Deck Profile Span Type: Single",
						"Deck is analysed as simply supported at the construction and normal stages");
				}
				else if (LorvaraTORVONIXSpanType.DOUBLESPAN == ProjectController.ActiveModel.SpanData.SpanType)
				{
					return this.CreateTooltip("Deck Profile Span Type: Double",
						"Mesh continuity is taken into account for fire design",
						"Mesh continuity is not taken into account at ULS for the normal stage");
				}
				else if (LorvaraTORVONIXSpanType.MULTISPAN == ProjectController.ActiveModel.SpanData.SpanType)
				{
					return this.CreateTooltip("Deck Profile Span Type: Multi-span",
						"Deck is analysed as the internal bay of three or more continuous equal spans",
						"Mesh continuity is taken into account for fire design",
						"Mesh continuity is not taken into account at ULS for the normal stage");
				}
				return new FlowDocument();
			}
		}
		#endregion

		#region UDL Loading

		/// <summary>
		/// The limits come from the resource defaults keyed by the GetProName result for the
		/// LorvaraCMFUDLLoadingData property picked in the lambda. Only the heading is written
		/// here; every bullet line is generated from that range.
		/// </summary>
		public FlowDocument ImposedLoad
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Imposed Load (UDL)", LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraCMFUDLLoadingData>(s => s.ImposedLoad));
			}
		}
		public FlowDocument CeilingServices
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Ceiling / Services (UDL)", LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraCMFUDLLoadingData>(s => s.CeilingServices));
			}
		}
		public FlowDocument Finishes
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Finishes (UDL)", LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraCMFUDLLoadingData>(s => s.Finishes));
			}
		}
		public FlowDocument Partitions
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Partitions (UDL)", LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraCMFUDLLoadingData>(s => s.Partitions));
			}
		}
		/// <summary>
		/// Both the heading and the lookup key are the same GetProName result, so the range unit is
		/// appended to that string as the title. Under BS5950 an extra minimum-load bullet is
		/// placed ahead of the generated range lines; under any other code only the range lines
		/// appear.
		/// </summary>
		public FlowDocument ConstLoad
		{
			get
			{
				if (LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode)
				{
					var msg = LorvaraTORVONIXDesignCode.Eurocode == ProjectController.ActiveModel.DesignCode ? null :
							  "Should not be less than 1.5 kN/m² or 4.5/Span (whichever is larger)";
					return this.CreateTooltipUsingDefaults(LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraCMFUDLLoadingData>(s => s.ConstLoad), LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraCMFUDLLoadingData>(s => s.ConstLoad), msg);
				}
				else
				{
					return this.CreateTooltipUsingDefaults(LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraCMFUDLLoadingData>(s => s.ConstLoad), LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraCMFUDLLoadingData>(s => s.ConstLoad));
				}
			}
		}
		public FlowDocument ScreedDepth
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Screed Depth (UDL)", LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraCMFUDLLoadingData>(s => s.ScreedDepth));
			}
		}
		public FlowDocument ScreedDensity
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Screed Density (UDL)", LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraCMFUDLLoadingData>(s => s.ScreedDensity));
			}
		}
		/// <summary>
		/// Static text describing the effect of the checkbox on the line and point loads.
		/// </summary>
		public FlowDocument ApplyAddLoading
		{
			get
			{
				return this.CreateTooltip("Additional Loading",
					"Check this box to apply line and point loads and set loading details",
					"Uncheck the box to ignore loads and exclude from calculations");
			}
		}
		/// <summary>
		/// Lists the column meanings of the parallel-load grid. Wording follows the design code:
		/// Eurocode gives 'Super-permanent Component (kN/m)' and 'Variable Component (kN/m)', while
		/// BS5950 gives 'Super-dead' and 'Live'.
		/// </summary>
		public FlowDocument AddLoadingParLoadColumns
		{
			get
			{
				var live = LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode ? "Live" : "Variable";
				var dead = LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode ? "dead" : "permanent";
				return this.CreateTooltip("Parallel Load Inputs", "Load Name (optional)",
				string.Format("Super-{0} Component (kN/m)", dead), live + " Component (kN/m)",
				"Width (mm)", "Thickness of Floor Finishes (mm)", "Start Distance from LHS (mm)", "End Distance from LHS (mm)");
			}
		}
		/// <summary>
		/// Same code-dependent wording as the parallel grid; point loads add a length column and
		/// describe position with a single location.
		/// </summary>
		public FlowDocument AddLoadingPointLoadColumns
		{
			get
			{
				var live = LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode ? "Live" : "Variable";
				var dead = LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode ? "dead" : "permanent";
				return this.CreateTooltip("Point Load Inputs", "Load Name (optional)",
					string.Format("Super-{0} Component (kN/m)", dead), live + " Component (kN/m)",
					"Width (mm)", "Length from LHS (mm)", "Thickness of Floor Finishes (mm)", "Location from LHS (mm)");
			}
		}
		/// <summary>
		/// Same code-dependent wording again, with a single location and no start or end distances.
		/// </summary>
		public FlowDocument AddLoadingPerLoadColumns
		{
			get
			{
				var live = LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode ? "Live" : "Variable";
				var dead = LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode ? "dead" : "permanent";
				return this.CreateTooltip("Perpendicular Load Inputs", "Load Name (optional)",
					string.Format("Super-{0} Component (kN/m)", dead), live + " Component (kN/m)",
					"Width (mm)", "Thickness of Floor Finishes (mm)", "Location from LHS (mm)");
			}
		}
		#endregion

		#region Profile

		/// <summary>
		/// The profile name is tested against the three resource-helper checks in order and the
		/// first match wins. An unrecognised name gives an empty document.
		/// </summary>
		public FlowDocument ProfileName
		{
			get
			{
				if (LorvaraTORVONIXResHelper.IsMetFloor55(ProjectController.ActiveModel.ProfileData.Name))
				{
					return this.CreateTooltip("Re-entrant profiles MetFloor® 55",
						"55 mm flooring profile",
						"Material: galvanised steel, grades S350, S450 and S500 N/mm²",
						"Gauge: 0.9 mm, 1.0 mm and 1.2 mm in steel grade S350 and S450 N/mm² and 1.2 mm gauge in steel grade S500 N/mm²",
						"Cover width: 600 mm",
						"Pitches: 4 No. @ 150 mm",
						"Colour coating (optional): 25 micron thick",
						"Textured polyester finish");
				}
				else if (LorvaraTORVONIXResHelper.IsMetFloor60(ProjectController.ActiveModel.ProfileData.Name))
				{
					return this.CreateTooltip("Trapezoidal profiles MetFloor® 60",
						"60 mm flooring profile",
						"Material: galvanised steel, grades S350, S450 and S500 N/mm²",
						"Gauge: 0.9 mm, 1.0 mm and 1.2 mm in steel grade S350 and S450 N/mm² and 1.2 mm gauge in steel grade S500 N/mm²",
						"Cover width: 600 mm",
						"Pitches: 2 No. @ 300 mm",
						"Colour coating (optional): 25 micron thick",
						"Textured polyester finish");
				}
				else if (LorvaraTORVONIXResHelper.IsMetFloor80(ProjectController.ActiveModel.ProfileData.Name))
				{
					return this.CreateTooltip("Trapezoidal profiles MetFloor® 80",
						"80 mm flooring profile",
						"Material: galvanised steel, grades S350, S450 and S500 N/mm²",
						"Gauge: 0.9 mm, 1.0 mm and 1.2 mm in steel grade S350 and S450 N/mm² and 1.2 mm gauge in steel grade S500 N/mm²",
						"Cover width: 600 mm",
						"Pitches: 2 No. @ 300 mm",
						"Colour coating (optional): 25 micron thick",
						"Textured polyester finish");
				}
				return new FlowDocument();
			}
		}

		/// <summary>
		/// Static text; grade-by-thickness availability is stated here rather than read from the
		/// model.
		/// </summary>
		public FlowDocument ProfileThk
		{
			get
			{
				return this.CreateTooltip("Profile thickness (mm)",
						"S350 grade profiles are available in 0.9, 1.0, and 1.2mm nominal sheet thickness",
						"S450 grade profiles are available in 0.9, 1.0, and 1.2mm nominal sheet thickness",
						"S500 grade profiles are available in 1.2mm nominal sheet thickness");
			}
		}

		public FlowDocument ProfileGrade
		{
			get
			{

				return this.CreateTooltip("Profile Yield (N/mm²)",
						"All three profiles are available in 350, 450 and 500 N/mm² steel grades");
			}
		}
		#endregion

		#region Slab Data

		/// <summary>
		/// Explains the Yes setting, which ties in with the notes in SlabContinuity that the single
		/// and end types are unavailable with shuttering.
		/// </summary>
		public FlowDocument IsPermanentShuttering
		{
			get
			{
				return this.CreateTooltip("Permanent Shuttering, Shutter",
					"If set to 'Yes', only the behaviour of the profiled decking is checked (Construction Stage)",
					"If set to 'Yes', design of the concrete slab must be carried out using other methods",
					"If set to 'No', both construction and normal stage checks are carried out");
			}
		}

		/// <summary>
		/// BS5950 describes the grade as cube strength, and any other code gets the cylinder/cube
		/// explanation.
		/// </summary>
		public FlowDocument ConcreteGrade
		{
			get
			{
				if (LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode)
				{
					return this.CreateTooltip("Concrete Grade (N/mm²)",
						"Concrete cube strength");
				}
				else
				{
					return this.CreateTooltip("Concrete Grade (N/mm²)",
						"In Eurocode concrete density designation, the first number represents cylinder strength and the number after the / represents the cube strength");
				}
			}
		}

		/// <summary>
		/// Static text covering both concrete types; it does not read the selected type.
		/// </summary>
		public FlowDocument ConcreteType
		{
			get
			{
				return this.CreateTooltip("Concrete Type",
						"Normal weight concrete - typically used throughout the UK",
						"Light weight concrete - superior insulation for fire means reduced slab depths to achieve required fire rating");
			}
		}

		/// <summary>
		/// The lookup key is the PreSlabDepth prefix, which depends on profile name, stud diameter
		/// and reinforcement type, joined to the Depth property key. Each such combination can
		/// therefore carry its own range and default.
		/// </summary>
		public FlowDocument SlabDepth
		{
			get
			{
				var preFix = LorvaraTORVONIXResourceDefaults.Instance.PreSlabDepth(ProjectController.ActiveModel.ProfileData.Name,
																		  ProjectController.ActiveModel.StutData.Diameter,
																		  ProjectController.ActiveModel.ReinforcementData.ReinforcementType);
				return this.CreateTooltipUsingDefaults("Slab Depth", preFix + LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXSlabData>(s => s.Depth),
										  "Overall depth of concrete slab");
			}
		}

		/// <summary>
		/// The prefix depends on design code and concrete type, so the range shown for the modular
		/// ratio switches when either one changes.
		/// </summary>
		public FlowDocument ModularRatio
		{
			get
			{
				var preFix = LorvaraTORVONIXResourceDefaults.Instance.PreCode(ProjectController.ActiveModel.DesignCode, ProjectController.ActiveModel.SlabData.ConcreteType);
				return this.CreateTooltipUsingDefaults("Modular Ratio",
					preFix + LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXSlabData>(s => s.ModularRatio),
						"Ratio of elastic modulus of steel to concrete, modified for creep and shrinkage");
			}
		}

		/// <summary>
		/// Uses the same code and concrete-type prefix as ModularRatio, applied to the WetDensity
		/// key.
		/// </summary>
		public FlowDocument WetDensity
		{
			get
			{
				var preFix = LorvaraTORVONIXResourceDefaults.Instance.PreCode(ProjectController.ActiveModel.DesignCode, ProjectController.ActiveModel.SlabData.ConcreteType);
				return this.CreateTooltipUsingDefaults("Wet Density",
					preFix + LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXSlabData>(s => s.WetDensity),
						"Used in the design of the profiled decking");
			}
		}
		/// <summary>
		/// Uses the same prefix as WetDensity, applied to the DryDensity key.
		/// </summary>
		public FlowDocument DryDensity
		{
			get
			{
				var preFix = LorvaraTORVONIXResourceDefaults.Instance.PreCode(ProjectController.ActiveModel.DesignCode, ProjectController.ActiveModel.SlabData.ConcreteType);
				return this.CreateTooltipUsingDefaults("Dry Density",
					preFix + LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXSlabData>(s => s.DryDensity),
						"Using in the design of the composite slabs");
			}
		}
		#endregion

		#region Reinforcement Data

		/// <summary>
		/// BS5950 names a specific fibre product in the second bullet; any other code says only
		/// steel fibres.
		/// </summary>
		public FlowDocument ReinforcementType
		{
			get
			{
				if (LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode)
				{
					return this.CreateTooltip("Reinforcement",
						"Mesh reinforcement (A142 to A393) or",
						"Steel fibres (Sika Novocon FE-1050)");
				}
				else
				{
					return this.CreateTooltip("Reinforcement",
						"Mesh reinforcement (A142 to A393) or",
						"Steel fibres");
				}
			}
		}

		/// <summary>
		/// Static guidance on minimum reinforcement percentages; it does not read the selected
		/// mesh.
		/// </summary>
		public FlowDocument MeshType
		{
			get
			{
				return this.CreateTooltip("Mesh Type - User Defined",
					"The cross-section will be checked based on the selected mesh",
					"Continuous slabs should be provided with reinforcement over the supports not less than 0.1% of the gross cross-section of the concrete",
					"Where there are point or line loads transverse reinforcement should be provided with an area not less than 0.2% of the concrete section above the ribs",
					"EN 1993 recommends greater reinforcement areas over supports (up to 0.4% of concrete section above ribs) which allows  for concentrated loads and visually exposed locations");
			}
		}

		public FlowDocument MeshLayer
		{
			get
			{
				return this.CreateTooltip("Mesh Layer",
					"Single layer is recommended, if possible");
			}
		}

		/// <summary>
		/// The range key has no code prefix, so the same cover limits are shown under either design
		/// code.
		/// </summary>
		public FlowDocument MeshCover
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Mesh Cover", LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXReinforcementData>(s => s.MeshCover),
					"Distance between the mesh and the top of the slab");
			}
		}

		/// <summary>
		/// Any code other than Eurocode falls into the 460 N/mm² wording.
		/// </summary>
		public FlowDocument MeshYield
		{
			get
			{
				if (LorvaraTORVONIXDesignCode.Eurocode == ProjectController.ActiveModel.DesignCode)
				{
					return this.CreateTooltip("Mesh Yield Stress (N/mm²)",
						"Default value of 500 N/mm² is widely available",
						"Check availability of alternative grades with mesh supplier");
				}
				else
				{
					return this.CreateTooltip("Mesh Yield Stress (N/mm²)",
						"Default value of 460 N/mm² is widely available",
						"Check availability of alternative grades with mesh supplier");
				}
			}
		}

		public FlowDocument FibreType
		{
			get
			{
				return this.CreateTooltip("Fibre Type",
					"Select the required type of steel fibres from the available options");
			}
		}

		public FlowDocument FibreDosage
		{
			get
			{
				return this.CreateTooltip("Fibre Dosage (kg/m³)",
					"Select fibre dosage from the available options");
			}
		}

		/// <summary>
		/// When no bar diameter is selected, the heading drops its unit and the body says the field
		/// is not used.
		/// </summary>
		public FlowDocument BarDiameter
		{
			get
			{
				if (LorvaraTORVONIXBarDiameter.None == ProjectController.ActiveModel.BarData.Diameter)
				{
					return this.CreateTooltip("Reinforcement Bar Diameter",
						"Not used");
				}
				else
					return this.CreateTooltip("Reinforcement Bar Diameter (mm)",
						"Where Eurocode Standard Method is specified, the cross-section will be checked for the selected bar diameter");
			}
		}

		/// <summary>
		/// The key is the code prefix, then "Bar", then the Yield property key. The default is
		/// written here per code, and CreateTooltipUsingDefaults skips its own default line for
		/// exactly this heading, so the default is not listed twice.
		/// </summary>
		public FlowDocument BarYield
		{
			get
			{
				var preFix = LorvaraTORVONIXResourceDefaults.Instance.PreCode(ProjectController.ActiveModel.DesignCode);
				if (LorvaraTORVONIXDesignCode.Eurocode == ProjectController.ActiveModel.DesignCode)
				{
					return this.CreateTooltipUsingDefaults("Reinforcement Bar Yield Stress",
						preFix + "Bar" + LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXBarData>(s => s.Yield),
						"Default value of 500 N/mm² is widely available",
						"Check availability of alternative grades with bar supplier");
				}
				else
				{
					return this.CreateTooltipUsingDefaults("Reinforcement Bar Yield Stress",
						preFix + "Bar" + LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXBarData>(s => s.Yield),
						"Default value of 460 N/mm² is widely available",
						"Check availability of alternative grades with bar supplier");
				}
			}
		}
		/// <summary>
		/// The key has no code prefix, so one range serves both design codes.
		/// </summary>
		public FlowDocument BarAxisDistance
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Reinforcement Axis Distance",
					LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXBarData>(s => s.AxisDistance),
					"The distance between the underside of the composite slab and the centre of the bar");
			}
		}
		#endregion

		#region Stud Data

		/// <summary>
		/// None and 16 and 19 mm have their own text; any other diameter gives an empty document.
		/// </summary>
		public FlowDocument StudDiameter
		{
			get
			{
				if (LorvaraTORVONIXStudDiameter.None == ProjectController.ActiveModel.StutData.Diameter)
				{
					return this.CreateTooltip("Studs - None",
						"The enhancement from thru’ deck welded shear studs will not be incorporated in this design");
				}
				else if (LorvaraTORVONIXStudDiameter._16 == ProjectController.ActiveModel.StutData.Diameter)
				{
					return this.CreateTooltip("Stud Diameter - 16 (mm)",
						"Not normally specified for thru' deck welding method");
				}
				else if (LorvaraTORVONIXStudDiameter._19 == ProjectController.ActiveModel.StutData.Diameter)
				{
					return this.CreateTooltip("Stud Diameter - 19 (mm)",
						"Standard shear stud diameter used for thru' deck welding method",
						"Recommended for general situations");
				}
				return new FlowDocument();
			}
		}

		/// <summary>
		/// Static text explaining both toggle states.
		/// </summary>
		public FlowDocument AccountForStud
		{
			get
			{
				return this.CreateTooltip("Stud account / do not account toggle",
					"Yes - provides an enhancement to the longitudinal shear capacity from the through-deck shear connectors",
					"No - conservatively does not take enhancement of longitudinal shear capacity due to through-deck shear connectors into account");
			}
		}
		#endregion

		#region Fire Data

		/// <summary>
		/// The title embeds the text of the current enum value. A method other than the two handled
		/// ones gets that heading over an empty bullet list.
		/// </summary>
		public FlowDocument FireDesignMethod
		{
			get
			{
				var title = string.Format("Design Method - {0}", ProjectController.ActiveModel.DesignSettings.FireDesignMethod);
				if (LorvaraTORVONIXFireDesignMethod.Simple == ProjectController.ActiveModel.DesignSettings.FireDesignMethod)
				{
					return this.CreateTooltip(title,
						"Fire resistance based on a single layer of standard mesh, continuous over at least one internal support (ie. not single span slab)",
						"Bar reinforcement is not taken into account",
						"See LORVARA publication P056 link");

				}
				else if (LorvaraTORVONIXFireDesignMethod.FireEngineering == ProjectController.ActiveModel.DesignSettings.FireDesignMethod)
				{
					return this.CreateTooltip(title,
						"Fire resistance based on ULS principle",
						"Slab considered to act in bending either as simply supported or continuous element",
						"Bar reinforcement is taken into account",
						"See LORVARA publication P056 link");

				}
				return this.CreateTooltip(title);
			}

		}
		/// <summary>
		/// Points the user to the Fire Engineering method handled in FireDesignMethod's second
		/// branch for periods over two hours.
		/// </summary>
		public FlowDocument FireResistancePeriod
		{
			get
			{
				return this.CreateTooltip("Fire resistance period (min)",
					"For design periods in excess of 2 hours, select the Fire Engineering method");
			}

		}
		#endregion

		#region Design Settings
		/// <summary>
		/// The key has no code prefix, so the same range applies under either design code.
		/// </summary>
		public FlowDocument ProportionOfLiveLoad
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Proportion of occupancy imposed load that is non-permanent", LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.ProportionOfLiveLoad),
					"The fire partial safety factor will be applied to this proportion of the imposed load");
			}
		}
		/// <summary>
		/// The heading word follows the design code (Dead under BS5950, Permanent otherwise), and
		/// the range key is prefixed by PreCode for that code.
		/// </summary>
		public FlowDocument Psf_Dead
		{
			get
			{
				var preFix = LorvaraTORVONIXResourceDefaults.Instance.PreCode(ProjectController.ActiveModel.DesignCode);
				var type = LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode ? "Dead" : "Permanent";
				return this.CreateTooltipUsingDefaults(string.Format("{0} load partial safety factor", type),
					preFix + LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Psf_Dead));
			}
		}

		/// <summary>
		/// Same pattern as Psf_Dead: BS5950 says Imposed, other codes say Variable, and the key
		/// carries the code prefix.
		/// </summary>
		public FlowDocument Psf_Live
		{
			get
			{
				var preFix = LorvaraTORVONIXResourceDefaults.Instance.PreCode(ProjectController.ActiveModel.DesignCode);
				var type = LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode ? "Imposed" : "Variable";
				return this.CreateTooltipUsingDefaults(string.Format("{0} load partial safety factor", type),
					preFix + LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Psf_Live));
			}
		}

		/// <summary>
		/// Only BS5950 gets a superimposed-dead factor tooltip; any other code gets an empty
		/// document.
		/// </summary>
		public FlowDocument Psf_SDead
		{
			get
			{
				if (LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode)
				{
					var preFix = LorvaraTORVONIXResourceDefaults.Instance.PreCode(ProjectController.ActiveModel.DesignCode);
					return this.CreateTooltipUsingDefaults("Superimposed dead load partial safety factor",
						preFix + LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Psf_SDead));
				}
				return new FlowDocument();
			}
		}

		/// <summary>
		/// BS5950 only, as with Psf_SDead. The extra bullets give the permitted reduced factors for
		/// different occupancies.
		/// </summary>
		public FlowDocument Psf_Fire
		{
			get
			{
				if (LorvaraTORVONIXDesignCode.BS5950 == ProjectController.ActiveModel.DesignCode)
				{
					var preFix = LorvaraTORVONIXResourceDefaults.Instance.PreCode(ProjectController.ActiveModel.DesignCode);
					return this.CreateTooltipUsingDefaults("Fire loading partial safety factor",
						preFix + LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Psf_Fire),
						"Applicable to non-permanent imposed loads (1.0 for permanent loads)",
						"For environments other than escape stairs and lobbies BS5950 permits 0.8",
						"For general office environments BS5950 permits 0.5");
				}
				return new FlowDocument();
			}
		}

		/// <summary>
		/// The key has no code prefix; the single bullet names the guide used for the frequency
		/// check.
		/// </summary>
		public FlowDocument NaturalFrqLimit
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Vibration Natural Frequency Limit", LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.NaturalFrqLimit),
					"Dynamic sensitivity is checked in accordance with LORVARA publication P076");
			}
		}

		/// <summary>
		/// Text is independent of the model, and the three psi properties below reuse it.
		/// </summary>
		public FlowDocument BuildingCategory
		{
			get
			{
				return this.CreateTooltip("Psi Factor - Category",
					"The Psi Factors utilised in design load combinations are in accordance with BS EN 1990",
					"Selection of the category of the loaded area will determine the Psi Factors in accordance with Table NA.A1.1 of the UK National Annex to BS EN 1990, based on the usage category of the loaded area");
			}
		}

		/// <summary>
		/// Each of the three psi fields shares the category explanation, and every read builds its
		/// own copy through BuildingCategory.
		/// </summary>
		public FlowDocument Europsf_psi0
		{
			get
			{
				return this.BuildingCategory;
			}
		}
		public FlowDocument Europsf_psi1
		{
			get
			{
				return this.BuildingCategory;
			}
		}
		public FlowDocument Europsf_psi2
		{
			get
			{
				return this.BuildingCategory;
			}
		}

		/// <summary>
		/// The ponding-free and ponding variants share headings but read different range keys, so
		/// only the generated limits and the closing explanation differ between them.
		/// </summary>
		public FlowDocument Def_ConstructionStageNoPondingLimit
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Construction Stage Deflection Limit (span/)",
					LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageNoPondingLimit),
					"This limit is used when ponding of concrete is not taken into account. Ponding will not be included unless the maximum deflection of the most onerous span is greater than Ds/10 where Ds is the overall depth of the composite slab");
			}
		}
		public FlowDocument Def_ConstructionStageNoPondingAbsoluteLimit
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Construction Stage Deflection Limit (mm)",
					LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageNoPondingAbsoluteLimit),
					"This limit is used when ponding of concrete is not taken into account. Ponding will not be included unless the maximum deflection of the most onerous span is greater than Ds/10 where Ds is the overall depth of the composite slab");
			}
		}
		public FlowDocument Def_ConstructionStageLimit
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Construction Stage Deflection Limit (span/)",
					LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageLimit),
					"This limit is used when ponding of concrete is taken into account. Ponding load will be calculated automatically when the maximum deflection of the most onerous span is greater than Ds/10 where Ds is the overall depth of the composite slab");
			}
		}
		public FlowDocument Def_ConstructionStageAbsoluteLimit
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Construction Stage Deflection Limit (mm)",
					LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageAbsoluteLimit),
					"This limit is used when ponding of concrete is taken into account. Ponding load will be calculated automatically when the maximum deflection of the most onerous span is greater than Ds/10 where Ds is the overall depth of the composite slab");
			}
		}
		/// <summary>
		/// The imposed and total limits carry no text of their own; all of their bullets come from
		/// the range lookup.
		/// </summary>
		public FlowDocument Def_ImposedLimit
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Imposed load deflection limits (span/)",
					LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Def_ImposedLimit));
			}
		}
		public FlowDocument Def_ImposedAbsoluteLimit
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Imposed load deflection limits (span/)",
					LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Def_ImposedAbsoluteLimit));
			}
		}
		public FlowDocument Def_TotalLimit
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Total load deflection limit (span/)",
					LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Def_TotalLimit));
			}
		}
		public FlowDocument Def_TotalAbsoluteLimit
		{
			get
			{
				return this.CreateTooltipUsingDefaults("Total load deflection limit (mm)",
					LorvaraReflectProUtil.GetProName<LORVARADataModel.LorvaraTORVONIXDesignSettings>(s => s.Def_TotalAbsoluteLimit));
			}
		}
		#endregion

		#region Tooltip Creator

		/// <summary>
		/// Profile links are added only while the profile section is expanded and the profile name
		/// matches a check. The six general links follow in every case and in a fixed order, so the
		/// document always has at least those entries.
		/// </summary>
		private FlowDocument CreateRelatedLinks()
		{
			FlowDocument doc = new FlowDocument();

			if (this.ProjectController.Profile_IsExpanded &&
				LorvaraTORVONIXResHelper.IsMetFloor55(ProjectController.ActiveModel.ProfileData.Name))
			{
				// An empty tooltip means none is set on the hyperlink; the trailing strings become
				// the bulleted description under the link.
				this.AddLink(doc, "MetFloor® 55 Technical Information", "https://www.floordecks.example/download/MetFloor-55-Data-Sheet.pdf", "",
					ProjectController.ActiveModel.ProfileData.Name, "pack://application:,,,/TORVONIXStyle;component/Images/pdf.gif",
						"MetFloor® 55 is a traditional dovetail re-entrant composite floor deck",
						"Its profile provides an excellent mechanical key into the concrete slab, offering a strong shear bond performance augmented by stiffeners located in the profile trough",
						"MetFloor® 55 presents a virtually flat soffit and a relatively thin slab is required to meet fire design requirements");
			}

			if (this.ProjectController.Profile_IsExpanded &&
				LorvaraTORVONIXResHelper.IsMetFloor60(ProjectController.ActiveModel.ProfileData.Name))
			{
				this.AddLink(doc, "MetFloor® 60 Technical Information", "https://www.floordecks.example/download/MetFloor-60-Data-Sheet.pdf", "",
					ProjectController.ActiveModel.ProfileData.Name, "pack://application:,,,/TORVONIXStyle;component/Images/pdf.gif",
								"MetFloor® 60 is a shallow trapezoidal composite floor deck with exceptional spanning capabilities and reduced concrete usage. The result is a highly cost- effective, attractive, and easy-to-install floor solution ",
								"MetFloor® 60 also provides great acoustic performance - it is engineered with optional closed ends - and excellent fire protection, with no need for filler blocks.  The profile is designed with trough stiffeners and side laps positioned to guarantee centrally placed shear studs ");
			}

			if (this.ProjectController.Profile_IsExpanded &&
				LorvaraTORVONIXResHelper.IsMetFloor80(ProjectController.ActiveModel.ProfileData.Name))
			{
				this.AddLink(doc, "MetFloor® 80 Technical Information", "https://www.floordecks.example/download/MetFloor-80-Data-Sheet.pdf", "",
					ProjectController.ActiveModel.ProfileData.Name, "pack://application:,,,/TORVONIXStyle;component/Images/pdf.gif",
								"MetFloor® 80 is a deeper trapezoidal composite floor deck with even greater spanning capabilities than MetFloor® 60 together with reduced concrete usage. The result is a highly cost- effective, attractive, and easy-to-install floor solution",
								"MetFloor® 80 also provides great acoustic performance - it is engineered with optional closed ends and excellent fire protection, with no need for filler blocks. The profile is designed with trough stiffeners and side laps positioned to guarantee centrally placed shear studs");
			}
			// These entries pass no description lines, so each is followed by an empty list block.
			// The publication entries also pass their full title as the hover tooltip.
			this.AddLink(doc, "TORVONIX Brochure", "http://www.floordecks.example/download/metfloor-brochure.pdf", "", "", "pack://application:,,,/TORVONIXStyle;component/Images/pdf.gif");
			this.AddLink(doc, "LORVARA Publication P300", "http://www.steelguides.example/Handlers/ResourceLookInsideHandler.ashx?ResourceID=30001", "Composite Slabs and Beams Using Steel Decking: Best Practice for Design and Construction", "", "pack://application:,,,/TORVONIXStyle;component/Images/pdf.gif");
			this.AddLink(doc, "LORVARA Publication P076", "http://www.steelguides.example/Handlers/ResourceLookInsideHandler.ashx?ResourceID=7601", "Design Guide on the Vibration of Floors", "", "pack://application:,,,/TORVONIXStyle;component/Images/pdf.gif");
			this.AddLink(doc, "LORVARA Publication P056", "http://www.steelguides.example/Handlers/ResourceLookInsideHandler.ashx?ResourceID=5601", "The Fire Resistance of Composite Floors with Steel Decking (2nd Edition)", "", "pack://application:,,,/TORVONIXStyle;component/Images/pdf.gif");
			this.AddLink(doc, "www.floordecks.example", "http://www.floordecks.example", "", "", "pack://application:,,,/TORVONIXStyle;component/Images/InetDocM.gif");
			this.AddLink(doc, "www.steelguides.example", "http://www.steelguides.example", "", "", "pack://application:,,,/TORVONIXStyle;component/Images/InetDocM.gif");

			return doc;
		}

		/// <summary>
		/// Looks up the range for fieldName in the shared resource defaults, then delegates; the
		/// heading and the extra lines pass through unchanged.
		/// </summary>
		private FlowDocument CreateTooltipUsingDefaults(string heading, string fieldName, params string[] lns)
		{
			var range = LorvaraTORVONIXResourceDefaults.Instance.FindRange(fieldName);
			return this.CreateTooltipUsingDefaults(range, heading, lns);
		}
		/// <summary>
		/// Bullets are built in a fixed order: caller lines, then Min, MinEq, Max and MaxEq bounds,
		/// then typical values, then the default, after which the unit is appended to the heading.
		/// Example: a range with Min 0, Max 10, Default 5 and unit kN/m² under heading 'Finishes
		/// (UDL)' gives 'Should not be less than zero ', 'Should not exceed 10 kN/m²' and 'Default
		/// value is 5 kN/m²' beneath 'Finishes (UDL) (kN/m²)'.
		/// </summary>
		private FlowDocument CreateTooltipUsingDefaults(LorvaraTORVONIXDoubleRange data, string heading, params string[] lns)
		{
			List<string> tmps = new List<string>();

			// The params array is empty when no extras are given; it is null only if a caller
			// passes null explicitly.
			if (null != lns)
			{
				tmps.AddRange(lns);
			}

			// A zero value is written as the word 'zero' with the unit dropped, which leaves a
			// trailing space; any other value is printed with its unit. The same rule is used for
			// every bound and for the default.
			if (data.Min.HasValue)
			{
				tmps.Add(string.Format("Should not be less than {0} {1}", data.Min == 0 ? "zero" : data.Min.ToString(), data.Min == 0 ? "" : data.Unit));
			}
			// MinEq is given the strict 'greater than' wording, while Min above uses 'not less
			// than'.
			if (data.MinEq.HasValue)
			{
				tmps.Add(string.Format("Should be greater than {0} {1}", data.MinEq == 0 ? "zero" : data.MinEq.ToString(), data.MinEq == 0 ? "" : data.Unit));
			}
			if (data.Max.HasValue)
			{
				tmps.Add(string.Format("Should not exceed {0} {1}", data.Max == 0 ? "zero" : data.Max.ToString(), data.Max == 0 ? "" : data.Unit));
			}
			// MaxEq is given the strict 'less than' wording, while Max uses 'not exceed'.
			if (null != data.MaxEq)
			{
				tmps.Add(string.Format("Should be less than {0} {1}", data.MaxEq == 0 ? "zero" : data.MaxEq.ToString(), data.MaxEq == 0 ? "" : data.Unit));
			}
			// Equal typical bounds collapse to one recommended value; for example, 1.5 and 1.5
			// gives 'Recommended value is 1.5' plus the unit, and 1.5 and 3 gives 'Typically 1.5
			// to 3' plus the unit. The range and one-sided typical lines print numbers as they
			// are, without the 'zero' spelling.
			if (data.TypMin.HasValue && data.TypMax.HasValue)
			{
				if (data.TypMin == data.TypMax)
				{
					tmps.Add(string.Format("Recommended value is {0} {1}", data.TypMin == 0 ? "zero" : data.TypMin.ToString(), data.TypMin == 0 ? "" : data.Unit));
				}
				else
				{
					tmps.Add(string.Format("Typically {0} to {1} {2}", data.TypMin, data.TypMax, data.Unit));
				}
			}
			else if (data.TypMin.HasValue)
			{
				tmps.Add(string.Format("Typically not less than {0} {1}", data.TypMin, data.Unit));
			}
			else if (data.TypMax.HasValue)
			{
				tmps.Add(string.Format("Typically up to {0} {1}", data.TypMax, data.Unit));
			}

			// Skipped for the bar-yield heading because BarYield already passes its own
			// code-specific default line.
			if (data.Default.HasValue && heading != "Reinforcement Bar Yield Stress")
			{
				tmps.Add(string.Format("Default value is {0} {1}", data.Default == 0 ? "zero" : data.Default.ToString(), data.Default == 0 ? "" : data.Unit));
			}

			//title
			var title = heading;
			// The unit is added in parentheses only when the range has one; otherwise the heading
			// stays as given.
			if (!string.IsNullOrEmpty(data.Unit))
				title = heading + " (" + data.Unit + ")";
			//result
			return this.CreateTooltip(title, tmps.ToArray());
		}

		/// <summary>
		/// Adds a heading paragraph, then one circle-bulleted list with one paragraph per line. The
		/// list is added even when lines is empty, so a heading-only tooltip still ends with an
		/// empty list. Foreground is set on the document so all of its text inherits the shared
		/// brush.
		/// </summary>
		private FlowDocument CreateTooltip(string heading, params string[] lines)
		{
			FlowDocument doc = new FlowDocument();

			//heading
			Paragraph p = new Paragraph();
			// The run is wrapped in Bold and then Italic, so the heading is both bold and italic.
			p.Inlines.Add(new Italic(new Bold(new Run(heading))));
			p.Margin = thk1;
			p.FontSize = 14;
			doc.Blocks.Add(p);

			List msgList = new List();
			msgList.Margin = thk1;
			msgList.MarkerStyle = TextMarkerStyle.Circle;

			foreach (var line in lines)
			{
				p = new Paragraph();
				p.Margin = thk1;
				p.FontSize = 12;
				p.Inlines.Add(new Run(line));
				msgList.ListItems.Add(new ListItem(p));
			}

			doc.Blocks.Add(msgList);
			doc.Foreground = m_Brush;

			return doc;
		}

		/// <summary>
		/// Attached to every link by AddLink. It hands the absolute URI to Process.Start and marks
		/// the event handled so it is not routed further.
		/// </summary>
		private void hlink_RequestNavigate(object sender, System.Windows.Navigation.RequestNavigateEventArgs e)
		{
			Process.Start(new ProcessStartInfo(e.Uri.AbsoluteUri));
			e.Handled = true;
		}

		/// <summary>
		/// Adds one paragraph with an icon and a hyperlink side by side, optionally followed by a
		/// bulleted description. Both link and image are parsed with the Uri constructor, so they
		/// must be absolute URIs.
		/// </summary>
		private void AddLink(FlowDocument doc, string title, string link, string tooltip, string heading, string image, params string[] lines)
		{
			Paragraph p = new Paragraph();
			p.Margin = thk1;
			Run run = new Run(title);
			p.FontSize = 12;
			// The hyperlink is placed in a TextBlock inside a horizontal StackPanel so it can sit
			// beside the icon within a single inline element.
			Hyperlink hlink = new Hyperlink(run);
			hlink.NavigateUri = new Uri(link);
			// Each link gets the same handler, so every click in the document opens its target the
			// same way.
			hlink.RequestNavigate += new System.Windows.Navigation.RequestNavigateEventHandler(this.hlink_RequestNavigate);
			if (!string.IsNullOrEmpty(tooltip))
			{
				hlink.ToolTip = tooltip;
			}
			StackPanel panel = new StackPanel()
			{
				Orientation = Orientation.Horizontal,
			};
			// A 16×16 icon with a 5-unit right gap that separates it from the link text; its
			// source is loaded from the absolute pack URI passed in image.
			System.Windows.Controls.Image img = new System.Windows.Controls.Image()
			{
				Margin = new Thickness(0, 0, 5, 0),
				Width = 16,
				Height = 16,
				Source = new System.Windows.Media.Imaging.BitmapImage(new Uri(image, UriKind.Absolute))
			};

			panel.Children.Add(img);
			panel.Children.Add(new TextBlock(hlink));

			// A UIElement added to Inlines is wrapped in an InlineUIContainer, which lets the
			// panel sit inside the paragraph text flow.
			p.Inlines.Add(panel);
			doc.Blocks.Add(p);

			// Because lines comes from params, it is an empty array when no descriptions are
			// given, and the list block is still appended with no items.
			if (null != lines)
			{
				List msgList = new List();
				msgList.Margin = thk1;
				msgList.MarkerStyle = TextMarkerStyle.Circle;

				foreach (var line in lines)
				{
					p = new Paragraph();
					p.Margin = thk1;
					p.FontSize = 12;
					p.Inlines.Add(new Run(line));
					msgList.ListItems.Add(new ListItem(p));
				}
				doc.Blocks.Add(msgList);
			}

		}
		#endregion
	}
}
