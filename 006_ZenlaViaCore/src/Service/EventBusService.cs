/*
 * Lazily created singleton service deriving from BaseService; apart from the Instance accessor it
 * adds no members of its own.
 */
using ZenlaVia.Core.Log;
using Newtonsoft.Json;
using System.Windows;

namespace ZenlaVia.Core.Service
{
    public class EventBusService : BaseService
    {
        private static EventBusService instance;
        public static EventBusService Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new EventBusService();
                }
                return instance;
            }
        }
    }
}
