/*
 * Holds a model's Lvmid together with its short and long display names.
 */
namespace ZenlaVia.Core.Model.ModelTree
{
    public class MultiModelEntity
    {
        public string Lvmid { get; set; }
        public string Name { get; set; }
        public string LongDisplayName { get; set; }
    }
}
