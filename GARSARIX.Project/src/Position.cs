/*
 * Represents one column position that owns nine sub-objects: common data, stamp, geometry, loads,
 * basement, anchor, results and the two supplementary reinforcements. Each setter except Stampel's
 * moves its PropertyChanged subscription from the old object to the new one, raises an event with
 * the old and new values, and re-raises nested changes under a prefixed name. The derived
 * properties combine geometry, anchor data and the active load to decide bending, edge distance,
 * hole filling, anchorage length and minimum slab thickness. The position is persisted through
 * ISerializable, through an XML fragment, or copied through the base clone. The XML reader writes
 * into existing children, so the constructors must have filled all of them first.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Text;
using System.Windows;
using System.Xml;

using SellaVia;
using SellaVia.Data;
using SellaVia.Measurement;

using GARSARIX.Contracts;

namespace GARSARIX.Project
{
	/// <summary>
	/// Stellt eine einzelne Garsarix Stütze dar.
	/// </summary>
	[Serializable]
	internal class Position : StructurePosition, IPosition, ISerializable
	{
		/// <summary>
		/// The handler delegate is kept out of serialization, so subscribers are not written with
		/// the position and a restored position starts with no listeners.
		/// </summary>
		[field: NonSerialized]
		public event PropertyChangedEventHandler PropertyChanged;

		#region Properties

		/// <summary>
		/// Stored in the inherited Text; string.Equals compares ordinally, so a change in case
		/// alone still raises the event.
		/// </summary>
		public string Name
		{
			get { return Text; }
			set
			{
				if (!string.Equals(Name, value))
				{
					var oldValue = Name;
					var newValue = value;
					Text = newValue;
					firePropertyChanged("Name", oldValue, newValue);
				}
			}
		}

		/// <summary>
		/// Stellt die Allgemeinen Angaben zum Bauteil dar
		/// </summary>
		private ICommon common = null;

		#region Common

		/// <summary>
		/// Allgemeine Angaben der Position
		/// </summary>
		public ICommon Common
		{
			[DebuggerStepThrough]
			get { return common; }
			set
			{
				// Compares references, so assigning a different but equal object still rewires the
				// handlers and raises the event.
				if (!ReferenceEquals(value, Common))
				{
					var oldValue = Common;
					var newValue = value;
					// Unsubscribing first stops the replaced object from still forwarding into
					// this position; subscribing afterwards makes nested changes bubble up as
					// "Common.<name>".
					if(Common != null) Common.PropertyChanged -= OnCommonChanged;
					common = newValue;
					if(Common != null) Common.PropertyChanged += OnCommonChanged;
					firePropertyChanged("Common", oldValue, newValue);
				}
			}
		}

		[DebuggerStepThrough]
		private void OnCommonChanged(object sender, PropertyChangedEventArgs e)
		{
			// A child change named X arrives as "Common.X"; this overload keeps generic args, and
			// with them their old and new values, by cloning them under the new name.
			firePropertyChanged("Common." + e.PropertyName, e);
		}

		#endregion

		/// <summary>
		/// Stellt die Geometrie dar
		/// </summary>
		private IGeometry geometry = null;

		#region Geometry

		/// <summary>
		/// Geometrische Angaben der Position
		/// </summary>
		public IGeometry Geometry
		{
			[DebuggerStepThrough]
			get { return geometry; }
			set
			{
				if (!ReferenceEquals(value, Geometry))
				{
					var oldValue = Geometry;
					var newValue = value;
					if (Geometry != null) Geometry.PropertyChanged -= OnGeomtryChanged;
					geometry = newValue;
					if (Geometry != null) Geometry.PropertyChanged += OnGeomtryChanged;
					firePropertyChanged("Geometry", oldValue, newValue);
				}
			}
		}

		[DebuggerStepThrough]
		private void OnGeomtryChanged(object sender, PropertyChangedEventArgs e)
		{
			firePropertyChanged("Geometry." + e.PropertyName, e);
		}

		#endregion

		#region Basement

		/// <summary>
		/// Stell die Bzeogenen Daten des Bauteils dar
		/// </summary>
		private IBasement basement = null;

		/// <summary>
		/// Bezogene Bodenplattendaten
		/// </summary>
		public IBasement Basement
		{
			[DebuggerStepThrough]
			get => basement;
			set
			{
				if (!ReferenceEquals(value, Basement))
				{
					var oldValue = Basement;
					var newValue = value;
					if (Basement != null) Basement.PropertyChanged -= OnBasementChanged;
					basement = newValue;
					if (Basement != null) Basement.PropertyChanged += OnBasementChanged;
					firePropertyChanged("Basement", oldValue, newValue);
				}
			}
		}

		[DebuggerStepThrough]
		private void OnBasementChanged(object sender, PropertyChangedEventArgs e)
		{
			firePropertyChanged("Basement." + e.PropertyName, e);
		}
		#endregion

		/// <summary>
		/// Stellt die Ankerdaten des Bauteils dar
		/// </summary>
		private IGarsarixAnchor anchor = null;

		/// <summary>
		/// Anker Daten
		/// </summary>
		public IGarsarixAnchor GarsarixAnchor
		{
			[DebuggerStepThrough]
			get => anchor;
			set
			{
				if (!ReferenceEquals(value, GarsarixAnchor))
				{
					var oldValue = GarsarixAnchor;
					var newValue = value;
					if (GarsarixAnchor != null) GarsarixAnchor.PropertyChanged -= OnGarsarixAnchorChanged;
					anchor = newValue;
					if (GarsarixAnchor != null) GarsarixAnchor.PropertyChanged += OnGarsarixAnchorChanged;
					firePropertyChanged("GarsarixAnchor", oldValue, newValue);
				}
			}
		}

		[DebuggerStepThrough]
		private void OnGarsarixAnchorChanged(object sender, PropertyChangedEventArgs e)
		{
			firePropertyChanged("GarsarixAnchor." + e.PropertyName, e);
		}

		/// <summary>
		/// Stellt die Belastung des Bauetiles dar
		/// </summary>
		private IPositionLoads loads = null;

		#region Loads

		/// <summary>
		/// Stell die Belastung des Bauteiles dar
		/// </summary>
		public IPositionLoads Loads
		{
			[DebuggerStepThrough]
			get => loads;
			set
			{
				if (!ReferenceEquals(value, Loads))
				{
					var oldValue = Loads;
					var newValue = value;
					if (Loads != null) Loads.PropertyChanged -= OnLoadsChanged;
					loads = newValue;
					if (Loads != null) Loads.PropertyChanged += OnLoadsChanged;
					firePropertyChanged("Loads", oldValue, newValue);
				}
			}
		}

		[DebuggerStepThrough]
		private void OnLoadsChanged(object sender, PropertyChangedEventArgs e)
		{
			firePropertyChanged("Loads." + e.PropertyName, e);
		}

		#endregion

		#region Results

		/// <summary>
		/// Stellt die Anwendungsresultate dar.
		/// </summary>
		private IResults results = null;

		/// <summary>
		/// Stellt die Anwendungsresultate dar.
		/// </summary>
		public IResults Results
		{
			[DebuggerStepThrough]
			get { return results; }
			set
			{
				// Compares against the field rather than the property; this is the same value
				// because the getter returns the field.
				if (!ReferenceEquals(value, results))
				{
					var oldValue = results;
					var newValue = value;
					if (Results != null) Results.PropertyChanged -= OnResultsChanged;
					results = newValue;
					if (Results != null) Results.PropertyChanged += OnResultsChanged;
					firePropertyChanged("Results", oldValue, newValue);
				}
			}
		}

		[DebuggerStepThrough]
		private void OnResultsChanged(object sender, PropertyChangedEventArgs e)
		{
			firePropertyChanged("Results." + e.PropertyName, e);
		}

		#endregion

		/// <summary>
		/// Stellt die Zusätzliche Bewehrung dar welche unterhalb des Schraubenkopfes angeordnet ist.
		/// </summary>
		private ISupplementaryReinforcementT supreT = null;

		#region SupReT

		/// <summary>
		/// Stellt die Zusätzliche Bewehrung dar welche unterhalb des Schraubenkopfes angeordnet ist.
		/// </summary>
		public ISupplementaryReinforcementT SupReT
		{
			[DebuggerStepThrough]
			get => supreT;
			set
			{
				if (!ReferenceEquals(value, supreT))
				{
					var oldValue = supreT;
					var newValue = value;
					if (SupReT != null) SupReT.PropertyChanged -= OnSupReTChanged;
					supreT = newValue;
					if (SupReT != null) SupReT.PropertyChanged += OnSupReTChanged;
					firePropertyChanged("SupReT", oldValue, newValue);
				}
			}
		}

		[DebuggerStepThrough]
		private void OnSupReTChanged(object sender, PropertyChangedEventArgs e)
		{
			firePropertyChanged("SupReT." + e.PropertyName, e);
		}
		#endregion

		private ISupplementaryReinforcementS supreS = null;

		#region SupReS

		public ISupplementaryReinforcementS SupReS
		{
			[DebuggerStepThrough]
			get => supreS;
			set
			{
				if (!ReferenceEquals(value, supreS))
				{
					var oldValue = supreS;
					var newValue = value;
					if (SupReS != null) SupReS.PropertyChanged -= OnSupReSChanged;
					supreS = newValue;
					if (SupReS != null) SupReS.PropertyChanged += OnSupReSChanged;
					firePropertyChanged("SupReS", oldValue, newValue);
				}
			}
		}

		[DebuggerStepThrough]
		private void OnSupReSChanged(object sender, PropertyChangedEventArgs e)
		{
			firePropertyChanged("SupReS." + e.PropertyName, e);
		}
		#endregion

		/// <summary>
		/// Stellt den Stempel dar
		/// </summary>
		private IStamp stampel = null;
		/// <summary>
		/// Stempel der Position
		/// </summary>
		public IStamp Stampel
		{
			[DebuggerStepThrough]
			get => stampel;
			set
			{
				if (!ReferenceEquals(value, Stampel))
				{
					var oldValue = Stampel;
					var newValue = value;
					// Unlike the other parts, the stamp gets no PropertyChanged subscription, so
					// only replacing it raises an event, not changes inside it.
					stampel = newValue;
					firePropertyChanged("Stampel", oldValue, newValue);
				}
			}
		}

		/// <summary>
		/// False when there is no active load. Otherwise it checks whether the mean of the anchor
		/// points is off the centre of their bounding box on each axis and combines this with the
		/// axial force and moments. It requires Loads and Geometry to be set, and an empty anchor
		/// list throws at the first index access.
		/// </summary>
		public bool IsBiaxialBending
		{
			get
			{
				IDesignLoad curLoad = null;
				curLoad = Loads.ActiveLoad;
				if (curLoad == null) return false;
				else
				{
					Vector boxCentre = new Vector();
					Vector anchorMean = new Vector();
					int iNoAnchors = Geometry.AnchorPts.Count;
					double sumX = 0, sumY = 0;

					// Seeded as a zero-size rectangle at the first point, so the union spans
					// exactly the anchor points and not the origin.
					Rect anchorBox = new Rect(Geometry.AnchorPts[0], Geometry.AnchorPts[0]);
					for (int i = 0; i < iNoAnchors; i++)
					{
						sumX += Geometry.AnchorPts[i].X;
						sumY += Geometry.AnchorPts[i].Y;
						anchorBox.Union(Geometry.AnchorPts[i]);
					}
					// Example: anchors (0,0), (100,0) and (0,100) give a box centre of (50,50) and
					// a mean of about (33.3,33.3). Both offsets are about 16.7, which is above
					// eps, so any nonzero Nd returns true at the first test.
					boxCentre.X = (anchorBox.Left + anchorBox.Right) / 2;
					boxCentre.Y = (anchorBox.Top + anchorBox.Bottom) / 2;
					anchorMean.X = sumX / iNoAnchors;
					anchorMean.Y = sumY / iNoAnchors;
					double offcx = Math.Abs(anchorMean.X - boxCentre.X);
					double offcy = Math.Abs(anchorMean.Y - boxCentre.Y);
					double eps = 0.001;
					// Any one pairing is enough: Nd with both offsets, Nd with the y offset and
					// My, Nd with the x offset and Mx, Mx with the y offset, My with the x offset,
					// or Mx with My together.
					if (curLoad.Nd[Pointload.kN] != 0 &&
							offcy > eps && offcx > eps)
						return true;
					if (curLoad.Nd[Pointload.kN] != 0 &&
							offcy > eps && curLoad.My[PointMoment.kNm] != 0)
						return true;
					if (curLoad.Nd[Pointload.kN] != 0 &&
							offcx > eps && curLoad.Mx[PointMoment.kNm] != 0)
						return true;
					if (curLoad.Mx[PointMoment.kNm] != 0 &&
							offcy > eps)
						return true;
					if (curLoad.My[PointMoment.kNm] != 0 &&
							offcx > eps)
						return true;
					if (curLoad.Mx[PointMoment.kNm] != 0 &&
							curLoad.My[PointMoment.kNm] != 0)
						return true;
					return false;
				}
			}
		}

		public bool IsToFillHoles
		{
			get
			{
				// Returns false only when the layout is none of those listed and there are also
				// fewer than six anchor points; a listed layout or six or more points passes on.
				if (Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_6 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_6_4 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_6_3 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_6_4a &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_6_2 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_8 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_8_5 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_8_3 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_8_5 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_8 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_6_2 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_6&&
						geometry.AnchorPts.Count < 6)
					return false;

				// Filling is only ever required near an edge; far from all edges the result is
				// false.
				if (IsNearToEdge)
				{
					if (Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_6 ||
							Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_8_5 || Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_6_2)
						return true;
					// Layouts outside this set return true at once, including unlisted layouts
					// that got past the first test by having six or more points. From here on only
					// 6_4, 6_3, 6_4a, 8 and 8_3 go on to the load checks.
					if (Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_6_4 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_6_3 && Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_6_4a &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_8 && Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_8_3 &&
						Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_8_5)
						return true;
					if (Loads.ActiveLoad == null)
						return false;
					if (Loads.ActiveLoad.Mz[PointMoment.kNm] != 0)
						return true;
					if (Loads.ActiveLoad.Vx[Pointload.kN] != 0 && Loads.ActiveLoad.Vy[Pointload.kN] != 0)
						return true;
					// With shear in x only, the first hole point with Y above 1e-5 gives true. The
					// first point with only X above 1e-5 gives false if the LD or LU edge flag is
					// set, otherwise true. Points near zero on both axes are skipped.
					if (Loads.ActiveLoad.Vx[Pointload.kN] != 0)
					{
						foreach (Vector pt in Geometry.HolePts)
						{
							if (pt.Y > 0.00001) return true;

							if (pt.X > 0.00001)
							{
								if ((Geometry.Edges & MainPointEdge.LD) != 0 ||
										(Geometry.Edges & MainPointEdge.LU) != 0)
									return false;
								return true;
							}
						}
					}
					// Reached with nonzero Vy only when Vx is zero or no hole point decided above;
					// this mirrors the x case, with the axes swapped and the RD and RU flags.
					if (Loads.ActiveLoad.Vy[Pointload.kN] != 0)
					{
						foreach (Vector pt in Geometry.HolePts)
						{
							if (pt.X > 0.00001) return true;

							if (pt.Y > 0.00001)
							{
								if ((Geometry.Edges & MainPointEdge.RD) != 0 ||
										(Geometry.Edges & MainPointEdge.RU) != 0)
									return false;
								return true;
							}
						}
					}

					return false;
				}
				else
					return false;
			}
		}

		public bool IsNearToEdge
		{
			get
			{
				// Example: Hef 100 and Dnom 12 give min(1000, 720) = 720, compared against the
				// millimetre edge distances.
				double minH = Math.Min(anchor.Hef * 10, anchor.Dnom * 60);
				// Near when any edge whose flag is set in Edges has a distance of at most minH;
				// edges without a flag are ignored. The pairs are C1 with LU, C2 with RU, C3 with
				// LD and C4 with RD. It reads the anchor field directly, so an anchor must be set.
				if ((Geometry.C1[Linear.mm] > minH || (Geometry.Edges & MainPointEdge.LU) != MainPointEdge.LU) &&
					(Geometry.C2[Linear.mm] > minH || (Geometry.Edges & MainPointEdge.RU) != MainPointEdge.RU) &&
					(Geometry.C3[Linear.mm] > minH || (Geometry.Edges & MainPointEdge.LD) != MainPointEdge.LD) &&
					(Geometry.C4[Linear.mm] > minH || (Geometry.Edges & MainPointEdge.RD) != MainPointEdge.RD))
					return false;
				return true;
			}
		}

		public bool IsNearToEdgeFire
		{
			get
			{
				// Applies only to an active load of type FIRE; every other case reports false.
				if (Loads.ActiveLoad == null || Loads.ActiveLoad.Type != ELoadType.FIRE)
					return false;

				// Same edge and flag pairing as IsNearToEdge with a smaller limit; for example,
				// Hef 100 gives 50.
				double minH = anchor.Hef * 0.50;
				if ((Geometry.C1[Linear.mm] > minH || (Geometry.Edges & MainPointEdge.LU) != MainPointEdge.LU) &&
					(Geometry.C2[Linear.mm] > minH || (Geometry.Edges & MainPointEdge.RU) != MainPointEdge.RU) &&
					(Geometry.C3[Linear.mm] > minH || (Geometry.Edges & MainPointEdge.LD) != MainPointEdge.LD) &&
					(Geometry.C4[Linear.mm] > minH || (Geometry.Edges & MainPointEdge.RD) != MainPointEdge.RD))
					return false;
				return true;

			}
		}
		/// <summary>
		/// Defaults to "8.8". The getter falls back to it and the setter ignores null, so the
		/// property never returns null.
		/// </summary>
		private string screwstrengthclass = "8.8";

		public string ScrewStrengthClass
		{
			get { return screwstrengthclass ?? "8.8"; }
			set
			{
				if (!string.Equals(ScrewStrengthClass, value) && value != null)
				{
					var oldValue = ScrewStrengthClass;
					var newValue = value;
					screwstrengthclass = newValue;
					firePropertyChanged("ScrewStrengthClass", oldValue, newValue);
				}
			}
		}

		public double SupReTAnchorageLength(out double dH, out double dR)
		{
			dH = 0;
			// Starts from the number after the first character, so "M16" parses to 16. The table
			// below overrides this for the listed threads, an unlisted thread keeps its parsed
			// number, and a non-numeric tail leaves 0.
			double.TryParse(anchor.Thread.Substring(1), out dH);

			switch (anchor.Thread)
			{
				case "M10":
					dH = 14;
					break;
				case "M12":
					dH = 18;
					break;
				case "M16":
					dH = 22;
					break;
				case "M20":
					dH = 28;
					break;
				case "M24":
					dH = 32;
					break;
				case "M30":
					dH = 40;
					break;
				case "M36":
					dH = 48;
					break;
				case "M42":
					dH = 54;
					break;
			}
			// Example: M16 with ReT_Ds 12, Hef 200 and Cnom 30 gives dH 22 and dR = 6 + 11 + 20 =
			// 37, below the cap of 150. Then hR = 200 − 24.67 − 30 = 145.33, under the second cap
			// of 170.
			dR = 0.5 * SupReT.ReT_Ds + 0.5 * dH + 20;
			dR = Math.Min(dR, 0.75 * anchor.Hef);
			double hR = anchor.Hef - dR / 1.5 - Basement.Cnom[Linear.mm];
			hR = Math.Min(hR, anchor.Hef - Basement.Cnom[Linear.mm]);
			return hR;
		}

		public double MinBasementT
		{

			get
			{
				// Only for the three listed anchor types with an M30 thread and a length of
				// exactly 140 mm does the result get a floor of 180. For example, Hnom 140 and
				// Cnom 25 give 165, which is raised to 180.
				if ((GarsarixAnchor.AnchorType == EAnchorType.HALFENi_SPIEG_MESSING
					|| GarsarixAnchor.AnchorType == EAnchorType.HALFENi_GLATT_MESSING
					|| GarsarixAnchor.AnchorType == EAnchorType.HALFENi_GEWEIT_MESSING))
				{
					if (GarsarixAnchor.Thread == "M30" && GarsarixAnchor.Length[Linear.mm] == 140)
						return Math.Max(180, GarsarixAnchor.Hnom + Basement.Cnom[Linear.mm]);
				}
				return GarsarixAnchor.Hnom + Basement.Cnom[Linear.mm];
			}
		}

		#endregion

		#region constructors

		/// <summary>
		/// Standard Constructor.
		/// </summary>
		public Position()
		{
			// Every part is assigned through its setter, so the child subscriptions are in place
			// from the start; the events raised here reach no listeners yet.
			Common = new Common();
			Stampel = new Stamp();
			Geometry = new Geometry();
			Loads = new PositionLoads();
			Basement = new Basement();
			GarsarixAnchor = new GarsarixAnchor();
			Results = new Results();
			SupReT = new SupplementaryReinforcementT();
			SupReS = new SupplementaryReinforcementS();
		}

		/// <summary>
		/// Serialisatio Constructor.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected Position(SerializationInfo info, StreamingContext context)
		{
			// The keys must match GetObjectData, including "Stamp" for Stampel. Going through the
			// setters re-attaches the child handlers, which were not serialized. A null strength
			// class is ignored by the setter and keeps "8.8".
			Name = info.GetString("Name");
			Common = (ICommon)info.GetValue("Common", typeof(ICommon));
			Stampel = (IStamp)info.GetValue("Stamp", typeof(IStamp));
			Geometry = (IGeometry)info.GetValue("Geometry", typeof(IGeometry));
			Loads = (IPositionLoads)info.GetValue("Loads", typeof(IPositionLoads));
			Basement = (IBasement)info.GetValue("Basement", typeof(IBasement));
			GarsarixAnchor = (IGarsarixAnchor)info.GetValue("GarsarixAnchor", typeof(IGarsarixAnchor));
			Results = (IResults)info.GetValue("Results", typeof(IResults));
			SupReT = (ISupplementaryReinforcementT)info.GetValue("SupReT", typeof(ISupplementaryReinforcementT));
			SupReS = (ISupplementaryReinforcementS)info.GetValue("SupReS", typeof(ISupplementaryReinforcementS));
			ScrewStrengthClass = (string)info.GetValue(nameof(ScrewStrengthClass), typeof(string));
		}
		#endregion
		#region clone
		public IPosition Clone()
		{
			// The base result is cast with as, so a result that is not an IPosition comes back as
			// null.
			return base.Clone() as IPosition;
		}


		object ICloneable.Clone()
		{
			return base.Clone();
		}
		#endregion
		#region Xml
		/// <summary>
		/// Returns an XML string of all properties that are relevant for serialization.
		/// </summary>
		/// <returns></returns>
		public override string GetXMLValues()
		{
			// Appends the child fragments in a fixed order followed by the strength class, adding
			// no enclosing element. Every child must be non-null here.
			StringBuilder properties = new StringBuilder();

			properties.Append(common.GetXMLValues());
			properties.Append(stampel.GetXMLValues());
			properties.Append(geometry.GetXMLValues());
			properties.Append(loads.GetXMLValues());
			properties.Append(basement.GetXMLValues());
			properties.Append(anchor.GetXMLValues());
			properties.Append(results.GetXMLValues());
			properties.Append(supreT.GetXMLValues());
			properties.Append(supreS.GetXMLValues());
			properties.Append(XML.ValueString("ScrewStrengthClass", screwstrengthclass));

			return properties.ToString();
		}

		/// <summary>
		/// Sets all properties of this Class, that are read from the whole project XML.
		/// </summary>
		/// <returns></returns>
		public override void SetXMLValues(XmlNode xmlNode)
		{
			// A null node leaves everything unchanged; otherwise each existing child reads its own
			// values from the same node.
			if (xmlNode == null)
				return;

			common.SetXMLValues(xmlNode);
			stampel.SetXMLValues(xmlNode);
			geometry.SetXMLValues(xmlNode);
			loads.SetXMLValues(xmlNode);
			basement.SetXMLValues(xmlNode);
			anchor.SetXMLValues(xmlNode);
			results.SetXMLValues(xmlNode);
			supreT.SetXMLValues(xmlNode);
			supreS.SetXMLValues(xmlNode);
			// Writes the field directly with "8.8" as the default value, bypassing the setter, so
			// no ScrewStrengthClass change event is raised.
			screwstrengthclass = xmlNode.SelectSingleNode("ScrewStrengthClass").GetAttributes("value", "8.8");
		}
		#endregion

		#region SerialisationInfo

		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Records the runtime type, so a derived instance is rebuilt as that type by the
			// serialization constructor.
			info.SetType(GetType());

			info.AddValue("Name", Name);
			info.AddValue("Common", Common);
			info.AddValue("Stamp", Stampel);
			info.AddValue("Geometry", Geometry);
			info.AddValue("Loads", Loads);
			info.AddValue("Basement", Basement);
			info.AddValue("GarsarixAnchor", GarsarixAnchor);
			info.AddValue("Results", Results);
			info.AddValue("SupReT", SupReT);
			info.AddValue("SupReS", SupReS);
			info.AddValue(nameof(ScrewStrengthClass), ScrewStrengthClass);
		}

		#endregion
		#region Events
		/// <summary>
		/// FirePropertyChanged with only a name
		/// </summary>
		/// <param name="propertyName"></param>
		protected virtual void firePropertyChanged(string propertyName)
		{
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));

		}
		/// <summary>
		/// FirePropertyChanged with a name and old and new value
		/// </summary>
		/// <param name="propertyName"></param>
		/// <param name="oldValue"></param>
		/// <param name="newValue"></param>
		protected virtual void firePropertyChanged<T>(string propertyName, T oldValue, T newValue)
		{
			// Carries the old and new values in the contract's generic args, so listeners can see
			// what was replaced.
			PropertyChanged?.Invoke(this, new GARSARIX.Contracts.PropertyChangedEventArgs<T>(propertyName, oldValue, newValue));
		}
		/// <summary>
		/// FirePropertyChanged with sender and a PropertyChangedEventArgs
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="args"></param>
		protected virtual void firePropertyChanged(object sender, PropertyChangedEventArgs args)
		{
			// Passes the original sender and args through unchanged.
			PropertyChanged?.Invoke(sender, args);
		}

		protected virtual void firePropertyChanged(string propertyName, PropertyChangedEventArgs args)
		{
			if (PropertyChanged != null)
			{
				// Plain args are re-raised as new args under the prefixed name, with this position
				// as sender.
				if (!args.GetType().IsGenericType)
				{
					PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
				}
				else
				{
					// senden des Message-Events
					var methodInfo = args.GetType().GetMethod("Clone", new[] { typeof(string) });
					// Generic args are copied through their public Clone(string), found by
					// reflection on the runtime type and called with the prefixed name; an args
					// type without that method leaves methodInfo null.
					var myargs = (PropertyChangedEventArgs)methodInfo.Invoke(args, new object[] { propertyName });
					if (PropertyChanged != null) PropertyChanged(this, myargs);
				}
			}
		}
		#endregion

		#region Equals Methods
		public bool Equals(IPosition position)
		{
			// Null gives false; otherwise the name, eight parts and the strength class are
			// compared member by member, while Results is not part of the comparison.
			return !ReferenceEquals(position, null)
				&& Name.Equals(position.Name)
				&& Common.Equals(position.Common)
				&& Stampel.Equals(position.Stampel)
				&& Geometry.Equals(position.Geometry)
				&& Loads.Equals(position.Loads)
				&& Basement.Equals(position.Basement)
				&& GarsarixAnchor.Equals(position.GarsarixAnchor)
				&& SupReT.Equals(position.SupReT)
				&& SupReS.Equals(position.SupReS)
				&& ScrewStrengthClass == position.ScrewStrengthClass;
		}
		#endregion

	}
}
