/*
 * Describes the layout of anchors for a position. It has the Linear measurement properties C1 to
 * C4, R1, R2, APt and CBt, stand-off and lever settings, anchor and hole coordinates, row, column
 * and edge counts, a group layout code, and canvas and image strings. Equals compares two
 * geometries.
 */
namespace GARSARIX.Contracts
{
    using System.Collections.Generic;
    using System.ComponentModel;
    using SellaVia.Data;
    using SellaVia.Measurement;
    using System.Windows;

    public interface IGeometry : INotifyPropertyChanged, IDataXMLValues
    {
        IMeasurementProperty<Linear> C1 { get; }
        IMeasurementProperty<Linear> C2 { get; }
        IMeasurementProperty<Linear> C3 { get; }
        IMeasurementProperty<Linear> C4 { get; }
        IMeasurementProperty<Linear> R1 { get; }
        IMeasurementProperty<Linear> R2 { get; }
        IMeasurementProperty<Linear> APt { get; }
        IMeasurementProperty<Linear> CBt { get; }
        bool IsStandOff { get; set; }
        IMeasurementProperty<Linear> Lever { get; set; }
        bool IsFreeRotate { get; set; }
        /// <summary>
        /// AnchorPts holds System.Windows Point values, while HolePts holds Vector values.
        /// </summary>
        IList<Point> AnchorPts { get; set; }
        IList<Vector> HolePts { get; set; }
        int ARow { get; set; }
        int ACol { get; set; }
        int Edges { get; set; }
        /// <summary>
        /// Takes AnchorGroupLayout codes, whose explicit values skip numbers (20, 30, 40 and so on)
        /// and include -1, so the value cannot serve as an array index.
        /// </summary>
        AnchorGroupLayout AnchorGroupLayoutNr { get; set; }
        double Xmin { get; }
        double Ymin { get; }

        string XCanvas { get; set; }
        string ImagePath { get; set; }
        double GetMinC();


        /// <summary>
        /// Equalizes the two anchor which compared.
        /// </summary>
        /// <param name="obj">The IGeometry to be compared.</param>
        /// <returns></returns>
        bool Equals(IGeometry obj);

        /// <summary>
        /// 避免造成唯讀結果的不小心修改
        /// </summary>
        void SetIsFreeRotateInternal(bool isFree);
    }
}
