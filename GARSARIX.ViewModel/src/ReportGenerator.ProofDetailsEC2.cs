/*
 * Turns stored anchor design results into report text, and recalculates only what it displays:
 * quotients, eccentricity factors, lever lengths and a few basic values. The method in this part
 * of ReportGenerator reads pos2report (geometry, basement, anchor, loads, results) and the results
 * argument. It formats each number with the invariant culture and hands headings to WriteFLine,
 * formula rows to WriteTableBlock and hint texts to WriteFTextBlock. Section, paragraph and figure
 * markup is appended straight to sb. Whether the active load is FIRE is read once and changes
 * headings, symbol suffixes, strength values and reduction factors in every chapter. The four
 * edge-relevance flags are also read once and reused by the splitting, edge-distance and blow-out
 * blocks.
 */
using System;
using System.Collections.Generic;
using SellaVia.Measurement;
using System.Windows;
using System.Linq;
using GARSARIX.Contracts;
using System.Globalization;

namespace GARSARIX.ViewModel
{
    public partial class ReportGenerator : ResultViewModelBase
    {
        /// <summary>
        /// Writes the detailed Eurocode 2 verification chapter: tension checks, then shear checks,
        /// then the combined checks. One shared row list is filled and flushed per table, so every
        /// block must clear it after writing it. The method also changes two fields of results.VCEF
        /// while writing.
        /// </summary>
        public void AddProofDetailsToReport_EC2(IResults results)
        {
            // Rows of the table being built. Each inner list is one row with one string per
            // column. Most tables use symbol, formula, inserted values and result; the
            // edge-distance table uses edge name, distance, comparison and verdict instead.
            List<List<string>> table;
            // Width list passed to every WriteTableBlock call. A layout change assigns a new list
            // object rather than editing this one, so the previous widths are never changed in
            // place.
            List<int> columnWidths;

            // Default four-column layout for the formula tables (symbol, formula, inserted values,
            // result). The widths add up to 750. Later blocks replace this list, and any
            // replacement stays in force for every table written after it.
            columnWidths = new List<int>();
            // The four widths are in column order and must stay four long, because every table
            // call declares four columns.
            columnWidths.Add(65);
            columnWidths.Add(310);
            columnWidths.Add(270);
            columnWidths.Add(105);

            #region proof calculations
            // This row list is reused across all tables. Each WriteTableBlock call is followed by
            // Clear so rows never carry over into the next table.
            table = new List<List<string>>();

            // Invariant culture makes every number print with a decimal point, whatever the
            // culture of the machine writing the report.
            CultureInfo format = CultureInfo.InvariantCulture;

            // Fire-case suffix appended to partial safety factors and resistances in the fire-case
            // formulas.
            string fireIndex = Subscript(",fi");
            // True only for the FIRE load type. Every other type follows the normal path,
            // including EXTRAORDINARY, which changes only the splitting-reinforcement steel factor
            // further down.
            bool isFireCase = this.pos2report.Loads.ActiveLoad.Type == ELoadType.FIRE;

            // Edges is a bit set, and each test masks out one EDistance flag. "Right" is paired
            // with X_Neg and "left" with X_Pos, and the edge tables and the c1..c4 distances below
            // follow this same pairing.
            bool isTopEdgeRelevant = (this.pos2report.Geometry.Edges & (Int32)EDistance.Y_Pos) == (Int32)EDistance.Y_Pos;
            bool isBottomEdgeRelevant = (this.pos2report.Geometry.Edges & (Int32)EDistance.Y_Neg) == (Int32)EDistance.Y_Neg;
            bool isRightEdgeRelevant = (this.pos2report.Geometry.Edges & (Int32)EDistance.X_Neg) == (Int32)EDistance.X_Neg;
            bool isLeftEdgeRelevant = (this.pos2report.Geometry.Edges & (Int32)EDistance.X_Pos) == (Int32)EDistance.X_Pos;

            // Chapter title in bold at size 16. The three chapter headings use size 14, and the
            // subsection titles use the plain WriteFLine overload.
            WriteFLine(Resources.GeneralResource.RSProofTitleEC2, "Black", true, "", "16");

            // Normal and fire cases use different section headings. The same pattern repeats for
            // every subsection below.
            if (!isFireCase)
                WriteFLine(Resources.GeneralResource.RSProofTitle721, "Black", true, "", "14");
            else
                WriteFLine(Resources.GeneralResource.RSProofTitleD42, "Black", true, "", "14");

            // This one strength value feeds every recomputation that multiplies by fck or √fck:
            // pry-out, splitting, cone in fire and pry-out shear. It is also printed in the
            // blow-out and edge-failure formulas, so a zero here shows up as 0.0 or 0.00 in all of
            // them.
            double fck = 0;

            // Reads two characters starting at index 1 of the concrete designation as the
            // characteristic strength. If the parse fails, TryParse leaves fck at 0. If the string
            // is shorter than three characters, Substring throws.
            double.TryParse(Pos2Report.Basement.Concrete.Substring(1, 2), out fck);

            // Strength used in the formulas is capped at 50. For example, a parsed value of 60 is
            // printed and calculated as 50.
            if (fck > 50)
                fck = 50;

            // The fire case always uses 20, overriding both the parsed value and the cap.
            if (isFireCase)
                fck = 20;

            // Declared at method level but assigned and read only inside the splitting table,
            // where it caps the printed edge distance.
            double c_cr;

            #region steel failure

            // When steel tension failure is not relevant, all tension subsections (cone, pry-out,
            // splitting, blow-out, supplementary reinforcement) are skipped together, not just the
            // steel check.
            if (!pos2report.Results.VSTF.Relevant)
                WriteFLine("n/a");
            else
            {
                if (!isFireCase)
                    WriteFLine(Resources.GeneralResource.RSProofTitle7213);
                else
                    WriteFLine(Resources.GeneralResource.RSProofTitleD421);

                // The design value is recomputed here as NRks / GammaMs for display. For example,
                // 50.00 / 1.50 prints 33.33 kN.
                table.Add(new List<string>
                {
                    string.Format("N{0}", isFireCase ? Subscript("Rd,s,fi") : Subscript("Rd,s")),
                    string.Format("= N{0} / {1}", isFireCase ? Subscript("Rk,s,fi") : Subscript("Rk,s"), SymbolCodes.gamma+Subscript(isFireCase ? "Ms,fi" : "Ms")),
                    string.Format("= {0} / {1}", pos2report.Results.VSTF.NRks.ToString("0.00",format), pos2report.Results.VSTF.GammaMs.ToString("0.00",format)),
                    string.Format("= {0} kN", (pos2report.Results.VSTF.NRks/pos2report.Results.VSTF.GammaMs).ToString("0.00",format))
                });
                // Writes the one-row steel table with the default widths. The same argument
                // pattern recurs for almost every table below, and only the row list, the widths
                // and, for blow-out, the header arguments change.
                WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                // The cone block appends to this same list. Without this Clear, the steel row
                // would reappear as the first row of the cone table.
                table.Clear();

                #endregion steel failure

                #region concrete cone

                // Holds "'" when the effective depth used in the check is smaller than the
                // anchor's own depth. It then marks h, s and c as primed.
                string relevance_hint = "";

                // The cone table is built over several blocks in display order: design value,
                // basic value(s), h/s/c parameters, area ratio, then each ψ factor. It is written
                // once, after the ψM,N row.
                if (!isFireCase)
                    WriteFLine(Resources.GeneralResource.RSProofTitle7214);
                else
                    WriteFLine(Resources.GeneralResource.RSProofTitleD422);

                // The two branches differ only in the Rk/Rd subscripts and the fire suffix on the
                // safety factor. Both print NRkc / GammaMc as the result.
                if (isFireCase)
                {
                    // In the formula placeholder order, {6} is ψM,N and {5} is the partial factor.
                    // The printed text therefore puts ψM,N before the division, although the
                    // argument list has them the other way round. The inserted-values cell stays
                    // empty.
                    table.Add(new List<string>
                    {
                        string.Format("N{0}", Subscript("Rd,c,fi", "", false)),
                        string.Format("= N°{0} * A{1} / A°{1} * {2} * {3} * {4} * {6} / {5}", Subscript("Rk,c,fi", "", false),
                        Subscript("c,N", "", false),
                        SymbolCodes.psi+Subscript("s,N", "", false),
                        SymbolCodes.psi+Subscript("re,N", "", false),
                        SymbolCodes.psi+Subscript("ec,N", "", false),
                        SymbolCodes.gamma+Subscript("Mc", "", false)+fireIndex,
                        SymbolCodes.psi+Subscript("M,N","",false)),
                       "",
                        string.Format("= {0} kN", (this.pos2report.Results.VCCF.NRkc/this.pos2report.Results.VCCF.GammaMc).ToString("0.00",format))
                    });
                }
                else
                {
                    table.Add(new List<string>
                    {
                        string.Format("N{0}", Subscript("Rd,c", "", false)),
                        string.Format("= N°{0} * A{1} / A°{1} * {2} * {3} * {4} * {6} / {5}", Subscript("Rk,c", "", false),
                        Subscript("c,N", "", false),
                        SymbolCodes.psi+Subscript("s,N", "", false),
                        SymbolCodes.psi+Subscript("re,N", "", false),
                        SymbolCodes.psi+Subscript("ec,N", "", false),
                        SymbolCodes.gamma+Subscript("Mc", "", false),
                        SymbolCodes.psi+Subscript("M,N","",false)),
                       "",
                        string.Format("= {0} kN", (this.pos2report.Results.VCCF.NRkc/this.pos2report.Results.VCCF.GammaMc).ToString("0.00",format))
                    });
                }

                // Primed symbols are shown only when the anchor's embedment exceeds the effective
                // depth the cone calculation used.
                if (pos2report.GarsarixAnchor.Hef > pos2report.Results.VCCF.Hef) relevance_hint = "'";

                #region fire case
                if (isFireCase)
                {
                    // Text prefix only. It changes no number, because the result cell below prints
                    // the stored fire basic value.
                    string fac = "";
                    // A 60-minute fire duration adds a 0.8 factor to the printed formula. Other
                    // durations print the formula without a factor.
                    if (this.pos2report.Loads.ActiveLoad.Fireload.Duration == FireDuration.R60)
                        fac = "0.8 * ";
                    // For R60 with a primed depth, the formula reads min [0.8 * h'ef / 200 *
                    // N°Rk,c; N°Rk,c]. The result cell is the stored VCCF.NRkc0 and is not derived
                    // from the shown terms.
                    table.Add(new List<string>
                    {
                        string.Format("N°{0}", Subscript("Rk,c,fi", "", false)),
                        string.Format("= min [{0}{1} / 200 * {2}; {2}]", fac, "h"+relevance_hint+Subscript("ef","",false), "N°"+Subscript("Rk,c","",false)),
                       "",
                        string.Format("= {0} kN", this.pos2report.Results.VCCF.NRkc0.ToString("0.00",format))
                    });
                    // In the fire case the basic value is shown a second time, recomputed from
                    // K_cr, fck and Hef. Dividing by 1000 converts N to kN. For example, 7.7 * √20
                    // * 100^1.5 / 1000 = 34.44 kN.
                    table.Add(new List<string>
                    {
                        string.Format("N°{0}", Subscript("Rk,c","",false)),
                        string.Format("= k{0} * f{1}{2} * h{3}{4}", Subscript("1", "", false),Subscript("ck", "", false), Superscript("0.5"), Subscript("ef", "", false), Superscript("1.5")),
                        string.Format("= {0} * {1}{2} * {3}{4}", this.pos2report.Results.VCCF.K_cr.ToString("0.0", format), fck.ToString("0.0", format), Superscript("0.5"), this.pos2report.Results.VCCF.Hef.ToString("0.0", format), Superscript("1.5")),
                        string.Format("= {0} kN", (this.pos2report.Results.VCCF.K_cr*Math.Sqrt(fck)*Math.Pow(this.pos2report.Results.VCCF.Hef,1.5)/1000).ToString("0.00",format))
                    });


                }

                #endregion

                #region normal case

                else
                {
                    // In the normal case the formula inputs are printed, but the result is the
                    // stored NRkc0, not a recomputation.
                    table.Add(new List<string>
                    {
                        string.Format("N°{0}", Subscript("Rk,c", "", false)),
                        string.Format("= k{0} * f{1}{2} * h{3}{4}", Subscript("1", "", false),Subscript("ck", "", false), Superscript("0.5"), Subscript("ef", "", false), Superscript("1.5")),
                        string.Format("= {0} * {1}{2} * {3}{4}", this.pos2report.Results.VCCF.K_cr.ToString("0.0", format), fck.ToString("0.0", format), Superscript("0.5"), this.pos2report.Results.VCCF.Hef.ToString("0.0", format), Superscript("1.5")),
                        string.Format("= {0} kN", (this.pos2report.Results.VCCF.NRkc0).ToString("0.00",format))
                    });
                }

                #endregion

                #region parameters

                // The three parameter rows print only symbol and result, with the formula and
                // inserted-values cells empty. Their values come from VCCF, the depth and
                // distances the cone check used.
                table.Add(new List<string>
                {
                    string.Format("h"+relevance_hint+"{0}", Subscript("ef","",false)),
                    "",
                    "",
                    string.Format("= {0} mm", this.pos2report.Results.VCCF.Hef.ToString("0.0",format))
                });
                table.Add(new List<string>
                {
                    string.Format("s"+relevance_hint+"{0}", Subscript("cr,N","",false)),
                    "",
                    "",
                    string.Format("= {0} mm", this.pos2report.Results.VCCF.S_crN.ToString("0.0",format))
                });
                table.Add(new List<string>
                {
                    string.Format("c"+relevance_hint+"{0}", Subscript("cr,N","",false)),
                    "",
                    "",
                    string.Format("= {0} mm", this.pos2report.Results.VCCF.C_crN.ToString("0.0",format))
                });

                // The ratio is recomputed from the stored areas. An A_cN0 of zero would print as
                // infinity or NaN.
                table.Add(new List<string>
                {
                    string.Format("A{0} / A°{0}", Subscript("c,N","",false)),
                    "",
                    string.Format("= {0} / {1}", this.pos2report.Results.VCCF.A_cN.ToString("0.00",format), this.pos2report.Results.VCCF.A_cN0.ToString("0.00",format)),
                    string.Format("= {0}", (this.pos2report.Results.VCCF.A_cN/this.pos2report.Results.VCCF.A_cN0).ToString("0.00",format))
                });

                #region psi_sn

                // At or beyond the characteristic edge distance the factor is written as 1.0
                // without inserting c.
                if (this.pos2report.Results.VCCF.Cmin >= this.pos2report.Results.VCCF.C_crN)
                {
                    // The test is >=, so a Cmin exactly equal to C_crN also takes this row. The
                    // text then still reads 'c > c_cr,N', with the sign written as an XML entity,
                    // and the result cell shows the stored Psi_sn, not a literal 1.0.
                    table.Add(new List<string>
                    {
                        string.Format("{0}", SymbolCodes.psi+Subscript("s,N","",false)),
                        string.Format("= min [1.0; 0.7 + 0.3 * c / c{0}]", Subscript("cr,N","",false)),
                        string.Format("= 1.0 (c &gt; c{0}={1})", Subscript("cr,N","",false), this.pos2report.Results.VCCF.C_crN.ToString("0.00",format)),
                        string.Format("= {0}", this.pos2report.Results.VCCF.Psi_sn.ToString("0.00",format))
                    });
                }
                else
                {
                    // Cmin and C_crN are inserted with two decimals. For example, 100 and 150
                    // print 'min [1.0; 0.7 + 0.3 * 100.00 / 150.00]', which works out to 0.90,
                    // next to the stored Psi_sn.
                    table.Add(new List<string>
                    {
                        string.Format("{0}", SymbolCodes.psi+Subscript("s,N","",false)),
                        string.Format("= min [1.0; 0.7 + 0.3 * c / c{0}]", Subscript("cr,N","",false)),
                        string.Format("= min [1.0; 0.7 + 0.3 * {0} / {1}]",
                            this.pos2report.Results.VCCF.Cmin.ToString("0.00",format),
                            this.pos2report.Results.VCCF.C_crN.ToString("0.00",format)),
                        string.Format("= {0}", this.pos2report.Results.VCCF.Psi_sn.ToString("0.00",format))
                    });
                }

                #endregion

                #region psi_re

                // Reinforcement == 0 is shown as the wide-spacing case, where the factor is 1.0.
                if (this.pos2report.Basement.Reinforcement == 0)
                {
                    // The wide-spacing row has a resource text in the formula cell and no inserted
                    // values. Its result is the stored Psi_ren.
                    table.Add(new List<string>
                    {
                        string.Format("{0}", SymbolCodes.psi+Subscript("re,N","",false)),
                        string.Format("= 1.0 ({0})",Resources.MenuResource.WideReinforcement),
                        "",
                        string.Format("= {0}", this.pos2report.Results.VCCF.Psi_ren.ToString("0.00",format))
                    });
                }
                else
                {
                    // The threshold is 100 mm. At or above it the factor is stated as 1.0, and
                    // below it the dense-reinforcement formula is printed.
                    if (this.pos2report.Results.VSPF.Hef >= 100)
                    {
                        // For example, a depth of 120 lands here and prints '1.0 (hef > 100.0)'
                        // together with the stored factor.
                        table.Add(new List<string>
                        {
                            string.Format("{0}", SymbolCodes.psi+Subscript("re,N","",false)),
                            string.Format("= 1.0 (h{0} &gt; 100.0)", Subscript("ef","",false)),
                            "",
                            string.Format("= {0}", this.pos2report.Results.VCCF.Psi_ren.ToString("0.00",format))
                        });
                    }
                    else
                    {
                        // For example, an anchor Hef of 60 prints 'min [1.0; 0.5 + 60.0 / 200.0]',
                        // which is 0.80, beside the stored Psi_ren.
                        table.Add(new List<string>
                        {
                            string.Format("{0}", SymbolCodes.psi+Subscript("re,N","",false)),
                            string.Format("= min [1.0; 0.5 + h{0} / 200.0]({1})",Subscript("ef","",false),Resources.MenuResource.DenseReinforcement),
                            string.Format("= min [1.0; 0.5 + {0} / 200.0]", this.pos2report.GarsarixAnchor.Hef.ToString("0.0",format)),
                            string.Format("= {0}", this.pos2report.Results.VCCF.Psi_ren.ToString("0.00",format))
                        });
                    }
                }
                #endregion

                #region psi_ec

                // When the load is eccentric about both axes, the factor is shown as the product
                // of one factor per axis. Each factor is computed here with a cap of 1.0. For
                // example, e = 30 and s = 300 give 1 / (1 + 0.2) = 0.83.
                if (Math.Abs(this.pos2report.Results.RSeNx) > 0 && Math.Abs(this.pos2report.Results.RSeNy) > 0)
                {
                    // The test reads pos2report.Results, but the printed eccentricities come from
                    // the results argument. Absolute values are used, so an offset of −60 gives
                    // the same factor as +60. With s_cr,N = 300 that is 1 / 1.4 = 0.71.
                    table.Add(new List<string>
                    {
                        string.Format("{0}", SymbolCodes.psi+Subscript("ec,N,1","",false)),
                        string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * e{0} / s{1})]", Subscript("N,1","",false),Subscript("cr,N","",false)),
                        string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * {0} / {1})]",
                            Math.Abs(results.RSeNx).ToString("0.0",format),
                            this.pos2report.Results.VCCF.S_crN.ToString("0.00",format)),
                        string.Format("= {0}", Math.Min(1.0 / (1.0 + 2.0 * (Math.Abs(results.RSeNx) / this.pos2report.Results.VCCF.S_crN)),1.0).ToString("0.00",format))
                    });
                    // Same computation for the y eccentricity. The result cell is computed here,
                    // not read from storage.
                    table.Add(new List<string>
                    {
                        string.Format("{0}", SymbolCodes.psi+Subscript("ec,N,2","",false)),
                        string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * e{0} / s{1})]", Subscript("N,2","",false),Subscript("cr,N","",false)),
                        string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * {0} / {1})]",
                            Math.Abs(results.RSeNy).ToString("0.0",format),
                            this.pos2report.Results.VCCF.S_crN.ToString("0.00",format)),
                        string.Format("= {0}", Math.Min(1.0 / (1.0 + 2.0 * (Math.Abs(results.RSeNy) / this.pos2report.Results.VCCF.S_crN)),1.0).ToString("0.00",format))
                    });
                    // The product row prints the stored Psi_ecn. It does not multiply the two
                    // values shown in the rows above.
                    table.Add(new List<string>
                    {
                        string.Format("{0}", SymbolCodes.psi+Subscript("ec,N","",false)),
                        string.Format("= {0} * {1}", SymbolCodes.psi+Subscript("ec,N,1","",false),SymbolCodes.psi+Subscript("ec,N,2","",false)),
                       "",
                        string.Format("= {0}", this.pos2report.Results.VCCF.Psi_ecn.ToString("0.00",format))
                    });
                }
                else
                {
                    // With eccentricity on at most one axis, only the stored EcN and Psi_ecn are
                    // printed.
                    table.Add(new List<string>
                    {
                        string.Format("{0}", SymbolCodes.psi+Subscript("ec,N","",false)),
                        string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * e{0} / s{1})]", Subscript("N","",false),Subscript("cr,N","",false)),
                        string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * {0} / {1})]",
                            this.pos2report.Results.VCCF.EcN.ToString("0.0",format),
                            this.pos2report.Results.VCCF.S_crN.ToString("0.00",format)),
                        string.Format("= {0}", this.pos2report.Results.VCCF.Psi_ecn.ToString("0.00",format))
                    });
                }

                #endregion

                #region psi_mn

                // Distance between the two result points, used as the lever z. For example,
                // offsets of 30 and 40 give 50.
                double LeverLong = Math.Pow(results.RSRCFPt.X - results.RSRTFPt.X, 2) + Math.Pow(results.RSRCFPt.Y - results.RSRTFPt.Y, 2);
                // Only the formula text of the ψM,N row uses this distance. That row prints the
                // stored factor, so the lever never changes a result.
                LeverLong = Math.Sqrt(LeverLong);

                // The formula columns are filled only when Psi_mn exceeds 1. Otherwise only the
                // value is printed.
                table.Add(new List<string>
                {
                    string.Format("{0}", SymbolCodes.psi+Subscript("M,N","",false)),
                    string.Format("{0}", this.pos2report.Results.VCCF.Psi_mn > 1 ? string.Format("= 2 - z / (1.5 * h{0})", Subscript("ef")) : ""),
                    string.Format("{0}", this.pos2report.Results.VCCF.Psi_mn > 1 ? string.Format("= 2 - {0:F1} / (1.5 * {1})", LeverLong, results.VCCF.Hef) : ""),
                    string.Format("= {0}", this.pos2report.Results.VCCF.Psi_mn.ToString("0.00",format))
                });
                #endregion
                #endregion
                #region proof steel concrete cone

                // Without supplementary reinforcement, or in the fire case, the cone table is
                // written. Otherwise a note says the check relies on that reinforcement and the
                // rows are dropped. The rows are discarded by the Clear that follows either way.
                if(!pos2report.Basement.IsSupplementaryReinforced || isFireCase)
                    WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                else
                    WriteFLine(string.Format("n/a ({0})",Resources.GeneralResource.RSRelyOnSupRe));

                #endregion proof steel concrete cone

                #region failure concrete pry-out

                // Must stay before the pry-out rows are added. If it moved, the cone rows kept
                // after the 'n/a' note would be printed at the top of the pry-out table.
                table.Clear();

                #region ultimate resistance

                if (!isFireCase)
                    WriteFLine(Resources.GeneralResource.RSProofTitle7215);
                else
                    WriteFLine(Resources.GeneralResource.RSProofTitleD423);

                // Pry-out design value recomputed as NRkp / GammaMp.
                table.Add(new List<string>
                {
                    string.Format("N{0}",isFireCase? Subscript("Rd,p,fi") : Subscript("Rd,p")),
                    string.Format("= N{0} / {1}", isFireCase ? Subscript("Rk,p,fi") : Subscript("Rk,p"), SymbolCodes.gamma+Subscript(isFireCase ? "Mc,fi" : "Mc")),
                    string.Format("= {0} / {1}", pos2report.Results.VPOF.NRkp.ToString("0.00",format), pos2report.Results.VPOF.GammaMp.ToString("0.00",format)),
                    string.Format("= {0} kN", (pos2report.Results.VPOF.NRkp/pos2report.Results.VPOF.GammaMp).ToString("0.00",format)),
                });

                #endregion ultimate resistance

                #region NRkp=k2*Aph*fck

                // Head area of the anchor. The splitting and blow-out formulas later print this
                // same variable, so all three show the same area.
                double Head_Area;
                // k2 is 10.5 only for uncracked concrete outside fire. Cracked concrete and all
                // fire cases use 7.5.
                double k_2 = !this.pos2report.Basement.IsCracked && !isFireCase ? 10.5 : 7.5;

                Head_Area = (pos2report.GarsarixAnchor.AH);

                // The result divides by 1000 to turn N into kN. For example, 7.5 * 200 * 25 / 1000
                // = 37.50 kN.
                table.Add(new List<string>
                {
                    string.Format("N{0}", isFireCase ? Subscript("Rk,p", "", false) : Subscript("Rk,p", "", false)),
                    string.Format("= k{0} * A{1} * f{2}", Subscript("2", "", false), Subscript("h", "", false), Subscript("ck", "", false)),
                    string.Format("= {0} * {1} * {2}", k_2.ToString("0.0",format), Head_Area.ToString("0.00",format), fck.ToString("0.0",format)),
                    string.Format("= {0} kN",(k_2*Head_Area*fck/1000).ToString("0.00",format)),
                });

                #endregion NRkp=k2*Aph*fck

                #region Psi_c

                // Only the fire case adds a third row. Outside fire, the pry-out table has just
                // the design value and the k2 recomputation.
                if (isFireCase)
                {
                    // Fire reduction of pull-out: 0.25, or 0.2 for a 60-minute duration. The
                    // printed value is the stored NRkp, which already holds the result.
                    double fac = 0.25;
                    if (this.pos2report.Loads.ActiveLoad.Fireload.Duration == FireDuration.R60)
                        fac = 0.2;
                    // The reduction factor appears only in the formula text, for example '= 0.20 *
                    // NRk,p' for R60. The result is the stored VPOF.NRkp.
                    table.Add(new List<string>
                    {
                        string.Format("N{0}", isFireCase ? Subscript("Rk,p,fi", "", false) : Subscript("Rk,p,fi", "", false)),
                        string.Format("= {1} * N{0} ",
                        Subscript("Rk,p", "", false),
                        fac.ToString("0.00",format)),
                        "",
                        string.Format("= {0} kN",pos2report.Results.VPOF.NRkp.ToString("0.00",format))
                    });
                }

                #endregion Psi_c

                #region proof
                WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                // The splitting reinforcement row and the splitting table later reuse this list,
                // so it has to be empty before that block starts.
                table.Clear();
                #endregion
                #endregion
                // Edge distances c1..c4, kept in list form so the blow-out loop can index them.
                List<double> C_1;

                #region splitting during installation

                // Splitting and blow-out are not checked in the fire case. Both headings are
                // written with "n/a".
                if (isFireCase)
                {
                    // The fire path writes both headings with 'n/a' and skips the whole splitting,
                    // edge-distance and blow-out block. C_1 is therefore never filled on this
                    // path.
                    WriteFLine(Resources.GeneralResource.RSProofTitleD424);
                    WriteFLine("n/a");
                    WriteFLine(Resources.GeneralResource.RSProofTitleD425);
                    WriteFLine("n/a");
                }
                else
                {
                    // The installation part writes only titles and hints and produces no table.
                    WriteFLine(Resources.GeneralResource.RSProofTitle7217);
                    WriteFLine(Resources.GeneralResource.RSSplittingInstallation);

                    #region boundary conditions fullfilled

                    // Detailed boundary-condition hints are shown only in the plus version when
                    // the conditions failed. Otherwise a general hint is shown.
                    if (IsPlusVersionEnabled && !IsBoundaryConditionOK)
                    {
                        // additional hints
                        if ((isRightEdgeRelevant && pos2report.Geometry.C1[Linear.mm] < pos2report.GarsarixAnchor.Cmin)
                            || (isBottomEdgeRelevant && pos2report.Geometry.C2[Linear.mm] < pos2report.GarsarixAnchor.Cmin)
                            || (isLeftEdgeRelevant && pos2report.Geometry.C3[Linear.mm] < pos2report.GarsarixAnchor.Cmin)
                            || (isTopEdgeRelevant && pos2report.Geometry.C4[Linear.mm] < pos2report.GarsarixAnchor.Cmin))
                            WriteFLine(string.Format(Resources.GeneralResource.CMinHint, (pos2report.GarsarixAnchor.Cmin)));
                        // The 0.01 tolerance keeps spacings that equal the minimum up to rounding
                        // from triggering the hint.
                        if (pos2report.Geometry.Xmin - pos2report.GarsarixAnchor.Smin < -0.01 || pos2report.Geometry.Ymin - pos2report.GarsarixAnchor.Smin < -0.01)
                            WriteFLine(string.Format(Resources.GeneralResource.SMinHint, (pos2report.GarsarixAnchor.Smin)));
                        // The ring-distance hint uses 1.2 times Df as the minimum, and is skipped
                        // for layout number 0.
                        if (((pos2report.Geometry.R1[Linear.mm] - pos2report.GarsarixAnchor.Df*1.2) < -0.01 || (pos2report.Geometry.R2[Linear.mm] - pos2report.GarsarixAnchor.Df * 1.2) < -0.01) && pos2report.Geometry.AnchorGroupLayoutNr != 0)
                            WriteFLine(string.Format(Resources.GeneralResource.RMinHint, (pos2report.GarsarixAnchor.Df*1.2)));
                        // The member must be thicker than the nominal depth plus the nominal
                        // cover.
                        if(pos2report.GarsarixAnchor.Hnom + pos2report.Basement.Cnom[Linear.mm] > pos2report.Basement.Thickness[Linear.mm])
                            WriteFLine(string.Format(Resources.GeneralResource.TMinHint, (pos2report.GarsarixAnchor.Hnom + pos2report.Basement.Cnom[Linear.mm])));
                    }
                    else
                        WriteFLine(Resources.GeneralResource.RSSplittingInstallationHint);
                    #endregion
                    // Splitting under load writes, in order: the required reinforcement table when
                    // splitting reinforcement is present, then the check text, then the splitting
                    // table when it is relevant.
                    WriteFLine(Resources.GeneralResource.RSSplittingLoading);


                    // Set and read only inside the reinforced branch, for the required-area row.
                    double gamma_Msre;
                    // Splitting reinforcement is sized from the whole group tension.
                    if (this.pos2report.Basement.IsSplittingReinforced)
                    {
                        // Cracked concrete with splitting reinforcement gets an extra title here.
                        // The same combination later suppresses the splitting check text.
                        if (this.pos2report.Basement.IsCracked)
                            WriteFLine(Resources.GeneralResource.RSProofTitle72172b2);
                        WriteFLine(Resources.GeneralResource.RSRequiredAsSplitting);
                        // Hydrogen load types use a steel factor of 1.0, and all others use 1.15.
                        if (this.pos2report.Loads.ActiveLoad.Type == ELoadType.EXTRAORDINARY)
                            gamma_Msre = 1.0;
                        else
                            gamma_Msre = 1.15;

                        // RSNedGroup is converted from kN to N, and fyk is fixed at 500. For
                        // example, 20 kN gives 0.5 * 20000 / (500 / 1.15) = 23 mm². The "#" format
                        // prints nothing for a value of 0.
                        table.Add(new List<string>
                        {
                            string.Format("A{0}", Subscript("s","",false)),
                            string.Format("= 0.5 * ΣN{0} / (f{1} / {2})",Subscript("Ed","",false),Subscript("yk","",false),SymbolCodes.gamma+Subscript("Ms,re","",false)),
                            string.Format("= 0.5 * {0} / (500 / {1})", (pos2report.Results.RSNedGroup* 1000).ToString("#"), gamma_Msre.ToString("F2",format)),
                            string.Format("= {0} mm²", ((0.5*pos2report.Results.RSNedGroup* 1000)/(500/gamma_Msre)).ToString("#")),
                        });


                        WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                        // Cleared before the hint block, so the reinforcement row does not end up
                        // in the splitting table written further down.
                        table.Clear();

                        // A single hint line wrapped in a titled text block.
                        List<string> steelbarPositionHint = new List<string>
                        {
                            Resources.GeneralResource.RSHintLines4
                        };
                        WriteFTextBlock(Resources.GeneralResource.RSSplitHintTitle, steelbarPositionHint);
                    }
                    // The splitting verification text is skipped only when the concrete is cracked
                    // and splitting reinforcement is present.
                    if (!this.pos2report.Basement.IsCracked || !this.pos2report.Basement.IsSplittingReinforced)
                    {
                        // When splitting is not relevant, a condition on c is printed instead of a
                        // table. When it is relevant, only the title is printed here and the table
                        // follows in the V region below.
                        if (!pos2report.Results.VSPF.Relevant)
                        {
                            WriteFLine(Resources.GeneralResource.RSProofTitle72172b1);

                            double c;

                            c = 1.2;
                            // Single anchors need 1.0 times c_cr,sp, and groups need 1.2 times.
                            // For example, c_cr,sp = 150 gives 180 mm for a group.
                            if (this.pos2report.Geometry.AnchorPts.Count == 1)
                                c = 1.0;

                            // For example, a single anchor with C_crsp 150 prints 'c >= 1.0c_cr,sp
                            // = 150.0 mm'. The comparison sign is written as an XML entity.
                            WriteFLine(string.Format("c &gt;= {0}c{1} = {2} mm", c.ToString("0.0", format), Subscript("cr,sp"), (pos2report.Results.VSPF.C_crsp*c).ToString("0.0", format)));
                        }
                        else
                            WriteFLine(Resources.GeneralResource.RSProofTitle72172);
                    }
                    #region V

                    // Independent of the check text above. The table is written whenever
                    // VSPF.Relevant is true, even when the cracked-and-reinforced case left out
                    // the text.
                    if (this.pos2report.Results.VSPF.Relevant)
                    {
                        // Design splitting resistance is recomputed as NRksp / GammaMsp. The
                        // formula places ψh,sp just before the division by γMsp.
                        table.Add(new List<string>
                        {
                            string.Format("N{0}", Subscript("Rd,sp","",false)),
                            string.Format("= N°{0} * A{1} / A°{1} * {2} * {3} * {4} * {5}/ {6}",
                                Subscript("Rk,sp","",false),
                                Subscript("c,N","",false),
                                SymbolCodes.psi+Subscript("s,N","",false),
                                SymbolCodes.psi+Subscript("ec,N","",false),
                                SymbolCodes.psi+Subscript("re,N","",false),
                                SymbolCodes.psi+Subscript("h,sp","",false),
                                SymbolCodes.gamma+Subscript("Msp","",false)),
                           "",
                            string.Format("= {0} kN", (this.pos2report.Results.VSPF.NRksp/this.pos2report.Results.VSPF.GammaMsp).ToString("0.00",format))
                        });
                        // Reuses k_2 and Head_Area from the pry-out block, so that block must stay
                        // ahead of this one.
                        table.Add(new List<string>
                        {
                            string.Format("N{0}", Subscript("Rk,p","",false)),
                            string.Format("= k{0} * A{1} * f{2}",  Subscript("2","",false), Subscript("h","",false),Subscript("ck","",false)),
                            string.Format("= {0} * {1} * {2}", k_2.ToString("0.0",format), Head_Area.ToString("0.00",format), fck.ToString("0.0",format)),
                            string.Format("= {0} kN",(k_2*Head_Area*fck/1000).ToString("0.00",format))
                        });
                        #region NRkc

                        // Kept in a variable because both the basic-value row and the minimum row
                        // need it.
                        double NRkc_splitting;
                        // Basic cone value recomputed with the splitting depth VSPF.Hef rather
                        // than the cone depth, and converted to kN.
                        NRkc_splitting = this.pos2report.Results.VCCF.K_cr * Math.Sqrt(fck) * Math.Pow(this.pos2report.Results.VSPF.Hef, 1.5) / 1000;
                        // For example, K_cr 7.7, fck 25 and VSPF.Hef 100 give 7.7 * 5 * 1000 /
                        // 1000 = 38.50 kN. Here K_cr is printed with two decimals; the cone table
                        // uses one.
                        table.Add(new List<string>
                        {
                            string.Format("N°{0}", Subscript("Rk,c","",false)),
                            string.Format("= k{0} * f{1}{2} * h{3}{4}",  Subscript("1","",false), Subscript("ck","",false),Superscript("0.5"), Subscript("ef","",false),Superscript("1.5")),
                            string.Format("= {0} * {1}{2} * {3}{4}", this.pos2report.Results.VCCF.K_cr.ToString("0.00",format), fck.ToString("0.0",format), Superscript("0.5"), pos2report.Results.VSPF.Hef.ToString("0.0",format), Superscript("1.5")),
                            string.Format("= {0} kN",NRkc_splitting.ToString("0.00",format))
                        });
                        #endregion

                        // The printed minimum multiplies NRkp by Psi_c, unlike the NRkp row shown
                        // just above it.
                        table.Add(new List<string>
                        {
                            string.Format("N°{0}",Subscript("Rk,sp","",false)),
                            string.Format("= min [N{0}; N°{1}]",Subscript("Rk,p","",false),Subscript("Rk,c","",false)),
                            "",
                            string.Format("= {0} kN",Math.Min(pos2report.Results.VPOF.NRkp*results.VPOF.Psi_c,NRkc_splitting).ToString("0.00",format))
                        });
                        // Reset, because the flag still holds the cone-check value. It is
                        // recomputed against the splitting depth.
                        relevance_hint = "";
                        // The prime decided here applies to the splitting h, s and c rows that
                        // follow.
                        if (pos2report.GarsarixAnchor.Hef > pos2report.Results.VSPF.Hef) relevance_hint = "'";

                        table.Add(new List<string>
                        {
                            string.Format("h"+relevance_hint+"{0}", Subscript("ef","", false)),
                            "",
                            "",
                            string.Format("= {0} mm", pos2report.Results.VSPF.Hef.ToString("0.0",format))
                        });
                        table.Add(new List<string>
                        {
                            string.Format("s"+relevance_hint+"{0}", Subscript("cr,sp","",false)),
                            "",
                            "",
                            string.Format("= {0} mm", this.pos2report.Results.VSPF.S_crsp.ToString("0.0",format))
                        });
                        table.Add(new List<string>
                        {
                            string.Format("c"+relevance_hint+"{0}", Subscript("cr,sp","", false)),
                            "",
                            "",
                            string.Format("= {0} mm", this.pos2report.Results.VSPF.C_crsp.ToString("0.0",format))
                        });

                        // Uses the splitting areas from VSPF, not the cone areas shown in the
                        // tension cone table.
                        table.Add(new List<string>
                        {
                            string.Format("A{0} / A°{0}", Subscript("c,N","",false)),
                            "",
                            string.Format("= {0} / {1}", this.pos2report.Results.VSPF.A_cN.ToString("0.00",format), this.pos2report.Results.VSPF.A_cN0.ToString("0.00",format)),
                            string.Format("= {0}", (this.pos2report.Results.VSPF.A_cN/this.pos2report.Results.VSPF.A_cN0).ToString("0.00",format))
                        });

                        // Group edge distance is capped at 1.2 times c_cr,sp. Single anchors use
                        // c_cr,sp itself.
                        c_cr = pos2report.Results.VSPF.C_crsp;
                        // For example, C_crsp 150 gives a cap of 180 for two or more anchors and
                        // 150 for a single one.
                        if (pos2report.Geometry.AnchorPts.Count > 1)
                            c_cr *= 1.2;

                        double c_edge;
                        // The smallest distance over the relevant edges, but never more than c_cr.
                        // With no relevant edge the value stays c_cr.
                        c_edge = isRightEdgeRelevant ? Math.Min(pos2report.Geometry.C1[Linear.mm], c_cr) : c_cr;
                        c_edge = isBottomEdgeRelevant ? Math.Min(pos2report.Geometry.C2[Linear.mm], c_edge) : c_edge;
                        c_edge = isLeftEdgeRelevant ? Math.Min(pos2report.Geometry.C3[Linear.mm], c_edge) : c_edge;
                        c_edge = isTopEdgeRelevant ? Math.Min(pos2report.Geometry.C4[Linear.mm], c_edge) : c_edge;

                        // The inserted values use the capped c_edge against the unscaled C_crsp.
                        // For example, 90 and 150 print '0.7 + 0.3 * 90.00 / 150.00', which is
                        // 0.88, beside the stored VSPF.Psi_sn.
                        table.Add(new List<string>
                        {
                            string.Format("{0}", SymbolCodes.psi+Subscript("s,N","",false)),
                            string.Format("= min [1.0; 0.7 + 0.3 * c / c{0}]", Subscript("cr,sp","", false)),
                            string.Format("= min [1.0; 0.7 + 0.3 * {0} / {1}]",c_edge.ToString("0.00",format), pos2report.Results.VSPF.C_crsp.ToString("0.00",format)),
                            string.Format("= {0}", pos2report.Results.VSPF.Psi_sn.ToString("0.00",format))
                        });
                        // The per-axis factors here divide by S_crsp, although the symbol printed
                        // is s_cr,N.
                        if (Math.Abs(this.pos2report.Results.RSeNx) > 0 && Math.Abs(this.pos2report.Results.RSeNy) > 0)
                        {
                            // As in the cone table, the result is computed here. For example, 60
                            // against S_crsp 300 gives 0.71.
                            table.Add(new List<string>
                            {
                                string.Format("{0}", SymbolCodes.psi+Subscript("ec,N,1","", false)),
                                string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * e{0} / s{1})]", Subscript("N,1","",false), Subscript("cr,N","",false)),
                                string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * {0} / {1})]",
                                    Math.Abs(results.RSeNx).ToString("0.0",format),
                                    pos2report.Results.VSPF.S_crsp.ToString("0.00",format)),
                                string.Format("= {0}", Math.Min(1.0 / (1.0 + 2.0 * (Math.Abs(results.RSeNx) / pos2report.Results.VSPF.S_crsp)),1.0).ToString("0.00",format))
                            });
                            table.Add(new List<string>
                            {
                                string.Format("{0}", SymbolCodes.psi+Subscript("ec,N,2","",false)),
                                string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * e{0} / s{1})]", Subscript("N,2","",false),Subscript("cr,N","",false)),
                                string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * {0} / {1})]",
                                    Math.Abs(results.RSeNy).ToString("0.0",format),
                                    pos2report.Results.VSPF.S_crsp.ToString("0.00",format)),
                                string.Format("= {0}", Math.Min(1.0 / (1.0 + 2.0 * (Math.Abs(results.RSeNy) / pos2report.Results.VSPF.S_crsp)),1.0).ToString("0.00",format))
                            });
                            // Prints the stored VSPF.Psi_ecn rather than the product of the two
                            // rows above.
                            table.Add(new List<string>
                            {
                                string.Format("{0}", SymbolCodes.psi+Subscript("ec,N","",false)),
                                string.Format("= {0} * {1}", SymbolCodes.psi+Subscript("ec,N,1","",false),SymbolCodes.psi+Subscript("ec,N,2","",false)),
                                "",
                                string.Format("= {0}", pos2report.Results.VSPF.Psi_ecn.ToString("0.00",format))
                            });
                        }
                        else
                        {
                            // Uses whichever eccentricity is non-zero, x first. The value is 0
                            // when both are zero.
                            double e_eff = (Math.Abs(results.RSeNx) > 0) ? Math.Abs(results.RSeNx) : Math.Abs(results.RSeNy);
                            // For example, RSeNx 0 and RSeNy −40 print 40.0. Both zero prints 0.0
                            // and a factor formula that evaluates to 1.
                            table.Add(new List<string>
                            {
                                string.Format("{0}", SymbolCodes.psi+Subscript("ec,N","",false)),
                                string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * e{0} / s{1})]", Subscript("N","",false), Subscript("cr,sp","",false)),
                                string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * {0} / {1})]",
                                    e_eff.ToString("0.0",format),
                                    pos2report.Results.VSPF.S_crsp.ToString("0.00",format)),
                                string.Format("= {0}", pos2report.Results.VSPF.Psi_ecn.ToString("0.00",format))
                            });
                        }

                        // Psi_re
                        if (this.pos2report.Basement.Reinforcement == 0)
                        {
                            // Same three-way choice as in the cone table: wide spacing, the 100 mm
                            // threshold, or the dense formula. The results come from VSPF.Psi_ren.
                            table.Add(new List<string>
                            {
                                string.Format("{0}", SymbolCodes.psi+Subscript("re,N","",false)),
                                string.Format("= 1.0 ({0})",Resources.MenuResource.WideReinforcement),
                                "",
                                string.Format("= {0}", pos2report.Results.VSPF.Psi_ren.ToString("0.00",format))
                            });
                        }
                        else
                        {
                            if (this.pos2report.Results.VSPF.Hef >= 100)
                            {
                                table.Add(new List<string>
                                {
                                    string.Format("{0}", SymbolCodes.psi+Subscript("re,N","",false)),
                                    string.Format("= 1.0 (h{0} &gt; 100.0)", Subscript("ef","",false)),
                                    "",
                                    string.Format("= {0}", pos2report.Results.VSPF.Psi_ren.ToString("0.00",format))
                                });
                            }
                            else
                            {
                                table.Add(new List<string>
                                {
                                    string.Format("{0}", SymbolCodes.psi+Subscript("re,N","",false)),
                                    string.Format("= min [1.0; 0.5 + h{0} / 200.0]({1})",Subscript("ef","",false),Resources.MenuResource.DenseReinforcement),
                                    string.Format("= min [1.0; 0.5 + {0} / 200.0]", pos2report.GarsarixAnchor.Hef.ToString("0.0",format)),
                                    string.Format("= {0}", pos2report.Results.VSPF.Psi_ren.ToString("0.00",format))
                                });
                            }
                        }
                        // Psi_hsp
                        table.Add(new List<string>
                        {
                            string.Format("{0}", SymbolCodes.psi+Subscript("h,sp","",false)),
                            string.Format("= min[(h/h{0}){1}; max[((h{2} + 1.5 * c{3})/h{0}){1}; 1]; 2]", Subscript("min"), Superscript("2/3"), Subscript("ef"), Subscript("1")),
                            "",
                            string.Format("= {0}", pos2report.Results.VSPF.Psi_hsp.ToString("0.00",format))
                        });

                        // Splitting rows are written only when splitting is relevant. The Clear
                        // keeps them out of the edge-distance table.
                        WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                        table.Clear();
                    }
                    #endregion

                    // The blow-out heading is written on every non-fire path, before any edge is
                    // examined.
                    WriteFLine(Resources.GeneralResource.RSProofTitle7218);

                    #region effective edge distances

                    // c1 is right, c2 bottom, c3 left and c4 top. limit is the one threshold
                    // shared by the edge table and the blow-out loop.
                    double c1, c2, c3, c4, limit;

                    // Edges that are not relevant get MaxValue. They then never fall below the
                    // limit, and stay out of the blow-out loop.
                    c1 = isRightEdgeRelevant ? pos2report.Geometry.C1[Linear.mm] : double.MaxValue;
                    c2 = isBottomEdgeRelevant ? pos2report.Geometry.C2[Linear.mm] : double.MaxValue;
                    c3 = isLeftEdgeRelevant ? pos2report.Geometry.C3[Linear.mm] : double.MaxValue;
                    c4 = isTopEdgeRelevant ? pos2report.Geometry.C4[Linear.mm] : double.MaxValue;

                    // Blow-out is checked only closer than half the embedment. For example, hef =
                    // 120 gives a limit of 60 mm.
                    limit = 0.5 * pos2report.GarsarixAnchor.Hef;
                    // With no relevant edge nothing clears this flag, so the 'not required' note
                    // is still written even though no table appears.
                    bool IsEdgeDistanceRequired = true;

                    // For example, with limit 60: c1 = 45 and Nedcb[0] = 2 gives 'insufficient';
                    // c1 = 45 and Nedcb[0] = 0 gives the compression-zone row; c1 = 75 gives
                    // 'sufficient'.
                    if (isRightEdgeRelevant)
                    {
                        // A short distance counts as insufficient only when that edge carries
                        // tension, shown by Nedcb > 0. Otherwise the same distance is reported as
                        // being in the compression zone.
                        if (c1 < limit && pos2report.Results.VBOF.Nedcb[0] > 0)
                        {
                            table.Add(new List<string>
                            {
                                Resources.GeneralResource.RSRightEdge,
                                string.Format("c{0} = {1} mm",Subscript("1"),c1.ToString("0.0",format)),
                                string.Format("&lt; {0} mm", limit.ToString("0.0", format)),
                                Resources.GeneralResource.RSInsufficient
                            });
                            // Any insufficient edge means the blow-out proof follows, so the "not
                            // required" note is suppressed.
                            IsEdgeDistanceRequired = false;
                        }
                        else
                        {
                            // A distance equal to the limit lands in the compression-zone row.
                            if (c1 > limit)
                            {
                                table.Add(new List<string>
                                {
                                    Resources.GeneralResource.RSRightEdge,
                                    string.Format("c{0} = {1} mm",Subscript("1"),c1.ToString("0.0",format)),
                                    string.Format("&gt; {0} mm", limit.ToString("0.0", format)),
                                    Resources.GeneralResource.RSSufficient
                                });
                            }
                            else
                            {
                                // The compression-zone row leaves the distance and comparison
                                // cells empty, so only the edge name and the note are shown.
                                table.Add(new List<string>
                                {
                                    Resources.GeneralResource.RSRightEdge,
                                    "",
                                    "",
                                    "n/a (" + Resources.GeneralResource.RSCompressionZone + ")"
                                });
                            }
                        }
                    }
                    // Bottom edge: the same three outcomes, using c2 and Nedcb[1].
                    if (isBottomEdgeRelevant)
                    {
                        if (c2 < limit && pos2report.Results.VBOF.Nedcb[1] > 0)
                        {
                            table.Add(new List<string>
                            {
                                Resources.GeneralResource.RSBottomEdge,
                                string.Format("c{0} = {1} mm",Subscript("2"),c2.ToString("0.0",format)),
                                string.Format("&lt; {0} mm",limit.ToString("0.0", format)),
                                Resources.GeneralResource.RSInsufficient
                            });
                            IsEdgeDistanceRequired = false;
                        }
                        else
                        {
                            if (c2 > limit)
                            {
                                table.Add(new List<string>
                                {
                                    Resources.GeneralResource.RSBottomEdge,
                                    string.Format("c{0} = {1} mm",Subscript("2"),c2.ToString("0.0",format)),
                                    string.Format("&gt; {0} mm",limit.ToString("0.0", format)),
                                    Resources.GeneralResource.RSSufficient
                                });
                            }
                            else
                            {
                                table.Add(new List<string>
                                {
                                    Resources.GeneralResource.RSBottomEdge,
                                    "",
                                    "",
                                    "n/a (" + Resources.GeneralResource.RSCompressionZone + ")"
                                });
                            }
                        }
                    }
                    // Left edge: the same three outcomes, using c3 and Nedcb[2].
                    if (isLeftEdgeRelevant)
                    {
                        if (c3 < limit && pos2report.Results.VBOF.Nedcb[2] > 0)
                        {
                            table.Add(new List<string>
                            {
                                Resources.GeneralResource.RSLeftEdge,
                                string.Format("c{0} = {1} mm",Subscript("3"),c3.ToString("0.0",format)),
                                string.Format("&lt; {0} mm",limit.ToString("0.0", format)),
                                Resources.GeneralResource.RSInsufficient
                            });
                            IsEdgeDistanceRequired = false;
                        }
                        else
                        {
                            if (c3 > limit)
                            {
                                table.Add(new List<string>
                                {
                                    Resources.GeneralResource.RSLeftEdge,
                                    string.Format("c{0} = {1} mm",Subscript("3"),c3.ToString("0.0",format)),
                                    string.Format("&gt; {0} mm",limit.ToString("0.0", format)),
                                    Resources.GeneralResource.RSSufficient
                                });
                            }
                            else
                            {
                                table.Add(new List<string>
                                {
                                    Resources.GeneralResource.RSLeftEdge,
                                    "",
                                    "",
                                    "n/a (" + Resources.GeneralResource.RSCompressionZone + ")"
                                });
                            }
                        }
                    }
                    // Top edge: the same three outcomes, using c4 and Nedcb[3].
                    if (isTopEdgeRelevant)
                    {
                        if (c4 < limit && pos2report.Results.VBOF.Nedcb[3] > 0)
                        {
                            table.Add(new List<string>
                            {
                                Resources.GeneralResource.RSTopEdge,
                                string.Format("c{0} = {1} mm",Subscript("4"),c4.ToString("0.0",format)),
                                string.Format("&lt; {0} mm",limit.ToString("0.0", format)),
                                Resources.GeneralResource.RSInsufficient
                            });
                            IsEdgeDistanceRequired = false;
                        }
                        else
                        {
                            if (c4 > limit)
                            {
                                table.Add(new List<string>
                                {
                                    Resources.GeneralResource.RSTopEdge,
                                    string.Format("c{0} = {1} mm",Subscript("4"),c4.ToString("0.0",format)),
                                    string.Format("&gt; {0} mm",limit.ToString("0.0", format)),
                                    Resources.GeneralResource.RSSufficient
                                });
                            }
                            else
                            {
                                table.Add(new List<string>
                                {
                                    Resources.GeneralResource.RSTopEdge,
                                    "",
                                    "",
                                    "n/a (" + Resources.GeneralResource.RSCompressionZone + ")"
                                });
                            }
                        }
                    }
                    // The heading is written only when at least one edge is relevant.
                    if (isRightEdgeRelevant || isLeftEdgeRelevant || isBottomEdgeRelevant || isTopEdgeRelevant)
                        WriteFLine(string.Format("{2} c{0} &gt; 0.5 * h{1}:", Subscript("i"), Subscript("ef"), Resources.GeneralResource.RSProofEdgeDist));

                    // Narrower widths, adding up to 550, for the four-column edge table. They are
                    // replaced again after it.
                    columnWidths = new List<int>();
                    columnWidths.Add(150);
                    columnWidths.Add(100);
                    columnWidths.Add(100);
                    columnWidths.Add(200);

                    // With no relevant edge the table is empty and is not written.
                    if (table.Count > 0)
                        WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                    // Clears whether or not the table was written, so the blow-out loop starts
                    // with an empty list.
                    table.Clear();

                    if (IsEdgeDistanceRequired)
                        WriteFLine(Resources.GeneralResource.RSProofEdgeDistNotRequired);

                    // Widths for all tables from here on, including the shear section. These add
                    // up to 755.
                    columnWidths = new List<int>();
                    columnWidths.Add(70);
                    columnWidths.Add(310);
                    columnWidths.Add(269);
                    columnWidths.Add(106);

                    #endregion effective edge distances

                    #region failure by concrete edge(BOF)
                    // Built from the already filtered distances, so the neighbour lookups in the
                    // loop can read any of the four entries by index.
                    C_1 = new List<double> {
                        c1, c2, c3, c4
                    };

                    // One blow-out table per edge, using the same condition as the insufficient
                    // rows above. Index k matches the order of the Nedcb, NRkcb and A_cN arrays.
                    for (int k = 0; k < 4; k++)
                    {
                        // For example, right and top both insufficient give two tables, for k = 0
                        // and k = 3, each with its own merged header naming the edge.
                        if (C_1[k] < limit && pos2report.Results.VBOF.Nedcb[k] > 0)
                        {
                            // The design value divides the per-edge NRkcb[k] by the single GammaMc
                            // shared by all edges.
                            table.Add(new List<string>
                            {
                                string.Format("N{0}", Subscript("Rd,cb")),
                                string.Format("= N°{0} * A{1} / A°{1} * {2} * {3} * {4} / {6}",
                                Subscript("Rk,cb",""),
                                Subscript("c,Nb",""),
                                SymbolCodes.psi+Subscript("s,Nb",""),
                                SymbolCodes.psi+Subscript("g,Nb",""),
                                SymbolCodes.psi+Subscript("ec,Nb",""),
                                SymbolCodes.psi+Subscript("ucr,N",""),
                                SymbolCodes.gamma+Subscript("Mcb")),
                                "",
                                string.Format("= {0} kN",(pos2report.Results.VBOF.NRkcb[k]/pos2report.Results.VBOF.GammaMc).ToString("0.00",format))
                            });

                            // The first inserted value, in the k5 position, is Psi_ucrn[k]. The
                            // distance is C_1[k] for this edge, and the result is the stored
                            // NRkcb0[k].
                            table.Add(new List<string>
                            {
                                string.Format("N°{0}", Subscript("Rk,cb")),
                                string.Format("= k{5} * c{0} * A{1}{2} * f{3}{4}",  Subscript((k+1).ToString()),Subscript("h"),Superscript("0.5"),Subscript("ck"),Superscript("0.5"),Subscript("5")),
                                string.Format("= {5} * {0} * {1}{2} * {3}{4}", C_1[k].ToString("0.0",format), Head_Area.ToString("0.00",format),Superscript("0.5"), fck.ToString("0.0",format), Superscript("0.5"), pos2report.Results.VBOF.Psi_ucrn[k].ToString("0.0",format)),
                                string.Format("= {0} kN",pos2report.Results.VBOF.NRkcb0[k].ToString("0.00",format))
                            });
                            // Per-edge area ratio, recomputed from A_cN[k] / A_cN0[k].
                            table.Add(new List<string>
                            {
                                string.Format("A{0} / A°{0}", Subscript("c,Nb","",false)),
                                "",
                                string.Format("= {0} / {1}", pos2report.Results.VBOF.A_cN[k].ToString("0.00",format), pos2report.Results.VBOF.A_cN0[k].ToString("0.00",format)),
                                string.Format("= {0}", (pos2report.Results.VBOF.A_cN[k]/pos2report.Results.VBOF.A_cN0[k]).ToString("0.00",format))
                            });

                            // i is this edge number (1 to 4), and j and l are its two neighbours,
                            // wrapping round. For example, k = 0 gives i = 1, j = 4, l = 2, and k
                            // = 3 gives i = 4, j = 3, l = 1.
                            int i = k + 1;
                            int j = k == 0 ? 4 : k;
                            int l = (k == 3) ? 1 : k + 2;

                            // The formula is printed only if a perpendicular edge is relevant.
                            // Otherwise the neighbours are MaxValue and only the stored value
                            // appears.
                            if ((k == 1 || k == 3) && (isRightEdgeRelevant || isLeftEdgeRelevant) || ((k == 0 || k == 2) && (isTopEdgeRelevant || isBottomEdgeRelevant)))
                            {
                                // For the right edge (k = 0) the neighbours are c4 and c2. If only
                                // the bottom edge is relevant, c4 is MaxValue, so the min inserts
                                // c2, for example 80.0 against 2 * c1.
                                table.Add(new List<string>
                                {
                                    string.Format("{0}", SymbolCodes.psi+Subscript("s,Nb","",false)),
                                    string.Format("= min [1.0; 0.7 + 0.3 * min [c{1}, c{2}] / (2 * c{0})]",
                                        Subscript(i.ToString()),
                                        Subscript(j.ToString("")),
                                        Subscript(l.ToString(""))),
                                    string.Format("= min [1.0; 0.7 + 0.3 * {0} / (2 * {1})]",
                                        Math.Min(C_1[j - 1], C_1[l - 1]).ToString("0.0",format),
                                        C_1[k].ToString("0.0",format)),
                                    string.Format("= {0}", pos2report.Results.VBOF.Psi_snb[k].ToString("0.00",format))
                                });
                            }
                            else
                            {
                                table.Add(new List<string>
                                {
                                    string.Format("{0}", SymbolCodes.psi+Subscript("s,Nb","",false)),
                                    "",
                                    "",
                                    string.Format("= {0}",pos2report.Results.VBOF.Psi_snb[k].ToString("0.00",format))
                                });
                            }

                            // Shows the formula and the stored Psi_gnb[k] only. The spacing symbol
                            // uses the fixed subscript 2 for every edge.
                            table.Add(new List<string>
                            {
                                string.Format("{0}", SymbolCodes.psi+Subscript("g,Nb","",false)),
                                string.Format("= max [1.0; n{0} + (1 - n{0}) * s{2} /(4 * c{1})]",
                                    Superscript("0.5"),
                                    Subscript(i.ToString()),
                                    Subscript("2")),
                                string.Format(""),
                                string.Format("= {0}",pos2report.Results.VBOF.Psi_gnb[k].ToString("0.00",format))
                            });

                            // The eccentricity factor here is uncapped and uses 4 times the edge
                            // distance. For example, e = 20 and c = 50 give 1 / (1 + 40/200) =
                            // 0.83.
                            if (Math.Abs(this.pos2report.Results.RSeNx) > 0 && Math.Abs(this.pos2report.Results.RSeNy) > 0)
                            {
                                // For example, eN,1 = 30 and c1 = 60 give 1 / (1 + 60/240) = 0.80.
                                // As in the cone table, the test reads pos2report.Results and the
                                // values come from the results argument.
                                table.Add(new List<string>
                                {
                                    string.Format("{0}", SymbolCodes.psi+Subscript("ec,Nb,1","",false)),
                                    string.Format("= 1 / (1 + 2 * e{0} / (4 * c{1}))", Subscript("N,1","",false),Subscript(i.ToString(),"",false)),
                                    string.Format("= 1 / (1 + 2 * {0} / (4 * {1}))",
                                    Math.Abs(results.RSeNx).ToString("0.0",format),
                                    C_1[k].ToString("0.0",format)),
                                    string.Format("= {0}", (1.0 / (1.0 + 2.0 * Math.Abs(results.RSeNx) / (4.0 * C_1[k]))).ToString("0.00",format))
                                });
                                table.Add(new List<string>
                                {
                                    string.Format("{0}", SymbolCodes.psi+Subscript("ec,Nb,2","",false)),
                                    string.Format("= 1 / (1 + 2 * e{0} / (4 * c{1}))", Subscript("N,2","",false),Subscript(i.ToString(),"",false)),
                                    string.Format("= 1 / (1 + 2 * {0} / (4 * {1}))",
                                    Math.Abs(results.RSeNy).ToString("0.0",format),
                                    C_1[k].ToString("0.0",format)),
                                    string.Format("= {0}", (1.0 / (1.0 + 2.0 * Math.Abs(results.RSeNy) / (4.0 * C_1[k]))).ToString("0.00",format))
                                });
                                table.Add(new List<string>
                                {
                                    string.Format("{0}", SymbolCodes.psi+Subscript("ec,Nb","",false)),
                                    string.Format("= {0} * {1}",  SymbolCodes.psi+Subscript("ec,Nb,1",""),SymbolCodes.psi+Subscript("ec,Nb,2","")),
                                    "",
                                    string.Format("= {0}", pos2report.Results.VBOF.Psi_ecnb[k].ToString("0.00",format))
                                });
                            }
                            else
                            {
                                // Same x-first choice as in the splitting table. The result prints
                                // the stored Psi_ecnb[k].
                                double e_eff = (Math.Abs(results.RSeNx) > 0) ? Math.Abs(results.RSeNx) : Math.Abs(results.RSeNy);

                                table.Add(new List<string>
                                {
                                    string.Format("{0}", SymbolCodes.psi+Subscript("ec,Nb","",false)),
                                    string.Format("= 1 / (1 + 2 * e{0} / (4 * c{1}))", Subscript("N",""),Subscript(i.ToString())),
                                    string.Format("= 1 / (1 + 2 * {0} / (4 * {1}))",
                                        e_eff.ToString("0.0",format),
                                        C_1[k].ToString("0.0",format)),
                                    string.Format("= {0}", pos2report.Results.VBOF.Psi_ecnb[k].ToString("0.00",format))
                                });
                            }

                            // The hint text is formatted with the edge number k + 1, matching the
                            // c1..c4 numbering used in the rows.
                            string cellhint = string.Format(Resources.GeneralResource.RSControlBlowOutAt, k + 1);
                            // One cell per column. Only the first holds text, because the span
                            // list merges the row.
                            List<string> cellmergeHint = new List<string>
                            {
                                cellhint, "", "", ""
                            };

                            // A span of 4 on the first cell merges the whole header row into one
                            // cell carrying the edge hint.
                            List<int> cellmergelist = new List<int>(){ 4, 0, 0, 0 };

                            // Unlike the other tables, this call passes "Black", a left first
                            // alignment, the header row with its span list, and a trailing true.
                            WriteTableBlock(4, "", null, table, "", "", "", "Black", false, columnWidths, null, "Left", "Left", "Left", cellmergeHint, cellmergelist, true);


                            // Cleared per edge, so each blow-out table holds only the rows of its
                            // own edge.
                            table.Clear();
                        }
                    }
                    #endregion

                }
                #endregion
                #region splitting supplementary reinforcement
                // Runs after the splitting and blow-out block, still inside the steel-relevant
                // branch. It needs supplementary reinforcement in the basement, a relevant VRTSF
                // result and a non-fire load.
                if (this.pos2report.Basement.IsSupplementaryReinforced && results.VRTSF.Relevant && !isFireCase)
                {
                    WriteFLine(Resources.GeneralResource.RSProofTitle72191);

                    #region Resistance
                    // Design steel resistance of the reinforcement, recomputed as NRkre /
                    // GammaMsre.
                    table.Add(new List<string>
                    {
                        string.Format("N{0}", Subscript("Rd,re")),
                        string.Format("= N{0} / {1}",  Subscript("Rk,re"),SymbolCodes.gamma+Subscript("Ms,re")),
                        string.Format("= {0} / {1}", pos2report.Results.VRTSF.NRkre.ToString("0.00",format), pos2report.Results.VRTSF.GammaMsre.ToString("0.00",format)),
                        string.Format("= {0} kN",(pos2report.Results.VRTSF.NRkre/pos2report.Results.VRTSF.GammaMsre).ToString("0.00",format))
                    });

                    // The inserted values show legs × area × fyk / 1000, for example 4 * 50.27 *
                    // 500 / 1000 = 100.54 kN. The result cell prints the stored NRkre.
                    table.Add(new List<string>
                    {
                        string.Format("N{0}", Subscript("Rk,re")),
                        string.Format("= n{2} * A{0} * f{1}",  Subscript("s"), Subscript("yk"), Subscript("re")),
                        string.Format("= {0} * {1} * {2} / 1000.0", pos2report.Results.VRTSF.LegNum.ToString("0",format), pos2report.Results.VRTSF.As.ToString("0.00",format),pos2report.Results.VRTSF.Fyk.ToString("0.0",format)),
                        string.Format("= {0} kN",pos2report.Results.VRTSF.NRkre.ToString("0.00",format))
                    });
                    #endregion
                    WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                    table.Clear();

                    #region splitting anchor

                    WriteFLine(Resources.GeneralResource.RSProofTitle72192);

                    #region Resistance
                    // The α1 and α2 positions are filled with the literals 0.7 and 1.0, not with
                    // stored values. The result is the stored VRTAF.NRda.
                    table.Add(new List<string>
                    {
                        string.Format("N{0}", Subscript("Rd,a")),
                        string.Format("= n{5} * l{0} * π * d{1} * f{2} / ({3}{0} * {3}{4})",  Subscript("1"), Subscript("s"),Subscript("bd"),SymbolCodes.aplha,Subscript("2"),Subscript("re")),
                        string.Format("= {0} * {1} * π * {2} * {3} / ({4} * {5})",
                            pos2report.Results.VRTAF.LegNum.ToString("0",format),
                            pos2report.Results.VRTAF.L1.ToString("0.00",format),
                            pos2report.Results.VRTAF.Ds.ToString("0.0",format),
                            pos2report.Results.VRTAF.Fbd.ToString("0.00",format),
                            "0.7",
                            "1.0"),
                        string.Format("= {0} kN",pos2report.Results.VRTAF.NRda.ToString("0.00",format))
                    });
                    #region l1
                    // For example, 150 − 30 / 1.5 − 25 = 105 against 4 × 12 = 48 gives 105. The
                    // printed result is the stored L1.
                    table.Add(new List<string>
                    {
                        string.Format("l{0}",Subscript("1")),
                        string.Format("= max [h{0} - r /1.5  - c{1}; 4.0 * d{2}]", Subscript("ef"),Subscript("nom"),Subscript("s")),
                        string.Format("= max [{0} - {1} / 1.5 - {2}; 4.0 * {3}]",
                        pos2report.GarsarixAnchor.Hef.ToString("0.0",format),
                        this.pos2report.Results.VRTAF.R.ToString("0.0",format),
                        this.pos2report.Basement.Cnom[Linear.mm].ToString("0.0",format),
                        this.pos2report.Results.VRTAF.Ds.ToString("0.0",format)),
                        string.Format("= {0} mm",this.pos2report.Results.VRTAF.L1.ToString("0.0",format))
                    });
                    #endregion
                    #region R-mesure
                    // r has no formula, only a resource text and the stored VRTAF.R.
                    table.Add(new List<string>
                    {
                        "r",
                        string.Format("= {0}", Resources.GeneralResource.RSVRTAF_R),
                        "",
                        string.Format("= {0} mm", this.pos2report.Results.VRTAF.R.ToString("0.0",format))
                    });
                    #endregion

                    WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                    table.Clear();
                    #endregion

                    #region proof requirements

                    WriteFLine(Resources.GeneralResource.RSProofTitle842_T);

                    // Anchorage length is the larger of α1·lb,rqd and lb,min.
                    double LbrqdTensile = this.pos2report.Results.VRTAF.Alpha * this.pos2report.Results.VRTAF.Lbrqd;
                    // lb,min is at least 10·ds and 100 mm, and at least 0.3·α1·lb,rqd. For
                    // example, ds = 12 gives 120 mm before the third term is applied.
                    double LbminTensile = Math.Max(10 * this.pos2report.Results.VRTAF.Ds, 100);
                    // For example, Alpha 1.0 and Lbrqd 500 give 150, which then wins over the 120
                    // from 10·ds.
                    LbminTensile = Math.Max(LbminTensile, 0.3 * this.pos2report.Results.VRTAF.Alpha * this.pos2report.Results.VRTAF.Lbrqd);
                    #region ldb

                    // The result is computed here as the larger of the two lengths above. When
                    // LdbTooLong is set, it is wrapped in a red Span.
                    table.Add(new List<string>
                    {
                        string.Format("l{0}",Subscript("bd")),
                        string.Format("= max [{0}{1} * l{2}; l{3}]",SymbolCodes.aplha, Subscript("1"), Subscript("b,rqd"),Subscript("b,min")),
                        string.Format("= max [{0} * {1}; {2}]",
                            this.pos2report.Results.VRTAF.Alpha.ToString("0.0",format),
                            this.pos2report.Results.VRTAF.Lbrqd.ToString("0.0",format),
                            LbminTensile.ToString("0.0",format)),
                        string.Format("{0}",
                            !pos2report.Results.VRTAF.LdbTooLong ? string.Format("= {0} mm",Math.Max(LbminTensile, LbrqdTensile).ToString("0.0",format)) : string.Format("<Span Foreground=\"Red\">= {0} mm</Span>",Math.Max(LbminTensile, LbrqdTensile).ToString("0.0",format)))
                    });
                    #endregion

                    #region lbmin
                    // Prints LbminTensile as computed above, not a stored value, so this row and
                    // the lbd row always agree.
                    table.Add(new List<string>
                    {
                        string.Format("l{0}",Subscript("b,min")),
                        string.Format("= max [0.3 * {0}{1} * l{2}; 10 * d{3}; 100.0]",SymbolCodes.aplha, Subscript("1"), Subscript("b,rqd"),Subscript("s")),
                        string.Format("= max [0.3 * {0} * {1}; 10.0 * {2}; 100.0]",
                            this.pos2report.Results.VRTAF.Alpha.ToString("0.0",format),
                            this.pos2report.Results.VRTAF.Lbrqd.ToString("0.0",format),
                            this.pos2report.Results.VRTAF.Ds.ToString("0.0",format)),
                        string.Format("= {0} mm",LbminTensile.ToString("0.0",format))
                    });
                    #endregion


                    #region lbrqd_T
                    // Provided area is the number of legs times the area of one leg.
                    double As_rqd_T = this.pos2report.Results.VRTAF.LegNum * this.pos2report.Results.VRTAF.As;

                    // The area ratio divides the stored Asrqd by the provided area computed above.
                    // For example, LegNum 4 and As 50.27 give a denominator of 201.1.
                    table.Add(new List<string>
                        {
                            string.Format("l{0}",Subscript("b,rqd")),
                            string.Format("= d{0} / 4.0 * f{1} / ({5} * f{2}) * A{3} / A{4}", Subscript("s"),Subscript("yk"),Subscript("bd"),Subscript("s,re,erf"),Subscript("s,re,vorh"),SymbolCodes.gamma+Subscript("Ms,re")),
                            string.Format("= {0} / 4.0 * {1} / ({5} * {2}) * {3} / {4}",
                                pos2report.Results.VRTAF.Ds.ToString("0.0",format),
                                pos2report.Results.VRTAF.Fyk.ToString("0.0",format),
                                pos2report.Results.VRTAF.Fbd.ToString("0.00",format),
                                pos2report.Results.VRTAF.Asrqd.ToString("0.0",format),
                                (As_rqd_T).ToString("0.0",format),
                                pos2report.Results.VRTSF.GammaMsre.ToString("F2")),
                            string.Format("= {0} mm",pos2report.Results.VRTAF.Lbrqd.ToString("0.0",format))
                        });
                    #endregion

                    WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                    table.Clear();

                    #region hint

                    List<string> tensilepositionHint = new List<string>
                    {
                        Resources.GeneralResource.RSSupReTHint
                    };
                    // Raw markup opened here must be closed after the image. The paragraph keeps
                    // the hint and its figure together on one page.
                    sb.Append("<Paragraph KeepTogether=\"True\">");
                    // The figure opens inside the paragraph, and both the text block and the image
                    // are written between it and its closing tag.
                    sb.Append("<Figure CanDelayPlacement=\"False\" HorizontalAnchor=\"ColumnLeft\" HorizontalOffset=\"0\">");
                    WriteFTextBlock(Resources.GeneralResource.RSSupReTHintTitle, tensilepositionHint);
                    // The image is loaded from a WPF pack URI in the controls assembly.
                    string uri = "pack://application:,,,/GARSARIX.Windows.Controls;component/Images/Zugbewehrung.png";
                    WriteImage(uri, 450, 300);
                    sb.Append("</Figure>");
                    sb.Append("</Paragraph>");


                    #endregion
                    #endregion
                    #endregion
                }

                #endregion
                #endregion
            }
            // An empty section with BreakPageBefore starts the shear chapter on a new page.
            sb.Append("<Section BreakPageBefore=\"true\">");
            sb.Append("</Section>");

            if (isFireCase)
                WriteFLine(Resources.GeneralResource.RSProofTitleD43, "Black", true, "", "14");
            else
                WriteFLine(Resources.GeneralResource.RSProofTitle722, "Black", true, "", "14");



            // Zero or negative maximum shear per bolt skips all shear checks.
            if (this.pos2report.Results.RSVedBoltMax <= 0)
            {
                WriteFLine(string.Format(Resources.GeneralResource.RSNotRequiredVedZero, Subscript("Ed")));
            }
            else
            {
                #region steel failure

                // Without a stand-off, only the plain steel shear check is shown, and the
                // lever-arm check is "n/a". With a stand-off, the values without lever come first.
                if (!this.pos2report.Geometry.IsStandOff)
                {
                    // Without a stand-off, both subsection titles are written, but only the plain
                    // resistance gets a table.
                    if (isFireCase)
                        WriteFLine(Resources.GeneralResource.RSProofTitleD431);
                    else
                        WriteFLine(Resources.GeneralResource.RSProofTitle7223);

                    if (isFireCase)
                        WriteFLine(Resources.GeneralResource.RSProofTitleD4311);
                    else
                        WriteFLine(Resources.GeneralResource.RSProofTitle72231);

                    // For example, VRks 40.00 and GammaMs 1.25 print 32.00 kN.
                    table.Add(new List<string>
                    {
                        string.Format("V{0}",isFireCase ? Subscript("Rd,s,fi") : Subscript("Rd,s")),
                        string.Format("= V{0} / {1}",isFireCase ? Subscript("Rk,s,fi") : Subscript("Rk,s"),SymbolCodes.gamma+Subscript(isFireCase ? "Ms,fi" : "Ms")),
                        string.Format("= {0} / {1}", pos2report.Results.VSSF.VRks.ToString("0.00",format), pos2report.Results.VSSF.GammaMs.ToString("0.00",format)),
                        string.Format("= {0} kN",(pos2report.Results.VSSF.VRks/pos2report.Results.VSSF.GammaMs).ToString("0.00",format))
                    });
                    WriteTableBlock(4, "", null,table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                    table.Clear();

                    if (isFireCase)
                        WriteFLine(Resources.GeneralResource.RSProofTitleD4312);
                    else
                        WriteFLine(Resources.GeneralResource.RSProofTitle72232);

                    WriteFLine("n/a");
                }
                else
                {
                    if (isFireCase)
                        WriteFLine(Resources.GeneralResource.RSProofTitleD431);
                    else
                        WriteFLine(Resources.GeneralResource.RSProofTitle7223);

                    if (isFireCase)
                        WriteFLine(Resources.GeneralResource.RSProofTitleD4311);
                    else
                        WriteFLine(Resources.GeneralResource.RSProofTitle72231);

                    // With a stand-off, the first table uses the _nolever fields. Otherwise it
                    // matches the table written without a stand-off.
                    table.Add(new List<string>
                    {
                        string.Format("V{0}",isFireCase ? Subscript("Rd,s,fi") : Subscript("Rd,s")),
                        string.Format("= V{0} / {1}",isFireCase ? Subscript("Rk,s,fi") : Subscript("Rk,s"),SymbolCodes.gamma+Subscript(isFireCase ? "Ms,fi" : "Ms")),
                        string.Format("= {0} / {1}", pos2report.Results.VSSF.VRks_nolever.ToString("0.00",format), pos2report.Results.VSSF.GammaMs_nolever.ToString("0.00",format)),
                        string.Format("= {0} kN",(pos2report.Results.VSSF.VRks_nolever/pos2report.Results.VSSF.GammaMs_nolever).ToString("0.00",format))
                    });
                    WriteTableBlock(4, "", null,table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                    table.Clear();

                    if (isFireCase)
                        WriteFLine(Resources.GeneralResource.RSProofTitleD4312);
                    else
                        WriteFLine(Resources.GeneralResource.RSProofTitle72232);

                    // A non-positive lever-arm resistance is printed as 0.00 for both rows instead
                    // of the stored values.
                    if (results.VSSF.VRks <= 0)
                    {
                        // Both result cells show 0.00 whatever the stored VRks is. The inputs of
                        // the lever formula are still printed in full.
                        table.Add(new List<string>
                        {
                            string.Format("V{0}",isFireCase ? Subscript("Rd,s,fi") : Subscript("Rd,s")),
                            string.Format("= V{0} / {1}",isFireCase ? Subscript("Rk,s,fi") : Subscript("Rk,s"),SymbolCodes.gamma+Subscript(isFireCase ? "Ms,fi" : "Ms")),
                            string.Format("= {0} / {1}", "0.00", pos2report.Results.VSSF.GammaMs.ToString("0.00",format)),
                            "= 0.00 kN"
                        });
                        table.Add(new List<string>
                        {
                            string.Format("V{0}",isFireCase ? Subscript("Rk,s,fi") : Subscript("Rk,s")),
                            string.Format("= {0} * M°{1} * (1 - N{2} / N{3}) / l{4}",SymbolCodes.aplha+Subscript("M"),isFireCase ? Subscript("Rk,s,fi") : Subscript("Rk,s"),Subscript("Ed"),isFireCase ? Subscript("Rd,s,fi") : Subscript("Rd,s"),Subscript("a")),
                            string.Format("= {0} * {1} * (1 - {2} / {3}) / {4}",
                                pos2report.Results.VSSF.AlphaM.ToString("0.0",format),
                                pos2report.Results.VSSF.MRks0.ToString("0.00",format),
                                pos2report.Results.VSSF.Neds.ToString("0.00",format),
                                pos2report.Results.VSSF.Nrds.ToString("0.00",format),
                                pos2report.Results.VSSF.Lever.ToString("0.0",format)),
                            "= 0.00 kN"
                        });
                    }
                    else
                    {
                        // The lever-arm design value uses VRks and GammaMs, not the _nolever
                        // fields.
                        table.Add(new List<string>
                        {
                            string.Format("V{0}",isFireCase ? Subscript("Rd,s,fi") : Subscript("Rd,s")),
                            string.Format("= V{0} / {1}",isFireCase ? Subscript("Rk,s,fi") : Subscript("Rk,s"),SymbolCodes.gamma+Subscript(isFireCase ? "Ms,fi" : "Ms")),
                            string.Format("= {0} / {1}", pos2report.Results.VSSF.VRks.ToString("0.00",format), pos2report.Results.VSSF.GammaMs.ToString("0.00",format)),
                            string.Format("= {0} kN",(pos2report.Results.VSSF.VRks/pos2report.Results.VSSF.GammaMs).ToString("0.00",format))
                        });
                        // The inserted values list αM, M°Rk,s, NEd, NRd,s and the lever, and the
                        // result is the stored VRks. For example, 2 * 100 * (1 − 10/40) / 50
                        // evaluates to 3.00.
                        table.Add(new List<string>
                        {
                            string.Format("V{0}",isFireCase ? Subscript("Rk,s,fi") : Subscript("Rk,s")),
                            string.Format("= {0} * M°{1} * (1 - N{2} / N{3}) / l{4}",SymbolCodes.aplha+Subscript("M"),isFireCase ? Subscript("Rk,s,fi") : Subscript("Rk,s"),Subscript("Ed"),isFireCase ? Subscript("Rd,s,fi") : Subscript("Rd,s"),Subscript("a")),
                            string.Format("= {0} * {1} * (1 - {2} / {3}) / {4}",
                                pos2report.Results.VSSF.AlphaM.ToString("0.0", format),
                                pos2report.Results.VSSF.MRks0.ToString("0.00", format),
                                pos2report.Results.VSSF.Neds.ToString("0.00", format),
                                pos2report.Results.VSSF.Nrds.ToString("0.00", format),
                                pos2report.Results.VSSF.Lever.ToString("0.0", format)),
                            string.Format("= {0} kN",pos2report.Results.VSSF.VRks.ToString("0.00",format))
                        });
                    }

                    WriteTableBlock(4, "", null,table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                    table.Clear();

                }

                #endregion

                #region pry-out shear
                if (isFireCase)
                    WriteFLine(Resources.GeneralResource.RSProofTitleD432);
                else
                    WriteFLine(Resources.GeneralResource.RSProofTitle7224);

                // Recomputed for the pry-out depth. This variable is separate from the one in the
                // tension block.
                string relevance_hint = "";
                if (pos2report.GarsarixAnchor.Hef > pos2report.Results.VCPF.Hef) relevance_hint = "'";
                // Both branches produce a design row and an NRk,c row. Only fire adds the row for
                // the fire basic value.
                if (isFireCase)
                {
                    // The k8 position is filled with VCPF.K3. For example, 2.0 * 30.00 / 1.50 =
                    // 40.00 kN.
                    table.Add(new List<string>
                    {
                        string.Format("V{0}", Subscript("Rd,cp,fi")),
                        string.Format("= k{0} * N{1} / {2}",Subscript("8"),Subscript("Rk,c")+fireIndex,SymbolCodes.gamma+Subscript("Mc")+fireIndex),
                        string.Format("= {0} * {1} / {2}",
                            this.pos2report.Results.VCPF.K3.ToString("0.0",format),
                            this.pos2report.Results.VCPF.NRkc.ToString("0.00",format),
                            this.pos2report.Results.VCPF.GammaMcp.ToString("0.00",format)),
                        string.Format("= {0} kN",(pos2report.Results.VCPF.K3*pos2report.Results.VCPF.NRkc/pos2report.Results.VCPF.GammaMcp).ToString("0.00",format))
                    });

                    // The fire branch also prints the fire basic value taken from the cone result
                    // VCCF.NRkc0.
                    table.Add(new List<string>
                    {
                        string.Format("N{0}", Subscript("Rk,c")+fireIndex),
                        string.Format("= N°{0} * A{1} / A°{1} * {2} * {3} * {4} * {5}",
                            Subscript("Rk,c") + fireIndex,
                            Subscript("c,N"),
                            SymbolCodes.psi+Subscript("s,N"),
                            SymbolCodes.psi+Subscript("re,N"),
                            SymbolCodes.psi+Subscript("ec,N"),
                            SymbolCodes.psi+Subscript("M,N")),
                       "",
                        string.Format("= {0} kN",this.pos2report.Results.VCPF.NRkc.ToString("0.00",format))
                    });
                    string fac = "";
                    if (this.pos2report.Loads.ActiveLoad.Fireload.Duration == FireDuration.R60)
                        fac = "0.8 * ";

                    // Same R60 prefix rule as in the cone fire row. The h symbol carries the prime
                    // decided for VCPF.
                    table.Add(new List<string>
                    {
                        string.Format("N°{0}", Subscript("Rk,c")+fireIndex),
                        string.Format("= min [{0}{1} / 200 * {2}; {2}]", fac, "h"+relevance_hint+Subscript("ef"), "N°"+Subscript("Rk,c")),
                        "",
                        string.Format("= {0} kN", this.pos2report.Results.VCCF.NRkc0.ToString("0.00",format))
                    });
                }
                else
                {

                    // The formula shows 0.75 · k8, while the inserted k8 is K3 / 0.75, so the
                    // printed product equals K3. For example, K3 1.5 prints 2.0. The result uses
                    // the same expression as the other branch.
                    if (this.pos2report.Basement.IsSupplementaryReinforcedShear)
                    {
                        table.Add(new List<string>
                        {
                            string.Format("V{0}", Subscript("Rd,cp")),
                            string.Format("= 0.75 * k{0} * N{1} / {2}",Subscript("8"),Subscript("Rk,c"),SymbolCodes.gamma+Subscript("Mc")),
                            string.Format("= 0.75 * {0} * {1} / {2}",
                                (this.pos2report.Results.VCPF.K3/0.75).ToString("0.0",format),
                                this.pos2report.Results.VCPF.NRkc.ToString("0.00",format),
                                this.pos2report.Results.VCPF.GammaMcp.ToString("0.00",format)),
                            string.Format("= {0} kN",(pos2report.Results.VCPF.K3*pos2report.Results.VCPF.NRkc/pos2report.Results.VCPF.GammaMcp).ToString("0.00",format))
                        });
                    }
                    else
                    {
                        table.Add(new List<string>
                        {
                            string.Format("V{0}", Subscript("Rd,cp")),
                            string.Format("= k{0} * N{1} / {2}",Subscript("8"),Subscript("Rk,c"),SymbolCodes.gamma+Subscript("Mc")),
                            string.Format("= {0} * {1} / {2}",
                                this.pos2report.Results.VCPF.K3.ToString("0.0",format),
                                this.pos2report.Results.VCPF.NRkc.ToString("0.00",format),
                                this.pos2report.Results.VCPF.GammaMcp.ToString("0.00",format)),
                            string.Format("= {0} kN",(pos2report.Results.VCPF.K3*pos2report.Results.VCPF.NRkc/pos2report.Results.VCPF.GammaMcp).ToString("0.00",format))
                        });
                    }
                    // The normal-case NRk,c row prints the stored VCPF.NRkc, with no inserted
                    // values.
                    table.Add(new List<string>
                    {
                        string.Format("N{0}", Subscript("Rk,c")),
                        string.Format("= N°{0} * A{1} / A°{1} * {2} * {3} * {4} * {5}",
                            Subscript("Rk,c"),
                            Subscript("c,N"),
                            SymbolCodes.psi+Subscript("s,N"),
                            SymbolCodes.psi+Subscript("re,N"),
                            SymbolCodes.psi+Subscript("ec,N"),
                            SymbolCodes.psi+Subscript("M,N")),
                       "",
                        string.Format("= {0} kN",pos2report.Results.VCPF.NRkc.ToString("0.00",format))
                    });
                }
                // k1 is 12.7 for uncracked concrete and 8.9 for cracked concrete or fire. It
                // replaces K_cr in this recomputation.
                double fc = 12.7;
                if (this.pos2report.Basement.IsCracked || isFireCase)
                    fc = 8.9;

                // For example, fck 25 and VCPF.Hef 100 give 12.7 * 5 * 1000 / 1000 = 63.50 kN for
                // uncracked concrete, and 44.50 kN with 8.9.
                table.Add(new List<string>
                {
                    string.Format("N°{0}", Subscript("Rk,c","",false)),
                    string.Format("= k{0} * f{1}{2} * h{3}{4}", Subscript("1"),Subscript("ck"),Superscript("0.5"),Subscript("ef"),Superscript("1.5")),
                    string.Format("= {0} * {1}{2} * {3}{4}", fc.ToString("0.0",format), fck.ToString("0.0",format), Superscript("0.5"), pos2report.Results.VCPF.Hef.ToString("0.0",format), Superscript("1.5")),
                    string.Format("= {0} kN",(fc*Math.Sqrt(fck)*Math.Pow(this.pos2report.Results.VCPF.Hef,1.5)/1000).ToString("0.00",format))
                });

                // The pry-out parameters come from VCPF, the pry-out check's own depth, spacing
                // and distances.
                table.Add(new List<string>
                {
                    string.Format("h"+relevance_hint+"{0}", Subscript("ef")),
                    "",
                    "",
                    string.Format("= {0} mm", this.pos2report.Results.VCPF.Hef.ToString("0.0",format))
                });
                table.Add(new List<string>
                {
                    string.Format("s"+relevance_hint+"{0}", Subscript("cr,N")),
                    "",
                    "",
                    string.Format("= {0} mm", this.pos2report.Results.VCPF.S_crN.ToString("0.0",format))
                });
                table.Add(new List<string>
                {
                    string.Format("c"+relevance_hint+"{0}", Subscript("cr,N")),
                    "",
                    "",
                    string.Format("= {0} mm", this.pos2report.Results.VCPF.C_crN.ToString("0.0",format))
                });

                table.Add(new List<string>
                {
                    string.Format("A{0} / A°{0}", Subscript("c,N")),
                    "",
                    string.Format("= {0} / {1}", this.pos2report.Results.VCPF.A_cN.ToString("0.00",format), this.pos2report.Results.VCPF.A_cN0.ToString("0.00",format)),
                    string.Format("= {0}", (this.pos2report.Results.VCPF.A_cN/this.pos2report.Results.VCPF.A_cN0).ToString("0.00",format))
                });


                // Same choice as in the tension cone table, on VCPF.Cmin and VCPF.C_crN.
                if (this.pos2report.Results.VCPF.Cmin >= this.pos2report.Results.VCPF.C_crN)
                {
                    table.Add(new List<string>
                    {
                        string.Format("{0}", SymbolCodes.psi+Subscript("s,N")),
                        string.Format("= min [1.0; 0.7 + 0.3 * c / c{0}]", Subscript("cr,N","",false)),
                        string.Format("= 1.0 (c &gt; c{0}={1})", Subscript("cr,N","", false), this.pos2report.Results.VCPF.C_crN.ToString("0.00",format)),
                        string.Format("= {0}", this.pos2report.Results.VCPF.Psi_sn.ToString("0.00",format))
                    });
                }
                else
                {
                    table.Add(new List<string>
                    {
                        string.Format("{0}", SymbolCodes.psi+Subscript("s,N")),
                        string.Format("= min [1.0; 0.7 + 0.3 * c / c{0}]", Subscript("cr,N","", false)),
                        string.Format("= min [1.0; 0.7 + 0.3 * {0} / {1}]",
                            this.pos2report.Results.VCPF.Cmin.ToString("0.00",format), this.pos2report.Results.VCPF.C_crN.ToString("0.00",format)),
                        string.Format("= {0}", this.pos2report.Results.VCPF.Psi_sn.ToString("0.00",format))
                    });
                }

                // Only two cases here. There is no 100 mm threshold row, so any non-zero
                // reinforcement shows the dense formula.
                if (this.pos2report.Basement.Reinforcement == 0)
                {
                    table.Add(new List<string>
                    {
                        string.Format("{0}", SymbolCodes.psi+Subscript("re,N")),
                        string.Format("= 1.0 ({0})",Resources.MenuResource.WideReinforcement),
                        "",
                        string.Format("= {0}", this.pos2report.Results.VCPF.Psi_ren.ToString("0.00",format))
                    });
                }
                else
                {
                    table.Add(new List<string>
                    {
                        string.Format("{0}", SymbolCodes.psi+Subscript("re,N")),
                        string.Format("= min [1.0; 0.5 + h{0} / 200.0]({1})",Subscript("ef"),Resources.MenuResource.DenseReinforcement),
                        string.Format("= min [1.0; 0.5 + {0} / 200.0]",this.pos2report.GarsarixAnchor.Hef.ToString("0.0",format)),
                        string.Format("= {0}", this.pos2report.Results.VCPF.Psi_ren.ToString("0.00",format))
                    });
                }

                // The eccentricity factor for pry-out is the product of the two per-axis factors.
                double Psi_US = pos2report.Results.VCPF.Psi_evc1 * pos2report.Results.VCPF.Psi_evc2;
                // The formula text only. The result is the product computed above, for example 0.9
                // * 0.8 = 0.72.
                table.Add(new List<string>
                {
                    string.Format("{0}", SymbolCodes.psi+Subscript("ec,N")),
                    string.Format("= min [1.0; 1.0 / (1.0 + 2.0 * e{0} / s{1})]",Subscript("V"),Subscript("cr,N")),
                    "",
                    string.Format("= {0}", Psi_US.ToString("0.00",format))
                });

                // Read from the cone check VCCF, not from VCPF. The formula appears only above 1.
                // Values below 1 print as 1.00, and exactly 1 also prints 1.00, without a formula.
                table.Add(new List<string>
                {
                    string.Format("{0}", SymbolCodes.psi+Subscript("M,N")),
                    string.Format("{0}", this.pos2report.Results.VCCF.Psi_mn > 1 ? string.Format("= 2 - z / (1.5 * h{0})", Subscript("ef")) : ""),
                   "",
                    string.Format("= {0}", this.pos2report.Results.VCCF.Psi_mn >= 1 ? this.pos2report.Results.VCCF.Psi_mn.ToString("0.00",format) : "1.00")
                });

                WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                table.Clear();
                #endregion pry-out shear

                #region concrete edge failure

                if (isFireCase) WriteFLine(Resources.GeneralResource.RSProofTitleD433);
                else WriteFLine(Resources.GeneralResource.RSProofTitle7225);

                // The note names reliance on reinforcement only under the same four conditions
                // that later open the shear reinforcement section.
                if (!results.VCEF.Relevant)
                {
                    if (this.pos2report.Basement.IsSupplementaryReinforcedShear && results.VRSSF.Relevant && results.VRSSF.Edge != 0 && !isFireCase)
                        WriteFLine(string.Format("n/a ({0})", Resources.GeneralResource.RSRelyOnSupRe));
                    else
                        WriteFLine("n/a");
                }
                else
                {
                    int idirection = 0;
                    string idirectionst = "";
                    // Starting at 0 means a Beta must be strictly positive to be chosen. For
                    // example, Betas 0.4, 0.7, 0.7, 0.2 pick index 1 ('-y').
                    double biggestbeta = 0;
                    // The decisive direction is the largest positive Beta. Ties keep the earlier
                    // direction. A direction whose edge is carried by shear supplementary
                    // reinforcement is skipped.
                    if (results.VCEF.Beta[0] > biggestbeta && results.VRSSF.Edge != ((Int32)EDistance.X_Pos))
                    {
                        idirection = 0;
                        biggestbeta = results.VCEF.Beta[0];
                        idirectionst = "+x";
                    }
                    if (results.VCEF.Beta[1] > biggestbeta && results.VRSSF.Edge != ((Int32)EDistance.Y_Neg))
                    {
                        idirection = 1;
                        biggestbeta = results.VCEF.Beta[1];
                        idirectionst = "-y";
                    }
                    if (results.VCEF.Beta[2] > biggestbeta && results.VRSSF.Edge != ((Int32)EDistance.X_Neg))
                    {
                        idirection = 2;
                        biggestbeta = results.VCEF.Beta[2];
                        idirectionst = "-x";
                    }
                    if (results.VCEF.Beta[3] > biggestbeta && results.VRSSF.Edge != ((Int32)EDistance.Y_Pos))
                    {
                        idirection = 3;
                        biggestbeta = results.VCEF.Beta[3];
                        idirectionst = "+y";
                    }
                    // If every direction was skipped or had Beta 0, the else branch reports
                    // reliance on the reinforcement.
                    if (idirectionst != "" && results.VCEF.Relevant)
                    {
                        // Writes the chosen direction back into the results while the report is
                        // produced.
                        results.VCEF.DecisiveCase = idirection;
                        WriteFLine(string.Format("{0} ({1} {2}):", Resources.GeneralResource.RSDecisiveSituation, Resources.GeneralResource.RSDirection, idirectionst));

                        string c1name = string.Format("c{0}", Subscript("1"));
                        // The primed name shows that the edge distance used (C_1) differs from the
                        // geometric one (C1).
                        if (!(results.VCEF.C1[idirection] == results.VCEF.C_1[idirection])) c1name = string.Format("c'{0}", Subscript("1"));

                        // The geometric c1 is always printed. The reduced c'1 row follows only
                        // when the two differ.
                        table.Add(new List<string>
                        {
                            string.Format("c{0}", Subscript("1")),
                            "",
                            "",
                            string.Format("= {0} mm", results.VCEF.C1[idirection].ToString("0.0",format))
                        });
                        if (!(results.VCEF.C1[idirection] == results.VCEF.C_1[idirection]))
                        {
                            table.Add(new List<string>
                            {
                                c1name,
                                "",
                                "",
                                string.Format("= {0} mm", results.VCEF.C_1[idirection].ToString("0.0",format))
                            });
                        }
                        // The c2 row needs a positive value, while the ψs,V inserts are blanked
                        // only for a negative one. A C2 of 0 therefore keeps the inserts but has
                        // no c2 row.
                        if (results.VCEF.C2[idirection] > 0)
                        {
                            table.Add(new List<string>
                            {
                                string.Format("c{0}", Subscript("2")),
                                "",
                                "",
                                string.Format("= {0} mm", results.VCEF.C2[idirection].ToString("0.0",format))
                            });
                        }
                        string VRk_Type = "";
                        if (!isFireCase)
                            VRk_Type = Subscript("Rk,c");
                        else
                            VRk_Type = Subscript("Rk,c,fi");

                        // When Mz acts on a group of 2 or 4 anchors and a second-row value exists,
                        // a reduced 0.8 proof with an s_crit comparison is shown.
                        if ((results.VCEF.VRkcp2[idirection] > 0 || results.VCEF.VRkc2[idirection] > 0)
                            && (Math.Abs(pos2report.Loads.ActiveLoad.Mz[PointMoment.kNmm]) > 0) && (pos2report.Geometry.AnchorPts.Count == 2 || pos2report.Geometry.AnchorPts.Count == 4))
                        {
                            // Slightly wider first column for this variant, while the total stays
                            // 755.
                            List<int> columnWidths2 = new List<int>();
                            columnWidths2.Add(75);
                            columnWidths2.Add(310);
                            columnWidths2.Add(264);
                            columnWidths2.Add(106);

                            // From here on, the shear tables use these widths too.
                            columnWidths = columnWidths2;
                            // The resource text receives six subscripts and two comparison signs,
                            // the second being the numeric entity for ≥.
                            WriteFLine(string.Format(Resources.GeneralResource.RSProofHint72258,
                                        Subscript("Rk,c"),
                                        Subscript("2"),
                                        Subscript("crit"),
                                        Subscript("Rk,c,1"),
                                        Subscript("Rk,c,2"),
                                        Subscript("Rk,cp,2"), SymbolCodes.GreaterThan, "&#8805;"));
                            // The next row divides VRkc by 0.8 to show VRk,c, so the VRkc printed
                            // here corresponds to 0.8 · VRk,c. For example, VRkc 16 and γ 1.5 give
                            // 10.67 kN, and VRk,c prints as 20.00.
                            table.Add(new List<string>
                            {
                                string.Format("V{0}", isFireCase ? Subscript("Rd,c,fi") : Subscript("Rd,c")),
                                string.Format("= 0.8 * V{0} / {1}",VRk_Type,SymbolCodes.gamma + Subscript("Mc")),
                                "",
                                string.Format("= {0} kN",(results.VCEF.VRkc[idirection]/results.VCEF.GammaMce).ToString("0.00",format))
                            });
                            table.Add(new List<string>
                            {
                                string.Format("V{0}",VRk_Type),
                                string.Format("= V°{0} * A{1} / A°{1} * {2} * {3} * {4} * {5} * {6}",
                                VRk_Type,
                                Subscript("c,V"),
                                SymbolCodes.psi+Subscript("s,V"),
                                SymbolCodes.psi+Subscript("h,V"),
                                SymbolCodes.psi+Subscript("ec,V"),
                                SymbolCodes.psi+Subscript(SymbolCodes.aplha +",V", "", true),
                                SymbolCodes.psi+Subscript("re,V")),
                                "",
                                string.Format("= {0} kN",(results.VCEF.VRkc[idirection]/0.8).ToString("0.00",format))
                            });


                            // When both second-row values are positive, VRkcp2 takes priority over
                            // VRkc2.
                            if (results.VCEF.VRkcp2[idirection] > 0)
                            {
                                // For example, 20.00 / 25.00 prints 0.80.
                                table.Add(new List<string>
                                {
                                    string.Format("V{0} / V{1}", Subscript("Rk,c"),Subscript("Rk,cp,2")),
                                    string.Format("= {0} / {1}",
                                    (results.VCEF.VRkc[idirection]/0.8).ToString("0.00",format),
                                    results.VCEF.VRkcp2[idirection].ToString("0.00",format)),
                                   "",
                                    string.Format("= {0}",((results.VCEF.VRkc[idirection]/0.8)/results.VCEF.VRkcp2[idirection]).ToString("0.00",format))
                                });
                                // s_crit = 1.5·hef + 1.5·c1. For example, hef = 100 and c1 = 80
                                // give 270.
                                table.Add(new List<string>
                                {
                                    string.Format("s{0}",Subscript("crit")),
                                    string.Format("= 1.5 * h{0} + 1.5 * c{1}",Subscript("ef"),Subscript("1")),
                                    "",
                                    string.Format("= {0}", (1.5*pos2report.GarsarixAnchor.Hef+1.5*results.VCEF.C_1[idirection]).ToString("0.00",format))
                                });
                            }
                            else
                            {
                                // When only VRkc2 is set, s_crit depends on c1 alone, for example
                                // 1.5 × 80 = 120.
                                table.Add(new List<string>
                                {
                                    string.Format("V{0} / V{1}", Subscript("Rk,c"),Subscript("Rk,c,2")),
                                    string.Format("= {0} / {1}",
                                    (results.VCEF.VRkc[idirection]/0.8).ToString("0.00",format),
                                    results.VCEF.VRkc2[idirection].ToString("0.00",format)),
                                   "",
                                    string.Format("= {0}",((results.VCEF.VRkc[idirection]/0.8)/results.VCEF.VRkc2[idirection]).ToString("0.00",format))
                                });
                                table.Add(new List<string>
                                {
                                    string.Format("s{0}",Subscript("crit")),
                                    string.Format("= 1.5 * c{0}", Subscript("1")),
                                   "",
                                    string.Format("= {0}", (1.5*results.VCEF.C_1[idirection]).ToString("0.00",format))
                                });
                            }
                        }
                        else
                        {
                            if (!isFireCase)
                            {
                                // The result is VRkc / GammaMce. The formula lists all six factors
                                // before γMc.
                                table.Add(new List<string>
                                {
                                    string.Format("V{0}", Subscript("Rd,c")),
                                    string.Format("= V°{0} * A{1} / A°{1} * {2} * {3} * {4} * {5} * {6} / {7}",VRk_Type,
                                    Subscript("c,V"),
                                    SymbolCodes.psi+Subscript("s,V"),
                                    SymbolCodes.psi+Subscript("h,V"),
                                    SymbolCodes.psi+Subscript("ec,V"),
                                    SymbolCodes.psi+Subscript(SymbolCodes.aplha +",V", "", true),
                                    SymbolCodes.psi+Subscript("re,V"),SymbolCodes.gamma+Subscript("Mc")),
                                    "",
                                    string.Format("= {0} kN",(results.VCEF.VRkc[idirection]/results.VCEF.GammaMce).ToString("0.00",format))
                                });
                            }
                            else
                            {
                                table.Add(new List<string>
                                {
                                    string.Format("V{0}", Subscript("Rd,c,fi")),
                                    string.Format("= V°{0} * A{1} / A°{1} * {2} * {3} * {4} * {5} * {6} / {7}",VRk_Type,
                                    Subscript("c,V"),
                                    SymbolCodes.psi+Subscript("s,V"),
                                    SymbolCodes.psi+Subscript("h,V"),
                                    SymbolCodes.psi+Subscript("ec,V"),
                                    SymbolCodes.psi+Subscript(SymbolCodes.aplha +",V", "", true),
                                    SymbolCodes.psi+Subscript("re,V"),SymbolCodes.gamma+Subscript("Mc")+fireIndex),
                                    "",
                                    string.Format("= {0} kN",(results.VCEF.VRkc[idirection]/results.VCEF.GammaMce).ToString("0.00",format))
                                });
                            }
                        }
                        if (isFireCase)
                        {
                            // Fire reduction of 0.25, or 0.2 for 60 minutes. The ambient basic
                            // value is recovered as VRkc0 / fac.
                            double fac = 0.25;
                            if (this.pos2report.Loads.ActiveLoad.Fireload.Duration == FireDuration.R60)
                                fac = 0.2;
                            // The result is the stored VRkc0 for the chosen direction. The formula
                            // names only the factor.
                            table.Add(new List<string>
                            {
                                string.Format("V°{0}", Subscript("Rk,c")+fireIndex),
                                string.Format("= {0} * {1}", fac.ToString("0.00",format), string.Format("V°{0}", Subscript("Rk,c",""))),
                                "",
                                string.Format("= {0} kN",pos2report.Results.VCEF.VRkc0[idirection].ToString("0.00",format))
                            });

                            // The result is VRkc0 / fac, for example 5.00 / 0.25 = 20.00 kN. K9 is
                            // the last argument but fills the first inserted position.
                            table.Add(new List<string>
                            {
                                string.Format("V°{0}", Subscript("Rk,c")),
                                string.Format("= k{8} * d{0}ᵅ * l{2}ᵝ * f{4}{5} * {6}{7}"
                                ,Subscript("nom"),Superscript(SymbolCodes.aplha),Subscript("f"),Superscript(SymbolCodes.beta),Subscript("ck"),Superscript("0.5"),c1name,Superscript("1.5"),Subscript("9")),
                                string.Format("= {8} * {0}{1} * {2}{3} * {4}{5} * {6}{7}",
                                    results.VCEF.Dnom.ToString("0.0",format),
                                    Superscript(results.VCEF.Alpha_v[idirection].ToString("0.000",format)),
                                    results.VCEF.Lf.ToString("0.0",format),
                                    Superscript(results.VCEF.Beta_v[idirection].ToString("0.000",format)),
                                    fck,
                                    Superscript("0.5"),
                                    results.VCEF.C_1[idirection].ToString("0.0",format),
                                    Superscript("1.5"),
                                    results.VCEF.K9),
                                string.Format("= {0} kN",(results.VCEF.VRkc0[idirection]/fac).ToString("0.00",format))
                            });

                        }
                        else
                        {
                            // The normal case prints the stored VRkc0 directly, without dividing.
                            table.Add(new List<string>
                            {
                                string.Format("V°{0}", Subscript("Rk,c")),
                                string.Format("= k{8}* d{0}ᵅ * l{2}ᵝ * f{4}{5} * {6}{7}"
                                ,Subscript("nom"),Superscript(SymbolCodes.aplha),Subscript("f"),Superscript(SymbolCodes.beta),Subscript("ck"),Superscript("0.5"),c1name,Superscript("1.5"),Subscript("9")),
                                string.Format("= {8} * {0}{1} * {2}{3} * {4}{5} * {6}{7}",
                                    results.VCEF.Dnom.ToString("0.0",format),
                                    Superscript(results.VCEF.Alpha_v[idirection].ToString("0.000",format)),
                                    results.VCEF.Lf.ToString("0.0",format),
                                    Superscript(results.VCEF.Beta_v[idirection].ToString("0.000",format)),
                                    fck,
                                    Superscript("0.5"),
                                    results.VCEF.C_1[idirection].ToString("0.0",format),
                                    Superscript("1.5"),
                                    results.VCEF.K9),
                                string.Format("= {0} kN",results.VCEF.VRkc0[idirection].ToString("0.00",format))
                            });
                        }
                        // For example, lf 100 and c1 100 give 0.1 × 1^0.5 = 0.100, shown beside
                        // the stored Alpha_v.
                        table.Add(new List<string>
                        {
                            string.Format("{0}", SymbolCodes.aplha),
                            string.Format("= 0.1 * (l{0} / {1}){2}",Subscript("f"),c1name,Superscript("0.5")),
                            string.Format("= 0.1 * ({0} / {1}){2}",results.VCEF.Lf.ToString("0.0",format),results.VCEF.C_1[idirection].ToString("0.0",format),Superscript("0.5")),
                            string.Format("= {0}",results.VCEF.Alpha_v[idirection].ToString("0.000",format))
                        });
                        // For example, dnom 12 and c1 100 give 0.1 × 0.12^0.2 ≈ 0.065, shown
                        // beside the stored Beta_v.
                        table.Add(new List<string>
                        {
                            string.Format("{0}", SymbolCodes.beta),
                            string.Format("= 0.1 * (d{0} / {1}){2}",Subscript("nom"),c1name,Superscript("0.2")),
                            string.Format("= 0.1 * ({0} / {1}){2}",results.VCEF.Dnom.ToString("0.0",format),results.VCEF.C_1[idirection].ToString("0.0",format),Superscript("0.2")),
                            string.Format("= {0}",results.VCEF.Beta_v[idirection].ToString("0.000",format))
                        });
                        table.Add(new List<string>
                        {
                            string.Format("A{0} / A°{0}", Subscript("c,V")),
                            "",
                            string.Format("= {0} / {1}",pos2report.Results.VCEF.A_cV[idirection].ToString("0.00",format), pos2report.Results.VCEF.A_cV0[idirection].ToString("0.00",format)),
                            string.Format("= {0}", (pos2report.Results.VCEF.A_cV[idirection]/pos2report.Results.VCEF.A_cV0[idirection]).ToString("0.00",format))
                        });
                        string ccon;
                        // {1} puts C2 first and C_1 second in the text. For example, c2 60 and c'1
                        // 100 give 0.7 + 0.3 * 60 / 150 = 0.82.
                        ccon = string.Format("= min [1.0; 0.7 + 0.3 * {1} / (1.5 * {0})]",results.VCEF.C_1[idirection].ToString("0.0",format),results.VCEF.C2[idirection].ToString("0.0",format));
                        // A negative C2 means no lateral edge, so the formula inserts are left
                        // blank.
                        if (results.VCEF.C2[idirection] < 0)
                            ccon = "";

                        table.Add(new List<string>
                        {
                            string.Format("{0}", (SymbolCodes.psi+Subscript("s,V"))),
                            string.Format("= min [1.0; 0.7 + 0.3 * c{0} / (1.5 * {1})]",Subscript("2"),c1name),

                            ccon,
                            string.Format("= {0}",pos2report.Results.VCEF.Psi_sv[idirection].ToString("0.00",format))
                        });


                        // Hc fills the h position. For example, c1 200 and Hc 150 give (1.5 * 200
                        // / 150)^0.5 = 1.41.
                        table.Add(new List<string>
                        {
                            string.Format("{0}",SymbolCodes.psi+Subscript("h,V")),
                            string.Format("= max [1.0; (1.5 * {0} / h){1}]",c1name,Superscript("0.5")),
                            string.Format("= max [1.0; (1.5 * {0} / {1}){2}]",results.VCEF.C_1[idirection].ToString("0.0",format),results.VCEF.Hc[idirection].ToString("0.0",format),Superscript("0.5")),
                            string.Format("= {0}",pos2report.Results.VCEF.Psi_hv[idirection].ToString("0.00",format))
                        });

                        // For example, ev 30 and c1 100 give 1 / (1 + 60/300) = 0.83, beside the
                        // stored Psi_ecv.
                        table.Add(new List<string>
                        {
                            string.Format("{0}",SymbolCodes.psi+Subscript("ec,V")),
                            string.Format("= min [1.0; (1 / (1 + 2 * e{0} / (3 * {1}))]",Subscript("v"),c1name),
                            string.Format("= min [1.0; (1 / (1 + 2 * {0} / (3 * {1}))]",results.VCEF.EcV[idirection].ToString("0.0",format),results.VCEF.C_1[idirection].ToString("0.0",format)),
                            string.Format("= {0}",pos2report.Results.VCEF.Psi_ecv[idirection].ToString("0.00",format))
                        });

                        table.Add(new List<string>
                        {
                            string.Format("{0}",SymbolCodes.psi+Subscript(SymbolCodes.aplha+",V", "", true)),
                            string.Format("= max [1.0; (1 / (cos{0}{1}{2} + (0.5 * sin{0}{1}){2})){3}]",SymbolCodes.aplha,Subscript("V"),Superscript("2"),Superscript("0.5")),
                            "",
                            string.Format("= {0}",pos2report.Results.VCEF.Psi_alphav[idirection].ToString("0.00",format))
                        });
                        // Default text for uncracked concrete. It is replaced only when the
                        // basement is cracked.
                        string crackedtxt = Resources.MenuResource.UncrackedConcrete;
                        if (pos2report.Basement.IsCracked)
                        {
                            // The three cracked texts are chosen by EdgeReinforcement: 1, 2 (with
                            // the hef/cnom suffix), or any other value.
                            if (pos2report.Basement.EdgeReinforcement == 1)
                                crackedtxt = Resources.MenuResource.CrackedConcrete + ", " + Resources.MenuResource.StraightEdgeReinforcement;
                            else
                            {
                                if (pos2report.Basement.EdgeReinforcement == 2)
                                {
                                    crackedtxt = Resources.MenuResource.CrackedConcrete + ", " + Resources.MenuResource.StraightEdgeReinforcementAndStirrups;

                                    // The stirrup wording depends on whether hef is below 2.5
                                    // times the nominal cover.
                                    if (pos2report.GarsarixAnchor.Hef < 2.5 * pos2report.Basement.Cnom[Linear.mm])
                                        crackedtxt = crackedtxt + " h" + Subscript("ef") + SymbolCodes.LessThan + "2.5c" + Subscript("nom");
                                    else
                                        crackedtxt = crackedtxt + " h" + Subscript("ef") + "≥2.5c" + Subscript("nom");

                                }
                                else
                                    crackedtxt = Resources.MenuResource.CrackedConcrete + ", " + Resources.MenuResource.NoEdgeReinforcement;
                            }

                        }

                        table.Add(new List<string>
                        {
                            string.Format("{0}",SymbolCodes.psi+Subscript("re,V")),
                            string.Format("({0})",crackedtxt),
                            "",
                            string.Format("= {0}",pos2report.Results.VCEF.Psi_rev[idirection].ToString("0.00",format))
                        });

                        // The fire case widens the formula column. This list then stays in use
                        // until it is reset before the next section.
                        if (isFireCase)
                        {
                            columnWidths = new List<int>();

                            columnWidths.Add(65);
                            columnWidths.Add(330);
                            columnWidths.Add(260);
                            columnWidths.Add(100);
                        }
                        WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                        table.Clear();

                        #region fixing - cracking VRh for edge perpendicular to shear load direction
                        double s_value;

                        // The stand-off check applies only when c1 is under min(10·hef, 60·dnom).
                        // For example, hef = 80 and dnom = 12 give 720.
                        s_value = Math.Min(this.pos2report.GarsarixAnchor.Hef * 10, this.pos2report.GarsarixAnchor.Dnom * 60);

                        // Needs a stand-off, a positive lever and the geometric c1 below the
                        // limit. For example, c1 300 under a limit of 720 qualifies.
                        if (this.pos2report.Geometry.IsStandOff && this.pos2report.Geometry.Lever[Linear.mm] > 0 && results.VCEF.C1[idirection] < s_value)
                        {
                            // A positive Beta_Vh writes the table. Otherwise only the hint block
                            // under the header is written.
                            if (results.VCEF.Beta_Vh > 0)
                            {
                                WriteFLine(Resources.GeneralResource.RSProofTitleDAfStb615);

                                double D_Str;
                                // The diameter is read from the thread name after its first
                                // character. A failed parse gives 0, which makes H_ef_help 0.
                                double.TryParse(pos2report.GarsarixAnchor.Thread.Substring(1), out D_Str);
                                // For example, Hef 100 and a thread diameter of 12 give min(100,
                                // 72) = 72.
                                double H_ef_help = Math.Min(this.pos2report.GarsarixAnchor.Hef, 6 * D_Str);

                                double lever = this.pos2report.Geometry.Lever[Linear.mm];

                                // αh = (min(hef, 6d) − a3) / (e1 + h). For example, (72 − 10) /
                                // (50 + 72) = 0.51.
                                double alpha_l = (H_ef_help - results.VCEF.A3) / (lever + H_ef_help);

                                // The result is the stored VRdh. The inserted factor is the
                                // alpha_l computed just above.
                                table.Add(new List<string>
                                {
                                    "V" + Subscript("Rd,h"),
                                    string.Format("= {0}{1} * V{2}",SymbolCodes.aplha,Subscript("h"),Subscript("Rd,min")),
                                    string.Format("= {0} * {1}",alpha_l.ToString("0.00",format),results.VCEF.VRdmin.ToString("0.00",format)),
                                    string.Format("= {0} kN",results.VCEF.VRdh.ToString("0.00",format))
                                });
                                // Shown only as a formula and the stored VRdmin, without inserted
                                // values.
                                table.Add(new List<string>
                                {
                                    "V" + Subscript("Rd,min"),
                                    string.Format("= min[V{0}/{1}{2}; V{3}/{1}{4}; V{5}/{1}{4}]", Subscript("Rk,s"), SymbolCodes.gamma, Subscript("Ms"), Subscript("Rk,c"), Subscript("Mc"), Subscript("Rk,cp")),
                                    "",
                                    string.Format("= {0} kN",results.VCEF.VRdmin.ToString("0.00",format))
                                });
                                table.Add(new List<string>
                                {
                                    SymbolCodes.aplha + Subscript("h"),
                                    string.Format("= (h{0} - a{1}) / (e{2} + h{0})",Subscript("ef"),Subscript("3"),Subscript("1")),
                                    string.Format("= ({0} - {1}) / ({2} + {0})",H_ef_help.ToString("0.0",format),results.VCEF.A3.ToString("0.0",format),lever.ToString("0.0",format)),
                                    string.Format("= {0}",alpha_l.ToString("0.00",format))
                                });
                                table.Add(new List<string>
                                {
                                    string.Format("h{0}",Subscript("ef")),
                                    string.Format("≤ 6 x d"),
                                    string.Format("= min [{0}; 6.0 x {1}]", pos2report.GarsarixAnchor.Hef.ToString("0.0"),D_Str.ToString("0.0",format)),
                                    string.Format("= {0} mm",H_ef_help.ToString("0.0",format))
                                });

                                // The inserted values come from VSSF's AlphaM, MRks and GammaMs
                                // with this lever and A3. The result is the stored VRdhM.
                                table.Add(new List<string>
                                {
                                    string.Format("V{0}",Subscript("Rd,h,M")),
                                    string.Format("= {0}{1} * M{2} / (e{3} + a{4}) / {5}{6}",SymbolCodes.aplha,Subscript("M"),Subscript("Rk,s"),Subscript("1"),Subscript("3"),SymbolCodes.gamma,Subscript("Ms")),
                                    string.Format("= {0} * {1} / ({2} + {3}) / {4}",
                                        results.VSSF.AlphaM.ToString("0.00",format),
                                        results.VSSF.MRks.ToString("0.00",format),
                                        lever.ToString("0.0",format),
                                        results.VCEF.A3.ToString("0.0",format),
                                        results.VSSF.GammaMs.ToString("0.00",format)),
                                    string.Format("= {0} kN", results.VCEF.VRdhM.ToString("0.00",format))
                                });

                                WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                                table.Clear();
                            }
                            else
                            {
                                string supReShintTitle = Resources.GeneralResource.RSHintLinesHeader;
                                List<string> supReShint = new List<string>();
                                supReShint.Add(Resources.GeneralResource.RSKippmomentHint);

                                WriteFTextBlock(supReShintTitle, supReShint);
                            }
                        }
                        #endregion fixing
                    }
                    else
                    {
                        WriteFLine(string.Format("n/a ({0})", Resources.GeneralResource.RSRelyOnSupRe));

                        // Clears VCEF.Relevant in the results when no direction was selected.
                        results.VCEF.Relevant = false;
                    }
                }
                #endregion

                #region V-Verfahren 5.3.3.?

                // Reset after the shear-edge section, which may have changed the widths.
                columnWidths = new List<int>();

                columnWidths.Add(70);
                columnWidths.Add(310);
                columnWidths.Add(269);
                columnWidths.Add(106);

                // Same four conditions as the reinforcement note in the edge-failure section.
                if (this.pos2report.Basement.IsSupplementaryReinforcedShear && results.VRSSF.Relevant && results.VRSSF.Edge != 0 && !isFireCase)
                {
                    WriteFLine(Resources.GeneralResource.RSProofTitle72262);

                    #region direction
                    string directiontxt = "";
                    // Any Edge value other than the four listed leaves the direction text empty.
                    switch (results.VRSSF.Edge)
                    {
                        case (int)EDistance.X_Pos:
                            directiontxt = "+x";
                            break;

                        case (int)EDistance.X_Neg:
                            directiontxt = "-x";
                            break;

                        case (int)EDistance.Y_Pos:
                            directiontxt = "+y";
                            break;

                        case (int)EDistance.Y_Neg:
                            directiontxt = "-y";
                            break;

                        default:
                            break;
                    }
                    WriteFLine(string.Format("{0} ({1} {2}):", Resources.GeneralResource.RSDecisiveSituation, Resources.GeneralResource.RSDirection, directiontxt));
                    #endregion
                    double As_s;
                    double Ved_s;
                    double d_s;
                    double z_s;

                    // Area of one bar. For example, ds = 10 gives 78.54 mm².
                    As_s = Math.Pow(this.pos2report.Results.VRSSF.Ds, 2) * Math.PI / 4;

                    #region N_Rd_s
                    table.Add(new List<string>
                    {
                        string.Format("N{0}",Subscript("Rd,re")),
                        string.Format("= N{0} / {1}",Subscript("Rk,re"),SymbolCodes.gamma+Subscript("Ms,re")),
                        string.Format("= {0} / {1}",this.pos2report.Results.VRSSF.NRkre.ToString("0.00",format),this.pos2report.Results.VRSSF.GammaMsre.ToString("0.00",format)),
                        string.Format("= {0} kN",(this.pos2report.Results.VRSSF.NRkre/this.pos2report.Results.VRSSF.GammaMsre).ToString("0.00",format))
                    });

                    // The k10 position is filled with VRSSF.k6. For example, 1.0 * 2 * 78.54 * 500
                    // / 1000 = 78.54 kN, beside the stored NRkre.
                    table.Add(new List<string>
                    {
                        string.Format("N{0}",Subscript("Rk,re")),
                        string.Format("= k{0} * n{3} * A{1} * f{2}",Subscript("10"),Subscript("s,re,i"),Subscript("yk,re"),Subscript("re")),
                        string.Format("= {0} * {1} * {2} * {3} / 1000.0",
                            this.pos2report.Results.VRSSF.k6.ToString("0.0",format),
                            this.pos2report.Results.VRSSF.LegNum.ToString("0",format),
                            As_s.ToString("0.00",format),
                            this.pos2report.Results.VRSSF.Fyk.ToString("0.0",format)),
                        string.Format("= {0} kN",this.pos2report.Results.VRSSF.NRkre.ToString("0.00",format))
                    });
                    #endregion
                    // e_s is the cover plus half a bar. For example, 30 + 10 / 2 = 35 mm.
                    d_s = this.pos2report.Basement.Cnom[Linear.mm] + this.pos2report.Results.VRSSF.Ds / 2;

                    // Starts as the thickness minus es, for example 200 − 35 = 165, before the
                    // caps below.
                    z_s = this.pos2report.Basement.Thickness[Linear.mm] - (this.pos2report.Basement.Cnom[Linear.mm] + this.pos2report.Results.VRSSF.Ds / 2);

                    double c_s;

                    // c1 of the reinforced edge, used in the 2·c1 cap.
                    c_s = this.pos2report.Results.VRSSF.C1;

                    // d is capped at 2·c1 and 2·hef. The "d" row shows this value, and the "z" row
                    // shows 0.85 times it.
                    z_s = Math.Min(z_s, 2 * c_s);
                    // For example, 165, 2·c1 = 120 and 2·hef = 200 give 120, and z then prints as
                    // 102.0.
                    z_s = Math.Min(z_s, 2 * this.pos2report.GarsarixAnchor.Hef);

                    Ved_s = this.pos2report.Results.VRSSF.VEd;
                    #region Ned_s
                    // The inserted values form (es / 0.85d + 1) · VEd, but the result is the
                    // stored NEdre. For example, (35 / 102 + 1) × 10 ≈ 13.43.
                    table.Add(new List<string>
                    {
                        string.Format("N{0}", Subscript("Ed,re")),
                        string.Format("= (e{0} / z + 1) * V{1}", Subscript("s"), Subscript("Ed")),
                        string.Format("= ({0} / {1} + 1) * {2}", d_s.ToString("0.0",format), (0.85 * z_s).ToString("0.0",format),Ved_s.ToString("0.00",format)),
                        string.Format("= {0} kN",this.pos2report.Results.VRSSF.NEdre.ToString("0.00",format))
                    });

                    table.Add(new List<string>
                    {
                        string.Format("e{0}", Subscript("s")),
                        string.Format("= c{0} + d{1} / 2", Subscript("nom"),Subscript("s")),
                        string.Format("= {0} + {1} / 2", this.pos2report.Basement.Cnom[Linear.mm].ToString("0.0",format), this.pos2report.Results.VRSSF.Ds.ToString("0.0",format)),
                        string.Format("= {0} mm",d_s.ToString("0.00",format))
                    });

                    table.Add(new List<string>
                    {
                        "z",
                        "≈ 0.85 * d",
                        string.Format("= 0.85 * {0}",z_s.ToString("0.0",format)),
                        string.Format("= {0} mm",(0.85 * z_s).ToString("0.00",format))
                    });

                    // The printed min reproduces the same two caps applied to z_s above.
                    table.Add(new List<string>
                    {
                        "d",
                        string.Format("= min [h - e{0}; 2 * h{1}; 2 * c{2}]",Subscript("s"),Subscript("ef"),Subscript("1")),
                        string.Format("= min [{0} - {1}; 2 * {2}; 2 * {3}]",
                            this.pos2report.Basement.Thickness[Linear.mm].ToString("0.0",format),
                            d_s.ToString("0.0",format),
                            this.pos2report.GarsarixAnchor.Hef.ToString("0.0",format),
                            c_s.ToString("0.0",format)),
                        string.Format("= {0} mm",z_s.ToString("0.0",format))
                    });
                    #endregion

                    WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                    table.Clear();

                    WriteFLine(Resources.GeneralResource.RSProofTitle72263,"Black",false,"","",true);
                    WriteFLine(Resources.GeneralResource.RSProofHint72263);

                    #region proof requirements
                    WriteFLine(Resources.GeneralResource.RSProofTitle842_S);
                    WriteFLine(string.Format("{0} ({1} {2}):", Resources.GeneralResource.RSDecisiveSituation, Resources.GeneralResource.RSDirection, directiontxt));

                    // Same anchorage length rules as for the tension reinforcement, but read from
                    // VRSAF.
                    double LbrqdShear = this.pos2report.Results.VRSAF.Alpha * this.pos2report.Results.VRSAF.Lbrqd;
                    double LbminShear = Math.Max(10 * this.pos2report.Results.VRSAF.Ds, 100);
                    LbminShear = Math.Max(LbminShear, 0.3 * this.pos2report.Results.VRSAF.Alpha * this.pos2report.Results.VRSAF.Lbrqd);
                    #region ldb


                    table.Add(new List<string>
                    {
                        string.Format("l{0}",Subscript("bd")),
                        string.Format("= max [{0}{1} * l{2}; l{3}]",SymbolCodes.aplha, Subscript("1"), Subscript("b,rqd"),Subscript("b,min")),
                        string.Format("= max [{0} * {1}; {2}]",this.pos2report.Results.VRSAF.Alpha.ToString("0.0",format), this.pos2report.Results.VRSAF.Lbrqd.ToString("0.0",format), LbminShear.ToString("0.0",format)),
                        string.Format("{0}",
                            !pos2report.Results.VRSAF.LdbTooLong ? string.Format("= {0} mm",Math.Max(LbminShear, LbrqdShear).ToString("0.0",format)) : string.Format("<Span Foreground=\"Red\">= {0} mm</Span>",Math.Max(LbminShear, LbrqdShear).ToString("0.0",format)))
                    });
                    #endregion

                    #region lbmin
                    table.Add(new List<string>
                    {
                        string.Format("l{0}",Subscript("b,min")),
                        string.Format("= max [0.3 * l{0}; 10 * d{1}; 100.0]", Subscript("b,rqd"),Subscript("s")),
                        string.Format("= max [0.3 * {0}; 10.0 * {1}; 100.0]", this.pos2report.Results.VRSAF.Lbrqd.ToString("0.0",format), this.pos2report.Results.VRSAF.Ds.ToString("0.0",format)),
                        string.Format("= {0} mm", LbminShear.ToString("0.0", format))
                    });
                    #endregion

                    #region lbrqd_S
                    // Shear uses half of the provided legs, unlike the tension case.
                    double As_rqd_S = 0.5 * this.pos2report.Results.VRSAF.LegNum * this.pos2report.Results.VRSAF.As;

                    table.Add(new List<string>
                    {
                        string.Format("l{0}",Subscript("b,rqd")),
                        string.Format("= d{0} / 4.0 * f{1} / ({5} * f{2}) * A{3} / A{4}", Subscript("s"), Subscript("yk"), Subscript("bd"), Subscript("s,re,erf"), Subscript("s,re,vorh"), SymbolCodes.gamma + Subscript("Ms,re")),
                        string.Format("= {0} / 4.0 * {1} / ({5} * {2}) * {3} / {4}",
                            this.pos2report.Results.VRSAF.Ds.ToString("0.0",format),
                            this.pos2report.Results.VRSAF.Fyk.ToString("0.0",format),
                            this.pos2report.Results.VRSAF.Fbd.ToString("0.00",format),
                            this.pos2report.Results.VRSAF.Asrqd.ToString("0.0",format),
                            As_rqd_S.ToString("0.0",format),
                            this.pos2report.Results.VRSSF.GammaMsre.ToString("F2")),
                        string.Format("= {0} mm",this.pos2report.Results.VRSAF.Lbrqd.ToString("0.0",format))
                    });
                    #endregion

                    WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                    table.Clear();
                    #region hint

                    List<string> shearpositionHint = new List<string>
                    {
                       Resources.GeneralResource.RSSupReSHint
                    };
                    sb.Append("<Paragraph KeepTogether=\"True\">");
                    sb.Append("<Figure CanDelayPlacement=\"False\" HorizontalAnchor=\"ColumnLeft\" HorizontalOffset=\"0\">");
                    WriteFTextBlock(Resources.GeneralResource.RSSupReSHintTitle, shearpositionHint);
                    string uri2 = "pack://application:,,,/GARSARIX.Windows.Controls;component/Images/Zusatzbewehrung_shear.png";
                    // The image is given different size arguments from the tension figure: 300 and
                    // 500.
                    WriteImage(uri2, 300, 500);
                    sb.Append("</Figure>");
                    sb.Append("</Paragraph>");
                    #endregion


                    #endregion
                }
                #endregion
            }
            // Page break before the combined checks.
            sb.Append("<Section BreakPageBefore=\"true\">");
            sb.Append("</Section>");

            #region combined
            if (isFireCase)
                WriteFLine(Resources.GeneralResource.RSProofTitleD44, "Black", true, "", "14");
            else
                WriteFLine(Resources.GeneralResource.RSProofTitle723, "Black", true, "", "14");

            #region combined tension

            // A null VCTSSF skips this subsection entirely, heading included.
            if (results.VCTSSF != null)
            {
                WriteFLine(Resources.GeneralResource.RSProofTitle7231);
                if (results.VCTSSF.Relevant)
                {
                    // F3 and 0.000 both print three decimals with the invariant culture.
                    string cbeta_s_n = results.VCTSSF.NBeta.ToString("F3",format);
                    string cbeta_s_v = results.VCTSSF.VBeta.ToString("F3",format);
                    string cbeta_s = results.VCTSSF.Beta.ToString("0.000",format);

                    // A maximum or infinite ratio prints as ∞, and the total is then also ∞.
                    if (results.VCTSSF.NBeta == double.MaxValue || double.IsPositiveInfinity(results.VCTSSF.NBeta))
                    {
                        cbeta_s_n = "∞";
                        cbeta_s = "∞";
                    }
                    if (results.VCTSSF.VBeta == double.MaxValue || double.IsPositiveInfinity(results.VCTSSF.VBeta))
                    {
                        cbeta_s_v = "∞";
                        cbeta_s = "∞";
                    }

                    // Steel always uses the squared form. For example, βN 0.6 and βV 0.5 show
                    // 0.600² + 0.500², with the stored Beta as the total.
                    table.Add(
                        new List<string>
                        {
                            string.Format("{0}{1}{2} + {0}{1}{3}", SymbolCodes.beta, Superscript("2"),Subscript("N"),Subscript("V")),
                            string.Format("= (N{0}/N{1}){2} + (V{0}/V{1}){2}",Subscript("Ed"), Subscript("Rd,s"),Superscript("2")),
                            string.Format("= {0}{3} + {1}{3}",cbeta_s_n, cbeta_s_v,Superscript("2"),Superscript("2")),
                            "= " + cbeta_s
                        });
                    WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                    table.Clear();
                }
                else
                {
                    // With a stand-off, the n/a note adds the lever hint.
                    string msg = "n/a";
                    if (pos2report.Geometry.IsStandOff)
                        msg = msg + " (" + Resources.GeneralResource.RSCombiWithLeverHint + ")";

                    WriteFLine(msg);
                }
            }
            #endregion

            #region combined shear
            // A null VCTSOF skips the concrete combination, heading included.
            if (results.VCTSOF != null)
            {
                WriteFLine(Resources.GeneralResource.RSProofTitle7232);
                if (results.VCTSOF.Relevant)
                {
                    string cbeta_s_n = results.VCTSOF.NBeta.ToString("F3",format);
                    string cbeta_s_v = results.VCTSOF.VBeta.ToString("F3",format);
                    string cbeta_s = results.VCTSOF.Beta.ToString("0.000",format);
                    if (results.VCTSOF.NBeta == double.MaxValue || double.IsPositiveInfinity(results.VCTSOF.NBeta))
                    {
                        cbeta_s_n = "∞";
                        cbeta_s = "∞";
                    }
                    if (results.VCTSOF.VBeta == double.MaxValue || double.IsPositiveInfinity(results.VCTSOF.VBeta))
                    {
                        cbeta_s_v = "∞";
                        cbeta_s = "∞";
                    }

                    List<string> combinedRow;
                    // Chooses the linear form when (βN + βV)/1.2 is below βN^1.5 + βV^1.5.
                    // Otherwise the 1.5-power form is used. For example, 0.6 and 0.6 give 1.0
                    // against 0.93, so the power form is chosen.
                    if ((results.VCTSOF.NBeta + results.VCTSOF.VBeta) / 1.2 < Math.Pow((results.VCTSOF.NBeta), 1.5) + Math.Pow((results.VCTSOF.VBeta), 1.5))
                    {
                        // The linear total is recomputed as NBeta + VBeta unless ∞ was
                        // substituted. For example, 0.9 and 0.9: 1.5 is below 1.71, so this row
                        // shows 1.800.
                        combinedRow =
                        new List<string>
                        {
                            string.Format("{0}{1} + {0}{2}", SymbolCodes.beta, Subscript("N"),Subscript("V")),
                            string.Format("= N{0}/N{1} + V{0}/V{1}",Subscript("Ed"), Subscript("Rd,i")),
                            string.Format("= {0} + {1}",cbeta_s_n, cbeta_s_v),
                            string.Format("= {0}",cbeta_s ==  "∞" ? cbeta_s : (results.VCTSOF.NBeta + results.VCTSOF.VBeta).ToString("0.000",format))
                        };
                    }
                    else
                    {
                        // The power form prints the stored Beta, or ∞, as the total.
                        combinedRow =
                        new List<string>
                        {
                            string.Format("{0}{2}{1} + {0}{3}{1}", SymbolCodes.beta, Superscript("1.5"),Subscript("N"),Subscript("V")),
                            string.Format("= (N{0}/N{1}){2} + (V{0}/V{1}){2}",Subscript("Ed"), Subscript("Rd,i"),Superscript("1.5")),
                            string.Format("= {0}{2} + {1}{2}",cbeta_s_n, cbeta_s_v,Superscript("1.5")),
                            string.Format("= {0}",cbeta_s)
                        };
                    }

                    // An Alpha within 0.01 of 2/3 outside fire overrides the choice and shows the
                    // 2/3 exponent.
                    if (Math.Abs(results.VCTSOF.Alpha - 2.0/3.0) < 0.01 && !isFireCase)
                    {
                        combinedRow =
                        new List<string>
                        {
                            string.Format("{0}{2}{1} + {0}{3}{1}", SymbolCodes.beta, Superscript("2/3"),Subscript("N"),Subscript("V")),
                            string.Format("= (N{0}/N{1}){2} + (V{0}/V{1}){2}",Subscript("Ed"), Subscript("Rd,i"),Superscript("2/3")),
                            string.Format("= {0}{2} + {1}{2}",cbeta_s_n, cbeta_s_v,Superscript("2/3")),
                            string.Format("= {0}",cbeta_s)
                        };
                    }

                    // Exactly one combined row is added, whichever form won.
                    table.Add(combinedRow);

                    WriteTableBlock(4, "", null, table, "", "", "", "", false, columnWidths, null, "Center", "Left", "Left", null, null);
                    table.Clear();
                }
                else
                {
                    WriteFLine("n/a");
                }
            }
            #endregion

            #endregion
            #endregion
        }
    }
}
