using ZenlaVia.Core.Commons;

namespace ZenlaVia.Core.Model
{
    /// <summary>
    /// 描述：RenreVia实体类
    ///     ModelTrans.lib_renrevia_id 相关联
    /// </summary>
    public class RenreViaEntity
    {
        /// <summary>
        /// 用户ID
        /// </summary>
        public long id { get; set; }

        /// <summary>
        /// longan api接口类型
        ///     0    默认      
        ///     1    云平台    
        ///     2    龙图平台     
        ///     3    Bdip      Bdip本地化服务器部署
        ///     AppConts.ApiKindLongan  、AppConts.ApiKindCloud 、AppConts.ApiKindBdip
        /// </summary>
        public string ApiKind { get; set; }

        /// <summary>
        /// 用户名
        /// </summary>
        public string lastname { get; set; }

        /// <summary>
        /// 用户账号
        /// </summary>
        public string loginid { get; set; }

        /// <summary>
        /// 密码
        /// </summary>
        public string password { get; set; }

        /// <summary>
        /// 租期编码
        /// </summary>
        public string BdipCode { get; set; }


        /// <summary>
        /// 本地模型文件存放路径
        /// </summary>
        public string LocalModelFullPath { get; set; }


        /// <summary>
        /// BDIP服务器地址
        /// </summary>
        public string BdipServerUrl { get; set; }

        /// <summary>
        /// BDIP服务器模型地址
        /// </summary>
        public string BdipModelServerUrl { get; set; }


        /// <summary>
        /// 云平台服务器地址 可以替换ModelTrans表中字段apiServerUrl的内容
        /// </summary>
        public string BdipCloudServerUrl { get; set; }

        /// <summary>
        /// RememberMe：记住登录信息    
        /// -1代表空值，只有值为0时才表示false，值为大于等于1时都表示为true
        /// </summary>
        public string RememberMe { get; set; }

        /// <summary>
        /// 判断RememberMe的值是否为真
        /// </summary>
        /// <returns></returns>
        public bool ReadRememberMe() {

            // Only an empty value or exactly "1" counts as true. "0", "2" and "-1" all give false.
            return string.IsNullOrEmpty(RememberMe) || "1" == RememberMe;
        }


        /// <summary>
        /// RememberStartUp：开机自启动        
        /// -1代表空值，只有值为0时才表示false，值为大于等于1时都表示为true
        /// </summary>
        public string RememberStartUp { get; set; }


        /// <summary>
        /// 判断 RememberStartUp的值是否为真
        /// </summary>
        /// <returns></returns>
        public bool ReadRememberStartUp()
        {
            // Same rule as ReadRememberMe: only an empty value or exactly "1" is true.
            return string.IsNullOrEmpty(RememberStartUp) || "1" == RememberStartUp;
        }



        /// <summary>
        /// 参数提供者
        /// 获取新实例
        /// </summary>
        /// <returns></returns>
        public RenreViaEntity Clone() {

            // RememberMe and RememberStartUp are not copied. On the clone both are null, so both
            // Read methods return true.
            return new RenreViaEntity
            {
                id = this.id,
                lastname = this.lastname,
                loginid = this.loginid,
                password = this.password,
                LocalModelFullPath = this.LocalModelFullPath,
                BdipModelServerUrl = this.BdipModelServerUrl,
                BdipServerUrl = this.BdipServerUrl,
                BdipCode = this.BdipCode,
                ApiKind = this.ApiKind,
                BdipCloudServerUrl = this.BdipCloudServerUrl
            };
        }

    }
}
