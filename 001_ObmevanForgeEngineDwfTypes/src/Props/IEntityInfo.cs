/*
 * Describes an entity by type, name, category and external id, together with its list of
 * properties.
 */
using System.Collections.Generic;

namespace Obmevan.ForgeEngine.Dwf.Types.Props
{
    public interface IEntityInfo
    {
        string EntityType { get; set; }
        string Name { get; set; }
        string Category { get; set; }
        string ExternalId { get; set; }
        IList<IEntityProp> Props { get; set; }
    }
}
