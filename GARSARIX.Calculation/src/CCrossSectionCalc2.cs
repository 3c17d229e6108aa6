/*
 * Computes the concrete and bolt resultants of a rectangular plate section under a linear strain
 * profile for a given load direction, and turns them into moments. AddVertex builds the plate
 * corners and edge midpoints and projects them onto the load direction. It keeps the largest
 * projected coordinate as the reference line and sorts the normalized angle into caseNr. The point
 * overload of AddBolt then measures each bolt from that line and from the centroid. With
 * ConcreteStrain, NeutralAxisDepth and the moduli set by the caller, NormalForcesinBolts and
 * NormalForcesinConcrete store forces and the compression point, which MomentsByBolts and
 * MomentsByConcrete then read, so the force methods must run first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace GARSARIX.Calculation {
    class CCrossSectionCalc2 {
        /// <summary>
        /// Set by AddVertex from the rectangle height, while PlateHeight takes the rectangle width;
        /// the concrete formulas use PlateHeight as the plate extent along X and PlateWidth as the
        /// extent along Y.
        /// </summary>
        public double PlateWidth;
        public double PlateHeight;
        public double ConcreteUltimateStrain;
        public double ConcreteModulus;
        public double SteelModulus;
        public double DesignMoment;
        public double DesignNormalForce;
        public List<CBoltCalc> m_arrBolts;
        public double BoltTensionDistance;
        public double SteelStrain;
        /// <summary>
        /// Depth of the compression zone, measured along the load direction from the reference
        /// line; it is compared with bolt distances, xMax, xMin and the projected plate depth to
        /// choose strains and the stress block shape.
        /// </summary>
        public double NeutralAxisDepth;
        /// <summary>
        /// Strain at the compressed edge or corner; the concrete methods treat only negative values
        /// as compression and return zero force for zero or positive values.
        /// </summary>
        public double ConcreteStrain;
        /// <summary>
        /// Written by NormalForcesinConcrete1 as the strain at the far edge when the whole section
        /// is compressed.
        /// </summary>
        public double ConcreteTensionStrain;
        public bool m_bEquilibriumN;
        public bool m_bEquilibriumM;
        /// <summary>
        /// Largest projected coordinate X*sin(alpha)+Y*cos(alpha) of the plate points, written by
        /// AddVertex; bolt distances and the concrete lever are measured from this line.
        /// </summary>
        public double CenterOfGravityDistance;
        public double m_alpha0;
        /// <summary>
        /// Angle between the load direction and the nearest plate axis, always in [0, pi/2]; the
        /// inclined formulas divide by its sine and cosine.
        /// </summary>
        public double m_alpha;
        public double m_beta;
        /// <summary>
        /// Rotated points stored as (g, f); AddVertex appends to it and only ClearAll empties it.
        /// </summary>
        public List<Point> m_arrPPoints;
        /// <summary>
        /// 0 to 3 mean an inclined direction whose compressed corner is platePts[caseNr]; 4 to 7
        /// mean a direction within the tolerance of a plate axis.
        /// </summary>
        public int caseNr;		
		/// <summary>
		/// Unrotated plate points: corners Left-Top, Right-Top, Right-Bottom, Left-Bottom at 0 to
		/// 3, edge midpoints at 4 to 7.
		/// </summary>
		public List<Point> platePts;
		/// <summary>
		/// In unrotated plate coordinates; System.Windows.Point is a struct, and because this is a
		/// field its X and Y can be assigned in place.
		/// </summary>
		public Point ResultantCompressionPoint;
		public Point ResultantTensionPoint;
		public double MomentX;
		public double MomentY;
		/// <summary>
		/// Bolt moments about the centroid axes, recomputed by MomentsByBolts.
		/// </summary>
		public double SteelMomentX;
		public double m_Msresy;
		public double ConcreteMomentX;
		public double m_Mcresy;
		/// <summary>
		/// Total bolt force from NormalForcesinBolts and concrete force from the concrete methods,
		/// negative for compression.
		/// </summary>
		public double m_Nsres;
		public double m_Ncres;

		/// <summary>
		/// Bolt positions relative to the centroid with Y flipped, one per bolt added through the
		/// point overload of AddBolt, index-aligned with m_arrBolts.
		/// </summary>
		public List<Point> anchorPts;
		public double CentroidX;
		public double CentroidY;
		public Point midAnchorGr;
		public Point cgAnchorGr;
		public double midD;

        public CCrossSectionCalc2() {            
            PlateWidth = 0.0;
            PlateHeight = 0.0;            
            ConcreteUltimateStrain = 0.0;
            ConcreteModulus = 0.0;
            SteelModulus = 0.0;
            DesignMoment = 0.0;
            DesignNormalForce = 0.0;
            m_arrBolts = new List<CBoltCalc>();
            BoltTensionDistance = 0.0;
            SteelStrain = 0.0;
            NeutralAxisDepth = 0;
            ConcreteStrain = 0;
            ConcreteTensionStrain = 0;
            m_bEquilibriumN = false;
            m_bEquilibriumM = false;
            CenterOfGravityDistance = 0.0;
            m_alpha0 = 0.0;
            m_alpha = 0.0;
            m_beta = 0.0;
            m_arrPPoints = new List<Point>();
            platePts = new List<Point>();
            ResultantCompressionPoint = new Point();
            ResultantTensionPoint = new Point();
			MomentX = 0.0;
            MomentY = 0.0;
            SteelMomentX = 0.0;
            m_Msresy = 0.0;
            ConcreteMomentX = 0.0;
            m_Mcresy = 0.0;
            m_Nsres = 0.0;
			m_Ncres = 0.0;

			anchorPts = new List<Point>();
			CentroidX = 0.0;
			CentroidY = 0.0;

		}
		/// <summary>
		/// Must run before the point overload of AddBolt and before any force method, since it sets
		/// platePts, the reference line, the centroid, the plate sizes, m_alpha and caseNr. It
		/// returns the count of m_arrPPoints, which is not cleared here, so the count is 8 after
		/// ClearAll and grows by 8 on each later call.
		/// </summary>
		public int AddVertex(Rect rc, double alpha) {
			// Angle tolerance in radians: an angle closer than this to a multiple of pi/2 is
			// treated as axis-aligned and gets caseNr 4 to 7.
			double dReference = 0.0001;
            // Corners come first so the concrete methods can address them by index 0 to 3.
            platePts.Clear();
			platePts.Add(new Point(rc.Left, rc.Top));
			platePts.Add(new Point(rc.Right, rc.Top));
			platePts.Add(new Point(rc.Right,rc.Bottom));
			platePts.Add(new Point(rc.Left, rc.Bottom));
            platePts.Add(new Point((rc.Left + rc.Right) / 2.0, rc.Top));
            platePts.Add(new Point(rc.Right, (rc.Top + rc.Bottom) / 2.0));
            platePts.Add(new Point((rc.Left + rc.Right) / 2.0, rc.Bottom));
            platePts.Add(new Point(rc.Left, (rc.Top + rc.Bottom) / 2.0));

            double maxX = Double.MinValue;
            double maxY = Double.MinValue;
            double minX = Double.MaxValue;
            double minY = Double.MaxValue;
            for (int i = 0; i < platePts.Count; i++) {
				// f is the coordinate along the load direction and g the one across it; alpha = 0
				// gives f = Y and g = X, and alpha = pi/2 gives f = X and g = -Y.
				double fValue = platePts[i].X * Math.Sin(alpha) + platePts[i].Y * Math.Cos(alpha);
				double gValue = platePts[i].X * Math.Cos(alpha) - platePts[i].Y * Math.Sin(alpha);
                m_arrPPoints.Add(new Point(gValue,fValue));				
                maxX = Math.Max(maxX, gValue);
                maxY = Math.Max(maxY, fValue);
                minX = Math.Min(minX, gValue);
                minY = Math.Min(minY, fValue);
            }
			// The reference line is the largest f over all eight points. Example: a rectangle
			// spanning 0 to 0.4 in X and 0 to 0.3 in Y with alpha = 0 gives f = Y and a reference
			// of 0.3.
			CenterOfGravityDistance = maxY;


			// Centre of the unrotated rectangle; AddBolt and the moment methods measure positions
			// from it.
			CentroidX = (rc.Left + rc.Right)/2.0;
			CentroidY = (rc.Top + rc.Bottom) / 2.0;

			// Projects midAnchorGr with the same f formula; this class never assigns midAnchorGr,
			// so it is (0, 0) unless set from outside.
			midD = midAnchorGr.X * Math.Sin(alpha) + midAnchorGr.Y * Math.Cos(alpha);
			PlateHeight = rc.Width;
            PlateWidth = rc.Height;
            // Reduces angles at or above 2*pi and raises angles at or below -pi/2 by 2*pi. Other
            // negative angles are handled by the last branch.
            while (alpha >= 2.0 * Math.PI)
                alpha -= 2.0 * Math.PI;
            while (alpha <= -Math.PI / 2.0)
                alpha += 2.0 * Math.PI;
            // The normalized angle lies in (-pi/2, 2*pi) and differs from the raw angle only by
            // whole turns, so its sine and cosine match those used for the bolts.
            m_alpha0 = alpha;
            // Each quarter turn maps to one corner case, and m_alpha is the remaining angle to the
            // nearest axis. Example: alpha = 2*pi/3 gives caseNr 1 and m_alpha = pi/6; alpha =
            // -0.3 gives caseNr 3 and m_alpha of about 1.271. Near-axis angles are overridden to 4
            // (near pi), 5 (near pi/2), 6 (near 0 or 2*pi) and 7 (near 3*pi/2). This keeps m_alpha
            // for cases 0 to 3 at least 0.0001 away from 0 and pi/2.
            if (alpha >= 0 && alpha < Math.PI / 2.0) {
                m_alpha = Math.PI / 2.0 - alpha;
                caseNr = 2;
                if (Math.Abs(alpha) < dReference)
                    caseNr = 6;
                if (Math.Abs(alpha - Math.PI / 2.0) < dReference)
                    caseNr = 5;
            } else if (alpha >= Math.PI / 2.0 && alpha < Math.PI) {
                m_alpha = alpha - Math.PI / 2.0;
                caseNr = 1;
                if (Math.Abs(alpha - Math.PI / 2.0) < dReference)
                    caseNr = 5;
                if (Math.Abs(alpha - Math.PI) < dReference)
                    caseNr = 4;
            } else if (alpha >= Math.PI && alpha < Math.PI * 1.5) {
                m_alpha = Math.PI * 1.5 - alpha;
                caseNr = 0;
                if (Math.Abs(alpha - Math.PI) < dReference)
                    caseNr = 4;
                if(Math.Abs(alpha - Math.PI * 1.5) < dReference)
                    caseNr = 7;
            } else if (alpha >= Math.PI * 1.5 && alpha < 2 * Math.PI) {
                m_alpha = alpha - Math.PI * 1.5;
                caseNr = 3;
                if (Math.Abs(alpha - Math.PI*1.5) < dReference)
                    caseNr = 7;
                if (Math.Abs(alpha - 2*Math.PI) < dReference)
                    caseNr = 6;

            } else if(alpha < 0 && alpha > -Math.PI / 2.0) {
                m_alpha = alpha + Math.PI / 2.0;
                caseNr = 3;
                if(Math.Abs(alpha + Math.PI/2.0) < dReference)
                    caseNr = 7;
                if(Math.Abs(alpha) < dReference)
                    caseNr = 6;
            }

			return m_arrPPoints.Count;
        }

        /// <summary>
        /// Takes the distance as given and adds no entry to anchorPts. MomentsByBolts reads
        /// anchorPts at each bolt index, so each bolt added this way needs a matching anchorPts
        /// entry before that call.
        /// </summary>
        public int AddBolt(double dAbolt, double dBolt) {
            CBoltCalc bolt = new CBoltCalc() { m_ABolt = dAbolt, BoltDistance = dBolt };
            m_arrBolts.Add(bolt);
            return m_arrBolts.Count;
        }
		/// <summary>
		/// Uses the reference line and centroid from AddVertex, so AddVertex must run first with
		/// the same alpha. Example: reference 100 with alpha = 0 and a bolt at (150, 20) give
		/// BoltDistance 80; a centroid of (100, 50) gives the anchor point (50, 30).
		/// </summary>
		public int AddBolt(double dAbolt, Point ptBolt, double alpha) {
			CBoltCalc bolt = new CBoltCalc() { m_ABolt = dAbolt, BoltDistance = Math.Abs(CenterOfGravityDistance - (ptBolt.Y * Math.Cos(alpha) + ptBolt.X * Math.Sin(alpha))) };
			m_arrBolts.Add(bolt);

			anchorPts.Add(new Point(ptBolt.X - CentroidX, -(ptBolt.Y - CentroidY)));
			return m_arrBolts.Count;
		}
		/// <summary>
		/// Resets inputs, results and bolts for a new calculation, and gives anchorPts a new list.
		/// platePts, caseNr, midD and ResultantCompressionPoint keep their values, so AddVertex and
		/// a force method must run again before those values are used.
		/// </summary>
		public void ClearAll() {
            ConcreteModulus = 0.0;
            ConcreteUltimateStrain = 0.0;
            PlateHeight = 0.0;
            PlateWidth = 0.0;            
            DesignNormalForce = 0.0;
            DesignMoment = 0.0;
            SteelModulus = 0.0;
            ConcreteTensionStrain = 0.0;
            ConcreteStrain = 0.0;
            NeutralAxisDepth = 0.0;
            SteelStrain = 0.0;
            BoltTensionDistance = 0.0;
            CenterOfGravityDistance = 0.0;
            m_alpha0 = 0.0;
            m_alpha = 0.0;
            m_beta = 0.0;
            m_bEquilibriumM = false;
            m_bEquilibriumN = false;
            ClearBolts();            
            m_arrPPoints.Clear();

            MomentX = 0.0;
            MomentY = 0.0;
            SteelMomentX = 0.0;
            m_Msresy = 0.0;
            ConcreteMomentX = 0.0;
            m_Mcresy = 0.0;
            m_Nsres = 0.0;
            m_Ncres = 0.0;

			anchorPts = new List<Point>();
			CentroidX = 0.0;
			CentroidY = 0.0;
		}
        /// <summary>
        /// Empties only m_arrBolts; anchorPts keeps its entries, while ClearAll resets both.
        /// </summary>
        public void ClearBolts() {
            m_arrBolts.Clear();
        }
        /// <summary>
        /// Zeroes each bolt's strain and force but keeps its area and distance, so the same bolts
        /// can be evaluated again for a new strain state.
        /// </summary>
        public void ClearBoltsValues() {
            for(int i = 0; i < m_arrBolts.Count; i++) {
                m_arrBolts[i].BoltForce = 0.0;
                m_arrBolts[i].BoltStrain = 0.0;
            }
        }
		/// <summary>
		/// Uses the forces last written by NormalForcesinBolts. It returns the moment about the
		/// reference line and sets SteelMomentX and m_Msresy about the centroid axes. Example: one
		/// bolt with distance 0.3, force 10 and anchor point (0.05, 0.1) returns 3 and gives
		/// SteelMomentX 1 and m_Msresy -0.5.
		/// </summary>
		public double MomentsByBolts() {
			double dMresbt = 0.0;
			// The centroid sums restart at zero, so repeated calls do not accumulate.
			SteelMomentX = 0.0;
			m_Msresy = 0.0;
			for (int i = 0; i < m_arrBolts.Count; i++) {
				dMresbt += m_arrBolts[i].BoltDistance * m_arrBolts[i].BoltForce;
				// With the flipped anchor Y, this is force times (CentroidY - bolt Y), the same
				// form ConcreteMomentX uses for the compression point; m_Msresy likewise matches
				// m_Mcresy.
				SteelMomentX += m_arrBolts[i].BoltForce * anchorPts[i].Y;
				m_Msresy += -(m_arrBolts[i].BoltForce * anchorPts[i].X);
			}
			return dMresbt;
		}
		/// <summary>
		/// Needs m_Ncres and ResultantCompressionPoint from the last NormalForcesinConcrete call.
		/// When there is no compression (ConcreteStrain zero or positive, or a depth of zero or
		/// less), both centroid moments are zeroed and 0 is returned.
		/// </summary>
		public double MomentsByConcrete(ref CALCULATION_ERRORS_ENUM nErrorCode) {
            double phi = Math.Atan(PlateWidth / PlateHeight);
 		    double projectedDepth = Math.Sqrt(PlateWidth*PlateWidth + PlateHeight*PlateHeight) * Math.Cos(m_alpha - phi);
			double xMax = PlateHeight * Math.Cos(m_alpha);
			double xMin = PlateWidth * Math.Sin(m_alpha);
			if ((ConcreteStrain >= 0) || NeutralAxisDepth <= 0) {
                ConcreteMomentX = 0;
                m_Mcresy = 0;
                return 0.0;
            }

			// the distance between concrete and bolts are absolute to the COG
			double lever = Math.Abs(CenterOfGravityDistance - (ResultantCompressionPoint.Y * Math.Cos(m_alpha0) + ResultantCompressionPoint.X * Math.Sin(m_alpha0)));
			// The lever uses the same projection and reference line as the bolt distances, so this
			// result and the one from MomentsByBolts are moments about one line. Example: m_Ncres
			// = -0.81 with a lever of 0.03 gives -0.0243.
			double dMresC = m_Ncres * lever;

			// x-direction
			ConcreteMomentX = m_Ncres * (CentroidY - ResultantCompressionPoint.Y);

			// y-direction
			m_Mcresy = m_Ncres * (CentroidX - ResultantCompressionPoint.X);
			return dMresC;
		}
		/// <summary>
		/// Gives each bolt a strain from the linear profile through the neutral axis and a force of
		/// strain times area times SteelModulus. It sums the forces into m_Nsres and returns the
		/// sum; the strain branches divide by NeutralAxisDepth.
		/// </summary>
		public double NormalForcesinBolts() {
			double dNresbt = 0.0;
			for (int i = 0; i < m_arrBolts.Count; i++) {
				CBoltCalc bt = m_arrBolts[i];
                // Compression
                if (ConcreteStrain > 0) {
                    // With ConcreteStrain positive, every bolt takes ConcreteStrain*(1 +
                    // BoltDistance/NeutralAxisDepth).
                    bt.BoltStrain = ConcreteStrain * bt.BoltDistance / NeutralAxisDepth + ConcreteStrain;
                    bt.BoltForce = bt.BoltStrain * bt.m_ABolt * SteelModulus;
                } else if(bt.BoltDistance > NeutralAxisDepth) {
                    // A bolt beyond the neutral axis gets ConcreteStrain*(1 -
                    // BoltDistance/NeutralAxisDepth), which is positive when ConcreteStrain is
                    // negative. Example: -0.002 with depth 0.1 and distance 0.3 gives 0.004.
                    bt.BoltStrain = -ConcreteStrain * bt.BoltDistance / NeutralAxisDepth + ConcreteStrain;
                    bt.BoltForce = bt.BoltStrain * bt.m_ABolt * SteelModulus;
                } else {
					// A bolt inside the compression zone carries nothing.
					bt.BoltStrain = 0.0;
					bt.BoltForce = 0.0;
				}
				dNresbt += bt.BoltForce;
			}
			m_Nsres = dNresbt;
			return dNresbt;
		}
		/// <summary>
		/// Handles the axis-aligned cases, where the compression zone is a band along one edge at
		/// the reference line: Top for 4, Right for 5, Bottom for 6 and Left for 7. It stores the
		/// force, negative for compression, in m_Ncres and its point in ResultantCompressionPoint.
		/// The point is set only for caseNr 4 to 7.
		/// </summary>
		public double NormalForcesinConcrete1() {
            double dNresC = 0.0;

            double projectedDepth = PlateHeight;
            // Cases 4 and 6 press on a top or bottom edge, so the depth runs along Y over
            // PlateWidth.
            if (caseNr == 4 || caseNr == 6)
                projectedDepth = PlateWidth;
            if (ConcreteStrain >= 0) {
                m_Ncres = 0.0;
                ResultantCompressionPoint.X = 0;
                ResultantCompressionPoint.Y = 0;
                dNresC = 0.0;
            } else if (NeutralAxisDepth > projectedDepth) {
                // left zone
                ConcreteTensionStrain = ConcreteStrain - projectedDepth / NeutralAxisDepth * ConcreteStrain;
                // triangle
                dNresC = (ConcreteTensionStrain + 0.5 * (ConcreteStrain - ConcreteTensionStrain)) * ConcreteModulus * PlateWidth * PlateHeight;
                if (caseNr == 5 || caseNr == 7) {
                    // Distance of the trapezoid centroid from the compressed edge. Example: edge
                    // strains -0.002 and -0.001 over 0.2 give about 0.089; equal strains give half
                    // the depth and a far strain of zero gives a third.
                    double a = PlateHeight * (ConcreteStrain + 2 * ConcreteTensionStrain) / (3.0 * (ConcreteStrain + ConcreteTensionStrain));
                    // Case 5 measures inward from the Right edge, case 7 from the Left edge; Y
                    // stays at mid-height.
                    ResultantCompressionPoint.X = caseNr == 5 ? platePts[1].X  - a : platePts[0].X + a;
                    ResultantCompressionPoint.Y = (platePts[0].Y + platePts[2].Y) / 2;
                }
                if (caseNr == 4 || caseNr == 6) {
                    double a = PlateWidth * (ConcreteStrain + 2 * ConcreteTensionStrain) / (3.0 * (ConcreteStrain + ConcreteTensionStrain));
                    // Case 4 measures down from Top, case 6 up from Bottom; X stays at mid-width.
                    ResultantCompressionPoint.Y = caseNr == 4 ? platePts[0].Y + a : platePts[2].Y - a;
                    ResultantCompressionPoint.X = (platePts[0].X + platePts[1].X) / 2;
                }
			} else {
                if (caseNr == 5 || caseNr == 7) {
                    // For partial compression, a triangular block of depth NeutralAxisDepth spans
                    // the breadth PlateWidth, with its resultant a third of the depth from the
                    // edge. Example: -0.002, depth 0.09, ConcreteModulus 30000 and breadth 0.3
                    // give -0.81 at 0.03.
                    dNresC = 0.5 * ConcreteStrain * NeutralAxisDepth * ConcreteModulus * PlateWidth;
                    ResultantCompressionPoint.X = caseNr == 5 ? platePts[1].X - NeutralAxisDepth / 3.0 : platePts[0].X + NeutralAxisDepth / 3.0;
                    ResultantCompressionPoint.Y = (platePts[0].Y + platePts[2].Y) / 2;
                }
                if (caseNr == 4 || caseNr == 6) {
                    // The same block for cases 4 and 6 spans the breadth PlateHeight along X.
                    dNresC = 0.5 * ConcreteStrain * NeutralAxisDepth * ConcreteModulus * PlateHeight;
                    ResultantCompressionPoint.X = (platePts[0].X + platePts[1].X) / 2;
                    ResultantCompressionPoint.Y = caseNr == 4 ? platePts[0].Y + NeutralAxisDepth / 3.0 : platePts[2].Y - NeutralAxisDepth / 3.0;
                }
            }
			m_Ncres = dNresC;
            return dNresC;
        }
		/// <summary>
		/// Handles the inclined cases 0 to 3 and passes higher cases to NormalForcesinConcrete1.
		/// The stress volume is built from right-triangle wedges with linear strain. Each wedge
		/// holds one third of its base area times its peak strain, with its centroid a quarter of
		/// each leg from the peak corner. dNresC sums the signed wedge volumes times
		/// ConcreteModulus, and ResultantCompressionPoint is their volume-weighted centroid.
		/// </summary>
		public double NormalForcesinConcrete(ref CALCULATION_ERRORS_ENUM nErrorCode) {
            double dNresC = 0.0;
            double phi = Math.Atan(PlateWidth / PlateHeight);
		    // Depth of the rotated plate along the load direction. The diagonal times cos(m_alpha
		    // - phi) equals PlateHeight*cos(m_alpha) + PlateWidth*sin(m_alpha), that is xMax +
		    // xMin. Example: 0.4, 0.3 and pi/6 give 0.346 + 0.15 = 0.496.
		    double projectedDepth = Math.Sqrt(PlateWidth*PlateWidth + PlateHeight*PlateHeight) * Math.Cos(m_alpha - phi);
			// These are the projected distances from the compressed corner to its two neighbours,
			// and they pick the zone shape below. With the numbers above, depth 0.1 gives a corner
			// triangle, 0.2 passes only the xMin corner, 0.4 passes both and 0.6 compresses the
			// whole plate.
			double xMax = PlateHeight * Math.Cos(m_alpha);
			double xMin = PlateWidth * Math.Sin(m_alpha);
			// Signs point from the compressed corner into the plate, where Top has the smaller Y.
			// Corner 0 goes +X +Y, corner 1 -X +Y, corner 2 -X -Y and corner 3 +X -Y.
			int xSign = 1;
			int ySign = 1;
			if (caseNr == 1) {
				xSign = -1;
			} else if (caseNr == 2) {
				xSign = -1;
				ySign = -1;
			} else if (caseNr == 3) {
				ySign = -1;
			} else if (caseNr == 5) {
				xSign = -1;
			} else if (caseNr == 6) {
				ySign = -1;
			}

            // Only cases 0 to 3 need the corner geometry below.
            if (caseNr > 3)
                return NormalForcesinConcrete1();
            else {
                if ((ConcreteStrain >= 0) || NeutralAxisDepth <= 0) {
                    m_Ncres = 0.0;
                    ResultantCompressionPoint.X = 0;
                    ResultantCompressionPoint.Y = 0;
                    dNresC = 0.0;
                } else if (NeutralAxisDepth > projectedDepth) {
                    // left zone
                    double x1 = NeutralAxisDepth / Math.Cos(m_alpha);
                    // For a whole compressed plate, x1 and y1 are the legs along the two plate
                    // edges from the compressed corner, cut by the neutral axis. Three further
                    // wedge terms, two subtracted and one added, trim that triangle to the plate
                    // outline.
                    double y1 = NeutralAxisDepth / Math.Sin(m_alpha);
                    double x11 = (NeutralAxisDepth / Math.Cos(m_alpha)) - PlateHeight;
                    double y11 = (NeutralAxisDepth / Math.Sin(m_alpha)) - PlateWidth;
                    double y1e = (y11 / y1) * x1 - PlateHeight;
                    double x11e = (x11 / x1) * y1 - PlateWidth;
                    double x111 = (x11 / x1) * ConcreteStrain;
                    double y111 = ((NeutralAxisDepth - projectedDepth) / NeutralAxisDepth) * ConcreteStrain;
                    double y112 = (y11 / y1) * ConcreteStrain;
                    // big triangle
                    double T12 = 0.5 * x1 * y1;
                    double T1112 = 0.5 * x11 * (PlateWidth + x11e);
                    double T1e11e = 0.5 * x11e * y1e;
                    double T1e1 = 0.5 * y11 * (PlateHeight + y1e);
                    // small triangle
                    dNresC = (ConcreteStrain * T12 - x111 * T1112 - y112 * T1e1 + y111 * T1e11e) / 3.0 * ConcreteModulus;

                    // Each case puts the big wedge at its own compressed corner and the correction
                    // wedges at the other corners. The denominator is the same signed sum as
                    // dNresC without the factor ConcreteModulus / 3.
                    if (caseNr == 0) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T12 * (platePts[0].X + xSign * (x1 / 4.0)) - x111 * T1112 * (platePts[1].X + xSign *(x11 / 4.0)) - y112 * T1e1 * (platePts[3].X + xSign * ((PlateHeight + y1e)/4)) + y111 * T1e11e * (platePts[2].X + xSign * y1e / 4.0)) / (ConcreteStrain * T12 - x111 * T1112 - y112 * T1e1 + y111 * T1e11e);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T12 * (platePts[0].Y + ySign * (y1 / 4.0)) - x111 * T1112 * (platePts[1].Y + ySign * ((PlateWidth + x11e)/4.0)) - y112 * T1e1 * (platePts[3].Y + ySign * (y11 / 4.0)) + y111 * T1e11e * (platePts[2].Y + ySign * x11e / 4.0)) / (ConcreteStrain * T12 - x111 * T1112 - y112 * T1e1 + y111 * T1e11e);
                    } else if (caseNr == 1) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T12 * (platePts[1].X + xSign * (x1 / 4.0)) - x111 * T1112 * (platePts[0].X + xSign *(x11 / 4.0)) - y112 * T1e1 * (platePts[2].X + xSign * ((PlateHeight + y1e)/4)) + y111 * T1e11e * (platePts[3].X + xSign * y1e / 4.0)) / (ConcreteStrain * T12 - x111 * T1112 - y112 * T1e1 + y111 * T1e11e);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T12 * (platePts[1].Y + ySign * (y1 / 4.0)) - x111 * T1112 * (platePts[0].Y + ySign * ((PlateWidth + x11e)/4.0)) - y112 * T1e1 * (platePts[2].Y + ySign * (y11 / 4.0)) + y111 * T1e11e * (platePts[3].Y + ySign * x11e / 4.0)) / (ConcreteStrain * T12 - x111 * T1112 - y112 * T1e1 + y111 * T1e11e);
                    } else if (caseNr == 2) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T12 * (platePts[2].X + xSign * (x1 / 4.0)) - x111 * T1112 * (platePts[3].X + xSign *(x11 / 4.0)) - y112 * T1e1 * (platePts[1].X + xSign * ((PlateHeight + y1e)/4)) + y111 * T1e11e * (platePts[0].X + xSign * y1e / 4.0)) / (ConcreteStrain * T12 - x111 * T1112 - y112 * T1e1 + y111 * T1e11e);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T12 * (platePts[2].Y + ySign * (y1 / 4.0)) - x111 * T1112 * (platePts[3].Y + ySign * ((PlateWidth + x11e)/4.0)) - y112 * T1e1 * (platePts[1].Y + ySign * (y11 / 4.0)) + y111 * T1e11e * (platePts[0].Y + ySign * x11e / 4.0)) / (ConcreteStrain * T12 - x111 * T1112 - y112 * T1e1 + y111 * T1e11e);
                    } else if (caseNr == 3) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T12 * (platePts[3].X + xSign * (x1 / 4.0)) - x111 * T1112 * (platePts[2].X + xSign *(x11 / 4.0)) - y112 * T1e1 * (platePts[0].X + xSign * ((PlateHeight + y1e)/4)) + y111 * T1e11e * (platePts[1].X + xSign * y1e / 4.0)) / (ConcreteStrain * T12 - x111 * T1112 - y112 * T1e1 + y111 * T1e11e);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T12 * (platePts[3].Y + ySign * (y1 / 4.0)) - x111 * T1112 * (platePts[2].Y + ySign * ((PlateWidth + x11e)/4.0)) - y112 * T1e1 * (platePts[0].Y + ySign * (y11 / 4.0)) + y111 * T1e11e * (platePts[1].Y + ySign * x11e / 4.0)) / (ConcreteStrain * T12 - x111 * T1112 - y112 * T1e1 + y111 * T1e11e);
                    }
                } else if ((NeutralAxisDepth >= xMax) && (NeutralAxisDepth <= projectedDepth) && (NeutralAxisDepth > xMin)) {
                    // left zone
                    double x2 = (projectedDepth - NeutralAxisDepth) / Math.Cos(m_alpha);
                    // When the axis has passed both neighbouring corners but not the far one, the
                    // big wedge T34 has legs NeutralAxisDepth/cos and NeutralAxisDepth/sin. The
                    // two wedges T312 and T1e1e11 that overhang the neighbours are subtracted from
                    // it.
                    double y2 = (projectedDepth - NeutralAxisDepth) / Math.Sin(m_alpha);
                    double y22 = (NeutralAxisDepth / Math.Cos(m_alpha)) - PlateHeight;
                    double x22 = (NeutralAxisDepth / Math.Sin(m_alpha)) - PlateWidth;
                    double y21 = (y22 / (y22 + PlateHeight)) * ConcreteStrain;
                    double x21 = (x22 / (x22 + PlateWidth)) * ConcreteStrain;
                    // big trapezia
                    double T34 = 0.5 * (PlateHeight + y22) * (PlateWidth + x22);
                    double T312 = 0.5 * (y22) * (PlateWidth - y2);
                    double T1e1e11 = 0.5 * (x22) * (PlateHeight - x2);
                    dNresC = (ConcreteStrain * T34 - y21 * T312 - x21 * T1e1e11) / 3.0 * ConcreteModulus;
                    // area of element simplified with width h*b
                    double dX = PlateHeight + y22;
                    double dXX = PlateWidth + x22;
                    if (caseNr == 0) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[0].X + xSign * (dX / 4.0)) - y21 * T312 * (platePts[1].X + xSign * (y22 / 4.0)) - x21 * T1e1e11 * (platePts[3].X + xSign * ((PlateHeight - x2) / 4.0))) / (ConcreteStrain * T34 - y21 * T312 - x21 * T1e1e11);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[0].Y + ySign * (dXX / 4.0)) - y21 * T312 * (platePts[1].Y + ySign * ((PlateWidth - y2) / 4.0)) - x21 * T1e1e11 * (platePts[3].Y + ySign * (x22 / 4.0))) / (ConcreteStrain * T34 - y21 * T312 - x21 * T1e1e11);
                    } else if (caseNr == 1) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[1].X + xSign * (dX / 4.0)) - y21 * T312 * (platePts[0].X + xSign * (y22 / 4.0)) - x21 * T1e1e11 * (platePts[2].X + xSign * ((PlateHeight - x2) / 4.0))) / (ConcreteStrain * T34 - y21 * T312 - x21 * T1e1e11);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[1].Y + ySign * (dXX / 4.0)) - y21 * T312 * (platePts[0].Y + ySign * ((PlateWidth - y2) / 4.0)) - x21 * T1e1e11 * (platePts[2].Y + ySign * (x22 / 4.0))) / (ConcreteStrain * T34 - y21 * T312 - x21 * T1e1e11);
                    } else if (caseNr == 2) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[2].X + xSign * (dX / 4.0)) - y21 * T312 * (platePts[3].X + xSign * (y22 / 4.0)) - x21 * T1e1e11 * (platePts[1].X + xSign * ((PlateHeight - x2) / 4.0))) / (ConcreteStrain * T34 - y21 * T312 - x21 * T1e1e11);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[2].Y + ySign * (dXX / 4.0)) - y21 * T312 * (platePts[3].Y + ySign * ((PlateWidth -y2) / 4.0)) - x21 * T1e1e11 * (platePts[1].Y + ySign * (x22 / 4.0))) / (ConcreteStrain * T34 - y21 * T312 - x21 * T1e1e11);
                    } else if (caseNr == 3) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[3].X + xSign * (dX / 4.0)) - y21 * T312 * (platePts[2].X + xSign * (y22 / 4.0)) - x21 * T1e1e11 * (platePts[0].X + xSign * ((PlateHeight - x2) / 4.0))) / (ConcreteStrain * T34 - y21 * T312 - x21 * T1e1e11);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[3].Y + ySign * (dXX / 4.0)) - y21 * T312 * (platePts[2].Y + ySign * ((PlateWidth -y2) / 4.0)) - x21 * T1e1e11 * (platePts[0].Y + ySign * (x22 / 4.0))) / (ConcreteStrain * T34 - y21 * T312 - x21 * T1e1e11);
                    }
                } else if ((NeutralAxisDepth > xMin) && (NeutralAxisDepth < xMax)) {
                    // Here the axis has passed only the neighbour at distance xMin, at the end of
                    // the PlateWidth edge along Y. The big corner wedge loses the single wedge
                    // T1311 beyond that corner.
                    double x3 = NeutralAxisDepth / Math.Cos(m_alpha);
                    double y3 = NeutralAxisDepth / Math.Sin(m_alpha);
                    double y311 = x3 - PlateWidth * Math.Tan(m_alpha);
                    double x311 = y3 - PlateWidth;
                    double T34 = 0.5 * x3 * y3;
                    double T1311 = 0.5 * y311 * x311;
                    double x31 = (x311 / y3) * ConcreteStrain;
                    dNresC = (ConcreteStrain * T34 - x31 * T1311) / 3.0 * ConcreteModulus;

                    if (caseNr == 0) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[0].X + xSign * (x3 / 4.0)) - x31 * T1311 * (platePts[3].X + xSign * (y311 / 4.0))) / (ConcreteStrain * T34 - x31 * T1311);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[0].Y + ySign * (y3 / 4.0)) - x31 * T1311 * (platePts[3].Y + ySign * (x311 / 4.0))) / (ConcreteStrain * T34 - x31 * T1311);
                    } else if (caseNr == 1) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[1].X + xSign * (x3 / 4.0)) - x31 * T1311 * (platePts[2].X + xSign * (y311 / 4.0))) / (ConcreteStrain * T34 - x31 * T1311);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[1].Y + ySign * (y3 / 4.0)) - x31 * T1311 * (platePts[2].Y + ySign * (x311 / 4.0))) / (ConcreteStrain * T34 - x31 * T1311);
                    } else if (caseNr == 2) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[2].X + xSign * (x3 / 4.0)) - x31 * T1311 * (platePts[1].X + xSign * (y311 / 4.0))) / (ConcreteStrain * T34 - x31 * T1311);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[2].Y + ySign * (y3 / 4.0)) - x31 * T1311 * (platePts[1].Y + ySign * (x311 / 4.0))) / (ConcreteStrain * T34 - x31 * T1311);
                    } else if (caseNr == 3) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[3].X + xSign * (x3 / 4.0)) - x31 * T1311 * (platePts[0].X + xSign * (y311 / 4.0))) / (ConcreteStrain * T34 - x31 * T1311);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[3].Y + ySign * (y3 / 4.0)) - x31 * T1311 * (platePts[0].Y + ySign * (x311 / 4.0))) / (ConcreteStrain * T34 - x31 * T1311);
                    }
                } else if ((NeutralAxisDepth > xMax) && (NeutralAxisDepth < xMin)) {
                    // Here only the neighbour at distance xMax, at the end of the PlateHeight edge
                    // along X, has been passed, so the wedge T1411 beyond it is removed.
                    double x4 = NeutralAxisDepth / Math.Cos(m_alpha);
                    double y4 = NeutralAxisDepth / Math.Sin(m_alpha);
                    double x411 = x4 - PlateHeight;
                    double y411 = y4 - PlateHeight / Math.Tan(m_alpha);
                    double T34 = 0.5 * x4 * y4;
                    double T1411 = 0.5 * x411 * y411;
                    double x411e = (x411 / x4) * ConcreteStrain;
                    dNresC = (ConcreteStrain * T34 - x411e * T1411) / 3.0 * ConcreteModulus;

                    if (caseNr == 0) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[0].X + xSign * (x4 / 4.0)) - x411e * T1411 * (platePts[1].X + xSign * (x411 / 4.0))) / (ConcreteStrain * T34 - x411e * T1411);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[0].Y + ySign * (y4 / 4.0)) - x411e * T1411 * (platePts[1].Y + ySign * (y411 / 4.0))) / (ConcreteStrain * T34 - x411e * T1411);
                    } else if (caseNr == 1) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[1].X + xSign * (x4 / 4.0)) - x411e * T1411 * (platePts[0].X + xSign * (x411 / 4.0))) / (ConcreteStrain * T34 - x411e * T1411);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[1].Y + ySign * (y4 / 4.0)) - x411e * T1411 * (platePts[0].Y + ySign * (y411 / 4.0))) / (ConcreteStrain * T34 - x411e * T1411);
                    } else if (caseNr == 2) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[2].X + xSign * (x4 / 4.0)) - x411e * T1411 * (platePts[3].X + xSign * (x411 / 4.0))) / (ConcreteStrain * T34 - x411e * T1411);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[2].Y + ySign * (y4 / 4.0)) - x411e * T1411 * (platePts[3].Y + ySign * (y411 / 4.0))) / (ConcreteStrain * T34 - x411e * T1411);
                    } else if (caseNr == 3) {
                        ResultantCompressionPoint.X = (ConcreteStrain * T34 * (platePts[3].X + xSign * (x4 / 4.0)) - x411e * T1411 * (platePts[2].X + xSign * (x411 / 4.0))) / (ConcreteStrain * T34 - x411e * T1411);
                        ResultantCompressionPoint.Y = (ConcreteStrain * T34 * (platePts[3].Y + ySign * (y4 / 4.0)) - x411e * T1411 * (platePts[2].Y + ySign * (y411 / 4.0))) / (ConcreteStrain * T34 - x411e * T1411);
                    }
                } else if ((NeutralAxisDepth <= xMin) && (NeutralAxisDepth <= xMax) && NeutralAxisDepth > 0) {
                    // When the axis is short of both neighbours, the zone is one corner triangle.
                    // Example: depth 0.1, m_alpha pi/6, -0.002 and 30000 give legs 0.115 and 0.2,
                    // area 0.0115 and force -0.231. For case 1 that force acts at Right - 0.029,
                    // Top + 0.05.
                    double T3411 = 0.5 * NeutralAxisDepth / Math.Cos(m_alpha) * NeutralAxisDepth / Math.Sin(m_alpha);
                    dNresC = ConcreteStrain * T3411 * ConcreteModulus / 3.0;
                    double x3 = NeutralAxisDepth / Math.Sin(m_alpha);
                    double y3 = NeutralAxisDepth / Math.Cos(m_alpha);
                    if (caseNr == 0) {
                        ResultantCompressionPoint.X = platePts[0].X + xSign * y3 / 4.0;
                        ResultantCompressionPoint.Y = platePts[0].Y + ySign * x3 / 4.0;
                    } else if (caseNr == 1) {
                        ResultantCompressionPoint.X = platePts[1].X + xSign * y3 / 4.0;
                        ResultantCompressionPoint.Y = platePts[1].Y + ySign * x3 / 4.0;
                    } else if (caseNr == 2) {
                        ResultantCompressionPoint.X = platePts[2].X + xSign * y3 / 4.0;
                        ResultantCompressionPoint.Y = platePts[2].Y + ySign * x3 / 4.0;
                    } else if (caseNr == 3) {
                        ResultantCompressionPoint.X = platePts[3].X + xSign * y3 / 4.0;
                        ResultantCompressionPoint.Y = platePts[3].Y + ySign * x3 / 4.0;
                    }
                }
				// Kept for MomentsByConcrete, which reads it together with
				// ResultantCompressionPoint.
				m_Ncres = dNresC;
				return dNresC;
            }
        }
	}
    /// <summary>
    /// Per-bolt record: AddBolt sets the area and distance, NormalForcesinBolts writes strain and
    /// force, and ClearBoltsValues zeroes them.
    /// </summary>
    public class CBoltCalc {
        public double m_ABolt;
        /// <summary>
        /// Distance from the reference line along the load direction, compared with
        /// NeutralAxisDepth.
        /// </summary>
        public double BoltDistance;
        /// <summary>
        /// Positive for tension in the branch beyond the neutral axis when ConcreteStrain is
        /// negative.
        /// </summary>
        public double BoltStrain;
        public double BoltForce;

        public CBoltCalc() {
            m_ABolt = 0.0;
            BoltDistance = 0.0;
            BoltStrain = 0.0;
            BoltForce = 0.0;
        }
    }
}
