/*
 * Holds one string key and value as public fields, both set by the constructor.
 */
namespace ZenlaVia.Core.Model
{
    /// <summary>
    /// 首选项，类事于JS中的Map
    /// 
    /// </summary>
    public class KVEntity
    {
        public string Key;

        public string Value;


        public KVEntity(string key, string value) {
            this.Key = key;
            this.Value = value;
        }
    }
}
