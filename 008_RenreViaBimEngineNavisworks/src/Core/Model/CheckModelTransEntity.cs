/*
 * Serializable data holder for balance, userName and isModelTrans; it carries no logic.
 */
using System;

namespace RenreVia.BimEngine.Navisworks.Core.Model
{
    [Serializable]
    public class CheckModelTransEntity
    {
        public long  balance { get; set; }
        public string userName { get; set; }
 
        public bool isModelTrans { get; set; }

        
    }
}
