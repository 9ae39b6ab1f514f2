namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    /// <summary>
    /// The numeric values are given explicitly, so existing code that depends on them keeps
    /// working.
    /// </summary>
    public enum HAlign
    {
        /// <summary>
        /// Glyph Ascentline anchored on left hand side.
        /// </summary>
        Left = 0,

        /// <summary>
        /// Glyph Ascentline placed on center of string definition points.
        /// </summary>
        Center = 1,

        /// <summary>
        /// Glyph Ascentline anchored on right hand side.
        /// </summary>
        Right = 2
    }
}
