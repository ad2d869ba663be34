namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// Clear cover to the transverse steel at the top, bottom and sides of a beam section, in
    /// inches. Each With gives a new value.
    /// </summary>
    public class ConcreteBeamCover
    {
        private readonly double mTop;
        private readonly double mBottom;
        private readonly double mSide;

        /// <summary>
        /// 1.5 in all round: ACI 318-19 Table 20.5.1.3.1, beams not exposed to weather or in contact
        /// with ground.
        /// </summary>
        public static readonly ConcreteBeamCover Default = new ConcreteBeamCover(1.5, 1.5, 1.5);

        public ConcreteBeamCover(double top, double bottom, double side)
        {
            mTop = top;
            mBottom = bottom;
            mSide = side;
        }

        public double Top => mTop;
        public double Bottom => mBottom;
        public double Side => mSide;

        public ConcreteBeamCover WithTop(double top) => new ConcreteBeamCover(top, mBottom, mSide);
        public ConcreteBeamCover WithBottom(double bottom) => new ConcreteBeamCover(mTop, bottom, mSide);
        public ConcreteBeamCover WithSide(double side) => new ConcreteBeamCover(mTop, mBottom, side);

        /// <summary>
        /// Null when valid, else the message.
        /// </summary>
        public string Error => mTop < 0 || mBottom < 0 || mSide < 0 ? "Cover cannot be negative." : null;
    }
}
