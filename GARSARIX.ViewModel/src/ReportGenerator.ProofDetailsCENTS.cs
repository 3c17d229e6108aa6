/*
 * Renders the resistance-proof part of an anchor report as flow-document markup in three
 * page-separated parts: tension, shear, and the tension-shear interaction. Nearly every figure is
 * read from pos2report.Results or the results argument and only formatted. A few displayed values
 * are recomputed locally, such as the cone basic resistance, the splitting edge distance and the
 * shear reinforcement lever arm. Rows are collected in one shared list, flushed through
 * WriteTableBlock and cleared before the next block starts. The method also writes back into
 * results: it stores the decisive shear-edge case and can switch the edge-failure proof off.
 */
using GARSARIX.Contracts;
using GARSARIX.Services;
using SellaVia;
using SellaVia.Data;
using SellaVia.Log;
using SellaVia.Measurement;
using System;
using System.Collections.Generic;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Printing;
using System.Windows.Documents;
using System.Windows.Media;
using GARSARIX.ViewModel.Resources;
using System.Windows.Threading;
using System.Windows;
using System.Globalization;
using System.IO.Compression;
using GARSARIX.ViewModel;
using Brushes = System.Windows.Media.Brushes;
using System.Windows.Media.TextFormatting;
using System.Windows.Xps.Packaging;
using Path = System.IO.Path;

namespace GARSARIX.ViewModel
{
	public partial class ReportGenerator : ResultViewModelBase
	{
		#region Proof of splitting load RS
		/// <summary>
		/// Writes the tension, shear and interaction proof sections for the active load. The
		/// fire load type selects the fire variants of every heading and formula, and rows are
		/// gathered per block and flushed with WriteTableBlock.
		/// </summary>
		public void AddProofDetailsToReport_CENTS(IResults results)
		{
			// One shared list of rows serves every table in the method. Each row is a four-string
			// list that WriteTableBlock lays out as symbol, formula, substituted values and
			// result.
			var tblRowsList = new List<List<string>>();
			List<string> tblRow = new List<string>();
			// Column widths for the four columns. The edge-distance table later swaps in its own
			// widths, and the list is then replaced once more for every table that follows.
			var tblColWidthL = new List<int> { 65, 310, 270, 105 };
			// Invariant culture keeps a point as the decimal separator in the printed numbers,
			// whatever the user interface culture is.
			System.Globalization.CultureInfo ic = System.Globalization.CultureInfo.InvariantCulture;

			// This is the ",fi" subscript tail appended to symbols in the fire variants.
			var fireIndex = Subscript(",fi", "", false);
			// A fire load selects the fire headings and formulas throughout. It also turns off the
			// splitting, blow-out and supplementary-reinforcement proofs, which then either print
			// n/a or are skipped.
			var isFireCase = pos2report.Loads.ActiveLoad.Type == ELoadType.FIRE;
			// Edges is a bit mask of the block edges that exist: bit 1 feeds bxm and C3, bit 2 bym
			// and C1, bit 4 bxp and C4, bit 8 byp and C2. A value of 10, for example, sets bym and
			// byp, so only C1 and C2 take part in the edge checks below.
			bool bxp = (pos2report.Geometry.Edges & 4) == 4;
			bool byp = (pos2report.Geometry.Edges & 8) == 8;
			bool bxm = (pos2report.Geometry.Edges & 1) == 1;
			bool bym = (pos2report.Geometry.Edges & 2) == 2;

			// The two headings pass the same arguments except the size string: "16" for the main
			// title and "14" for the tension sub-title, which is either the fire or the normal
			// variant.
			WriteFLine(GeneralResource.RSProofTitle, "Black", true, "", "16", false);
			WriteFLine(isFireCase ? GeneralResource.RSProofTitleD32 : GeneralResource.RSProofTitle62, "Black", true, "", "14", false);


			// The cube strength is taken from the text after the slash in the concrete class, so a
			// class written as C25/30 gives fckCube = 30. Without a slash, IndexOf returns -1 and
			// the whole string is parsed. If parsing fails, fckCube stays 0, and every square root
			// of it then prints 0.
			int ind = pos2report.Basement.Concrete.IndexOf("/", StringComparison.Ordinal);
			double.TryParse(pos2report.Basement.Concrete.Substring(ind + 1), out double fckCube); //fck,cube [N/mm²]
			// Strengths above 60 are capped, so C55/67 is printed and computed with 60. The cap
			// holds for every later row that uses fckCube.
			if (fckCube >= 60) { fckCube = 60; }

			// prime is reused by the cone, splitting and pryout blocks and is reset before each
			// one. It holds an apostrophe when the anchor's own effective depth exceeds the depth
			// that the proof used.
			string prime = "";

			// Without a relevant steel tension result, the whole tension part is replaced by a
			// single n/a line, and the method moves on to the shear part. This covers splitting,
			// edge distance and supplementary reinforcement.
			if (!pos2report.Results.VSTF.Relevant) { WriteFLine("n/a");  }
			else
			{
				WriteFLine(isFireCase ? GeneralResource.RSProofTitleD321 : GeneralResource.RSProofTitle623);

				tblRow = new List<string>();
				// Steel failure: the formula column names the symbols, and the third column
				// substitutes NRks and GammaMs. The result column divides those two values in
				// place rather than reading a stored design value.
				tblRow.Add(isFireCase ? $"N{Subscript("Rd,s,fi")}" : $"N{Subscript("Rd,s")}");
				tblRow.Add(isFireCase ? $"= N{Subscript("Rk,s,fi")} / {SymbolCodes.gamma}{Subscript("Ms,fi")}" : $"= N{Subscript("Rk,s")} / {SymbolCodes.gamma}{Subscript("Ms")}");
				tblRow.Add($"= {pos2report.Results.VSTF.NRks.ToString("0.00", ic)} / {pos2report.Results.VSTF.GammaMs.ToString("0.00", ic)}");
				tblRow.Add($"= {(pos2report.Results.VSTF.NRks / pos2report.Results.VSTF.GammaMs).ToString("0.00", ic)} kN");
				tblRowsList.Add(tblRow);
				// The block is written and the shared list cleared right away; rows left in the
				// list would be printed again at the head of the next table.
				WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
				tblRowsList.Clear();

				WriteFLine(isFireCase ? GeneralResource.RSProofTitleD322 : GeneralResource.RSProofTitle624);

				tblRow = new List<string>();
				// The pull-out rows are not flushed yet. In the fire case, a second row describing
				// the reduced characteristic resistance joins the same table first.
				tblRow.Add(isFireCase ? $"N{Subscript("Rd,p,fi")}" : $"N{Subscript("Rd,p")}");
				tblRow.Add(isFireCase ? $"= N{Subscript("Rk,p,fi")} * {$"{SymbolCodes.psi}{Subscript("c")}"} / {SymbolCodes.gamma}{Subscript("Mc,fi")}" : $"= N{Subscript("Rk,p")} * {$"{SymbolCodes.psi}{Subscript("c")}"} / {SymbolCodes.gamma}{Subscript("Mc")}");
				tblRow.Add($"= {pos2report.Results.VPOF.NRkp.ToString("0.00", ic)} * {pos2report.Results.VPOF.Psi_c.ToString("0.00", ic)} / {pos2report.Results.VPOF.GammaMp.ToString("0.00", ic)}");
				tblRow.Add($"= {(pos2report.Results.VPOF.NRkp * results.VPOF.Psi_c / pos2report.Results.VPOF.GammaMp).ToString("0.00", ic)} kN");
				tblRowsList.Add(tblRow);

				if (isFireCase)
				{
					//Lasteinwirkungsdauer
					double fcr = 0.25;
					// fcr appears only in the row text: 0.25 by default and 0.2 when the fire
					// duration is R60.
					if(pos2report.Loads.ActiveLoad.Fireload.Duration == FireDuration.R60) fcr = 0.2; // 1-hour fire

					tblRow = new List<string>();
					tblRow.Add($"N{Subscript("Rk,p,fi")}");
					tblRow.Add($"= { fcr.ToString("0.00", ic) } * N{Subscript("Rk,p")} ");
					tblRow.Add($"");
					tblRow.Add($"= {pos2report.Results.VPOF.NRkp.ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);
				}
				WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
				tblRowsList.Clear();



				// Concrete cone: the fire and normal branches differ only in their symbols, which
				// gain the ",fi" tail. Both print VCCF.NRkc divided by VCCF.GammaMc.
				WriteFLine(isFireCase ? GeneralResource.RSProofTitleD323 : GeneralResource.RSProofTitle625);
				if (isFireCase)
				{
					tblRow = new List<string>();
					tblRow.Add($"N{Subscript("Rd,c,fi")}");
					tblRow.Add($"= N°{$"{Subscript("Rk,c") + fireIndex}"} * A{Subscript("c,N")} / A°{Subscript("c,N")} * {$"{SymbolCodes.psi}{Subscript("s,N")}"} * {$"{SymbolCodes.psi}{Subscript("re,N")}"} * {$"{SymbolCodes.psi}{Subscript("ec,N")}"} / {SymbolCodes.gamma}{Subscript("Mc") + fireIndex}");
					tblRow.Add($"");
					tblRow.Add($"= {(pos2report.Results.VCCF.NRkc/ pos2report.Results.VCCF.GammaMc).ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);



				}
				else
				{
					tblRow = new List<string>();
					tblRow.Add($"N{Subscript("Rd,c")}");
					tblRow.Add($"= N°{Subscript("Rk,c")} * A{Subscript("c,N")} / A°{Subscript("c,N")} * {$"{SymbolCodes.psi}{Subscript("s,N")}"} * {$"{SymbolCodes.psi}{Subscript("re,N")}"} * {$"{SymbolCodes.psi}{Subscript("ec,N")}"} / {$"{SymbolCodes.gamma}{Subscript("Mc")}"}");
					tblRow.Add($"");
					tblRow.Add($"= {(pos2report.Results.VCCF.NRkc / pos2report.Results.VCCF.GammaMc).ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);
				}
				prime = "";
				// A prime marks h, s and c below when the anchor's embedment depth exceeds
				// VCCF.Hef, that is, when the proof used a smaller effective depth. Equal or
				// smaller anchor depths print no prime.
				if (pos2report.GarsarixAnchor.Hef > pos2report.Results.VCCF.Hef)
					prime = "'";

				// The 0.8 factor is only text in the fire formula for N°Rk,c,fi. It stays for R60
				// and is blanked for any other duration; the non-fire branch never reads it.
				string fireFactor = "0.8 * ";
				if (isFireCase) {
					if (pos2report.Loads.ActiveLoad.Fireload.Duration != FireDuration.R60) fireFactor = "";
			
					tblRow = new List<string>();
					// The fire branch first shows the reduced N°Rk,c,fi, taken from VCCF.NRkc0. It
					// then recomputes the unreduced N°Rk,c locally in the next row.
					tblRow.Add($"N°{Subscript("Rk,c") + fireIndex}");
					tblRow.Add($"= min [{fireFactor}h{prime}{Subscript("ef")} / 200 * N°{Subscript("Rk,c")}; N°{Subscript("Rk,c")}]");
					tblRow.Add($"");
					tblRow.Add($"= {pos2report.Results.VCCF.NRkc0.ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);


					tblRow = new List<string>();
					tblRow.Add($"N°{Subscript("Rk,c")}");
					tblRow.Add($"= k{Subscript("cr")} * f{Subscript("ck,cube")}{Superscript("0.5")} * h{Subscript("ef")}{Superscript("1.5")}");
					tblRow.Add($"= {pos2report.Results.VCCF.K_cr.ToString("0.0", ic)} * {fckCube.ToString("0.0", ic)}{Superscript("0.5")} * {pos2report.Results.VCCF.Hef.ToString("0.0", ic)}{Superscript("1.5")}");
					// Dividing by 1000 turns newtons into kilonewtons. With K_cr 8.5, fckCube 30
					// and Hef 80 the result is 8.5 * 5.477 * 715.5 ≈ 33313 N, printed as 33.31 kN.
					tblRow.Add($"= {(pos2report.Results.VCCF.K_cr * Math.Sqrt(fckCube) * Math.Pow(pos2report.Results.VCCF.Hef, 1.5) / 1000).ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);
				}
				else
				{


					tblRow = new List<string>();
					tblRow.Add($"N°{Subscript("Rk,c")}");
					tblRow.Add($"= k{Subscript("cr")} * f{Subscript("ck,cube")}{Superscript("0.5")} * h{Subscript("ef")}{Superscript("1.5")}");
					tblRow.Add($"= {pos2report.Results.VCCF.K_cr.ToString("0.0", ic)} * {fckCube.ToString("0.0", ic)}{Superscript("0.5")} * {pos2report.Results.VCCF.Hef.ToString("0.0", ic)}{Superscript("1.5")}");
					// Outside fire, the result column reads the stored NRkc0 instead of
					// recomputing it, under the same formula text as the fire branch.
					tblRow.Add($"= {pos2report.Results.VCCF.NRkc0.ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);
				}


				tblRow = new List<string>();
				// This row and the next two only list the parameters that feed the area ratio and
				// the factors, so their formula and substitution columns stay empty.
				tblRow.Add($"h{prime}{Subscript("ef")}");
				tblRow.Add($"");
				tblRow.Add($"");
				tblRow.Add($"= {pos2report.Results.VCCF.Hef.ToString("0.0", ic)} mm");
				tblRowsList.Add(tblRow);

				tblRow = new List<string>();
				tblRow.Add($"s{prime}{Subscript("cr,N")}");
				tblRow.Add($"");
				tblRow.Add($"");
				tblRow.Add($"= {pos2report.Results.VCCF.S_crN.ToString("0.0", ic)} mm");
				tblRowsList.Add(tblRow);

				tblRow = new List<string>();
				tblRow.Add($"c{prime}{Subscript("cr,N")}");
				tblRow.Add($"");
				tblRow.Add($"");
				tblRow.Add($"= {pos2report.Results.VCCF.C_crN.ToString("0.0", ic)} mm");
				tblRowsList.Add(tblRow);



				tblRow = new List<string>();
				// The ratio row shows A_cN and A_cN0 and divides them here, so its result is
				// recomputed rather than read from a stored ratio.
				tblRow.Add($"A{Subscript("c,N")} / A°{Subscript("c,N")}");
				tblRow.Add($"");
				tblRow.Add($"= {pos2report.Results.VCCF.A_cN.ToString("0.00", ic)} / {pos2report.Results.VCCF.A_cN0.ToString("0.00", ic)}");
				tblRow.Add($"= {(pos2report.Results.VCCF.A_cN / pos2report.Results.VCCF.A_cN0).ToString("0.00", ic)}");
				tblRowsList.Add(tblRow);



				// When the smallest edge distance reaches c_cr,N, the factor is shown as the 1.0
				// shortcut; otherwise the actual distances are substituted. For example, Cmin 150
				// and C_crN 240 give 0.7 + 0.3 * 0.625 = 0.89. Both branches print the stored
				// Psi_sn as the result.
				if (pos2report.Results.VCCF.Cmin >= pos2report.Results.VCCF.C_crN)
				{
					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.psi}{Subscript("s,N")}");
					tblRow.Add($"= min [1.0; 0.7 + 0.3 * c / c{Subscript("cr,N")}]");
					tblRow.Add($"= 1.0 (c &gt; c{Subscript("cr,N")}={pos2report.Results.VCCF.C_crN.ToString("0.00", ic)})");
					tblRow.Add($"= {pos2report.Results.VCCF.Psi_sn.ToString("0.00", ic)}");
					tblRowsList.Add(tblRow);
				}
				else
				{
					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.psi}{Subscript("s,N")}");
					tblRow.Add($"= min [1.0; 0.7 + 0.3 * c / c{Subscript("cr,N")}]");
					tblRow.Add($"= min [1.0; 0.7 + 0.3 * {pos2report.Results.VCCF.Cmin.ToString("0.00", ic)} / {pos2report.Results.VCCF.C_crN.ToString("0.00", ic)}]");
					tblRow.Add($"= {pos2report.Results.VCCF.Psi_sn.ToString("0.00", ic)}");
					tblRowsList.Add(tblRow);
				}


				// Wide mesh prints 1.0 outright. Fine mesh prints 1.0 once VSPF.Hef is 100 mm or
				// more; otherwise it substitutes GarsarixAnchor.Hef, so a depth of 80 shows 0.5 +
				// 0.4 = 0.90.
				if (pos2report.Basement.Reinforcement == 0) //wide meshed reinforcement
				{
					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.psi}{Subscript("re,N")}");
					tblRow.Add($"= 1.0 ({MenuResource.WideReinforcement})");
					tblRow.Add("");
					tblRow.Add($"= {pos2report.Results.VCCF.Psi_ren.ToString("0.00", ic)}");
					tblRowsList.Add(tblRow);
				}
				else //fine meshed reinforcement
				{
					if (pos2report.Results.VSPF.Hef >= 100)
					{
						tblRow = new List<string>();
						tblRow.Add($"{SymbolCodes.psi}{Subscript("re,N")}");
						tblRow.Add($"= 1.0 (h{Subscript("ef")} &gt; 100.0)");
						tblRow.Add("");
						tblRow.Add($"= {pos2report.Results.VCCF.Psi_ren.ToString("0.00", ic)}");
						tblRowsList.Add(tblRow);
					}
					else
					{
						tblRow = new List<string>();
						tblRow.Add($"{SymbolCodes.psi}{Subscript("re,N")}");
						tblRow.Add($"= min [1.0; 0.5 + h{Subscript("ef")} / 200.0]({MenuResource.DenseReinforcement})");
						tblRow.Add($"= min [1.0; 0.5 + {pos2report.GarsarixAnchor.Hef.ToString("0.0", ic)} / 200.0]");
						tblRow.Add($"= {pos2report.Results.VCCF.Psi_ren.ToString("0.00", ic)}");
						tblRowsList.Add(tblRow);
					}
				}


				//ec,N
				if (Math.Abs(pos2report.Results.RSeNx) > 0 && Math.Abs(pos2report.Results.RSeNy) > 0)
				{
					// With eccentricity in both directions, each direction gets its own factor,
					// recomputed here from RSeNx or RSeNy, and their product is read from Psi_ecn.
					// For an eccentricity of 30 and s_cr,N of 240, the factor is 1 / (1 + 0.25) =
					// 0.80.
					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,N,1")}");
					tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * e{Subscript("N,1")} / s{Subscript("cr,N")})]");
					tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * {Math.Abs(results.RSeNx).ToString("0.0", ic)} / {pos2report.Results.VCCF.S_crN.ToString("0.00", ic)})]");
					tblRow.Add($"= {Math.Min(1.0 / (1.0 + 2.0 * (Math.Abs(results.RSeNx) / pos2report.Results.VCCF.S_crN)), 1.0).ToString("0.00", ic)}");
					tblRowsList.Add(tblRow);

					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,N,2")}");
					tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * e{Subscript("N,2")} / s{Subscript("cr,N")})]");
					tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * {Math.Abs(results.RSeNy).ToString("0.0", ic)} / {pos2report.Results.VCCF.S_crN.ToString("0.00", ic)})]");
					tblRow.Add($"= {Math.Min(1.0 / (1.0 + 2.0 * (Math.Abs(results.RSeNy) / pos2report.Results.VCCF.S_crN)), 1.0).ToString("0.00", ic)}");
					tblRowsList.Add(tblRow);



					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,N")}");
					tblRow.Add($"= {SymbolCodes.psi}{Subscript("ec,N,1")} * {SymbolCodes.psi}{Subscript("ec,N,2")}");
					tblRow.Add($"");
					tblRow.Add($"= {pos2report.Results.VCCF.Psi_ecn.ToString("0.00", ic)}");
					tblRowsList.Add(tblRow);
				}
				else
				{
					// When either eccentricity is zero, a single combined factor with VCCF.EcN is
					// shown instead.
					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,N")}");
					tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * e{Subscript("N")} / s{Subscript("cr,N")})]");
					tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * {pos2report.Results.VCCF.EcN.ToString("0.0", ic)} / {pos2report.Results.VCCF.S_crN.ToString("0.00", ic)})]");
					tblRow.Add($"= {pos2report.Results.VCCF.Psi_ecn.ToString("0.00", ic)}");
					tblRowsList.Add(tblRow);
				}

				// The cone table is printed only without supplementary tension reinforcement, or
				// in the fire case. The rows are cleared either way so they do not leak into
				// the next table.
				if (!pos2report.Basement.IsSupplementaryReinforced || isFireCase)
				{
					WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
				}
				else
				{
					WriteFLine($"n/a ({GeneralResource.RSRelyOnSupRe})");
				}
				tblRowsList.Clear();

				//break splitting of concrete
				double requiredEdgeDist1, requiredEdgeDist2, requiredEdgeDist3, requiredEdgeDist4;
				// These values are declared here but assigned only in the non-fire branch, where
				// the splitting edge-distance check runs.
				double requiredEdgeDist;
				// isEdgeDistOK stays true unless a present edge is closer than half the effective
				// depth while its Nedcb entry is positive. It decides whether the "not required"
				// note is printed after the edge table.
				bool isEdgeDistOK = true;
				List<Double> requiredEdgeDists; //decisive required edge distances
				if (isFireCase)
				{
					// Splitting is not proven under fire: the heading is followed by n/a, and the
					// edge-distance and blow-out checks are skipped.
					WriteFLine(GeneralResource.RSProofTitleD324);
					WriteFLine("n/a");
				}
				else
				{
					WriteFLine(GeneralResource.RSProofTitle626);
					WriteFLine(GeneralResource.RSSplittingInstallation);
					// With the plus version enabled and the boundary conditions flagged as not
					// met, one hint line is written for each violated installation minimum.
					// Otherwise a single general installation hint is written.
					if (IsPlusVersionEnabled && !IsBoundaryConditionOK)
					{
						// An edge counts only when its bit is set and its distance is below the
						// anchor's Cmin. One such edge is enough for the hint, which prints Cmin
						// itself.
						if (((pos2report.Geometry.Edges & 2) == 2 && pos2report.Geometry.C1[Linear.mm] < pos2report.GarsarixAnchor.Cmin) ||
							((pos2report.Geometry.Edges & 8) == 8 && pos2report.Geometry.C2[Linear.mm] < pos2report.GarsarixAnchor.Cmin) ||
							((pos2report.Geometry.Edges & 1) == 1 && pos2report.Geometry.C3[Linear.mm] < pos2report.GarsarixAnchor.Cmin) ||
							((pos2report.Geometry.Edges & 4) == 4 && pos2report.Geometry.C4[Linear.mm] < pos2report.GarsarixAnchor.Cmin))
						{
							WriteFLine(string.Format(GeneralResource.CMinHint, pos2report.GarsarixAnchor.Cmin));
						}

						// Spacing is compared with a tolerance of 0.01 mm. For example, Xmin
						// 99.995 against Smin 100 gives -0.005, so no hint is printed.
						if ((pos2report.Geometry.Xmin - pos2report.GarsarixAnchor.Smin < -0.01 || pos2report.Geometry.Ymin - pos2report.GarsarixAnchor.Smin < -0.01))
						{
							WriteFLine(string.Format(GeneralResource.SMinHint, pos2report.GarsarixAnchor.Smin));
						}

						// The radius check takes 1.2 times Df as the minimum and is skipped for
						// the Anchor_0 layout.
						if ((pos2report.Geometry.R1[Linear.mm] - pos2report.GarsarixAnchor.Df * 1.2 < -0.01 || pos2report.Geometry.R2[Linear.mm] - pos2report.GarsarixAnchor.Df * 1.2 < -0.01) && pos2report.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_0)
						{
							WriteFLine(string.Format(GeneralResource.RMinHint, pos2report.GarsarixAnchor.Df * 1.2));
						}

						// The member must be at least Hnom plus the concrete cover thick, and the
						// hint prints that sum. For example, Hnom 110 and cover 30 print 140 mm
						// when the slab is 130 mm thick.
						if (pos2report.GarsarixAnchor.Hnom + pos2report.Basement.Cnom[Linear.mm] > pos2report.Basement.Thickness[Linear.mm])
						{
							WriteFLine(string.Format(GeneralResource.TMinHint, pos2report.GarsarixAnchor.Hnom + pos2report.Basement.Cnom[Linear.mm]));
						}
					}
					else
					{
						WriteFLine(GeneralResource.RSSplittingInstallationHint);
					}

					WriteFLine(GeneralResource.RSSplittingLoading);
					// With splitting reinforcement, the proof becomes the required reinforcement
					// area. Without it, VSPF.Relevant decides between a minimum edge distance and
					// a full splitting resistance table.
					if (pos2report.Basement.IsSplittingReinforced)
					{
						WriteFLine(GeneralResource.RSProofTitle6262b);
						WriteFLine(GeneralResource.RSRequiredAsSplitting);

						//check splitting of concrete = anchor group 100% within reinforced area
						var psi_re_Split = 1.15;
						// The reinforcement partial factor is 1.15, or 1.0 for seismic loads. It
						// divides the yield strength of 500 N/mm² written into the row.
						if (pos2report.Loads.ActiveLoad.Type == ELoadType.SEISMIC) psi_re_Split = 1.0;

						tblRow = new List<string>();
						tblRow.Add($"A{Subscript("s")}");
						tblRow.Add($"= 0.5 * ΣN{Subscript("Ed")} / (f{Subscript("yk")} / {SymbolCodes.gamma}{Subscript("Ms,re")})");
						// RSNedGroup is in kN and is multiplied by 1000 to give newtons, so the
						// area comes out in mm². For example, 40 kN gives 0.5 * 40000 / (500 /
						// 1.15) ≈ 46 mm². The "#" format rounds to whole numbers and prints
						// nothing for zero.
						tblRow.Add($"= 0.5 * {(pos2report.Results.RSNedGroup * 1000).ToString("#")} / (500 / {psi_re_Split.ToString("F2")})");
						tblRow.Add($"= {(0.5 * pos2report.Results.RSNedGroup * 1000 / (500 / psi_re_Split)).ToString("#")} mm²");
						tblRowsList.Add(tblRow);
						WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
						tblRowsList.Clear();
					
					}
					else
					{
						if (!pos2report.Results.VSPF.Relevant)
						{
							WriteFLine(GeneralResource.RSProofTitle6262a);

							// The required edge distance is k times c_cr,sp, with k = 1.2 for
							// groups and 1.0 for a single anchor. C_crsp 200 therefore prints 240
							// mm for a group and 200 mm for a single anchor.
							var k = 1.2;
							//if number of anchor is one then k = 1.0
							if (pos2report.Geometry.AnchorPts.Count == 1)
								k = 1.0;
							WriteFLine($"c &gt;= {k.ToString("0.0", ic)}c{Subscript("cr,sp")} = {(pos2report.Results.VSPF.C_crsp * k).ToString("0.0", ic)} mm");
						}
						else
							WriteFLine(GeneralResource.RSProofTitle6262);
					}

					// The splitting resistance table is built only without splitting reinforcement
					// and with a relevant VSPF result, matching the branch above that printed its
					// heading.
					if (!pos2report.Basement.IsSplittingReinforced && pos2report.Results.VSPF.Relevant)
					{
						tblRow = new List<string>();
						// As with the cone, the design value is NRksp divided by GammaMsp. The
						// parameter rows below read the splitting results (VSPF) where the cone
						// read VCCF.
						tblRow.Add($"N{Subscript("Rd,sp")}");
						tblRow.Add($"= N°{Subscript("Rk")} * A{Subscript("c,N")} / A°{Subscript("c,N")} * {$"{SymbolCodes.psi}{Subscript("s,N")}"} * {$"{SymbolCodes.psi}{Subscript("ec,N")}"} * {$"{SymbolCodes.psi}{Subscript("re,N")}"} * {$"{SymbolCodes.psi}{Subscript("h,sp")}"}/ {$"{SymbolCodes.gamma}{Subscript("Msp")}"}");
						tblRow.Add($"");
						tblRow.Add($"= {(pos2report.Results.VSPF.NRksp / pos2report.Results.VSPF.GammaMsp).ToString("0.00", ic)} kN");
						tblRowsList.Add(tblRow);
						//N°Rk


						var CricN = pos2report.Results.VCCF.K_cr * Math.Sqrt(fckCube) * Math.Pow(pos2report.Results.VSPF.Hef, 1.5) / 1000; //decisive cracked or uncracked concrete

						// CricN is recomputed with VSPF.Hef and the cone's K_cr, then divided by
						// 1000 to give kN.
						tblRow = new List<string>();
						tblRow.Add($"N°{Subscript("Rk")}");
						tblRow.Add($"= k{Subscript("cr")} * f{Subscript("ck,cube")}{Superscript("0.5")} * h{Subscript("ef")}{Superscript("1.5")}");
						tblRow.Add($"= {pos2report.Results.VCCF.K_cr.ToString("0.00", ic)} * {fckCube.ToString("0.0", ic)}{Superscript("0.5")} * {pos2report.Results.VSPF.Hef.ToString("0.0", ic)}{Superscript("1.5")}");
						tblRow.Add($"= {CricN.ToString("0.00", ic)} kN");
						tblRowsList.Add(tblRow);




						prime = "";
						// The prime is recomputed against VSPF.Hef, so the splitting rows can
						// carry a prime even when the cone rows did not, and the other way round.
						if (pos2report.GarsarixAnchor.Hef > pos2report.Results.VSPF.Hef)
							prime = "'";



						tblRow = new List<string>();
						tblRow.Add($"h{prime}{Subscript("ef")}");
						tblRow.Add($"");
						tblRow.Add($"");
						tblRow.Add($"= {pos2report.Results.VSPF.Hef.ToString("0.0", ic)} mm");
						tblRowsList.Add(tblRow);



						tblRow = new List<string>();
						tblRow.Add($"s{prime}{Subscript("cr,sp")}");
						tblRow.Add($"");
						tblRow.Add($"");
						tblRow.Add($"= {pos2report.Results.VSPF.S_crsp.ToString("0.0", ic)} mm");
						tblRowsList.Add(tblRow);



						tblRow = new List<string>();
						tblRow.Add($"c{prime}{Subscript("cr,sp")}");
						tblRow.Add($"");
						tblRow.Add($"");
						tblRow.Add($"= {pos2report.Results.VSPF.C_crsp.ToString("0.0", ic)} mm");
						tblRowsList.Add(tblRow);



						//A₀ˢ/A₀   	
						tblRow = new List<string>();
						tblRow.Add($"A{Subscript("c,N")} / A°{Subscript("c,N")}");
						tblRow.Add($"");
						tblRow.Add($"= {pos2report.Results.VSPF.A_cN.ToString("0.00", ic)} / {pos2report.Results.VSPF.A_cN0.ToString("0.00", ic)}");
						tblRow.Add($"= {(pos2report.Results.VSPF.A_cN / pos2report.Results.VSPF.A_cN0).ToString("0.00", ic)}");
						tblRowsList.Add(tblRow);




						//cr,Nsp
						var CrspminN = pos2report.Results.VSPF.C_crsp;

						// CrspminN is the edge distance substituted into psi_s,N. It starts as
						// c_cr,sp, is raised by 1.2 for groups, and is then lowered to the closest
						// present edge. For C_crsp 150 in a group, 180 becomes 120 if bym is set
						// and C1 is 120.
						if (pos2report.Geometry.AnchorPts.Count > 1)
							CrspminN = CrspminN * 1.2;
						if (bym) CrspminN = Math.Min(pos2report.Geometry.C1[Linear.mm], CrspminN);
						if (byp) CrspminN = Math.Min(pos2report.Geometry.C2[Linear.mm], CrspminN);
						if (bxm) CrspminN = Math.Min(pos2report.Geometry.C3[Linear.mm], CrspminN);
						if (bxp) CrspminN = Math.Min(pos2report.Geometry.C4[Linear.mm], CrspminN);


						tblRow = new List<string>();
						tblRow.Add($"{SymbolCodes.psi}{Subscript("s,N")}");
						tblRow.Add($"= min [1.0; 0.7 + 0.3 * c / c{Subscript("cr,sp")}]");
						tblRow.Add($"= min [1.0; 0.7 + 0.3 * {CrspminN.ToString("0.00", ic)} / {pos2report.Results.VSPF.C_crsp.ToString("0.00", ic)}]");
						tblRow.Add($"= {pos2report.Results.VSPF.Psi_sn.ToString("0.00", ic)}");
						tblRowsList.Add(tblRow);



						//ec,Nsp for single anchors differs from Ψec_N for single anchors with supplementary reinforcement
						if (Math.Abs(pos2report.Results.RSeNx) > 0 && Math.Abs(pos2report.Results.RSeNy) > 0)
						{
							// This follows the same two-direction split as the cone, but the
							// substituted spacing is VSPF.S_crsp.
							tblRow = new List<string>();
							tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,N,1")}");
							tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * e{Subscript("N,1")} / s{Subscript("cr,N")})]");
							tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * {Math.Abs(results.RSeNx).ToString("0.0", ic)} / {pos2report.Results.VSPF.S_crsp.ToString("0.00", ic)})]");
							tblRow.Add($"= {Math.Min(1.0 / (1.0 + 2.0 * (Math.Abs(results.RSeNx) / pos2report.Results.VSPF.S_crsp)), 1.0).ToString("0.00", ic)}");
							tblRowsList.Add(tblRow);

							tblRow = new List<string>();
							tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,N,2")}");
							tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * e{Subscript("N,2")} / s{Subscript("cr,N")})]");
							tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * {Math.Abs(results.RSeNy).ToString("0.0", ic)} / {pos2report.Results.VSPF.S_crsp.ToString("0.00", ic)})]");
							tblRow.Add($"= {Math.Min(1.0 / (1.0 + 2.0 * (Math.Abs(results.RSeNy) / pos2report.Results.VSPF.S_crsp)), 1.0).ToString("0.00", ic)}");
							tblRowsList.Add(tblRow);



							tblRow = new List<string>();
							tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,N")}");
							tblRow.Add($"= {SymbolCodes.psi}{Subscript("ec,N,1")} * {SymbolCodes.psi}{Subscript("ec,N,2")}");
							tblRow.Add($"");
							tblRow.Add($"= {pos2report.Results.VSPF.Psi_ecn.ToString("0.00", ic)}");
							tblRowsList.Add(tblRow);
						}
						else
						{
							// With one eccentricity zero, the other one is shown; if both are
							// zero, the zero of RSeNy is printed.
							double ecn = Math.Abs(results.RSeNx) > 0 ? Math.Abs(results.RSeNx) : Math.Abs(results.RSeNy);

							tblRow = new List<string>();
							tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,N")}");
							tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * e{Subscript("N")} / s{Subscript("cr,sp")})]");
							tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * {ecn.ToString("0.0", ic)} / {pos2report.Results.VSPF.S_crsp.ToString("0.00", ic)})]");
							tblRow.Add($"= {pos2report.Results.VSPF.Psi_ecn.ToString("0.00", ic)}");
							tblRowsList.Add(tblRow);
						}

						//ψre,Nsp
						if (pos2report.Basement.Reinforcement == 0) //wide meshed reinforcement
						{
							tblRow = new List<string>();
							tblRow.Add($"{SymbolCodes.psi}{Subscript("re,N")}");
							tblRow.Add($"= 1.0 ({MenuResource.WideReinforcement})");
							tblRow.Add("");
							tblRow.Add($"= {pos2report.Results.VSPF.Psi_ren.ToString("0.00", ic)}");
							tblRowsList.Add(tblRow);
						}
						else //fine meshed reinforcement
						{
							if (pos2report.Results.VSPF.Hef >= 100)
							{
								tblRow = new List<string>();
								tblRow.Add($"{SymbolCodes.psi}{Subscript("re,N")}");
								tblRow.Add($"= 1.0 (h{Subscript("ef")} &gt; 100.0)");
								tblRow.Add("");
								tblRow.Add($"= {pos2report.Results.VSPF.Psi_ren.ToString("0.00", ic)}");
								tblRowsList.Add(tblRow);
							}
							else
							{
								tblRow = new List<string>();
								tblRow.Add($"{SymbolCodes.psi}{Subscript("re,N")}");
								tblRow.Add($"= min [1.0; 0.5 + h{Subscript("ef")} / 200.0]({MenuResource.DenseReinforcement})");
								tblRow.Add($"= min [1.0; 0.5 + {pos2report.GarsarixAnchor.Hef.ToString("0.0", ic)} / 200.0]");
								tblRow.Add($"= {pos2report.Results.VSPF.Psi_ren.ToString("0.00", ic)}");
								tblRowsList.Add(tblRow);
							}
						}


						// h_min defaults to Hnom plus the cover. For hexagon screws, injection
						// anchors and bolts with washer, it is twice the anchor's Hef instead. For
						// example, Hef 80 gives h_min 160, and a 200 mm slab then shows (200 /
						// 160)^(2/3).
						double h_min = pos2report.GarsarixAnchor.Hnom + pos2report.Basement.Cnom[Linear.mm];
						if (pos2report.GarsarixAnchor.AnchorType == EAnchorType.HexagonScrew ||
						    pos2report.GarsarixAnchor.AnchorType == EAnchorType.Injection || pos2report.GarsarixAnchor.AnchorType == EAnchorType.BoltWithWasher)
						{
							h_min = 2 * pos2report.GarsarixAnchor.Hef;
						}
						double h = pos2report.Basement.Thickness[Linear.mm];
						tblRow = new List<string>();
						tblRow.Add($"{SymbolCodes.psi}{Subscript("h,sp")}");
						tblRow.Add($"= min [(h / h{Subscript("min")}){Superscript("2/3")};  (2.0 * h{Subscript("ef")} / h{Subscript("min")}){Superscript("2/3")}]");
						tblRow.Add($"= min [({h.ToString("0.0", ic)} / {h_min.ToString("0.00", ic)}){Superscript("2/3")}; (2.0 * {pos2report.GarsarixAnchor.Hef.ToString("0.0", ic)} / {h_min.ToString("0.00", ic)}){Superscript("2/3")}]");
						tblRow.Add($"= {pos2report.Results.VSPF.Psi_hsp.ToString("0.00", ic)}");
						tblRowsList.Add(tblRow);

						WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
						tblRowsList.Clear();
					}

					// Edge-distance check for blow-out: each present edge is compared with half
					// the anchor's Hef.
					WriteFLine(GeneralResource.RSProofTitle627);
					// Missing edges get MaxValue, so they can never fall below the limit; this
					// also keeps them out of the blow-out loop further down.
					if (!bym) requiredEdgeDist1 = double.MaxValue; else requiredEdgeDist1 = pos2report.Geometry.C1[Linear.mm];
					if (!byp) requiredEdgeDist2 = double.MaxValue; else requiredEdgeDist2 = pos2report.Geometry.C2[Linear.mm];
					if (!bxm) requiredEdgeDist3 = double.MaxValue; else requiredEdgeDist3 = pos2report.Geometry.C3[Linear.mm];
					if (!bxp) requiredEdgeDist4 = double.MaxValue; else requiredEdgeDist4 = pos2report.Geometry.C4[Linear.mm];
					// For example, Hef 80 gives a limit of 40 mm. C1 = 35 with a positive Nedcb[0]
					// is marked insufficient. C1 = 35 with Nedcb[0] zero or below, or C1 exactly
					// 40, falls to the n/a compression-zone row. C1 = 50 is sufficient.
					requiredEdgeDist = pos2report.GarsarixAnchor.Hef * 0.5;

					if (bym)
					{
						// Nedcb is indexed 0 to 3 in the order C1, C2, C3, C4, the same order used
						// by requiredEdgeDists further down. The edge bits and these indices must
						// stay paired this way.
						if (requiredEdgeDist1 < requiredEdgeDist && pos2report.Results.VBOF.Nedcb[0] > 0)
						{
							//edge distance cannot be ok
							tblRowsList.Add(new List<string> {
								GeneralResource.RSRightEdge,
								$"c{Subscript("1")} = {requiredEdgeDist1.ToString("0.0", ic)} mm",
								$"&lt; {requiredEdgeDist.ToString("0.0", ic)} mm",
								GeneralResource.RSInsufficient});
							// One insufficient edge is enough to suppress the "not required" note.
							isEdgeDistOK = false;
						}
						else if (requiredEdgeDist1 > requiredEdgeDist)
						{
							//edge distance is ok
							tblRowsList.Add(new List<string>
							{
								GeneralResource.RSRightEdge,
								$"c{Subscript("1")} = {requiredEdgeDist1.ToString("0.0", ic)} mm",
								$"&gt; {requiredEdgeDist.ToString("0.0", ic)} mm",
								GeneralResource.RSSufficient
							});
						}
						else
						{
							tblRowsList.Add(new List<string> { GeneralResource.RSRightEdge, "", "", "n/a (" + GeneralResource.RSCompressionZone + ")" });
						}
					}

					if (byp)
					{
						// Edge C2 follows the same three-way rule with Nedcb[1].
						if (requiredEdgeDist2 < requiredEdgeDist && pos2report.Results.VBOF.Nedcb[1] > 0)
						{
							//edge distance cannot be ok
							tblRowsList.Add(new List<string> {
								GeneralResource.RSBottomEdge,
								$"c{Subscript("2")} = {requiredEdgeDist2.ToString("0.0", ic)} mm",
								$"&lt; {requiredEdgeDist.ToString("0.0", ic)} mm",
								GeneralResource.RSInsufficient});
							isEdgeDistOK = false;
						}
						else if (requiredEdgeDist2 > requiredEdgeDist)
						{
							//edge distance is ok
							tblRowsList.Add(new List<string>
							{
								GeneralResource.RSBottomEdge,
								$"c{Subscript("2")} = {requiredEdgeDist2.ToString("0.0", ic)} mm",
								$"&gt; {requiredEdgeDist.ToString("0.0", ic)} mm",
								GeneralResource.RSSufficient
							});
						}
						else
						{
							tblRowsList.Add(new List<string> { GeneralResource.RSBottomEdge, "", "", "n/a (" + GeneralResource.RSCompressionZone + ")" });
						}
					}

					if (bxm)
					{
						// Edge C3 follows the same three-way rule with Nedcb[2].
						if (requiredEdgeDist3 < requiredEdgeDist && pos2report.Results.VBOF.Nedcb[2] > 0)
						{
							//edge distance cannot be ok
							tblRowsList.Add(new List<string> {
								GeneralResource.RSLeftEdge,
								$"c{Subscript("3")} = {requiredEdgeDist3.ToString("0.0", ic)} mm",
								$"&lt; {requiredEdgeDist.ToString("0.0", ic)} mm",
								GeneralResource.RSInsufficient});
							isEdgeDistOK = false;
						}
						else if (requiredEdgeDist3 > requiredEdgeDist)
						{
							//edge distance is ok
							tblRowsList.Add(new List<string>
							{
								GeneralResource.RSLeftEdge,
								$"c{Subscript("3")} = {requiredEdgeDist3.ToString("0.0", ic)} mm",
								$"&gt; {requiredEdgeDist.ToString("0.0", ic)} mm",
								GeneralResource.RSSufficient
							});
						}
						else
						{
							tblRowsList.Add(new List<string> { GeneralResource.RSLeftEdge, "", "", "n/a (" + GeneralResource.RSCompressionZone + ")" });
						}
					}

					if (bxp)
					{
						// Edge C4 follows the same three-way rule with Nedcb[3].
						if (requiredEdgeDist4 < requiredEdgeDist && pos2report.Results.VBOF.Nedcb[3] > 0)
						{
							//edge distance cannot be ok
							tblRowsList.Add(new List<string> {
								GeneralResource.RSTopEdge,
								$"c{Subscript("4")} = {requiredEdgeDist4.ToString("0.0", ic)} mm",
								$"&lt; {requiredEdgeDist.ToString("0.0", ic)} mm",
								GeneralResource.RSInsufficient});
							isEdgeDistOK = false;
						}
						else if (requiredEdgeDist4 > requiredEdgeDist)
						{
							//edge distance is ok
							tblRowsList.Add(new List<string>
							{
								GeneralResource.RSTopEdge,
								$"c{Subscript("4")} = {requiredEdgeDist4.ToString("0.0", ic)} mm",
								$"&gt; {requiredEdgeDist.ToString("0.0", ic)} mm",
								GeneralResource.RSSufficient
							});
						}
						else
						{
							tblRowsList.Add(new List<string> { GeneralResource.RSTopEdge, "", "", "n/a (" + GeneralResource.RSCompressionZone + ")" });
						}
					}

					// The single | operators evaluate all four flags and give the same result as
					// ||. The heading appears as soon as one edge exists.
					if (bxm | byp | bxp | bym) WriteFLine($"{GeneralResource.RSProofEdgeDist} c{Subscript("i")} &gt; 0.5 * h{Subscript("ef")}:");
					// A wider label column is used for the edge table. The table is written only
					// when some edge added a row.
					tblColWidthL = new List<int> { 150, 100, 100, 200 };
					if (tblRowsList.Count > 0)
						WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
					tblRowsList.Clear();
					if (isEdgeDistOK)
					{
						WriteFLine(GeneralResource.RSProofEdgeDistNotRequired);
					}
					// The widths are replaced again for the blow-out tables and for every table in
					// the shear and interaction parts.
					tblColWidthL = new List<int> { 70, 310, 269, 106 };

					// The order matches Nedcb, so index i stands for edge C(i+1).
					requiredEdgeDists = new List<double> { requiredEdgeDist1, requiredEdgeDist2, requiredEdgeDist3, requiredEdgeDist4 };

					for (int i = 0; i < 4; i++)
					{
						// Blow-out is proven for exactly the edges marked insufficient above. Each
						// edge gets its own table, headed by its number i + 1.
						if (requiredEdgeDists[i] < requiredEdgeDist && pos2report.Results.VBOF.Nedcb[i] > 0)
						{
							WriteFLine(string.Format(GeneralResource.RSControlBlowOutAt, (i + 1)));

							tblRow = new List<string>();
							tblRow.Add($"N{Subscript("Rd,cb")}");
							tblRow.Add($"= N°{Subscript("Rk,cb")} * A{Subscript("c,Nb")} / A°{Subscript("c,Nb")} * {$"{SymbolCodes.psi}{Subscript("s,Nb")}"} * {$"{SymbolCodes.psi}{Subscript("g,Nb")}"} * {$"{SymbolCodes.psi}{Subscript("ec,Nb")}"} * {$"{SymbolCodes.psi}{Subscript("ucr,N")}"}/ {$"{SymbolCodes.gamma}{Subscript("Mcb")}"}");
							tblRow.Add($"");
							tblRow.Add($"= {(pos2report.Results.VBOF.NRkcb[i] / pos2report.Results.VBOF.GammaMc).ToString("0.00", ic)} kN");
							tblRowsList.Add(tblRow);

							tblRow = new List<string>();
							tblRow.Add($"N°{Subscript("Rk,cb")}");
							// The basic blow-out formula names c(i+1), and its result is read from
							// NRkcb0[i].
							tblRow.Add($"= 8 * c{Subscript($"{i+1}")} * A{Subscript("h")}{Superscript("0.5")} * f{Subscript("ck,cube")}{Superscript("0.5")}");
							tblRow.Add($"= 8 * {requiredEdgeDists[i]} * {pos2report.GarsarixAnchor.AH.ToString("0.00", ic)}{Superscript("0.5")} * {fckCube.ToString("0.0", ic)}{Superscript("0.5")}");
							tblRow.Add($"= {pos2report.Results.VBOF.NRkcb0[i].ToString("0.00", ic)} kN");
							tblRowsList.Add(tblRow);


							//A/A0
							tblRow = new List<string>();
							tblRow.Add($"A{Subscript("c,Nb")} / A°{Subscript("c,Nb")}");
							tblRow.Add("");
							tblRow.Add($"= {pos2report.Results.VBOF.A_cN[i].ToString("0.00", ic)} / {pos2report.Results.VBOF.A_cN0[i].ToString("0.00", ic)}");
							tblRow.Add($"= {(pos2report.Results.VBOF.A_cN[i] / pos2report.Results.VBOF.A_cN0[i]).ToString("0.00", ic)}");
							tblRowsList.Add(tblRow);



							//psi s,N
							var c2p = i+2;
							// The neighbour labels wrap around the four edges: c2p is the next
							// edge, c3p the previous one and c4p the opposite one. For i = 0 (edge
							// 1) they are 2, 4 and 3; for i = 3 (edge 4) they are 1, 3 and 2.
							var c3p = i;
							var c4p = i+3;
							if (i == 0) c3p = 4;
							if (i == 3) c2p = 1;
							if (i + 3 > 4) c4p = i-1;

							tblRow = new List<string>();
							tblRow.Add($"{SymbolCodes.psi}{Subscript("s,Nb")}");
							tblRow.Add($"= min [1.0; 0.7 + 0.3 * min [c{c3p}, c{c2p}, c{c4p}] / c{i + 1}]");
							// The substituted numerator is the smallest of the edge's own distance
							// and those of its neighbours c3p and c2p. It is divided by the edge's
							// own distance, and MaxValue entries for missing edges drop out of the
							// minimum.
							tblRow.Add($"= min [1.0; 0.7 + 0.3 * {Math.Min(requiredEdgeDists[i], Math.Min(requiredEdgeDists[c3p - 1], requiredEdgeDists[c2p - 1])).ToString("0.0", ic)} / {requiredEdgeDists[i].ToString("0.00", ic)}]");
							tblRow.Add($"= {pos2report.Results.VBOF.Psi_snb[i].ToString("0.00", ic)}");
							tblRowsList.Add(tblRow);


							tblRow = new List<string>();
							tblRow.Add($"{SymbolCodes.psi}{Subscript("g,Nb")}");
							// The group factor is shown as a formula only; its value comes from
							// Psi_gnb[i].
							tblRow.Add($"= min [1.0; n{Superscript("0.5")} + (1 - n{Superscript("0.5")}) * s1 /(4 * c{i + 1})]");
							tblRow.Add("");
							tblRow.Add($"= {pos2report.Results.VBOF.Psi_gnb[i].ToString("0.00", ic)}");
							tblRowsList.Add(tblRow);



							//psi ec,N
							if (Math.Abs(pos2report.Results.RSeNx) > 0 && Math.Abs(pos2report.Results.RSeNy) > 0)
							{
								// The blow-out eccentricity factors use four times the edge
								// distance as the reference length. For example, an eccentricity
								// of 20 at c = 30 gives 1 / (1 + 40 / 120) = 0.75.
								tblRow = new List<string>();
								tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,Nb,1")}");
								tblRow.Add($"= 1 / (1 + 2 * e{Subscript("N,1")} / (4 * c{i + 1}))");
								tblRow.Add($"= 1 / (1 + 2 * {Math.Abs(results.RSeNx).ToString("0.0", ic)} / (4 * {requiredEdgeDists[i].ToString("0.0", ic)}))");
								tblRow.Add($"= {(1.0 / (1.0 + 2.0 * (Math.Abs(results.RSeNx)) / (4 * requiredEdgeDists[i]))).ToString("0.00", ic)}");
								tblRowsList.Add(tblRow);


								tblRow = new List<string>();
								tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,Nb,2")}");
								tblRow.Add($"= 1 / (1 + 2 * e{Subscript("N,2")} / (4 * c{i + 1}))");
								tblRow.Add($"= 1 / (1 + 2 * {Math.Abs(results.RSeNy).ToString("0.0", ic)} / (4 * {requiredEdgeDists[i].ToString("0.0", ic)}))");
								tblRow.Add($"= {(1.0 / (1.0 + 2.0 * (Math.Abs(results.RSeNy)) / (4 * requiredEdgeDists[i]))).ToString("0.00", ic)}");
								tblRowsList.Add(tblRow);


								tblRow = new List<string>();
								tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,Nb")}");
								tblRow.Add($"= {SymbolCodes.psi}{Subscript("ec,Nb,1")} * {SymbolCodes.psi}{Subscript("ec,Nb,2")}");
								tblRow.Add("");
								tblRow.Add($"= {pos2report.Results.VBOF.Psi_ecnb[i].ToString("0.00", ic)}");
								tblRowsList.Add(tblRow);
							}
							else
							{
								double ecn = Math.Abs(results.RSeNx) > 0 ? Math.Abs(results.RSeNx) : Math.Abs(results.RSeNy);
								tblRow = new List<string>();
								tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,Nb")}");
								tblRow.Add($"= 1 / (1 + 2 * e{Subscript("N")} / (4 * c{i + 1}))");
								tblRow.Add($"= 1 / (1 + 2 * {ecn.ToString("0.0", ic)} / (4 * {requiredEdgeDists[i].ToString("0.0", ic)}))");
								tblRow.Add($"= {(pos2report.Results.VBOF.Psi_ecnb[i]).ToString("0.00", ic)}");
								tblRowsList.Add(tblRow);
							}

							//psi ucr,N
							var con = pos2report.Basement.IsCracked ? MenuResource.CrackedConcrete : MenuResource.UncrackedConcrete;
							// psi_ucr,N only names the concrete state; its number is read from
							// Psi_ucrn[i].
							tblRow = new List<string>();
							tblRow.Add($"{SymbolCodes.psi}{Subscript("ucr,N")}");
							tblRow.Add($"({con})");
							tblRow.Add("");
							tblRow.Add($"= {pos2report.Results.VBOF.Psi_ucrn[i].ToString("0.00", ic)}");
							tblRowsList.Add(tblRow);


							WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
							tblRowsList.Clear();
						}
					}
				}

				// Supplementary tension reinforcement is proven only when it exists, VRTSF is
				// relevant and the load is not a fire load. Its steel, anchorage and
				// anchorage-length tables follow one after another.
				if (pos2report.Basement.IsSupplementaryReinforced && results.VRTSF.Relevant && !isFireCase)
				{
					WriteFLine(GeneralResource.RSProofTitle628);

					tblRow = new List<string>();
					tblRow.Add($"N{Subscript("Rd,re")}");
					tblRow.Add($"= N{Subscript("Rk,re")} / {SymbolCodes.gamma}{Subscript("Ms,re")}");
					tblRow.Add($"= {pos2report.Results.VRTSF.NRkre.ToString("0.00", ic)} / {pos2report.Results.VRTSF.GammaMsre.ToString("0.00", ic)}");
					tblRow.Add($"= {(pos2report.Results.VRTSF.NRkre / pos2report.Results.VRTSF.GammaMsre).ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);

					tblRow = new List<string>();
					tblRow.Add($"N{Subscript("Rk,re")}");
					tblRow.Add($"= n * A{Subscript("s")} * f{Subscript("yk")}");
					// The reinforcement resistance is legs times bar area times yield strength,
					// divided by 1000 to give kN. For example, 4 legs of 113.10 mm² at 500 N/mm²
					// give 226.20 kN.
					tblRow.Add($"= {pos2report.Results.VRTSF.LegNum.ToString("0", ic)} * {pos2report.Results.VRTSF.As.ToString("0.00", ic)} * {pos2report.Results.VRTSF.Fyk.ToString("0.0", ic)} / 1000.0");
					tblRow.Add($"= {pos2report.Results.VRTSF.NRkre.ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);
					WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
					tblRowsList.Clear();

					WriteFLine(GeneralResource.RSProofTitle629);

					tblRow = new List<string>();
					tblRow.Add($"N{Subscript("Rd,a")}");
					// The anchorage substitution writes alpha as 0.7, and the result is the stored
					// NRda.
					tblRow.Add($"= n * (l{Subscript("1")} * π * d{Subscript("s")} * f{Subscript("bd")} / {SymbolCodes.aplha})");
					tblRow.Add($"= {pos2report.Results.VRTAF.LegNum.ToString("0", ic)} * ({pos2report.Results.VRTAF.L1.ToString("0.00", ic)} * π * {pos2report.Results.VRTAF.Ds.ToString("0.0", ic)} * {pos2report.Results.VRTAF.Fbd.ToString("0.00", ic)} / 0.7)");
					tblRow.Add($"= {pos2report.Results.VRTAF.NRda.ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);

					tblRow = new List<string>();
					tblRow.Add($"l{Subscript("1")}");
					// l1 is the bond length inside the cone: anchor depth minus r / 1.5 minus the
					// cover, but at least four bar diameters.
					tblRow.Add($"= max [h{Subscript("ef")} - r /1.5  - c{Subscript("nom")}; 4.0 * d{Subscript("s")}]");
					tblRow.Add($"= max [{pos2report.GarsarixAnchor.Hef.ToString("0.0", ic)} - {pos2report.Results.VRTAF.R.ToString("0.0", ic)} / 1.5 - {pos2report.Basement.Cnom[Linear.mm].ToString("0.0", ic)}; 4.0 * {pos2report.Results.VRTAF.Ds.ToString("0.0", ic)}]");
					tblRow.Add($"= {pos2report.Results.VRTAF.L1.ToString("0.0", ic)} mm");
					tblRowsList.Add(tblRow);

					tblRow = new List<string>();
					tblRow.Add("r");
					tblRow.Add($"= {GeneralResource.RSVRTAF_R}");
					tblRow.Add("");
					tblRow.Add($"= {pos2report.Results.VRTAF.R.ToString("0.0", ic)} mm");
					tblRowsList.Add(tblRow);

					WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
					tblRowsList.Clear();

					WriteFLine(GeneralResource.RSProofTitle842_T);

					var lbminA = pos2report.Results.VRTAF.Alpha * pos2report.Results.VRTAF.Lbrqd;
					// lb,min is the largest of 10 ds, 100 mm and 0.3 * alpha * lb,rqd; lbd then
					// takes the larger of alpha * lb,rqd and lb,min. For example, ds 12, alpha 1.0
					// and lb,rqd 400 give lb,min 120 and lbd 400.
					var lbminm = Math.Max(10 * pos2report.Results.VRTAF.Ds, 100);
					lbminm = Math.Max(lbminm, 0.3 * pos2report.Results.VRTAF.Alpha * pos2report.Results.VRTAF.Lbrqd);

					tblRow = new List<string>();
					tblRow.Add($"l{Subscript("bd")}");
					tblRow.Add($"= max [{SymbolCodes.aplha}{Subscript("1")} * l{Subscript("b,rqd")}; l{Subscript("b,min")}]");
					tblRow.Add($"= max [{pos2report.Results.VRTAF.Alpha.ToString("0.0", ic)} * {pos2report.Results.VRTAF.Lbrqd.ToString("0.0", ic)}; {lbminm.ToString("0.0", ic)}]");
					if (pos2report.Results.VRTAF.LdbTooLong)
					{
						// Rows are flow-document markup. A Span turns the value red when the
						// anchorage length is too long, which is also why ">" and "<" are written
						// as &gt; and &lt; elsewhere.
						tblRow.Add($"<Span Foreground=\"Red\">= {Math.Max(lbminm, lbminA).ToString("0.0", ic)} mm</Span>");
					}
					else
					{
						tblRow.Add($"= {Math.Max(lbminm, lbminA).ToString("0.0", ic)} mm");
					}
					tblRowsList.Add(tblRow);

					tblRow = new List<string>();
					tblRow.Add($"l{Subscript("b,min")}");
					tblRow.Add($"= max [0.3 * {SymbolCodes.aplha}{Subscript("1")} * l{Subscript("b,rqd")}; 10 * d{Subscript("s")}; 100.0]");
					tblRow.Add($"= max [0.3 * {pos2report.Results.VRTAF.Alpha.ToString("0.0", ic)} * {pos2report.Results.VRTAF.Lbrqd.ToString("0.0", ic)}; 10.0 * {pos2report.Results.VRTAF.Ds.ToString("0.0", ic)}; 100.0]");
					tblRow.Add($"= {lbminm.ToString("0.0", ic)} mm");
					tblRowsList.Add(tblRow);

					// The provided area for tension reinforcement counts every leg times one bar's
					// area, while the shear variant further down counts half of that.
					double Asbrqd = pos2report.Results.VRTAF.LegNum * pos2report.Results.VRTAF.As;

					tblRow = new List<string>();
					tblRow.Add($"l{Subscript("b,rqd")}");
					tblRow.Add($"= d{Subscript("s")} / 4.0 * f{Subscript("yk")} / (1.15 * f{Subscript("bd")}) * A{Subscript("s,re,erf")} / A{Subscript("s,re,vorh")}");
					tblRow.Add($"= {pos2report.Results.VRTAF.Ds.ToString("0.0", ic)} / 4.0 * {pos2report.Results.VRTAF.Fyk.ToString("0.0", ic)} / (1.15 * {pos2report.Results.VRTAF.Fbd.ToString("0.00", ic)}) * {pos2report.Results.VRTAF.Asrqd.ToString("0.0", ic)} / {Asbrqd.ToString("0.0", ic)}");
					tblRow.Add($"= {pos2report.Results.VRTAF.Lbrqd.ToString("0.0", ic)} mm");
					tblRowsList.Add(tblRow);

					WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
					tblRowsList.Clear();

				}
			}


			// An empty section with BreakPageBefore starts the shear part on a new page. It is
			// appended to sb directly rather than through WriteFLine.
			sb.Append("<Section BreakPageBefore=\"true\">");
			sb.Append("</Section>");


			if (isFireCase) WriteFLine(GeneralResource.RSProofTitleD33, "Black", true, "", "14", false);
			else WriteFLine(GeneralResource.RSProofTitle63, "Black", true, "", "14", false);


		// No shear proof is written when the largest bolt shear force is zero or negative. The
		// note formats the Ed subscript into the resource text.
		if(pos2report.Results.RSVedBoltMax <= 0)
			{
				//no shear occurring
				WriteFLine(string.Format(GeneralResource.RSNotRequiredVedZero, Subscript("Ed")));
			}
			else
			{
				// Without stand-off, steel failure without lever arm is shown from VSSF.VRks,
				// followed by a plain n/a for the lever-arm case. With stand-off, both are shown:
				// the first from the _nolever values, the second with the lever-arm formula.
				if (!pos2report.Geometry.IsStandOff)
				{
					if (isFireCase) WriteFLine(GeneralResource.RSProofTitleD331);
					else WriteFLine(GeneralResource.RSProofTitle633);

					if (isFireCase) WriteFLine(GeneralResource.RSProofTitleD3311);
					else WriteFLine(GeneralResource.RSProofTitle6331);


					tblRow = new List<string>();
					tblRow.Add(isFireCase ? $"V{Subscript("Rd,s,fi")}" : $"V{Subscript("Rd,s")}");
					tblRow.Add(isFireCase ? $"= V{Subscript("Rk,s,fi")} / {SymbolCodes.gamma}{Subscript("Ms,fi")}" : $"= V{Subscript("Rk,s")} / {SymbolCodes.gamma}{Subscript("Ms")}");
					tblRow.Add($"= {pos2report.Results.VSSF.VRks.ToString("0.00", ic)} / {pos2report.Results.VSSF.GammaMs.ToString("0.00", ic)}");
					tblRow.Add($"= {(pos2report.Results.VSSF.VRks / pos2report.Results.VSSF.GammaMs).ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);
					WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
					tblRowsList.Clear();

					if (isFireCase) WriteFLine(GeneralResource.RSProofTitleD3312);
					else WriteFLine(GeneralResource.RSProofTitle6332);
					WriteFLine("n/a");
				}
				else
				{
					if (isFireCase) WriteFLine(GeneralResource.RSProofTitleD331);
					else WriteFLine(GeneralResource.RSProofTitle633);

					if (isFireCase) WriteFLine(GeneralResource.RSProofTitleD3311);
					else WriteFLine(GeneralResource.RSProofTitle6331);

					tblRow = new List<string>();
					tblRow.Add(isFireCase ? $"V{Subscript("Rd,s,fi")}" : $"V{Subscript("Rd,s")}");
					tblRow.Add(isFireCase ? $"= V{Subscript("Rk,s,fi")} / {SymbolCodes.gamma}{Subscript("Ms,fi")}" : $"= V{Subscript("Rk,s")} / {SymbolCodes.gamma}{Subscript("Ms")}");
					tblRow.Add($"= {pos2report.Results.VSSF.VRks_nolever.ToString("0.00", ic)} / {pos2report.Results.VSSF.GammaMs_nolever.ToString("0.00", ic)}");
					tblRow.Add($"= {(pos2report.Results.VSSF.VRks_nolever / pos2report.Results.VSSF.GammaMs_nolever).ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);
					WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
					tblRowsList.Clear();

					if (isFireCase) WriteFLine(GeneralResource.RSProofTitleD3312);
					else WriteFLine(GeneralResource.RSProofTitle6332);

					// A VRks of zero or below prints zero results with the lever-arm formula
					// substituted, instead of dividing the stored value.
					if (results.VSSF.VRks <= 0)
					{
						tblRow = new List<string>();
						tblRow.Add(isFireCase ? $"V{Subscript("Rd,s,fi")}" : $"V{Subscript("Rd,s")}");
						tblRow.Add(isFireCase ? $"= V{Subscript("Rk,s,fi")} / {SymbolCodes.gamma}{Subscript("Ms,fi")}" : $"= V{Subscript("Rk,s")} / {SymbolCodes.gamma}{Subscript("Ms")}");
						tblRow.Add($"= {"0.00"} / {pos2report.Results.VSSF.GammaMs.ToString("0.00", ic)}");
						tblRow.Add("= 0.00 kN");
						tblRowsList.Add(tblRow);

						tblRow = new List<string>();
						tblRow.Add(isFireCase ? $"V{Subscript("Rk,s,fi")}" : $"V{Subscript("Rk,s")}");
						tblRow.Add(isFireCase ? $"= {SymbolCodes.aplha}{Subscript("M")} * M°{Subscript("Rk,s,fi")} * (1 - N{Subscript("Ed")} / N{Subscript("Rd,s,fi")}) / l" : $"= {SymbolCodes.aplha}{Subscript("M")} * M°{Subscript("Rk,s")} * (1 - N{Subscript("Ed")} / N{Subscript("Rd,s")}) / l");
						tblRow.Add($"= {pos2report.Results.VSSF.AlphaM.ToString("0.0", ic)} * {pos2report.Results.VSSF.MRks0.ToString("0.00", ic)} * (1 - {pos2report.Results.VSSF.Neds.ToString("0.00", ic)} / {pos2report.Results.VSSF.Nrds.ToString("0.00", ic)}) / {pos2report.Results.VSSF.Lever.ToString("0.0", ic)}");
						tblRow.Add("= 0.00 kN");
						tblRowsList.Add(tblRow);
					}
					else
					{
						tblRow = new List<string>();
						tblRow.Add(isFireCase ? $"V{Subscript("Rd,s,fi")}" : $"V{Subscript("Rd,s")}");
						tblRow.Add(isFireCase ? $"= V{Subscript("Rk,s,fi")} / {SymbolCodes.gamma}{Subscript("Ms,fi")}" : $"= V{Subscript("Rk,s")} / {SymbolCodes.gamma}{Subscript("Ms")}");
						tblRow.Add($"= {pos2report.Results.VSSF.VRks.ToString("0.00", ic)} / {pos2report.Results.VSSF.GammaMs.ToString("0.00", ic)}");
						tblRow.Add($"= {(pos2report.Results.VSSF.VRks / pos2report.Results.VSSF.GammaMs).ToString("0.00", ic)} kN");
						tblRowsList.Add(tblRow);

						tblRow = new List<string>();
						tblRow.Add(isFireCase ? $"V{Subscript("Rk,s,fi")}" : $"V{Subscript("Rk,s")}");
						tblRow.Add(isFireCase ? $"= {SymbolCodes.aplha}{Subscript("M")} * M°{Subscript("Rk,s,fi")} * (1 - N{Subscript("Ed")} / N{Subscript("Rd,s,fi")}) / l" : $"= {SymbolCodes.aplha}{Subscript("M")} * M°{Subscript("Rk,s")} * (1 - N{Subscript("Ed")} / N{Subscript("Rd,s")}) / l");
						tblRow.Add($"= {pos2report.Results.VSSF.AlphaM.ToString("0.0", ic)} * {pos2report.Results.VSSF.MRks0.ToString("0.00", ic)} * (1 - {pos2report.Results.VSSF.Neds.ToString("0.00", ic)} / {pos2report.Results.VSSF.Nrds.ToString("0.00", ic)}) / {pos2report.Results.VSSF.Lever.ToString("0.0", ic)}");
						tblRow.Add($"= {pos2report.Results.VSSF.VRks.ToString("0.00", ic)} kN");
						tblRowsList.Add(tblRow);
					}

					WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
					tblRowsList.Clear();
				}

				// Concrete edge failure: when VCEF is not relevant, the n/a line names the
				// supplementary shear reinforcement if that reinforcement carries the load at an
				// edge outside fire.
				if (isFireCase) WriteFLine(GeneralResource.RSProofTitleD333);
				else WriteFLine(GeneralResource.RSProofTitle635);
				if (!results.VCEF.Relevant)
				{
					if (pos2report.Basement.IsSupplementaryReinforcedShear && results.VRSSF.Relevant && results.VRSSF.Edge != 0 && !isFireCase) WriteFLine($"n/a ({GeneralResource.RSRelyOnSupRe})");
					else WriteFLine("n/a");
				}
				else
				{
					// The decisive direction is the one with the largest Beta, skipping the edge
					// covered by shear reinforcement (VRSSF.Edge). Strict comparisons keep the
					// earlier index on ties. For example, Beta {0.3, 0.5, 0.5, 0.1} with Edge
					// X_Neg gives index 1, "-y".
					var decCase = 0;
					var decCaseTxt = "";
					var maxBeta = 0.0;
					// The index order is 0 = +x, 1 = -y, 2 = -x, 3 = +y, and it must match every
					// VCEF array read with decCase below.
					if ((results.VCEF.Beta[0] > maxBeta) && results.VRSSF.Edge != (int)EDistance.X_Pos) { decCase = 0; maxBeta = results.VCEF.Beta[0]; decCaseTxt = "+x"; }
					if ((results.VCEF.Beta[1] > maxBeta) && results.VRSSF.Edge != (int)EDistance.Y_Neg) { decCase = 1; maxBeta = results.VCEF.Beta[1]; decCaseTxt = "-y"; }
					if ((results.VCEF.Beta[2] > maxBeta) && results.VRSSF.Edge != (int)EDistance.X_Neg) { decCase = 2; maxBeta = results.VCEF.Beta[2]; decCaseTxt = "-x"; }
					if ((results.VCEF.Beta[3] > maxBeta) && results.VRSSF.Edge != (int)EDistance.Y_Pos) { decCase = 3; maxBeta = results.VCEF.Beta[3]; decCaseTxt = "+y"; }
					// decCaseTxt stays empty when no admissible Beta exceeds zero. The proof is
					// then reported as relying on reinforcement.
					if (decCaseTxt != "" && results.VCEF.Relevant)
					{
						// The chosen case is written back into the results, so code that reads
						// DecisiveCase after this report sees the direction printed here.
						results.VCEF.DecisiveCase = decCase;

						if (results.VCEF.UnconservativeCase) WriteFLine(GeneralResource.Note6351);
						WriteFLine($"{GeneralResource.RSDecisiveSituation} ({GeneralResource.RSDirection} {decCaseTxt}):");
						//c1
						string c1Txt = $"c{Subscript("1")}";
						// c'1 labels the reduced distance when C_1 differs from the geometric C1.
						// The reduced value gets its own row and is the one substituted into the
						// later formulas.
						if (results.VCEF.C1[decCase] != results.VCEF.C_1[decCase]) c1Txt = $"c'{Subscript("1")}";
						tblRow = new List<string>();
						tblRow.Add($"c{Subscript("1")}");
						tblRow.Add("");
						tblRow.Add("");
						tblRow.Add($"= {results.VCEF.C1[decCase].ToString("0.0", ic)} mm");
						tblRowsList.Add(tblRow);

						if (results.VCEF.C1[decCase] != results.VCEF.C_1[decCase])
						{
							tblRow = new List<string>();
							tblRow.Add($"{c1Txt}");
							tblRow.Add("");
							tblRow.Add("");
							tblRow.Add($"= {results.VCEF.C_1[decCase].ToString("0.0", ic)} mm");
							tblRowsList.Add(tblRow);
						}

						//c2
						if (results.VCEF.C2[decCase] > 0)
						{
							// c2 is listed only when it is positive.
							tblRow = new List<string>();
							tblRow.Add($"c{Subscript("2")}");
							tblRow.Add("");
							tblRow.Add("");
							tblRow.Add($"= {results.VCEF.C2[decCase].ToString("0.0", ic)} mm");
							tblRowsList.Add(tblRow);
						}
						if (isFireCase)
						{
							tblRow = new List<string>();
							tblRow.Add($"V{Subscript("Rd,c,fi")}");
							tblRow.Add($"= V°{Subscript("Rk,c") + fireIndex} * A{Subscript("c,V")} / A°{Subscript("c,V")} * {$"{SymbolCodes.psi}{Subscript("s,V")}"} * {$"{SymbolCodes.psi}{Subscript("h,V")}"} * {$"{SymbolCodes.psi}{Subscript("ec,V")}"} * {$"{SymbolCodes.psi}{Subscript($"{SymbolCodes.aplha},V", "", true)}"} * {$"{SymbolCodes.psi}{Subscript("re,V")}"} / {$"{SymbolCodes.gamma}{Subscript("Mc") + fireIndex}"}");
							tblRow.Add("");
							tblRow.Add($"= {(results.VCEF.VRkc[decCase] / results.VCEF.GammaMce).ToString("0.00", ic)} kN");
							tblRowsList.Add(tblRow);
						}
						else
						{
							tblRow = new List<string>();
							tblRow.Add($"V{Subscript("Rd,c")}");
							tblRow.Add($"= V°{Subscript("Rk,c")} * A{Subscript("c,V")} / A°{Subscript("c,V")} * {$"{SymbolCodes.psi}{Subscript("s,V")}"} * {$"{SymbolCodes.psi}{Subscript("h,V")}"} * {$"{SymbolCodes.psi}{Subscript("ec,V")}"} * {$"{SymbolCodes.psi}{Subscript($"{SymbolCodes.aplha},V", "", true)}"} * {$"{SymbolCodes.psi}{Subscript("re,V")}"} / {$"{SymbolCodes.gamma}{Subscript("Mc")}"}");
							tblRow.Add("");
							tblRow.Add($"= {(results.VCEF.VRkc[decCase] / results.VCEF.GammaMce).ToString("0.00", ic)} kN");
							tblRowsList.Add(tblRow);
						}
						if (isFireCase)
						{ //Lasteinwirkungsdauer
							// In fire, fcr scales the basic edge resistance: 0.25 by default and
							// 0.2 for R60. The unreduced row divides the stored fire value back,
							// so 5.00 kN / 0.25 prints 20.00 kN.
							var fcr = 0.25;
							//zweite Faktor ist die Lasteinwirkungsdauer
							if(pos2report.Loads.ActiveLoad.Fireload.Duration == FireDuration.R60) fcr = 0.2; // 1-hour fire

							tblRow = new List<string>();
							tblRow.Add($"V°{Subscript("Rk,c") + fireIndex}");
							tblRow.Add($"{fcr.ToString("0.00", ic)} * {$"V°{Subscript("Rk,c")}"}");
							tblRow.Add("");
							tblRow.Add($"= {pos2report.Results.VCEF.VRkc0[decCase].ToString("0.00", ic)} kN");
							tblRowsList.Add(tblRow);

							tblRow = new List<string>();
							tblRow.Add($"V°{Subscript("Rk,c")}");
							tblRow.Add($"= 1.6 * d{Subscript("nom")}ᵅ * l{Subscript("f")}ᵝ * f{Subscript("ck,cube")}{Superscript("0.5")} * {c1Txt}{Superscript("1.5")}");
							tblRow.Add($"= 1.6 * {results.VCEF.Dnom.ToString("0.0", ic)}{Superscript($"{results.VCEF.Alpha_v[decCase].ToString("0.000", ic)}")} * {results.VCEF.Lf.ToString("0.0", ic)}{Superscript($"{results.VCEF.Beta_v[decCase].ToString("0.000", ic)}")} * {fckCube}{Superscript("0.5")} * {results.VCEF.C_1[decCase].ToString("0.0", ic)}{Superscript("1.5")}");
							tblRow.Add($"= {(results.VCEF.VRkc0[decCase] / fcr).ToString("0.00", ic)} kN");
							tblRowsList.Add(tblRow);
						}
						else
						{
							tblRow = new List<string>();
							tblRow.Add($"V°{Subscript("Rk,c")}");
							tblRow.Add($"= 1.6 * d{Subscript("nom")}ᵅ * l{Subscript("f")}ᵝ * f{Subscript("ck,cube")}{Superscript("0.5")} * {c1Txt}{Superscript("1.5")}");
							tblRow.Add($"= 1.6 * {results.VCEF.Dnom.ToString("0.0", ic)}{Superscript($"{results.VCEF.Alpha_v[decCase].ToString("0.000", ic)}")} * {results.VCEF.Lf.ToString("0.0", ic)}{Superscript($"{results.VCEF.Beta_v[decCase].ToString("0.000", ic)}")} * {fckCube}{Superscript("0.5")} * {results.VCEF.C_1[decCase].ToString("0.0", ic)}{Superscript("1.5")}");
							tblRow.Add($"= {results.VCEF.VRkc0[decCase].ToString("0.00", ic)} kN");
							tblRowsList.Add(tblRow);
						}
						//psi alpha V
						tblRow = new List<string>();
						tblRow.Add($"{SymbolCodes.aplha}");
						// alpha and beta are read from Alpha_v and Beta_v for this case, and they
						// are the exponents of d_nom and l_f in the row above.
						tblRow.Add($"= 0.1 * (l{Subscript("f")} / {c1Txt}){Superscript("0.5")}");
						tblRow.Add($"= 0.1 * ({results.VCEF.Lf.ToString("0.0", ic)} / {results.VCEF.C_1[decCase].ToString("0.0", ic)}){Superscript("0.5")}");
						tblRow.Add($"= {results.VCEF.Alpha_v[decCase].ToString("0.000", ic)}");
						tblRowsList.Add(tblRow);

						//psi beta V
						tblRow = new List<string>();
						tblRow.Add($"{SymbolCodes.beta}");
						tblRow.Add($"= 0.1 * (d{Subscript("nom")} / {c1Txt}){Superscript("0.2")}");
						tblRow.Add($"= 0.1 * ({results.VCEF.Dnom.ToString("0.0", ic)} / {results.VCEF.C_1[decCase].ToString("0.0", ic)}){Superscript("0.2")}");
						tblRow.Add($"= {results.VCEF.Beta_v[decCase].ToString("0.000", ic)}");
						tblRowsList.Add(tblRow);

						//aAc/A°c
						tblRow = new List<string>();
						tblRow.Add($"A{Subscript("c,V")} / A°{Subscript("c,V")}");
						tblRow.Add("");
						tblRow.Add($"= {pos2report.Results.VCEF.A_cV[decCase].ToString("0.00", ic)} / {pos2report.Results.VCEF.A_cV0[decCase].ToString("0.00", ic)}");
						tblRow.Add($"= {(pos2report.Results.VCEF.A_cV[decCase] / pos2report.Results.VCEF.A_cV0[decCase]).ToString("0.00", ic)}");
						tblRowsList.Add(tblRow);
						// restC1Str substitutes c2 and c1 into psi_s,V. It is emptied when c2 is
						// negative, leaving only the formula and the stored result.
						var restC1Str = $"= min [1.0; 0.7 + 0.3 * {results.VCEF.C2[decCase].ToString("0.0", ic)} / (1.5 * {results.VCEF.C_1[decCase].ToString("0.0", ic)})]";

						if (results.VCEF.C2[decCase] < 0) restC1Str = "";

						//psi sV
						tblRow = new List<string>();
						tblRow.Add($"{SymbolCodes.psi}{Subscript("s,V")}");
						tblRow.Add($"= min [1.0; 0.7 + 0.3 * c{Subscript("2")} / (1.5 * {c1Txt})]");
						tblRow.Add(restC1Str);
						tblRow.Add($"= {pos2report.Results.VCEF.Psi_sv[decCase].ToString("0.00", ic)}");
						tblRowsList.Add(tblRow);

						//psi hV
						tblRow = new List<string>();
						tblRow.Add($"{SymbolCodes.psi}{Subscript("h,V")}");
						// psi_h,V compares 1.5 c1 with this case's member depth Hc, and the
						// formula floors it at 1.0.
						tblRow.Add($"= max [1.0; (1.5 * {c1Txt} / h){Superscript("0.5")}]");
						tblRow.Add($"= max [1.0; (1.5 * {results.VCEF.C_1[decCase].ToString("0.0", ic)} / {results.VCEF.Hc[decCase].ToString("0.0", ic)}){Superscript("0.5")}]");
						tblRow.Add($"= {pos2report.Results.VCEF.Psi_hv[decCase].ToString("0.00", ic)}");
						tblRowsList.Add(tblRow);


						//psi ec,V
						tblRow = new List<string>();
						tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,V")}");
						tblRow.Add($"= min [1.0; (1 / (1 + 2 * e{Subscript("v")} / (3 * {c1Txt}))]");
						tblRow.Add($"= min [1.0; (1 / (1 + 2 * {results.VCEF.EcV[decCase].ToString("0.0", ic)} / (3 * {results.VCEF.C_1[decCase].ToString("0.0", ic)}))]");
						tblRow.Add($"= {pos2report.Results.VCEF.Psi_ecv[decCase].ToString("0.00", ic)}");
						tblRowsList.Add(tblRow);


						//psi α,V
						tblRow = new List<string>();
						tblRow.Add($"{SymbolCodes.psi}{Subscript($"{SymbolCodes.aplha},V", "", true)}");
						// psi_alpha,V is shown as a formula only; the load angle itself is not
						// printed.
						tblRow.Add($"= max [1.0; (1 / (cos{SymbolCodes.aplha}{Subscript("V")}{Superscript("2")} + 0.4 * sin{SymbolCodes.aplha}{Subscript("V")}{Superscript("2")})){Superscript("0.5")}]");
						tblRow.Add("");
						tblRow.Add($"= {pos2report.Results.VCEF.Psi_alphav[decCase].ToString("0.00", ic)}");
						tblRowsList.Add(tblRow);

						//psi re,V
						var concreteState = MenuResource.UncrackedConcrete;
						// Uncracked concrete prints one label. Cracked concrete adds the edge
						// reinforcement: 1 means straight bars, 2 straight bars with stirrups, and
						// any other value none.
						if (pos2report.Basement.IsCracked)
							if (pos2report.Basement.EdgeReinforcement == 1) concreteState = MenuResource.CrackedConcrete + ", " + MenuResource.StraightEdgeReinforcement;
							else if (pos2report.Basement.EdgeReinforcement == 2) concreteState = MenuResource.CrackedConcrete + ", " + MenuResource.StraightEdgeReinforcementAndStirrups;
							else concreteState = MenuResource.CrackedConcrete + ", " + MenuResource.NoEdgeReinforcement;

						tblRow = new List<string>();
						tblRow.Add($"{SymbolCodes.psi}{Subscript("re,V")}");
						tblRow.Add($"({concreteState})");
						tblRow.Add("");
						tblRow.Add($"= {pos2report.Results.VCEF.Psi_rev[decCase].ToString("0.00", ic)}");
						tblRowsList.Add(tblRow);


						WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
						tblRowsList.Clear();
					}
					else
					{
						WriteFLine($"n/a ({GeneralResource.RSRelyOnSupRe})");
						// Setting Relevant to false changes the shared results object for any
						// later reader.
						results.VCEF.Relevant = false;
					}
				}
				if (isFireCase) WriteFLine(GeneralResource.RSProofTitleD332);
				else WriteFLine(GeneralResource.RSProofTitle634);

				// Pryout repeats the cone presentation with VCPF values, and its prime is compared
				// against VCPF.Hef.
				prime = "";
				if (pos2report.GarsarixAnchor.Hef > pos2report.Results.VCPF.Hef)
					prime = "'";

				if (isFireCase)
				{

					//Pryout
					tblRow = new List<string>();
					tblRow.Add($"V{Subscript("Rd,cp,fi")}");
					// The pryout resistance is k3 times the cone resistance over the partial
					// factor, recomputed here. For example, k3 2.0, NRkc 30.00 and GammaMcp 1.50
					// print 40.00 kN.
					tblRow.Add($"= k{Subscript("3")} * N{Subscript("Rk,c") + fireIndex} / {SymbolCodes.gamma}{Subscript("Mc") + fireIndex}");
					tblRow.Add($"= {pos2report.Results.VCPF.K3.ToString("0.0", ic)} * {pos2report.Results.VCPF.NRkc.ToString("0.00", ic)} / {pos2report.Results.VCPF.GammaMcp.ToString("0.00", ic)}");
					tblRow.Add($"= {(pos2report.Results.VCPF.K3 * pos2report.Results.VCPF.NRkc / pos2report.Results.VCPF.GammaMcp).ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);

					//N°
					tblRow = new List<string>();
					tblRow.Add($"N{Subscript("Rk,c") + fireIndex}");
					tblRow.Add($"= N°{$"{Subscript("Rk,c")}" + fireIndex} * A{Subscript("c,N")} / A°{Subscript("c,N")} * {$"{SymbolCodes.psi}{Subscript("s,N")}"} * {$"{SymbolCodes.psi}{Subscript("re,N")}"} * {$"{SymbolCodes.psi}{Subscript("ec,N")}"}");
					tblRow.Add($"");
					tblRow.Add($"= {pos2report.Results.VCPF.NRkc.ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);

					// The fire 0.8 text follows the same rule as in the tension cone: it is kept
					// for R60 and blanked otherwise.
					var fireFactor = $"0.8 * ";
					if (pos2report.Loads.ActiveLoad.Fireload.Duration != FireDuration.R60) fireFactor = "";

					tblRow = new List<string>();
					tblRow.Add($"N°{Subscript("Rk,c") + fireIndex}");
					tblRow.Add($"= min [{fireFactor}h{prime}{Subscript("ef")} / 200 * N°{Subscript("Rk,c")}; N°{Subscript("Rk,c")}]");
					tblRow.Add($"");
					tblRow.Add($"= {pos2report.Results.VCCF.NRkc0.ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);
				}
				else
				{
					//Pryout
					tblRow = new List<string>();
					tblRow.Add($"V{Subscript("Rd,cp")}");
					tblRow.Add($"= k{Subscript("3")} * N{Subscript("Rk,c")} / {SymbolCodes.gamma}{Subscript("Mc")}");
					tblRow.Add($"= {pos2report.Results.VCPF.K3.ToString("0.0", ic)} * {pos2report.Results.VCPF.NRkc.ToString("0.00", ic)} / {pos2report.Results.VCPF.GammaMcp.ToString("0.00", ic)}");
					tblRow.Add($"= {(pos2report.Results.VCPF.K3 * pos2report.Results.VCPF.NRkc / pos2report.Results.VCPF.GammaMcp).ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);

					//N°
					tblRow = new List<string>();
					tblRow.Add($"N{Subscript("Rk,c")}");
					tblRow.Add($"= N°{Subscript("Rk,c")} * A{Subscript("c,N")} / A°{Subscript("c,N")} * {$"{SymbolCodes.psi}{Subscript("s,N")}"} * {$"{SymbolCodes.psi}{Subscript("re,N")}"} * {$"{SymbolCodes.psi}{Subscript("ec,N")}"}");
					tblRow.Add($"");
					tblRow.Add($"= {pos2report.Results.VCPF.NRkc.ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);
				}

				// The k value in the substitution is chosen as text from the crack state: 8.5 for
				// cracked and 11.9 for uncracked concrete.
				var kcrText = "11.9";
				if (pos2report.Basement.IsCracked) kcrText = "8.5";

				tblRow = new List<string>();
				tblRow.Add($"N°{Subscript("Rk,c")}");
				tblRow.Add($"= k{Subscript("cr")} * f{Subscript("ck,cube")}{Superscript("0.5")} * h{Subscript("ef")}{Superscript("1.5")}");
				tblRow.Add($"= {kcrText} * {fckCube.ToString("0.0", ic)}{Superscript("0.5")} * {pos2report.Results.VCPF.Hef.ToString("0.0", ic)}{Superscript("1.5")}");
				tblRow.Add($"= {(pos2report.Results.VCCF.K_cr * Math.Sqrt(fckCube) * Math.Pow(pos2report.Results.VCCF.Hef, 1.5) / 1000).ToString("0.00", ic)} kN");
				tblRowsList.Add(tblRow);


				tblRow = new List<string>();
				tblRow.Add($"h{prime}{Subscript("ef")}");
				tblRow.Add("");
				tblRow.Add("");
				tblRow.Add($"= {pos2report.Results.VCPF.Hef.ToString("0.0", ic)} mm");
				tblRowsList.Add(tblRow);



				tblRow = new List<string>();
				tblRow.Add($"s{prime}{Subscript("cr,N")}");
				tblRow.Add("");
				tblRow.Add("");
				tblRow.Add($"= {pos2report.Results.VCPF.S_crN.ToString("0.0", ic)} mm");
				tblRowsList.Add(tblRow);



				tblRow = new List<string>();
				tblRow.Add($"c{prime}{Subscript("cr,N")}");
				tblRow.Add("");
				tblRow.Add("");
				tblRow.Add($"= {pos2report.Results.VCPF.C_crN.ToString("0.0", ic)} mm");
				tblRowsList.Add(tblRow);



				tblRow = new List<string>();
				tblRow.Add($"A{Subscript("c,N")} / A°{Subscript("c,N")}");
				tblRow.Add("");
				tblRow.Add($"= {pos2report.Results.VCPF.A_cN.ToString("0.00", ic)} / {pos2report.Results.VCPF.A_cN0.ToString("0.00", ic)}");
				tblRow.Add($"= {(pos2report.Results.VCPF.A_cN / pos2report.Results.VCPF.A_cN0).ToString("0.00", ic)}");
				tblRowsList.Add(tblRow);

				// The psi_s,N presentation is the same as in the tension cone, with the pryout
				// edge distances.
				if (pos2report.Results.VCPF.Cmin >= pos2report.Results.VCPF.C_crN)
				{
					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.psi}{Subscript("s,N")}");
					tblRow.Add($"= min [1.0; 0.7 + 0.3 * c / c{Subscript("cr,N")}]");
					tblRow.Add($"= 1.0 (c &gt; c{Subscript("cr,N")}={pos2report.Results.VCPF.C_crN.ToString("0.00", ic)})");
					tblRow.Add($"= {pos2report.Results.VCPF.Psi_sn.ToString("0.00", ic)}");
					tblRowsList.Add(tblRow);
				}
				else
				{
					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.psi}{Subscript("s,N")}");
					tblRow.Add($"= min [1.0; 0.7 + 0.3 * c / c{Subscript("cr,N")}]");
					tblRow.Add($"= min [1.0; 0.7 + 0.3 * {pos2report.Results.VCPF.Cmin.ToString("0.00", ic)} / {pos2report.Results.VCPF.C_crN.ToString("0.00", ic)}]");
					tblRow.Add($"= {pos2report.Results.VCPF.Psi_sn.ToString("0.00", ic)}");
					tblRowsList.Add(tblRow);
				}


				// Unlike the tension cone, fine mesh here always shows the substituted formula,
				// without the 100 mm shortcut.
				if (pos2report.Basement.Reinforcement == 0) //wide meshed reinforcement
				{
					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.psi}{Subscript("re,N")}");
					tblRow.Add($"= 1.0 ({MenuResource.WideReinforcement})");
					tblRow.Add("");
					tblRow.Add($"= {pos2report.Results.VCPF.Psi_ren.ToString("0.00", ic)}");
					tblRowsList.Add(tblRow);
				}
				else
				{
					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.psi}{Subscript("re,N")}");
					tblRow.Add($"= min [1.0; 0.5 + h{Subscript("ef")} / 200.0]({MenuResource.DenseReinforcement})");
					tblRow.Add($"= min [1.0; 0.5 + {pos2report.GarsarixAnchor.Hef.ToString("0.0", ic)} / 200.0]");
					tblRow.Add($"= {pos2report.Results.VCPF.Psi_ren.ToString("0.00", ic)}");
					tblRowsList.Add(tblRow);
				}

				// The pryout eccentricity factor is printed as the product of its two directional
				// parts, Psi_evc1 and Psi_evc2.
				tblRow = new List<string>();
				tblRow.Add($"{SymbolCodes.psi}{Subscript("ec,N")}");
				tblRow.Add($"= min [1.0; 1.0 / (1.0 + 2.0 * e{Subscript("V")} / s{Subscript("cr,N")})]");
				tblRow.Add("");
				tblRow.Add($"= {(pos2report.Results.VCPF.Psi_evc1 * pos2report.Results.VCPF.Psi_evc2).ToString("0.00", ic)}");
				tblRowsList.Add(tblRow);
				WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
				tblRowsList.Clear();

				//break shear concrete
				if (pos2report.Basement.IsSupplementaryReinforcedShear && results.VRSSF.Relevant && results.VRSSF.Edge != 0 && !isFireCase)
				{
					// The shear reinforcement proof runs only outside fire, with a relevant VRSSF
					// result at a nonzero edge.
					WriteFLine(GeneralResource.RSProofTitle6353);

					var decDir = "";
					// Edge codes map to direction labels, and a code matching none of the four
					// cases leaves the label empty.
					switch (results.VRSSF.Edge)
					{
						case (int)EDistance.X_Pos:
							decDir = "+x";
							break;
						case (int)EDistance.X_Neg:
							decDir = "-x";
							break;
						case (int)EDistance.Y_Pos:
							decDir = "+y";
							break;
						case (int)EDistance.Y_Neg:
							decDir = "-y";
							break;
					}
					WriteFLine($"{GeneralResource.RSDecisiveSituation} ({GeneralResource.RSDirection} {decDir}):");

					// The bar area is computed from the diameter, so 12 mm gives π * 144 / 4 ≈
					// 113.10 mm².
					var As = Math.Pow(pos2report.Results.VRSSF.Ds, 2) * Math.PI / 4;

					tblRow = new List<string>();
					tblRow.Add($"N{Subscript("Rd,re")}");
					tblRow.Add($"= N{Subscript("Rk,re")} / {SymbolCodes.gamma}{Subscript("Ms,re")}");
					tblRow.Add($"= {pos2report.Results.VRSSF.NRkre.ToString("0.00", ic)} / {pos2report.Results.VRSSF.GammaMsre.ToString("0.00", ic)}");
					tblRow.Add($"= {(pos2report.Results.VRSSF.NRkre / pos2report.Results.VRSSF.GammaMsre).ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);

					tblRow = new List<string>();
					tblRow.Add($"N{Subscript("Rk,re")}");
					tblRow.Add($"= k{Subscript("6")} * n * A{Subscript("s")} * f{Subscript("yk")}");
					tblRow.Add($"= {pos2report.Results.VRSSF.k6.ToString("0.0", ic)} * {pos2report.Results.VRSSF.LegNum.ToString("0", ic)} * {As.ToString("0.00", ic)} * {pos2report.Results.VRSSF.Fyk.ToString("0.0", ic)} / 1000.0");
					tblRow.Add($"= {pos2report.Results.VRSSF.NRkre.ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);
					WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
					tblRowsList.Clear();

					// es is the cover plus half a bar diameter. d is the smallest of member depth
					// minus es, twice c1 and twice Hef, and z is 0.85 d. For example, slab 200,
					// cover 30, ds 12, c1 100 and Hef 80 give es 36, d = min(164, 200, 160) = 160
					// and z = 136.
					var ez = pos2report.Basement.Cnom[Linear.mm] + pos2report.Results.VRSSF.Ds / 2;
					var z = pos2report.Basement.Thickness[Linear.mm] - (pos2report.Basement.Cnom[Linear.mm] + pos2report.Results.VRSSF.Ds / 2);
					var c1Shear = pos2report.Results.VRSSF.C1;
					z = Math.Min(z, 2 * c1Shear);
					z = Math.Min(z, 2 * pos2report.GarsarixAnchor.Hef);
					var zMax = 0.85 * z;

					tblRow = new List<string>();
					tblRow.Add($"N{Subscript("Ed,re")}");
					// NEd,re is shown as (es / z + 1) * VEd, and its value comes from VRSSF.NEdre.
					tblRow.Add($"= (e{Subscript("s")} / z + 1) * V{Subscript("Ed")}");
					tblRow.Add($"= ({ez.ToString("0.0", ic)} / {zMax.ToString("0.0", ic)} + 1) * {pos2report.Results.VRSSF.VEd.ToString("0.00", ic)}");
					tblRow.Add($"= {pos2report.Results.VRSSF.NEdre.ToString("0.00", ic)} kN");
					tblRowsList.Add(tblRow);

					tblRow = new List<string>();
					tblRow.Add($"e{Subscript("s")}");
					tblRow.Add($"= c{Subscript("nom")} + d{Subscript("s")} / 2");
					tblRow.Add($"= {pos2report.Basement.Cnom[Linear.mm].ToString("0.0", ic)} + {pos2report.Results.VRSSF.Ds.ToString("0.0", ic)} / 2");
					tblRow.Add($"= {ez.ToString("0.00", ic)} mm");
					tblRowsList.Add(tblRow);


					tblRow = new List<string>();
					tblRow.Add("z");
					tblRow.Add("≈ 0.85 * d");
					tblRow.Add($"= 0.85 * {z.ToString("0.0", ic)}");
					tblRow.Add($"= {zMax.ToString("0.00", ic)} mm");
					tblRowsList.Add(tblRow);


					tblRow = new List<string>();
					tblRow.Add("d");
					tblRow.Add($"= min [h - e{Subscript("s")}; 2 * h{Subscript("ef")}; 2 * c{Subscript("1")}]");
					tblRow.Add($"= min [{pos2report.Basement.Thickness[Linear.mm].ToString("0.0", ic)} - {ez.ToString("0.0", ic)}; 2 * {pos2report.GarsarixAnchor.Hef.ToString("0.0", ic)}; 2 * {c1Shear.ToString("0.0", ic)}]");
					tblRow.Add($"= {z.ToString("0.0", ic)} mm");
					tblRowsList.Add(tblRow);

					WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
					tblRowsList.Clear();

					WriteFLine(GeneralResource.RSProofTitle6354, "Black", false, "", "", true);
					WriteFLine(GeneralResource.RSProofHint6354);

					// The anchorage-length table repeats the tension reinforcement layout with
					// VRSAF values.
					WriteFLine(GeneralResource.RSProofTitle842_S);
					WriteFLine($"{GeneralResource.RSDecisiveSituation} ({GeneralResource.RSDirection} {decDir}):");

					var lbminA = pos2report.Results.VRSAF.Alpha * pos2report.Results.VRSAF.Lbrqd;
					var lbminm = Math.Max(10 * pos2report.Results.VRSAF.Ds, 100);
					lbminm = Math.Max(lbminm, 0.3 * pos2report.Results.VRSAF.Alpha * pos2report.Results.VRSAF.Lbrqd);

					tblRow = new List<string>();
					tblRow.Add($"l{Subscript("bd")}");
					tblRow.Add($"= max [{SymbolCodes.aplha}{Subscript("1")} * l{Subscript("b,rqd")}; l{Subscript("b,min")}]");
					tblRow.Add($"= max [{pos2report.Results.VRSAF.Alpha.ToString("0.0", ic)} * {pos2report.Results.VRSAF.Lbrqd.ToString("0.0", ic)}; {lbminm.ToString("0.0", ic)}]");
					if (pos2report.Results.VRSAF.LdbTooLong)
					{
						tblRow.Add($"<Span Foreground=\"Red\">= {Math.Max(lbminm, lbminA).ToString("0.0", ic)} mm</Span>");
					}
					else
					{
						tblRow.Add($"= {Math.Max(lbminm, lbminA).ToString("0.0", ic)} mm");
					}
					tblRowsList.Add(tblRow);

					tblRow = new List<string>();
					tblRow.Add($"l{Subscript("b,min")}");
					tblRow.Add($"= max [0.3 * {SymbolCodes.aplha}{Subscript("1")} * l{Subscript("b,rqd")}; 10 * d{Subscript("s")}; 100.0]");
					tblRow.Add($"= max [0.3 * {pos2report.Results.VRSAF.Alpha.ToString("0.0", ic)} * {pos2report.Results.VRSAF.Lbrqd.ToString("0.0", ic)}; 10.0 * {pos2report.Results.VRSAF.Ds.ToString("0.0", ic)}; 100.0]");
					tblRow.Add($"= {lbminm.ToString("0.0", ic)} mm");
					tblRowsList.Add(tblRow);


					// For shear, half of the legs count toward the provided area, so 4 legs of
					// 113.10 mm² give 226.2 mm².
					var Asbrqd = 0.5 * pos2report.Results.VRSAF.LegNum * pos2report.Results.VRSAF.As;

					tblRow = new List<string>();
					tblRow.Add($"l{Subscript("b,rqd")}");
					tblRow.Add($"= d{Subscript("s")} / 4.0 * f{Subscript("yk")} / (1.15 * f{Subscript("bd")}) * A{Subscript("s,re,erf")} / A{Subscript("s,re,vorh")}");
					tblRow.Add($"= {pos2report.Results.VRSAF.Ds.ToString("0.0", ic)} / 4.0 * {pos2report.Results.VRSAF.Fyk.ToString("0.0", ic)} / (1.15 * {pos2report.Results.VRSAF.Fbd.ToString("0.00", ic)}) * {pos2report.Results.VRSAF.Asrqd.ToString("0.0", ic)} / {Asbrqd.ToString("0.0", ic)}");
					tblRow.Add($"= {pos2report.Results.VRSAF.Lbrqd.ToString("0.0", ic)} mm");
					tblRowsList.Add(tblRow);

					WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
					tblRowsList.Clear();

				}
			}

			// A second page break starts the interaction part.
			sb.Append("<Section BreakPageBefore=\"true\">");
			sb.Append("</Section>");

			if (isFireCase) WriteFLine(GeneralResource.RSProofTitleD34, "Black", true, "", "14", false);
			else WriteFLine(GeneralResource.RSProofTitle64, "Black", true, "", "14", false);

			//INTERACTION NORMAL + SHEAR

			if (results.VCTSSF != null && results.VCTSSF.Relevant)
			{
				// VCTSSF takes precedence. VCTSOF is written only when VCTSSF is null or not
				// relevant, and n/a when neither applies.
				WriteFLine(GeneralResource.RSProofTitle6411);

				//parameter für output holen
				var NBeta = results.VCTSSF.NBeta.ToString("F3", ic);
				var VBeta = results.VCTSSF.VBeta.ToString("F3", ic);
				var Beta = results.VCTSSF.Beta.ToString("0.000", ic);

				// double.MaxValue marks an unbounded ratio. Either ratio at that value prints as ∞
				// and forces the total to ∞ as well.
				if (results.VCTSSF.NBeta == double.MaxValue)
				{
					NBeta = "∞";
					Beta = "∞";
				}

				if (results.VCTSSF.VBeta == double.MaxValue)
				{
					VBeta = "∞";
					Beta = "∞";
				}

				tblRow = new List<string>();
				// Quadratic interaction: the row shows both ratios squared and the stored Beta.
				tblRow.Add($"{SymbolCodes.beta}{Superscript("2")}{Subscript("N")} + {SymbolCodes.beta}{Superscript("2")}{Subscript("V")}");
				tblRow.Add($"= (N{Subscript("Ed")}/N{Subscript("Rd")}){Superscript("2")} + (V{Subscript("Ed")}/V{Subscript("Rd")}){Superscript("2")}");
				tblRow.Add($"= {NBeta}{Superscript("2")} + {VBeta}{Superscript("2")}");
				tblRow.Add($"= {Beta}");
				tblRowsList.Add(tblRow);
				WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
				tblRowsList.Clear();


			}
			else
			if (results.VCTSOF != null && results.VCTSOF.Relevant)
			{
				WriteFLine(GeneralResource.RSProofTitle6412);

				//parameter für output holen
				var NBeta = results.VCTSOF.NBeta.ToString("F3", ic);
				var VBeta = results.VCTSOF.VBeta.ToString("F3", ic);
				var Beta = results.VCTSOF.Beta.ToString("0.000", ic);

				// The VCTSOF ratios use the same MaxValue-to-∞ handling.
				if (results.VCTSOF.NBeta == double.MaxValue)
				{
					NBeta = "∞";
					Beta = "∞";
				}

				if (results.VCTSOF.VBeta == double.MaxValue)
				{
					VBeta = "∞";
					Beta = "∞";
				}

				// The linear sum is shown when (βN + βV) / 1.2 is below βN^1.5 + βV^1.5; otherwise
				// the 1.5-power form is shown. For example, 0.9 and 0.8 give 1.417 against 1.569,
				// so the linear row prints 1.700, while 0.6 and 0.5 give 0.917 against 0.818, so
				// the 1.5 row is used. A MaxValue ratio makes the power infinite, selects the
				// linear row and prints ∞.
				if ((results.VCTSOF.NBeta + results.VCTSOF.VBeta) / 1.2 < Math.Pow(results.VCTSOF.NBeta, 1.5) + Math.Pow(results.VCTSOF.VBeta, 1.5))
				{
					tblRow = new List<string>
					{
						$"{SymbolCodes.beta}{Subscript("N")} + {SymbolCodes.beta}{Subscript("V")}",
						$"= N{Subscript("Ed")}/N{Subscript("Rd")} + V{Subscript("Ed")}/V{Subscript("Rd")}",
						$"= {NBeta} + {VBeta}",
						$"= {(Beta == "∞" ? $"{Beta}" : (results.VCTSOF.NBeta + results.VCTSOF.VBeta).ToString("0.000", ic))}"
					};
				}
				else
				{
					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.beta}{Subscript("N")}{Superscript("1.5")} + {SymbolCodes.beta}{Subscript("V")}{Superscript("1.5")}");
					tblRow.Add($"= (N{Subscript("Ed")}/N{Subscript("Rd")}){Superscript("1.5")} + (V{Subscript("Ed")}/V{Subscript("Rd")}){Superscript("1.5")}");
					tblRow.Add($"= {NBeta}{Superscript("1.5")} + {VBeta}{Superscript("1.5")}");
					tblRow.Add($"= {Beta}");
				}

				// An interaction exponent of about 2/3 replaces whichever row was built above,
				// except in the fire case. Only one row is ever added for this check.
				if (Math.Abs(results.VCTSOF.Alpha - 2 / 3.0) < 0.01 && !isFireCase)
				{
					tblRow = new List<string>();
					tblRow.Add($"{SymbolCodes.beta}{Subscript("N")}{Superscript("2/3")} + {SymbolCodes.beta}{Subscript("V")}{Superscript("2/3")}");
					tblRow.Add($"= (N{Subscript("Ed")}/N{Subscript("Rd")}){Superscript("2/3")} + (V{Subscript("Ed")}/V{Subscript("Rd")}){Superscript("2/3")}");
					tblRow.Add($"= {NBeta}{Superscript("2/3")} + {VBeta}{Superscript("2/3")}");
					tblRow.Add($"= {Beta}");
				}
				tblRowsList.Add(tblRow);

				WriteTableBlock(4, "", null, tblRowsList, "", "", "", "", false, tblColWidthL);
				tblRowsList.Clear();
			}
			else
			{
				// When neither interaction result is relevant, a single n/a line ends the report
				// part.
				WriteFLine("n/a");
			}
		}
		#endregion
	}
}
