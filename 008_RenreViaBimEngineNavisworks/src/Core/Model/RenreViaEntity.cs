/*
 * Serializable record of a user's id, name and login data together with BdipCode, ApiKind, a local
 * model path and several server URLs.
 */
using System;

namespace RenreVia.BimEngine.Navisworks.Core.Model
{
    [Serializable]
    public class RenreViaEntity
    {
        public int id { get; set; }
        public string lastname { get; set; }
        public string loginid { get; set; }
        public string password { get; set; }
        public string ApiKind { get; set; }
        public string BdipCode { get; set; }

        public string LocalModelFullPath { get; set; }

        public string BdipServerUrl { get; set; }

        public string BdipModelServerUrl { get; set; }

        public string BdipCloudServerUrl { get; set; }

        public string BdipBbsServerUrl { get; set; }

        /// <summary>
        /// Builds a new instance with all eleven properties copied. They are strings and an int, so
        /// the copy shares nothing that can change under the original.
        /// </summary>
        public RenreViaEntity Clone()
        {
            return new RenreViaEntity()
            {
                id = id,
                lastname = lastname,
                loginid = loginid,
                password = password,
                LocalModelFullPath = LocalModelFullPath,
                BdipModelServerUrl = BdipModelServerUrl,
                BdipServerUrl = BdipServerUrl,
                BdipCode = BdipCode,
                ApiKind = ApiKind,
                BdipBbsServerUrl = BdipBbsServerUrl,
                BdipCloudServerUrl= BdipCloudServerUrl
            };
        }

         
    }
}
