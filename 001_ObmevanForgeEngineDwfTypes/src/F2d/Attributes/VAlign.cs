namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    /// <summary>
    /// Values start at zero and run in declaration order, so reordering them changes what stored
    /// numbers mean.
    /// </summary>
    public enum VAlign
    {
        /// <summary>
        /// Glyph Descentline anchored on string definition points.
        /// </summary>
        Descentline,

        /// <summary>
        /// Glyph Baseline anchored in on string definition points.
        /// </summary>
        Baseline,

        /// <summary>
        /// Glyph Halfline anchored in on string definition points.
        /// </summary>
        Halfline,

        /// <summary>
        /// Glyph Capline anchored in on string definition points.
        /// </summary>
        Capline,

        /// <summary>
        /// Glyph Ascentline anchored in on string definition points.
        /// </summary>
        Ascentline
    }
}
