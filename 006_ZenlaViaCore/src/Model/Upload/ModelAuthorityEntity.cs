/*
 * Permission result: whether access is permitted, plus an untyped hrmList.
 */
using System.Collections.Generic;

/*
{
    "bePermit":true,
    "hrmList":[]
}
*/

namespace ZenlaVia.Core.Model.Upload
{
    public class ModelAuthorityEntity
    {
        public bool bePermit { get; set; }
        public List<object> hrmList { get; set; }
    }
}
