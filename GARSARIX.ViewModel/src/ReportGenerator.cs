/*
 * Builds the detailed design report for one anchor position as one flow-document markup string.
 * DetailReport reads its inputs from pos2report and its Results and appends every section to the
 * shared sb buffer, either directly or through the Write and Subscript helpers it calls.
 * InitFlowDocument is called before the report content is written, and ExitFlowDocument is called
 * just before sb is read into the result. The sections come in a fixed order: title and product,
 * input tables, optional supplementary reinforcement, the anchor layout figure, anchor forces,
 * proof details in full mode, the tension, shear and interaction overview tables, the overall
 * verdict and the closing hints.
 */
using GARSARIX.ViewModel.Resources;

using SellaVia.Measurement;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Markup;

using C_Log = SellaVia.Log;
using GARSARIX;
using GARSARIX.Contracts;
using System.Windows.Documents;
using System.Windows;
using SellaVia.Globalization;
using System.Windows.Media;
using SellaVia.WPF;



namespace GARSARIX.ViewModel
{
    public partial class ReportGenerator : ResultViewModelBase
    {
        /// <summary>
        /// Returns the report markup. It returns an empty string when pos2report or its Results is
        /// null, or when the anchor type has no case in the product switch. The output also depends
        /// on the class fields bFull and IsPlusVersionEnabled. bFull adds the proof details and the
        /// "D. " heading prefix. IsPlusVersionEnabled turns on the extra geometry check in the
        /// verdict.
        /// </summary>
        public string DetailReport()
        {
            // These two guards return before InitFlowDocument is called, so sb is not touched when
            // there is nothing to report.
            if (pos2report == null)
                return string.Empty;

            var results = pos2report.Results;
            if (results == null) return string.Empty;

            // Any design code other than CENTS counts as the new norm here. The flag picks the
            // title resource now and later chooses the branch for the proof details.
            var IsNewNormSelected = pos2report.Common.DesignCode != EDesignCode.CENTS;
            // Numbers formatted with ci always print a point as the decimal separator, for example
            // 12.5 and never 12,5, whatever the UI culture is.
            var ci = System.Globalization.CultureInfo.InvariantCulture;

            // Flow Document einschalten
            InitFlowDocument("Arial", "12", "650");

            // Titel des Berichts
            WriteFLine();
            var RSCalcTitle = IsNewNormSelected
                ? GeneralResource.RSCalcTitleEC2
                : GeneralResource.RSCalcTitle;
            // Writes the title in black bold at size 16. For any code except CENTS it uses the EC2
            // title.
            WriteFLine(RSCalcTitle, "Black", true, "", "16", false);

            // productname is also the image file name used at the layout table, so every value
            // built here must match an image resource name exactly, spaces included. DalnonoHAB_H
            // replaces the whole name instead of appending to "GARSARIX ".
            var productname = "GARSARIX ";
            // anchorname holds the cast-in anchor resource text by default. Only the HAB_H case
            // replaces it.
            var anchorname = GeneralResource.RSCastInAnchor;
            // Joins the thread and the embedded length in millimetres. The "#" format rounds to a
            // whole number, so thread T with a length of 125.4 mm gives "T-125". A length of zero
            // prints nothing after the dash.
            var dimension = pos2report.GarsarixAnchor.Thread + "-" +
                pos2report.GarsarixAnchor.Length[Linear.mm].ToString("#");
            // The approval suffix is appended for most types. Hilti1988A45 and DalnonoHAB_H get
            // none, so their heading shows only the product parameter text.
            var ETAtxt = GeneralResource.ProductParam;
            // Each listed anchor type appends its label to productname, and most also append a
            // bracketed approval suffix to ETAtxt. None and any unlisted type return an empty
            // string at once. By then InitFlowDocument and the title lines have already written to
            // sb.
            switch (pos2report.GarsarixAnchor.AnchorType)
            {
                case EAnchorType.TFIXX_GV:
                    productname += "T-FIXX GV";
                    ETAtxt += " (ETA 13/0222)";
                    break;
                case EAnchorType.TFIXX_A4:
                    productname += "T-FIXX A4";
                    ETAtxt += " (ETA 13/0222)";
                    break;
                case EAnchorType.BOLT_1988_GV:
                    productname += "1988 GV";
                    ETAtxt += " (ETA 13/0401)";
                    break;
                case EAnchorType.BOLT_1988_FV:
                    productname += "1988 FV";
                    ETAtxt += " (ETA 13/0401)";
                    break;
                // BOLT_1988_A4_50 gets a product label but leaves ETAtxt without a bracketed
                // suffix.
                case EAnchorType.BOLT_1988_A4_50:
                    productname += "1988 A4-50";
                    break;
                case EAnchorType.BOLT_1988_A4_80:
                    productname += "1988 A4-80";
                    ETAtxt += " (ETA 13/0401)";
                    break;
                case EAnchorType.BOLT_1988_A4_80_BOLT_A4:
                    productname += "1988 A4-80 Bolt A4";
                    ETAtxt += " (ETA 13/0401)";
                    break;
                case EAnchorType.BOLT_1985_GV:
                    productname += "1985 GV";
                    ETAtxt += " (ETA 13/0401)";
                    break;
                case EAnchorType.PLATE_1980_GV:
                    productname += "1980 GV";
                    ETAtxt += " (ETA 13/0401)";
                    break;
                case EAnchorType.PLATE_1980_FV:
                    productname += "1980 FV";
                    ETAtxt += " (ETA 13/0401)";
                    break;
                case EAnchorType.PLATE_1980_A4_80:
                    productname += "1980 A4-80";
                    ETAtxt += " (ETA 13/0401)";
                    break;
                // Besides replacing productname, this case changes the anchor name shown on the
                // anchor type line under the heading.
                case EAnchorType.HAB_H:
                    productname = "DALNONO HAB H";
                    anchorname = "DALNONO Ankerbolzen";
                    break;
                case EAnchorType.TWS_GV:
                    productname += "TWS GV";
                    ETAtxt += " (ETA 13/0222)";
                    break;
                case EAnchorType.None:
                default:
                    return "";
            }
            // The heading is ETAtxt followed by a colon. Below it come an empty line and then the
            // anchor type label, padded with spaces before the anchor name.
            WriteFTextBlock($"{ETAtxt}:", new List<string>() { "", $"{GeneralResource.RSAnchorType}:       {anchorname}" });


            #region Layouttabelle

            // Layout table with two columns, each 300 wide. The first row holds the product image.
            // The second row holds the anchor name in bold at size 14 with a left margin of 60.
            // Each opening element here is closed by one of the later appends, in reverse order.
            sb.Append($@"<Table>");
            sb.Append($@"<Table.Columns>");
            sb.Append($@"<TableColumn Width=""300""/>");
            sb.Append($@"<TableColumn Width=""300""/>");
            sb.Append($@"</Table.Columns>");
            sb.Append($@"<TableRowGroup>");
            sb.Append($@"<TableRow>");
            sb.Append($@"<TableCell>");
            // Pack URI into the Images/Anchor/LargeSymbol folder of the GARSARIX.Windows.Controls
            // assembly. With productname "GARSARIX T-FIXX GV" the file name is "GARSARIX T-FIXX
            // GV.png".
            var bildpath = $"pack://application:,,,/GARSARIX.Windows.Controls;component/Images/Anchor/LargeSymbol/{productname}.png";
            // BlockUIContainer lets a UI element such as the Image sit inside a flow-document
            // table cell.
            sb.Append($@"<BlockUIContainer>");
            sb.Append(
                $@"<Image Source=""{bildpath}"" Width=""{200}"" Height=""{200}"" " +
                $@"HorizontalAlignment=""Left""  VerticalAlignment=""Center"" Margin=""10""/>");
            sb.Append($@"</BlockUIContainer>");
            sb.Append($@"</TableCell>");
            sb.Append($@"</TableRow>");
            sb.Append($@"<TableRow>");
            sb.Append($@"<TableCell>");
            sb.Append($@"<Paragraph TextAlignment=""Left"">");
            sb.Append(
                $@"<TextBlock Margin=""60,0,0,0"" FontSize=""14"" " +
                $@"FontWeight=""Bold"">{pos2report.GarsarixAnchor.Name}</TextBlock>");
            sb.Append($@"</Paragraph>");
            sb.Append($@"</TableCell>");
            sb.Append($@"</TableRow>");
            sb.Append($@"</TableRowGroup>");
            sb.Append($@"</Table>");
            #endregion

            #region Config table

            // Row list for WriteTableBlock. Each inner list is one row of cells, and in these
            // input tables a row is label, symbol, value.
            var table = new List<List<string>>();
            var rowlist0 = new List<string>()
            {
                string.Format(GeneralResource.RSDimension),
                "",
                dimension
            };
            // rowlist0 is reassigned many times below. The table keeps the list object that was
            // added, so reassigning the variable never removes or changes rows already in the
            // table.
            table.Add(rowlist0);
            // fireIndex is the ",fi" subscript. In the fire case it follows the resistance and
            // safety-factor symbols, giving for example N with subscript Rk,s and then ,fi.
            var fireIndex = Subscript(",fi", "", false);
            bool isFireCase = pos2report.Loads.ActiveLoad.Type == ELoadType.FIRE;
            // Every Subscript and Superscript call in this method passes an empty second argument
            // and false.
            var rowlist1 = new List<string>() { GeneralResource.RSHef, "h" + Subscript("ef", "", false) };
            // Hef is printed with one decimal and labelled in mm without a unit conversion. Cnom
            // and Lever, by contrast, are read through the Linear.mm indexer.
            rowlist1.Add(pos2report.GarsarixAnchor.Hef.ToString("0.0", ci) + " [mm]");
            table.Add(rowlist1);
            var rowlist2 = new List<string> { GeneralResource.RSRksTension };
            rowlist2.Add(isFireCase
                ? "N" + Subscript("Rk,s", "", false) + fireIndex
                : "N" + Subscript("Rk,s", "", false));
            // Characteristic tension value from VSTF, shown with two decimals.
            rowlist2.Add(pos2report.Results.VSTF.NRks.ToString("0.00", ci) + " [kN]");
            table.Add(rowlist2);
            // With a positive Lever, the shear row shows two values separated by a slash:
            // VRks_nolever in kN and MRks0 in Nm. Otherwise it shows VRks alone.
            if (pos2report.Results.VSSF.Lever > 0)
            {
                var rowlist3 = new List<string>
                {
                    GeneralResource.RSRksShear
                };
                rowlist3.Add(isFireCase
                    ? "V" + Subscript("Rk,s", "", false) + fireIndex + " / M°" + Subscript("Rk,s", "", false) + fireIndex
                    : "V" + Subscript("Rk,s", "", false) + " / M°" + Subscript("Rk,s", "", false));
                rowlist3.Add(pos2report.Results.VSSF.VRks_nolever.ToString("0.00", ci) + " [kN] / " + pos2report.Results.VSSF.MRks0.ToString("0.00", ci) + " [Nm]");
                // The new row is added to the table only by the single Add after the if/else.
                rowlist0 = rowlist3;
            }
            else
            {
                var rowlist3 = new List<string>
                {
                    GeneralResource.RSRksShear
                };
                rowlist3.Add(isFireCase
                    ? "V" + Subscript("Rk,s", "", false) + fireIndex
                    : "V" + Subscript("Rk,s", "", false));
                rowlist3.Add(pos2report.Results.VSSF.VRks.ToString("0.00", ci) + " [kN]");
                rowlist0 = rowlist3;
            }
            table.Add(rowlist0);
            // Sub-heading row with empty symbol and value cells. The two rows that follow are
            // indented with a dash.
            rowlist0 = new List<string> { GeneralResource.RSPartialSafetyFactorSteel + ":", "", "" };
            table.Add(rowlist0);
            var rowlist4a = new List<string>
            {
                "- " + GeneralResource.RSPartialSafetyFactorTension
            };
            rowlist4a.Add(isFireCase
                ? $"{SymbolCodes.gamma}{Subscript("Ms," + GeneralResource.RSTensionIndex, "", false)}" + fireIndex
                : $"{SymbolCodes.gamma}{Subscript("Ms," + GeneralResource.RSTensionIndex, "", false)}");
            rowlist4a.Add(pos2report.Results.VSTF.GammaMs.ToString("0.00", ci));
            table.Add(rowlist4a);
            // Uses the same Lever split as the shear row. With a lever, the shear factor shows the
            // no-lever factor first and then GammaMs, for example "1.25 / 1.50".
            if (pos2report.Results.VSSF.Lever > 0)
            {
                var rowlist4b = new List<string>
                {
                    "- " + GeneralResource.RSPartialSafetyFactorShear
                };
                rowlist4b.Add(isFireCase
                    ? $"{SymbolCodes.gamma}{Subscript("Ms," + GeneralResource.RSShearIndex, "", false)}" + fireIndex
                    : $"{SymbolCodes.gamma}{Subscript("Ms," + GeneralResource.RSShearIndex, "", false)}");
                rowlist4b.Add(pos2report.Results.VSSF.GammaMs_nolever.ToString("0.00", ci) + " / " + pos2report.Results.VSSF.GammaMs.ToString("0.00", ci));
                rowlist0 = rowlist4b;
            }
            else
            {
                rowlist0 = new List<string>
                {
                "- " + GeneralResource.RSPartialSafetyFactorShear
                };
                rowlist0.Add(isFireCase
                    ? $"{SymbolCodes.gamma}{Subscript("Ms," + GeneralResource.RSShearIndex, "", false)}" + fireIndex
                    : $"{SymbolCodes.gamma}{Subscript("Ms," + GeneralResource.RSShearIndex, "", false)}");
                rowlist0.Add(pos2report.Results.VSSF.GammaMs.ToString("0.00", ci));
            }
            table.Add(rowlist0);
            // Screw row: the thread, then the quality resource text and the screw strength class.
            rowlist0 = new List<string> { GeneralResource.RSScrew, "", pos2report.GarsarixAnchor.Thread + ", " + GeneralResource.RSQuality +
                " "+  pos2report.ScrewStrengthClass };

            table.Add(rowlist0);
            var width = new List<int> { 250, 100 };
            // Writes the configuration as a three-column table. It passes null where the forces
            // table below passes its header row, so this table has no header row. The list is then
            // cleared and reused for the concrete table.
            WriteTableBlock(3, "", null, table, "", "", "", "", false, width, null, "Center");
            table.Clear();

            // Beton
            WriteFTextBlock($"{GeneralResource.RSConcreteProp} / {MenuResource.GrpNameReinforcement}", new List<string>());

            // Concrete class is shown exactly as stored on the basement.
            rowlist0 = new List<string> { GeneralResource.RSConcreteClass, "", pos2report.Basement.Concrete };
            table.Add(rowlist0);
            var rowlist5 = new List<string> { MenuResource.ConcreteCover, "c" + Subscript("nom", "", false) };
            rowlist5.Add(pos2report.Basement.Cnom[Linear.mm].ToString("0.0", ci) + " [mm]");
            table.Add(rowlist5);
            var rowlist6 = new List<string> { MenuResource.CrackedConcrete, "" };
            rowlist6.Add(pos2report.Basement.IsCracked ? GeneralResource.RSYes : GeneralResource.RSNo);
            table.Add(rowlist6);
            // The concrete factor row is fixed text chosen by load type, not read from results.
            // Fire loads show 1.00, extraordinary loads 1.20, and every other type 1.50. Only the
            // non-fire labels list Msp among the symbols they set equal.
            if (pos2report.Loads.ActiveLoad.Type == ELoadType.FIRE)
            {
                var rowlist7 = new List<string>
                {
                    GeneralResource.RSPartialSafetyFactorConcrete+ "<LineBreak/>" +
                    $"{SymbolCodes.gamma}{Subscript("Mc", "", false)}"+fireIndex+"= "+
                    $"{SymbolCodes.gamma}{Subscript("Mp","",false)}" + fireIndex+"= "+
                     $"{SymbolCodes.gamma}{Subscript("c", "", false)}" + fireIndex
                };
                rowlist7.Add($"{SymbolCodes.gamma}{Subscript("c", "", false)}" + fireIndex);
                rowlist7.Add("1.00");
                rowlist0 = rowlist7;
            }
            else if (pos2report.Loads.ActiveLoad.Type == ELoadType.EXTRAORDINARY)
            {
                var rowlist7 = new List<string>
                {
                    GeneralResource.RSPartialSafetyFactorConcrete+ "<LineBreak/>" +
                    $"{SymbolCodes.gamma}{Subscript("Mc", "", false)}= "+
                    $"{SymbolCodes.gamma}{Subscript("Mp","",false)}= " +
                    $"{SymbolCodes.gamma}{Subscript("Msp","",false)}= " +
                    $"{SymbolCodes.gamma}{Subscript("c", "", false)}"
                };
                rowlist7.Add($"{SymbolCodes.gamma}{Subscript("c", "", false)}");
                rowlist7.Add("1.20");
                rowlist0 = rowlist7;
            }
            else
            {
                var rowlist7 = new List<string>
                {
                    GeneralResource.RSPartialSafetyFactorConcrete+ "<LineBreak/>" +
                    $"{SymbolCodes.gamma}{Subscript("Mc", "", false)}= "+
                    $"{SymbolCodes.gamma}{Subscript("Mp","",false)}= " +
                    $"{SymbolCodes.gamma}{Subscript("Msp", "", false)}= " +
                    $"{SymbolCodes.gamma}{Subscript("c", "", false)}"
                };
                rowlist7.Add($"{SymbolCodes.gamma}{Subscript("c", "", false)}");
                rowlist7.Add("1.50");
                rowlist0 = rowlist7;
            }
            table.Add(rowlist0);
            var rowlist8 = new List<string>
            {
                $"{MenuResource.DenseReinforcement}", "",
            };
            // Reinforcement is an integer flag. Only the value 1 prints yes.
            rowlist8.Add(pos2report.Basement.Reinforcement == 1 ? GeneralResource.RSYes : GeneralResource.RSNo);
            table.Add(rowlist8);
            var rowlist9 = new List<string>
            {
                MenuResource.SpiltReinforcement,
                ""
            };
            rowlist9.Add(pos2report.Basement.IsSplittingReinforced ? GeneralResource.RSYes : GeneralResource.RSNo);
            rowlist0 = rowlist9;
            // The splitting-reinforcement row is built every time but added only when RSNedBoltMax
            // is positive.
            if (pos2report.Results.RSNedBoltMax > 0)
                table.Add(rowlist0);
            // For EdgeReinforcement, 1 means straight bars and 2 means straight bars with
            // stirrups. Any other value falls back to the no-edge-reinforcement text.
            var strEdgeReinforcement = MenuResource.NoEdgeReinforcement;
            if (pos2report.Basement.EdgeReinforcement == 1)
                strEdgeReinforcement = MenuResource.StraightEdgeReinforcement;
            else if (pos2report.Basement.EdgeReinforcement == 2)
                strEdgeReinforcement = MenuResource.StraightEdgeReinforcementAndStirrups;
            rowlist0 = new List<string> { GeneralResource.RSEdgeReinforcement, "", strEdgeReinforcement };
            table.Add(rowlist0);

            // These widths are reused unchanged by the load table and both supplementary
            // reinforcement tables further down.
            width = new List<int> { 250, 100 };
            WriteTableBlock(3, "", null, table, "", "", "", "", false, width, null, "Center");

            table.Clear();

            // The heading reads RSLoad, then in brackets the Loadcase text and the active load
            // case number after a "#".
            var loadheader = GeneralResource.RSLoad
                + " (" + GeneralResource.Loadcase
                + " #" + pos2report.Loads.ActiveLoadCase + ")";

            WriteFTextBlock(loadheader, new List<string>());

            // Picks the load type text: fire is checked first, then extraordinary, and anything
            // else is shown as static.
            var loadtypestr = MenuResource.StaticLoad;
            if (isFireCase)
                loadtypestr = MenuResource.FireLoad;
            else if (pos2report.Loads.ActiveLoad.Type == ELoadType.EXTRAORDINARY)
                loadtypestr = MenuResource.ExtraordinaryLoad;

            rowlist0 = new List<string> { MenuResource.LoadType, "", loadtypestr };
            table.Add(rowlist0);
            var rowlist10 = new List<string> { GeneralResource.RSTensionLoad, "N" + Subscript("Ed,z", "", false) };
            // Forces are read through the kN indexer and moments through the kNm indexer, each
            // with two decimals.
            rowlist10.Add(pos2report.Loads.ActiveLoad.Nd[Pointload.kN].ToString("0.00", ci) + " [kN]");
            table.Add(rowlist10);
            var rowlist11 = new List<string> { string.Format(GeneralResource.RSShearLoad, "x"), "V" + Subscript("Ed,x", "", false) };
            rowlist11.Add(pos2report.Loads.ActiveLoad.Vx[Pointload.kN].ToString("0.00", ci) + " [kN]");
            table.Add(rowlist11);
            var rowlist12 = new List<string> { string.Format(GeneralResource.RSShearLoad, " y"), "V" + Subscript("Ed,y", "", false) };
            rowlist12.Add(pos2report.Loads.ActiveLoad.Vy[Pointload.kN].ToString("0.00", ci) + " [kN]");
            table.Add(rowlist12);
            var rowlist13 = new List<string> { string.Format(GeneralResource.RSMomentLoad, "x"), "M" + Subscript("Ed,x", "", false) };
            rowlist13.Add(pos2report.Loads.ActiveLoad.Mx[PointMoment.kNm].ToString("0.00", ci) + " [kNm]");
            table.Add(rowlist13);
            var rowlist14 = new List<string> { string.Format(GeneralResource.RSMomentLoad, "y"), "M" + Subscript("Ed,y", "", false) };
            rowlist14.Add(pos2report.Loads.ActiveLoad.My[PointMoment.kNm].ToString("0.00", ci) + " [kNm]");
            table.Add(rowlist14);
            var rowlist15 = new List<string> { string.Format(GeneralResource.RSTorsionLoad, "z"), "M" + Subscript("Ed,T", "", false) };
            rowlist15.Add(pos2report.Loads.ActiveLoad.Mz[PointMoment.kNm].ToString("0.00", ci) + " [kNm]");
            table.Add(rowlist15);

            // The alpha_M text shows 1.0 when the geometry rotates freely and 2.0 otherwise. It
            // only reaches the report when there is a stand-off.
            var rotationText = pos2report.Geometry.IsFreeRotate
                ? $"{GeneralResource.RSFreeRoatate} ({SymbolCodes.aplha}{Subscript("M", "", false)} = 1.0)"
                : $"{GeneralResource.RSNotFreeRoatate} ({SymbolCodes.aplha}{Subscript("M", "", false)} = 2.0)";
            rowlist0 = new List<string> { GeneralResource.RSStandoff, "" };

            // Without a stand-off the cell just says no. With one, it adds the lever in mm and the
            // rotation text, for example yes, lever l_a = 25.0 mm, then the rotation text with
            // alpha_M = 1.0.
            rowlist0.Add(!pos2report.Geometry.IsStandOff ? GeneralResource.RSNo : $"{GeneralResource.RSYes}, {GeneralResource.RSLever} l{Subscript("a", "", false)} = {pos2report.Geometry.Lever[Linear.mm].ToString("0.0", ci)} mm, {rotationText}");

            table.Add(rowlist0);

            // For fire loads only, adds the fire duration and whether one side or more than one
            // side is exposed.
            if (isFireCase)
            {
                var rowlist16 = new List<string> { MenuResource.GrpNameFire, "" };
                rowlist16.Add(pos2report.Loads.ActiveLoad.Fireload.Duration.ToString() +
                    ", " + (pos2report.Loads.ActiveLoad.Fireload.Multiside ? MenuResource.MoreThanOneSide : MenuResource.OneSide));
                table.Add(rowlist16);
            }



            WriteTableBlock(3, "", null, table, "", "", "", "", false, width, null, "Center");

            table.Clear();

            #endregion

            #region 11 Zusatzbewehrung

            // An empty section with BreakPageBefore starts a new page before the reinforcement
            // tables whenever either kind of supplementary reinforcement is set.
            if (pos2report.Basement.IsSupplementaryReinforced ||
                pos2report.Basement.IsSupplementaryReinforcedShear)
            {
                // Supplementary reinforcement
                sb.Append("<Section BreakPageBefore=\"true\">");
                sb.Append("</Section>");
            }

            // Tension reinforcement table: bar diameter, bond, hook, bar count and yield strength.
            if (pos2report.Basement.IsSupplementaryReinforced)
            {
                WriteFTextBlock(GeneralResource.RSSupReT, new List<string>());

                var rowlist18 = new List<string> { GeneralResource.RSSupReTDs, "Ø" };
                rowlist18.Add(pos2report.SupReT.ReT_Ds.ToString("0.0", ci) + " [mm]");
                table.Add(rowlist18);
                var rowlist19 = new List<string> { GeneralResource.RSSupReTBond, "" };
                // A bond code of 0 selects RSSupReBondG, and any other value selects RSSupReBondM.
                // A shape of 0 prints yes for the hooked row.
                rowlist19.Add(pos2report.SupReT.ReT_Bond == 0 ? GeneralResource.RSSupReBondG : GeneralResource.RSSupReBondM);
                table.Add(rowlist19);

                var rowlist20 = new List<string> { GeneralResource.RSSupReTHooked, "" };
                rowlist20.Add(pos2report.SupReT.ReT_Shape == 0 ? GeneralResource.RSYes : GeneralResource.RSNo);
                table.Add(rowlist20);
                // The bar count is printed with the current culture's plain integer format.
                rowlist0 = new List<string> { GeneralResource.RSSupReTCount, "n", pos2report.SupReT.ReT_Count.ToString() };
                table.Add(rowlist0);
                var rowlist21 = new List<string> { GeneralResource.RSSupReTFyk, "f" + Subscript("yk", "", false) };
                rowlist21.Add(pos2report.SupReT.ReT_Fyk.ToString("0.0", ci) + " [N/mm²]");
                table.Add(rowlist21);
                WriteTableBlock(3, "", null, table, "", "", "", "", false, width, null, "Center");


                table.Clear();
            }
            // Shear reinforcement table. Its heading names the edge direction taken from
            // VRSSF.Edge, which therefore must not be null when this flag is set.
            if (pos2report.Basement.IsSupplementaryReinforcedShear)
            {
                var direction = "";
                // Only the four single EDistance values produce a direction. The 0b0011 case and
                // any other value leave it empty, so the heading then ends with an empty
                // direction.
                switch (results.VRSSF.Edge)
                {
                    case (int)EDistance.X_Pos:
                        direction = "+x";
                        break;
                    case (int)EDistance.X_Neg:
                        direction = "-x";
                        break;
                    case (int)EDistance.Y_Pos:
                        direction = "+y";
                        break;
                    case (int)EDistance.Y_Neg:
                        direction = "-y";
                        break;
                    case 0b0011:
                        break;
                }

                WriteFTextBlock(
                    $"{GeneralResource.RSSupReS} ({GeneralResource.RSDirection} {direction}):", new List<string>());

                // The rows mirror the tension table but read from SupReS.
                var rowlist18 = new List<string> { GeneralResource.RSSupReSDs, "Ø" };
                rowlist18.Add(pos2report.SupReS.ReS_Ds.ToString("0.0", ci) + " [mm]");
                table.Add(rowlist18);
                var rowlist19 = new List<string> { GeneralResource.RSSupReSBond, "" };
                rowlist19.Add(pos2report.SupReS.ReS_Bond == 0 ? GeneralResource.RSSupReBondG : GeneralResource.RSSupReBondM);
                table.Add(rowlist19);

                var rowlist20 = new List<string> { GeneralResource.RSSupReSHooked, "" };
                rowlist20.Add(pos2report.SupReS.ReS_Shape == 0 ? GeneralResource.RSYes : GeneralResource.RSNo);
                table.Add(rowlist20);
                rowlist0 = new List<string> { GeneralResource.RSSupReSCount, "n", pos2report.SupReS.ReS_Count.ToString() };
                table.Add(rowlist0);
                var rowlist21 = new List<string> { GeneralResource.RSSupReSFyk, "f" + Subscript("yk", "", false) };
                rowlist21.Add(pos2report.SupReS.ReS_Fyk.ToString("0.0", ci) + " [N/mm²]");
                table.Add(rowlist21);
                // Uses the three-column layout and the width list from the concrete table.
                WriteTableBlock(3, "", null, table, "", "", "", "", false, width, null, "Center");


                table.Clear();
            }
            #endregion

            #region 13 Verankerungsdetails
            // Opens a page-breaking section that holds the system assumptions and the anchor
            // layout figure. The section is closed right after the figure.
            sb.Append("<Section BreakPageBefore=\"true\">");
            // The assumption hints are separated by empty lines. The last hint is a format string
            // filled with the c and s subscripts.
            WriteFTextBlock(GeneralResource.RSAnchorConfig, new List<string>
            {
                "",
                $"{GeneralResource.RSSystemAssumptions}:",
                "",
                // 13a: Anordnung der Anker
                $"{GeneralResource.RSAnchorHint1}",
                "",
                $"{GeneralResource.RSAnchorHint1a}",
                "",
                // 13b: Einfluss des Abstandes zum Betonrand
                $"{GeneralResource.RSAnchorHint2}",
                "",
                // 13c: Verankerungslänge
                $"{GeneralResource.RSAnchorHint3}",
                "",
                // 13d: Beurteilung der örtlichen Stahlspannung
                $"{GeneralResource.RSAnchorHint4}",
                "",
                // 13e: Aufspaltung des Betons
                string.Format(GeneralResource.RSAnchorHint5, Subscript("c", "", false), Subscript("s", "", false)),
            });

            // A Figure anchored at the content's left edge, 450 high and as wide as the content,
            // wrapped in a paragraph.
            sb.Append("<Paragraph>");
            sb.Append(@"<Figure HorizontalAnchor=""ContentLeft"" Height=""450"" Width=""1Content"">");

            sb.Append(@"<Paragraph>");
            // With no image path, the XCanvas markup string is appended as it is. Otherwise the
            // image at ImagePath is inlined at 700 by 450.
            if (string.IsNullOrEmpty(pos2report.Geometry.ImagePath))
                sb.Append(pos2report.Geometry.XCanvas);
            else
                WriteInlineImage(pos2report.Geometry.ImagePath, 700, 450);
            sb.Append(@"</Paragraph>");
            sb.Append(@"</Figure>");
            sb.Append("</Paragraph>");
            sb.Append("</Section>");
            #endregion
            // Background and foreground colours: the grid colours for the anchor forces table, and
            // black for the proof tables.
            string gridbcolor = "SkyBlue";
            string gridfcolor = "lightgray";
            string tablebcolor = "Black";
            string tablefcolor = "Black";

            #region 14a Angreifende Schnittgrößen

            // Section heading for the per-anchor forces. The text comes from RSAnchorForces with a
            // colon added.
            WriteFTextBlock(GeneralResource.RSAnchorForces + ":", new List<string>());
            // Five columns: anchor number, then per anchor the tension, the shear and the x and y
            // shear parts, all in kN.
            var forcesheaderrow = new List<string>() {
                    GeneralResource.RSAnchor,
                    "N" + Subscript("Ed,i", "", false) + "[kN]",
                    "V" + Subscript("Ed,i", "", false) + "[kN]",
                    "V" + Subscript("Ed,i,x", "", false) + "[kN]",
                    "V" + Subscript("Ed,i,y", "", false) + "[kN]"};

            var resulttable = new List<List<string>>();

            // Writes one row per entry of RSNedList, numbered from 1. RSVedList, RSVedxList and
            // RSVedyList must hold at least as many entries. All values use three decimals.
            for (int i = 0; i < results.RSNedList.Count; i++)
            {
                var rowlist17 = new List<string> { (i + 1).ToString() };
                rowlist17.Add(results.RSNedList[i].ToString("F3", ci));
                rowlist17.Add(results.RSVedList[i].ToString("F3", ci));
                rowlist17.Add(results.RSVedxList[i].ToString("F3", ci));
                rowlist17.Add(results.RSVedyList[i].ToString("F3", ci));
                resulttable.Add(rowlist17);
            }
            width = new List<int>() { 100, 100, 100, 100, 100 };
            // This is the one table written with grid colours, and it has five equal widths of
            // 100.
            WriteTableBlock(5, "", forcesheaderrow, resulttable, gridbcolor, gridfcolor, tablebcolor, tablefcolor, true, width, null, "Center", "Center", "Center");

            // Betonpressung und resultierende Kräfte
            var epsilonc = SymbolCodes.epsilon + Subscript("c", "", false);
            var sigmac = SymbolCodes.sigma + Subscript("c", "", false);
            double sumVedx = 0;
            double sumVedy = 0;
            // Sums the per-anchor shear parts over AnchorPts.Count, so the x and y lists need one
            // entry per anchor point.
            for (int i = 0; i < pos2report.Geometry.AnchorPts.Count; i++)
            {
                sumVedx += results.RSVedxList[i];
                sumVedy += results.RSVedyList[i];
            }
            // Resultant of the summed shear parts: an x sum of 3.0 and a y sum of 4.0 give sqrt(9
            // + 16) = 5.00 kN.
            var resultingVed = Math.Sqrt(Math.Pow(sumVedx, 2) + Math.Pow(sumVedy, 2));

            // Two-cell summary rows: the maximum concrete strain in per mille and the maximum
            // stress in N/mm², then the compression, tension and shear resultants with their
            // points.
            table.Add(new List<string>
            {
                $"Max. {GeneralResource.RSConcreteStrain}:",
                $"{epsilonc} = {results.RSEpsilonB.ToString("0.000", ci)} [‰]"
            });
            table.Add(new List<string>
            {
                $"Max. {GeneralResource.RSConcreteStess}:",
                $"{sigmac} = {results.RSSigmaB.ToString("0.000", ci)} [N/mm²]"
            });
            table.Add(new List<string>
            {
                $"{GeneralResource.RSResultingCompression} (x={results.RSRCFPt.X.ToString("0.0", ci)}, y={results.RSRCFPt.Y.ToString("0.0", ci)}):",
                $"C{Subscript("Ed", "", false)} = {results.RSNedCon.ToString("0.00", ci)} [kN]"
            });
            table.Add(new List<string>
            {
                $"{GeneralResource.RSResultingTension} (x={results.RSRTFPt.X.ToString("0.0", ci)}, y={results.RSRTFPt.Y.ToString("0.0", ci)}):",
                $"N{Subscript("Ed", "", false)} = {results.RSNedGroup.ToString("0.00", ci)} [kN]"
            });
            // The point of the shear resultant comes from VCPF.Evc1 and Evc2, while its value is
            // the resultant computed above.
            table.Add(new List<string>
            {
                $"{GeneralResource.RSResultingShear} (x={results.VCPF.Evc1.ToString("0.0", ci)}, y={results.VCPF.Evc2.ToString("0.0", ci)}):",
                $"V{Subscript("Ed", "", false)} = {resultingVed.ToString("0.00", ci)} [kN]"
            });
            width = new List<int>() { 250, 120 };
            WriteTableBlock(4, "", null, table, "", "", "", "", false, width, null, "Center", "Left", "Left", null, null, true);
            table.Clear();

            // Empty page-breaking section so the proof part starts on a new page.
            sb.Append("<Section BreakPageBefore=\"true\">");
            sb.Append("</Section>");

            #endregion

            #region 14c 
            // Proof details are written only in full mode. CENTS uses the CENTS routine and
            // EN_1992_4 the EC2 routine. Any other new-norm code writes no details here.
            if (bFull)
            {
                // Detailnachweise
                if (!IsNewNormSelected)
                {
                    AddProofDetailsToReport_CENTS(results);
                }
                else if (pos2report.Common.DesignCode == EDesignCode.EN_1992_4)
                {
                    AddProofDetailsToReport_EC2(results);
                }
            }
            #endregion
            #region 14. Nachweisformate 
            // Übersicht

            string prefix = "";
            // In full mode the overview heading gets a "D. " prefix, and it is written at size 14.
            if (bFull)
                prefix += "D. ";
            prefix += GeneralResource.RSProofOverviewTitle;

            WriteFLine($"{prefix}", "Black", true, "", "14", false);

            // tensionheaderstrings is a template row shared by all the proof tables. Cell 0 is
            // overwritten with each failure mode's label, and the three n/a cells stand in when a
            // mode is not relevant. Rows added through new List are copies, so a later change to
            // cell 0 does not alter them.
            var tensionheaderstrings = new List<string> { "", "n/a", "n/a", "n/a" };
            var tensionheaderrow = new List<string> {
                GeneralResource.RSTensionFailureMode,
                "N" + Subscript("Ed", "", false) + " [kN]",
                "N" + Subscript("Rd", "", false) + " [kN]",
                GeneralResource.RSUtilisation
            };
            var tensionpartlist = new List<List<string>>();

            #region Tension endocal 
            // Each mode present in results adds one row. A mode that is not relevant gets n/a
            // cells. Otherwise the row shows the action, the design resistance and the
            // utilisation. Resistance is the characteristic value over its factor, for example
            // 20.0 / 1.5 = 13.333. Utilisation uses "P", so 0.853 prints as 85.30 %, and values
            // above 1 are wrapped in a red Span.
            if (results.VSTF != null)
            {
                tensionheaderstrings[0] = GeneralResource.RSSteelFailure;
                if (!results.VSTF.Relevant)
                {
                    tensionpartlist.Add(new List<string>(tensionheaderstrings));
                }
                else
                    tensionpartlist.Add(new List<string>() {
                    tensionheaderstrings[0],
                    results.VSTF.Neds.ToString("F3", ci),
                    (results.VSTF.NRks / results.VSTF.GammaMs).ToString("F3", ci),
                    (results.VSTF.Beta>1?
                    @"<Span Foreground=""Red"">"+results.VSTF.Beta.ToString("P", ci)+"</Span>"
                    :results.VSTF.Beta.ToString("P", ci)) });
            }
            // The cone row uses Nedc and NRkc over GammaMc, and the same red marking above 1.
            if (results.VCCF != null)
            {
                tensionheaderstrings[0] = GeneralResource.RSConcreteConeFailure;
                if (!results.VCCF.Relevant)
                {
                    tensionpartlist.Add(new List<string>(tensionheaderstrings));
                }
                else
                    tensionpartlist.Add(new List<string>() {
                    tensionheaderstrings[0],
                    results.VCCF.Nedc.ToString("F3", ci),
                    (results.VCCF.NRkc / results.VCCF.GammaMc).ToString("F3", ci),
                    (results.VCCF.Beta>1?
                    @"<Span Foreground=""Red"">"+results.VCCF.Beta.ToString("P", ci)+"</Span>"
                    :results.VCCF.Beta.ToString("P", ci)) });
            }
            // For EN_1992_4 the pull-out row is appended. For other codes it is inserted before
            // the last row written so far, so after steel and cone rows it sits between them.
            if (results.VPOF != null)
            {
                tensionheaderstrings[0] = GeneralResource.RSPullOutFailure;
                if (!results.VPOF.Relevant)
                {
                    if (pos2report.Common.DesignCode == EDesignCode.EN_1992_4)
                        tensionpartlist.Add(new List<string>(tensionheaderstrings));
                    else
                    {
                        var index = tensionpartlist.Count - 1;
                        tensionpartlist.Insert(index, new List<string>(tensionheaderstrings));
                    }
                }
                else
                {
                    // The pull-out resistance includes Psi_c: NRkp 10, Psi_c 1.2 and GammaMp 1.5
                    // give 10 × 1.2 / 1.5 = 8.000.
                    var prlist = new List<string>() {
                        tensionheaderstrings[0],
                        results.VPOF.Nedp.ToString("F3", ci),
                        (results.VPOF.NRkp*results.VPOF.Psi_c / results.VPOF.GammaMp).ToString("F3", ci),
                        (results.VPOF.Beta>1?
                        @"<Span Foreground=""Red"">"+results.VPOF.Beta.ToString("P", ci)+"</Span>"
                        :results.VPOF.Beta.ToString("P", ci))
                    };
                    if (pos2report.Common.DesignCode == EDesignCode.EN_1992_4)
                        tensionpartlist.Add(prlist);
                    else
                    {
                        var index = tensionpartlist.Count - 1;
                        tensionpartlist.Insert(index, prlist);
                    }
                }
            }
            // The splitting row always goes at the end, whatever the design code.
            if (results.VSPF != null)
            {
                tensionheaderstrings[0] = GeneralResource.RSSpilittingFailure;
                if (!results.VSPF.Relevant)
                {
                    tensionpartlist.Add(new List<string>(tensionheaderstrings));
                }
                else
                {
                    var prlist = new List<string>() {
                        tensionheaderstrings[0],
                        results.VSPF.Nedsp.ToString("F3", ci),
                        (results.VSPF.NRksp/results.VSPF.GammaMsp).ToString("F3", ci),
                        (results.VSPF.Beta>1?
                        @"<Span Foreground=""Red"">"+results.VSPF.Beta.ToString("P", ci)+"</Span>"
                        :results.VSPF.Beta.ToString("P", ci)) };
                    tensionpartlist.Add(prlist);
                }
            }
            if (results.VBOF != null)
            {
                tensionheaderstrings[0] = GeneralResource.RSBlowOutFailure;
                if (!results.VBOF.Relevant)
                {
                    tensionpartlist.Add(new List<string>(tensionheaderstrings));
                }
                else
                {
                    // Finds the index of the largest of the four Beta entries, and ties keep the
                    // lower index, so {0.2, 0.5, 0.5, 0.1} gives 1. The action and resistance
                    // shown come from that same index. Beta must hold at least four entries.
                    int iMaxBeta = 0;
                    if (results.VBOF.Beta[1] > results.VBOF.Beta[iMaxBeta])
                        iMaxBeta = 1;
                    if (results.VBOF.Beta[2] > results.VBOF.Beta[iMaxBeta])
                        iMaxBeta = 2;
                    if (results.VBOF.Beta[3] > results.VBOF.Beta[iMaxBeta])
                        iMaxBeta = 3;
                    var prlist = new List<string>() {
                        tensionheaderstrings[0],
                        results.VBOF.Nedcb[iMaxBeta].ToString("F3", ci),
                        (results.VBOF.NRkcb[iMaxBeta]/results.VBOF.GammaMc).ToString("F3", ci),
                        results.VBOF.Beta[iMaxBeta]>1
                        ? @"<Span Foreground=""Red"">"+results.VBOF.Beta[iMaxBeta].ToString("P", ci)+"</Span>"
                        : results.VBOF.Beta[iMaxBeta].ToString("P", ci) };
                    tensionpartlist.Add(prlist);
                }
            }
            // Rows for supplementary tension reinforcement appear only when that reinforcement is
            // set and the load is not a fire load.
            if (results.VRTSF != null && pos2report.Basement.IsSupplementaryReinforced
                && !isFireCase)
            {
                tensionheaderstrings[0] = GeneralResource.RSSupReTSteelFailure;
                if (!results.VRTSF.Relevant)
                {
                    tensionpartlist.Add(new List<string>(tensionheaderstrings));
                }
                else
                {
                    // The utilisation in this row is printed without the red marking used in the
                    // other rows.
                    var prlist = new List<string>() {
                        tensionheaderstrings[0],
                        results.VRTSF.Nedre.ToString("F3", ci),
                        (results.VRTSF.NRkre/results.VRTSF.GammaMsre).ToString("F3", ci),
                        results.VRTSF.Beta.ToString("P", ci) };
                    tensionpartlist.Add(prlist);
                }
            }
            if (results.VRTAF != null && pos2report.Basement.IsSupplementaryReinforced
                && !isFireCase)
            {
                tensionheaderstrings[0] = GeneralResource.RSSupReTAnchorageFailure;
                if (!results.VRTAF.Relevant)
                {
                    tensionpartlist.Add(new List<string>(tensionheaderstrings));
                }
                else
                {
                    // NRda is printed as it is, with no safety factor applied.
                    var prlist = new List<string>() {
                        tensionheaderstrings[0],
                        results.VRTAF.Neda.ToString("F3", ci),
                        (results.VRTAF.NRda).ToString("F3", ci),
                        results.VRTAF.Beta>1
                        ? @"<Span Foreground=""Red"">"+results.VRTAF.Beta.ToString("P", ci)+"</Span>"
                        :results.VRTAF.Beta.ToString("P", ci) };
                    tensionpartlist.Add(prlist);
                }
            }
            #endregion
            // Writes the four-column tension overview with its header row and black colours.
            WriteTableBlock(4, "", tensionheaderrow, tensionpartlist, null, null, tablebcolor, tablefcolor, true);

            var shearheaderrow = new List<string> {
                GeneralResource.RSShearFailureMode,
                "V" + Subscript("Ed", "", false)  + " [kN]",
                "V" + Subscript("Rd", "", false)  + " [kN]",
                GeneralResource.RSUtilisation
            };
            // Shear rows reuse tensionheaderstrings as their template, with the mode label in cell
            // 0.
            var shearpartlist = new List<List<string>>();
            #region Shear engdecal 

            if (results.VSSF != null)
            {
                tensionheaderstrings[0] = GeneralResource.RSSteelFailure;
                // Steel shear uses the smaller of VRks/GammaMs and VRks_nolever/GammaMs_nolever.
                // When the no-lever value is smaller, the action becomes RSVedBoltMax and beta is
                // recomputed against it. For example, 10/1.25 = 8 against 9/1.5 = 6 selects 6, and
                // an RSVedBoltMax of 3 gives 3/6 = 50.00 %.
                double beta = results.VSSF.Beta, select_VRks = results.VSSF.VRks / results.VSSF.GammaMs, VEdx = results.VSSF.Veds;
                if (select_VRks > 1 * results.VSSF.VRks_nolever / results.VSSF.GammaMs_nolever)
                {
                    select_VRks = results.VSSF.VRks_nolever / results.VSSF.GammaMs_nolever;
                    VEdx = results.RSVedBoltMax;
                    beta = results.RSVedBoltMax / (1 * results.VSSF.VRks_nolever / results.VSSF.GammaMs_nolever);
                }


                if (!results.VSSF.Relevant)
                {
                    shearpartlist.Add(new List<string>(tensionheaderstrings));
                }
                else
                {
                    var strbeta = beta > 1 ? @"<Span Foreground=""Red"">" + beta.ToString("P", ci) + "</Span>" : beta.ToString("P", ci);
                    var strvrk_gammams = select_VRks.ToString("F3", ci);
                    var strvedx = VEdx.ToString("F3", ci);
                    // A non-positive VRks prints a red infinity sign as the utilisation and
                    // "0.000" as the resistance, whichever resistance was selected above.
                    if (results.VSSF.VRks <= 0)
                    {
                        strbeta = @"<Span Foreground=""Red"">∞</Span>";
                        strvrk_gammams = "0.000";
                    }
                    var prlist = new List<string>() {
                    tensionheaderstrings[0],
                    strvedx,
                    strvrk_gammams,
                    strbeta };
                    shearpartlist.Add(prlist);
                }
            }
            if (results.VCPF != null)
            {
                // The pry-out row follows the standard pattern: Vedcp against VRkcp over GammaMcp.
                tensionheaderstrings[0] = GeneralResource.RSConcretePryOutFailure;
                if (!results.VCPF.Relevant)
                {
                    shearpartlist.Add(new List<string>(tensionheaderstrings));
                }
                else
                {
                    var prlist = new List<string>() {
                    tensionheaderstrings[0],
                    results.VCPF.Vedcp.ToString("F3", ci),
                    (results.VCPF.VRkcp /results.VCPF.GammaMcp).ToString("F3", ci),
                    (results.VCPF.Beta>1
                        ? @"<Span Foreground=""Red"">" +results.VCPF.Beta.ToString("P", ci)+"</Span>"
                            :results.VCPF.Beta.ToString("P", ci))        };
                    shearpartlist.Add(prlist);
                }
            }
            // VCEF.Beta, Ved and VRkc hold four directions, and the code reads them in the order
            // +x, -y, -x, +y.
            if (results.VCEF != null)
            {
                tensionheaderstrings[0] = GeneralResource.RSConcreteEdgeFailure;
                if (!results.VCEF.Relevant)
                {
                    // When edge failure is not relevant, the n/a row is placed by the pull-out
                    // rule: appended for EN_1992_4, otherwise inserted before the last shear row
                    // so far.
                    if (pos2report.Common.DesignCode == EDesignCode.EN_1992_4)
                        shearpartlist.Add(tensionheaderstrings);
                    else
                    {
                        var index = shearpartlist.Count - 1;
                        shearpartlist.Insert(index, tensionheaderstrings);
                    }
                }
                else
                {
                    int iMaxBeta = 0;
                    var direction = "";
                    double maxBeta = 0;

                    // Keeps the largest positive Beta and skips the direction whose EDistance
                    // value equals VRSSF.Edge, so VRSSF must not be null here. Because the search
                    // starts from 0 with a strict comparison, zero or negative betas never win and
                    // ties keep the earlier index.
                    if (results.VCEF.Beta[0] > maxBeta && !(results.VRSSF.Edge == (ushort)EDistance.X_Pos))
                    {
                        iMaxBeta = 0;
                        maxBeta = results.VCEF.Beta[0];
                        direction = "+x";
                    }

                    if (results.VCEF.Beta[1] > maxBeta && !(results.VRSSF.Edge == (ushort)EDistance.Y_Neg))
                    {
                        iMaxBeta = 1;
                        maxBeta = results.VCEF.Beta[1];
                        direction = "-y";
                    }

                    if (results.VCEF.Beta[2] > maxBeta && !(results.VRSSF.Edge == (ushort)EDistance.X_Neg))
                    {
                        iMaxBeta = 2;
                        maxBeta = results.VCEF.Beta[2];
                        direction = "-x";
                    }

                    if (results.VCEF.Beta[3] > maxBeta && !(results.VRSSF.Edge == (ushort)EDistance.Y_Pos))
                    {
                        iMaxBeta = 3;
                        maxBeta = results.VCEF.Beta[3];
                        direction = "+y";
                    }

                    // An empty direction means no direction qualified, and the n/a row in the else
                    // branch is written instead.
                    if (direction!="" && results.VCEF.Relevant)
                    {
                        // Writes the decisive index back into the results object, so building the
                        // report changes VCEF.DecisiveCase.
                        results.VCEF.DecisiveCase = iMaxBeta;
                        var prlist1 = new List<string>() {
                        $"{tensionheaderstrings[0]} ({GeneralResource.RSDirection} {direction})",
                        results.VCEF.Ved[iMaxBeta].ToString("F3", ci),
                        (results.VCEF.VRkc[iMaxBeta]/results.VCEF.GammaMce).ToString("F3", ci),
                        (results.VCEF.Beta[iMaxBeta]>1?
                        @"<Span Foreground=""Red"">" +results.VCEF.Beta[iMaxBeta].ToString("P", ci)+"</Span>"
                        :results.VCEF.Beta[iMaxBeta].ToString("P", ci))            };
                        // Same placement as pull-out: appended for EN_1992_4, otherwise inserted
                        // before the last shear row so far.
                        if (pos2report.Common.DesignCode == EDesignCode.EN_1992_4)
                            shearpartlist.Add(prlist1);
                        else
                        {
                            var index = shearpartlist.Count - 1;
                            shearpartlist.Insert(index, prlist1);
                        }

                        // A positive Beta_Vh adds a row labelled RSKippmomentInkl. It shows the
                        // same action and the smaller of VRdh and VRdhM, and positive infinity
                        // prints as a red infinity sign. This row is appended at the end, not
                        // inserted.
                        if (results.VCEF.Beta_Vh > 0)
                        {
                            var strbeta = results.VCEF.Beta_Vh > 1
                                ? @"<Span Foreground=""Red"">" + results.VCEF.Beta_Vh.ToString("P", ci) + "</Span>"
                                : results.VCEF.Beta_Vh.ToString("P", ci);
                            if (double.IsPositiveInfinity(results.VCEF.Beta_Vh))
                                strbeta = @"<Span Foreground=""Red"">∞</Span>";
                            var prlist2 = new List<string>() {
                            $"{GeneralResource.RSKippmomentInkl}",
                            results.VCEF.Ved[iMaxBeta].ToString("F3", ci),
                           Math.Min(results.VCEF.VRdh,results.VCEF.VRdhM).ToString("F3", ci),
                            strbeta};
                            shearpartlist.Add(prlist2);
                        }
                    }
                    else
                    {
                        // The result is relevant, but no direction qualified, so an n/a row is
                        // placed by the same code-dependent rule.
                        if (pos2report.Common.DesignCode == EDesignCode.EN_1992_4)
                            shearpartlist.Add(new List<string>(tensionheaderstrings));
                        else
                        {
                            var index = shearpartlist.Count - 1;
                            shearpartlist.Insert(index, new List<string>(tensionheaderstrings));
                        }
                    }
                }
            }
            #endregion
            // Writes the shear overview table with its header row.
            WriteTableBlock(4, "", shearheaderrow, shearpartlist, null, null, tablebcolor, tablefcolor, true);

            // A separate table for supplementary shear reinforcement. It appears only when VRSSF
            // exists, that reinforcement is set, Edge is non-zero and the load is not a fire load.
            // Its header uses N symbols and an empty first cell.
            if (results.VRSSF != null && pos2report.Basement.IsSupplementaryReinforcedShear &&
                results.VRSSF.Edge != 0 && !isFireCase)
            {
                var shearheaderrow1 = new List<string> { "",
                "N" + Subscript("Ed", "", false)  + " [kN]",
                "N" + Subscript("Rd", "", false)  + " [kN]",
                GeneralResource.RSUtilisation };
                var shearpartlist1 = new List<List<string>>();

                tensionheaderstrings[0] = GeneralResource.RSSupReSSteelFailure;
                if (!results.VRSSF.Relevant)
                {
                    shearpartlist1.Add(new List<string>(tensionheaderstrings));
                }
                else
                {
                    // Same edge-to-direction mapping as in the reinforcement heading above, and an
                    // unmatched Edge leaves the direction empty.
                    var direction = "";
                    switch (results.VRSSF.Edge)
                    {
                        case (int)EDistance.X_Pos:
                            direction = "+x";
                            break;
                        case (int)EDistance.X_Neg:
                            direction = "-x";
                            break;
                        case (int)EDistance.Y_Pos:
                            direction = "+y";
                            break;
                        case (int)EDistance.Y_Neg:
                            direction = "-y";
                            break;
                        case 0b0011:
                            break;
                    }
                    var prlist = new List<string>() {
                    $"{tensionheaderstrings[0]} ({GeneralResource.RSDirection} {direction})",
                    results.VRSSF.NEdre.ToString("F3", ci),
                    (results.VRSSF.NRkre/results.VRSSF.GammaMsre).ToString("F3", ci),
                    (results.VRSSF.Beta>1?
                    @"<Span Foreground=""Red"">" +results.VRSSF.Beta.ToString("P", ci)+"</Span>"
                    :results.VRSSF.Beta.ToString("P", ci)) };
                    shearpartlist1.Add(prlist);
                }
                WriteTableBlock(4, "", shearheaderrow1, shearpartlist1, null, null, tablebcolor, tablefcolor, true);

            }



            // Interaction table columns: beta_N, beta_V and the overall utilisation.
            var c_headerrow = new List<string>
            {
                GeneralResource.RSCombinedFailure,
                $@"{SymbolCodes.beta}"+Subscript("N","",false),
                $@"{SymbolCodes.beta}"+Subscript("V","",false),
                GeneralResource.RSUtilisation
            };
            var c_partlist = new List<List<string>>();

            #region interaction
            // The VCTSSF row is written only when it exists and is relevant, and it carries the
            // sum-of-squares label.
            if (results.VCTSSF != null && results.VCTSSF.Relevant)
            {
                // The label uses &lt; rather than "<" because it is written into flow-document
                // markup, where a bare "<" would be read as the start of a tag and the document
                // would not parse.
                tensionheaderstrings[0] = $@"{SymbolCodes.beta}{Superscript("2", "", false)}{Subscript("N", "", false)} + " +
                    $@"{SymbolCodes.beta}{Superscript("2", "", false)}{Subscript("V", "", false)} &lt;= 1";

                if (!results.VCTSSF.Relevant)
                {
                    c_partlist.Add(new List<string>(tensionheaderstrings));
                }
                else
                {
                    // A beta equal to double.MaxValue or positive infinity prints as an infinity
                    // sign, and then the utilisation cell prints an infinity sign too instead of
                    // its percentage.
                    var strnbeta = results.VCTSSF.NBeta.ToString("F3", ci);
                    var strvbeta = results.VCTSSF.VBeta.ToString("F3", ci);
                    var strbeta = results.VCTSSF.Beta.ToString("P", ci);
                    if (results.VCTSSF.NBeta == Double.MaxValue || Double.IsPositiveInfinity(results.VCTSSF.NBeta))
                    {
                        strnbeta = "∞";
                        strbeta = "∞";
                    }
                    if (results.VCTSSF.VBeta == Double.MaxValue || Double.IsPositiveInfinity(results.VCTSSF.VBeta))
                    {
                        strvbeta = "∞";
                        strbeta = "∞";
                    }
                    var prlist = new List<string>() {
                    tensionheaderstrings[0],
                    strnbeta,
                    strvbeta,
                    (results.VCTSSF.Beta > 1
                        ? @"<Span Foreground=""Red"">" + strbeta + "</Span>"
                        : strbeta)
                    };
                    c_partlist.Add(prlist);

                }
            }
            // The VCTSOF row is also written only when it exists and is relevant, and its label is
            // chosen in the next steps.
            if (results.VCTSOF != null && results.VCTSOF.Relevant)
            {
                // Chooses only which formula label to show; the utilisation itself comes from
                // VCTSOF.Beta. With NBeta 0.9 and VBeta 0.1, (0.9 + 0.1) / 1.2 = 0.833 is below
                // 0.854 + 0.032 = 0.885, so the linear label with 1.2 is shown. With 0.6 and 0.6,
                // 1.0 is not below 0.930, so the 1.5-power label is shown.
                if ((results.VCTSOF.NBeta + results.VCTSOF.VBeta) / 1.2 <
                    Math.Pow(results.VCTSOF.NBeta, 1.5) + Math.Pow(results.VCTSOF.VBeta, 1.5))
                    tensionheaderstrings[0] = $@"{SymbolCodes.beta}{Subscript("N", "", false)} + " +
                    $@"{SymbolCodes.beta}{Subscript("V", "", false)} &lt;= 1.2";
                else
                    tensionheaderstrings[0] = $@"{SymbolCodes.beta}{Subscript("N", "", false)}{Superscript("1.5", "", false)} + " +
                    $@"{SymbolCodes.beta}{Subscript("V", "", false)}{Superscript("1.5", "", false)} &lt;= 1";

                // Outside fire cases, an Alpha within 0.01 of 2/3 overrides either label with the
                // 2/3-power form.
                if (Math.Abs(results.VCTSOF.Alpha - 2.0 / 3.0) < 0.01 && !isFireCase)
                    tensionheaderstrings[0] = $@"{SymbolCodes.beta}{Subscript("N", "", false)}{Superscript("2/3", "", false)} + " +
                    $@"{SymbolCodes.beta}{Subscript("V", "", false)}{Superscript("2/3", "", false)} &lt;= 1";
                if (!results.VCTSOF.Relevant)
                {
                    c_partlist.Add(new List<string>(tensionheaderstrings));
                }
                else
                {
                    var strnbeta = results.VCTSOF.NBeta.ToString("F3", ci);
                    var strvbeta = results.VCTSOF.VBeta.ToString("F3", ci);
                    var strbeta = results.VCTSOF.Beta.ToString("P", ci);
                    if (results.VCTSOF.NBeta == Double.MaxValue || Double.IsPositiveInfinity(results.VCTSOF.NBeta))
                    {
                        strnbeta = "∞";
                        strbeta = "∞";
                    }
                    if (results.VCTSOF.VBeta == Double.MaxValue || Double.IsPositiveInfinity(results.VCTSOF.VBeta))
                    {
                        strvbeta = "∞";
                        strbeta = "∞";
                    }
                    var prlist = new List<string>() {
                    tensionheaderstrings[0],
                    strnbeta,
                    strvbeta,
                    (results.VCTSOF.Beta > 1
                        ? @"<Span Foreground=""Red"">" + strbeta + "</Span>"
                        : strbeta)
                    };
                    c_partlist.Add(prlist);
                }
            }

            // When neither interaction is relevant, a single RSInteraction row with n/a cells
            // takes the place of the table body. Both results must exist for this test.
            if (!results.VCTSSF.Relevant && !results.VCTSOF.Relevant)
            {
                tensionheaderstrings[0] = GeneralResource.RSInteraction;
                c_partlist.Add(new List<string>(tensionheaderstrings));
            }
            #endregion


            // Writes the interaction table, then a footnote line with the RSNA text.
            WriteTableBlock(4, "", c_headerrow, c_partlist, null, null, tablebcolor, tablefcolor, true);

            WriteFLine(GeneralResource.RSNA);
            #endregion

            // Gesamturteil
            if (results.VRTAF.LdbTooLong || results.VRSAF.LdbTooLong)
            {
                // Adds a red note when either anchorage check flags LdbTooLong.
                WriteFLine(GeneralResource.LDBHint, "Red", false);
            }
            // Overall verdict. A failed result can still be shown as successful in the plus
            // version when BetaMax is within the permitted utilisation. That limit is a
            // percentage, so 120.0 becomes 1.2.
            if (results.IsFailed)
            {
                // Even then, any breach of a geometric limit forces the failure text. The limits
                // are: an edge flagged in Edges whose distance is below Cmin; Xmin or Ymin more
                // than 0.01 below Smin; R1 or R2 below 1.2 × Df in a layout other than Anchor_0;
                // or Hnom plus cover above the member thickness. For example, with the X_Neg bit
                // set, C1 = 50 mm and Cmin = 60 the check fails.
                if(IsPlusVersionEnabled && results.BetaMax <= results.PermittedMaxUtilisation/100)
                {
                    // Überprüfung der Randabstände (Ermäßigung über htef und vorhn. Abstände
                    if( ((pos2report.Geometry.Edges & (int)EDistance.X_Neg)==(int)EDistance.X_Neg && 
                            pos2report.Geometry.C1[Linear.mm]< pos2report.GarsarixAnchor.Cmin ) ||
                        ((pos2report.Geometry.Edges & (int)EDistance.Y_Neg)==(int)EDistance.Y_Neg && 
                            pos2report.Geometry.C2[Linear.mm]< pos2report.GarsarixAnchor.Cmin ) ||
                        ((pos2report.Geometry.Edges & (int)EDistance.X_Pos)==(int)EDistance.X_Pos && 
                            pos2report.Geometry.C3[Linear.mm]< pos2report.GarsarixAnchor.Cmin ) ||
                        ((pos2report.Geometry.Edges & (int)EDistance.Y_Pos)==(int)EDistance.Y_Pos && 
                            pos2report.Geometry.C4[Linear.mm]< pos2report.GarsarixAnchor.Cmin )||
                        ( pos2report.Geometry.Xmin- pos2report.GarsarixAnchor.Smin< -0.01) ||
                        ( pos2report.Geometry.Ymin- pos2report.GarsarixAnchor.Smin< -0.01) ||
                        ( pos2report.Geometry.R1[Linear.mm]< pos2report.GarsarixAnchor.Df*1.2 && 
                            pos2report.Geometry.AnchorGroupLayoutNr!=AnchorGroupLayout.Anchor_0) ||
                        ( pos2report.Geometry.R2[Linear.mm]<pos2report.GarsarixAnchor.Df*1.2 && 
                            pos2report.Geometry.AnchorGroupLayoutNr!=AnchorGroupLayout.Anchor_0) ||
                        ( pos2report.GarsarixAnchor.Hnom+pos2report.Basement.Cnom[Linear.mm]>pos2report.Basement.Thickness[Linear.mm])
                    )
                    {
                        // In both outcomes of this branch, the permitted maximum utilisation is
                        // printed in red below the verdict.
                        WriteFLine(GeneralResource.NotAllSingleProofsAreSuccessful, "Red", true, "Center", "16", false);
                        WriteFLine($"({MenuResource.PermittedMaxUtilisation}: {results.PermittedMaxUtilisation.ToString("0.0", ci)} %)", "Red", true, "Center", "12", false);
                    }
                    else
                    {
                        WriteFLine(GeneralResource.ProofsAreSuccessful, "Green", true, "Center", "16", false);
                        WriteFLine($"({MenuResource.PermittedMaxUtilisation}: {results.PermittedMaxUtilisation.ToString("0.0", ci)} %)", "Red", true, "Center", "12", false);
                    }
                }
                else
                {
                    // A failed result outside the plus version, or one above the permitted
                    // utilisation, always gets the failure text.
                    WriteFLine(GeneralResource.NotAllSingleProofsAreSuccessful, "Red", true, "Center", "16", false);
                }
            }
            else
            {
                // A passing result runs the same geometry check in the plus version. Without the
                // plus version the verdict here is always success.
                if(IsPlusVersionEnabled)
                {
                   // Überprüfung der Randabstände (Ermäßigung über htef und vorhn. Abstände
                    if( ((pos2report.Geometry.Edges & (int)EDistance.X_Neg)==(int)EDistance.X_Neg && 
                            pos2report.Geometry.C1[Linear.mm]< pos2report.GarsarixAnchor.Cmin ) ||
                        ((pos2report.Geometry.Edges & (int)EDistance.Y_Neg)==(int)EDistance.Y_Neg && 
                            pos2report.Geometry.C2[Linear.mm]< pos2report.GarsarixAnchor.Cmin ) ||
                        ((pos2report.Geometry.Edges & (int)EDistance.X_Pos)==(int)EDistance.X_Pos && 
                            pos2report.Geometry.C3[Linear.mm]< pos2report.GarsarixAnchor.Cmin ) ||
                        ((pos2report.Geometry.Edges & (int)EDistance.Y_Pos)==(int)EDistance.Y_Pos && 
                            pos2report.Geometry.C4[Linear.mm]< pos2report.GarsarixAnchor.Cmin )||
                        ( pos2report.Geometry.Xmin- pos2report.GarsarixAnchor.Smin< -0.01) ||
                        ( pos2report.Geometry.Ymin- pos2report.GarsarixAnchor.Smin< -0.01) ||
                        ( pos2report.Geometry.R1[Linear.mm]< pos2report.GarsarixAnchor.Df*1.2 && 
                            pos2report.Geometry.AnchorGroupLayoutNr!=AnchorGroupLayout.Anchor_0) ||
                        ( pos2report.Geometry.R2[Linear.mm]<pos2report.GarsarixAnchor.Df*1.2 && 
                            pos2report.Geometry.AnchorGroupLayoutNr!=AnchorGroupLayout.Anchor_0) ||
                        ( pos2report.GarsarixAnchor.Hnom+pos2report.Basement.Cnom[Linear.mm]>pos2report.Basement.Thickness[Linear.mm])
                    )
                        WriteFLine(GeneralResource.NotAllSingleProofsAreSuccessful, "Red", true, "Center", "16", false);                   
                    else
                        WriteFLine(GeneralResource.ProofsAreSuccessful, "Green", true, "Center", "16", false);
                }
                else
                    WriteFLine(GeneralResource.ProofsAreSuccessful, "Green", true, "Center", "16", false);
            }
           

            #region 15. Hinweise
            // 15
            var hintlines = new List<string>();
            // The hint list starts with an empty line and the first general hint. Empty lines
            // separate the optional hints that follow.
            hintlines.Add("");
            hintlines.Add(GeneralResource.RSHintLines1);
            // The stand-off hint needs a stand-off, a layout other than Anchor_0 and a positive
            // concrete strain.
            if (pos2report != null && pos2report.Geometry.IsStandOff && pos2report.Geometry.AnchorGroupLayoutNr!= AnchorGroupLayout.Anchor_0 && results.RSEpsilonB>0)
            {
                hintlines.Add("");
                hintlines.Add(GeneralResource.StandOffHintReport);
            }
            if (pos2report.IsToFillHoles)
            {
                hintlines.Add("");
                hintlines.Add(GeneralResource.RSHintLines3);
            }
            // Fire loads add FireMoortalHint when holes are filled or when the stand-off hint
            // conditions hold. It follows the previous hint with no empty line in between.
            if(pos2report.Loads.ActiveLoad.Type==ELoadType.FIRE
                && (pos2report.IsToFillHoles
                            || (pos2report.Geometry.IsStandOff 
                                && pos2report.Geometry.AnchorGroupLayoutNr!= AnchorGroupLayout.Anchor_0
                                && results.RSEpsilonB>0)
                ))hintlines.Add(GeneralResource.FireMoortalHint);
            // The closing hint always ends the list, after an empty line.
            hintlines.Add("");
            hintlines.Add(GeneralResource.RSHintLines5);

            // Writes the hints under the RSHintLinesHeader heading as one text block.
            WriteFTextBlock($@"{GeneralResource.RSHintLinesHeader}", hintlines);
            #endregion

            // ExitFlowDocument is called before sb is read into the returned string.
            ExitFlowDocument();

            return sb.ToString();
        }
    }
}
