/*
 * Drawing section handed to IObject.Serialize and IAttribute.Sync. It exposes the title, plot
 * order, paper and id, the object list, current and desired renditions, layers and layer states, a
 * class factory, properties, and a transform and clip. It also holds settable output and
 * model-unit data.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;
using Obmevan.ForgeEngine.Dwf.Types.Props;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d
{
    public interface ISection
    {
        string Title { get; }
        int PlotOrder { get; }
        IPaper Paper { get; }
        string UniqueId { get; }
        bool IsPlotLayout { get; set; }
        /// <summary>
        /// Takes a transform and a clip as double arrays, the same types that the Transform and
        /// Clip getters return.
        /// </summary>
        void ConfigureGraphic(double[] transform, double[] clip);

        IList<IObject> Objects { get; }
        IRendition Rendition { get; }
        IRendition DesiredRendition { get; }
        IList<ILayer> LayerList { get; }
        IList<ILayerState> LayerStates { get; set; }
        IClassFactory ClassFactory { get; }

        /// <summary>
        /// Adds a simple property by category, name and value; Properties lists them as
        /// ISimpleProperty items.
        /// </summary>
        void AddProperty(string category, string name, string value);
        IList<ISimpleProperty> Properties { get; }

        IList<IEntityProp> DrawingProps { get; set; }
        double[] Transform { get; }
        double[] Clip { get; }

        /// <summary>
        /// The output entry path and the model unit name and scale are all settable.
        /// </summary>
        string OutputEntryPath { get; set; }
        string ModelUnitName { get; set; }
        double ModelUnitScale { get; set; }
    }
}
