// Stand-in for the CAD host's managed API: geometry tolerance used by comparisons.
namespace EvnoTec.ZaldeLix.Geometry
{
    public partial struct Tolerance
    {
        private readonly double m_equalVector;
        private readonly double m_equalPoint;

        public Tolerance(double equalVector, double equalPoint)
        {
            m_equalVector = equalVector;
            m_equalPoint = equalPoint;
        }

        public double EqualVector { get { return m_equalVector; } }
        public double EqualPoint { get { return m_equalPoint; } }

        public static Tolerance Global
        {
            get { return new Tolerance(1e-12, 1e-10); }
        }
    }
}
