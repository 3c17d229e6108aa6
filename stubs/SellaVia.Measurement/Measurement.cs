// Stand-in for the maker's SellaVia.Measurement library (not available): measurement kinds and
// their units, each unit with its real factor to the base unit of its kind (mm, N, Nmm).
namespace SellaVia.Measurement
{
    /// <summary>Base of every measurement kind.</summary>
    public abstract class MeasurementBase
    {
    }

    /// <summary>A unit of a measurement kind, given by its size in the base unit of that kind.</summary>
    public class MeasurementUnit<T> where T : MeasurementBase, new()
    {
        public MeasurementUnit(string symbol, double factor)
        {
            Symbol = symbol;
            Factor = factor;
        }

        public string Symbol { get; private set; }

        /// <summary>Size of one unit in the base unit.</summary>
        public double Factor { get; private set; }

        public override string ToString()
        {
            return Symbol;
        }
    }

    /// <summary>Length; base unit mm.</summary>
    public class Linear : MeasurementBase
    {
        public static readonly MeasurementUnit<Linear> mm = new MeasurementUnit<Linear>("mm", 1.0);
    }

    /// <summary>Force; base unit N.</summary>
    public class Pointload : MeasurementBase
    {
        public static readonly MeasurementUnit<Pointload> N = new MeasurementUnit<Pointload>("N", 1.0);
        public static readonly MeasurementUnit<Pointload> kN = new MeasurementUnit<Pointload>("kN", 1000.0);
    }

    /// <summary>Moment; base unit Nmm.</summary>
    public class PointMoment : MeasurementBase
    {
        public static readonly MeasurementUnit<PointMoment> Nmm = new MeasurementUnit<PointMoment>("Nmm", 1.0);
        public static readonly MeasurementUnit<PointMoment> kNmm = new MeasurementUnit<PointMoment>("kNmm", 1000.0);
        public static readonly MeasurementUnit<PointMoment> kNm = new MeasurementUnit<PointMoment>("kNm", 1000000.0);
    }
}
