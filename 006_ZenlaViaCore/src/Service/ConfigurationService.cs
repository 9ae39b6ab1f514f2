/*
 * Reads and writes the application's JSON settings files: saved logins per bdipCode, proxy
 * settings, the configuration index and one configuration item per bdipCode. Paths come from
 * WpfApplicationHelper, and text goes through FileAccessHelper and JsonHelper. When nothing is
 * read locally, the index and item loaders can fall back to BdipApi and then save what they fetch,
 * so later calls read locally. The store methods for logins, the index and items also write a
 * ResultEntity-wrapped copy beside the main file. Every Load and Store method catches any
 * exception, logs its message and returns null or false.
 */
using System;
using System.Collections.Generic;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Conf;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Commons;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace ZenlaVia.Core.Service
{
    public class ConfigurationService: BaseService
    {
        #region 实例

        /// <summary>
        /// Single shared instance, created on the first read of Instance and reused afterwards.
        /// </summary>
        private static ConfigurationService instance = null;

        public static ConfigurationService Instance
        {
            get
            {
                if (instance == null)
                    instance = new ConfigurationService();

                return instance;
            }
        }

        #endregion

        #region 管理平台用户信息

        /// <summary>
        /// 加载用户信息
        /// </summary>
        public UserDto LoadUser(string bdipCode)
        {
            try
            {
                var userPathName = WpfApplicationHelper.GetUserConfPath(bdipCode);
                var json = FileAccessHelper.ReaderTxtFile(userPathName);
                // The file is read as a single UserDto, although StoreUser can leave several
                // comma-separated user objects in it with the newest first.
                var userInfo = JsonHelper.Deserialize<UserDto>(json);
                return userInfo;
            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return null;
            }
        }

        /// <summary>
        ///保存用户信息
        /// </summary>
        public bool StoreUser(string bdipCode,UserDto userInfo)
        {
            try
            {
                JArray userArr = new JArray();
                JArray userConfU = new JArray();
                var userPathName = WpfApplicationHelper.GetUserConfPath(bdipCode);
                var json = FileAccessHelper.ReaderTxtFile(userPathName);
                // The user file holds comma-separated user objects with no enclosing brackets, so
                // it is wrapped in brackets to parse as a JArray; a file whose text is just two
                // quote characters counts as having no users.
                if (json != "\"\"") {
                    var mm = "[" + json + "]";
                    userConfU = (JArray)JsonConvert.DeserializeObject(mm);
                }
                // A missing bdipCode on the user is filled from the argument so the stored entry
                // can be matched by code on later saves.
                if(userInfo.bdipCode==null|| userInfo.bdipCode == ""){
				    userInfo.bdipCode = bdipCode;
			    }
			    // The password is blanked before saving unless AppData.RememberMe is set, and the
			    // comparisons below use the blanked value.
			    if (!AppData.RememberMe) {
				    userInfo.password = "";
			    }
                var jsonUser = JsonHelper.Serialize(userInfo);
                // Round-tripping through JSON gives the new user as a JObject, held at userArr[0]
                // for the comparisons below.
                var jsonUserTemp= (JObject)JsonConvert.DeserializeObject(jsonUser);
                //追加用户名密码
                userArr.Add(jsonUserTemp);
                bool tt = false;
                // Removes at most one earlier entry: the first whose loginid and password equal
                // the new user's and whose non-empty bdipCode equals the argument. Example: saving
                // user a with password p for code X drops an old a/p/X entry but keeps a/p with no
                // code and a/p/Y. An entry missing loginid or password makes ToString throw, and
                // the method returns false.
                for(int u = 0; u < userConfU.Count; u++)
                {
                    string bdipCodetemp = "";
                    string loginidtemp = userConfU[u]["loginid"].ToString();
                    string passwordtemp = userConfU[u]["password"].ToString();
                    if (userConfU[u]["bdipCode"] != null)
                    {
                        bdipCodetemp = userConfU[u]["bdipCode"].ToString();
                    }  
                    string user = userArr[0]["loginid"].ToString();
                    string pass = userArr[0]["password"].ToString();
                    if (loginidtemp == user && passwordtemp == pass) {
						if (bdipCodetemp != "" && bdipCodetemp != null) {
							if (bdipCodetemp == bdipCode) {
								userConfU.Remove(userConfU[u]);
								 break;
							}
						}
					}
                }
			     if(!tt){
					 // The remaining entries are serialized, their outer brackets trimmed, and
					 // appended after the new user with a comma, giving the bracketless layout the
					 // read step expects.
					 var jsonUserconf = JsonHelper.Serialize(userConfU);
					jsonUserconf = jsonUserconf.TrimStart('[');
					jsonUserconf = jsonUserconf.TrimEnd(']');
					jsonUser = jsonUser +","+ jsonUserconf;
					// Example: with no remaining entries the array serializes to [], which trims
					// to nothing, so the text ends in a comma that is cut off here.
					bool strEnd = jsonUser.EndsWith(",");//判断是否是以某个字符串结束       
                    if (strEnd)  
                    {  
                        //如果以","结尾，则去掉最后一个","  
                        jsonUser = jsonUser.Substring(0, jsonUser.Length-1);  
                    }  	
					
					
					// The file is overwritten in full, with the new user first.
					FileAccessHelper.WriteTxtFile(jsonUser, userPathName);
				}
                
                //用户凭证结果
                var resultEntity = new ResultEntity();
                resultEntity.LetIsOk(true);
                resultEntity.data = userInfo;
                json = JsonHelper.Serialize(resultEntity);
                // The saved UserDto, which holds the password only when RememberMe is set, is also
                // written inside a ResultEntity to the user path plus .txt.
                FileAccessHelper.WriteTxtFile(json, userPathName + ".txt");
                return true;
            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return false;
            }
        }
        #endregion


        #region 代理设置文件

        /// <summary>
        /// 加载代理服务器设置
        /// </summary>
        public ProxySetEntity LoadProxySet()
        {
            try
            {
                var proxyPathName = WpfApplicationHelper.GetProxySetConfPath();
                var json = FileAccessHelper.ReaderTxtFile(proxyPathName);
                var ProxySet = JsonHelper.Deserialize<ProxySetEntity>(json);
                // When deserialization yields null, a fresh ProxySetEntity with default values is
                // returned, so null from this method means an exception was caught.
                if (ProxySet == null)
                    ProxySet = new ProxySetEntity();

                return ProxySet;
            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return null;
            }
        }

        /// <summary>
        /// 保存代理服务器设置
        /// </summary>
        public bool StoreProxySet(ProxySetEntity proxySet)
        {
            try
            {
                var proxyPathName = WpfApplicationHelper.GetProxySetConfPath();
                var json = JsonHelper.Serialize(proxySet);
                // Only the plain JSON file is written; proxy settings get no ResultEntity copy.
                FileAccessHelper.WriteTxtFile(json, proxyPathName);
               
                return true;
            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return false;
            }
        }

        #endregion


        #region 配置——配置索引文件

        /// <summary>
        /// Reads and parses the index file on every access; true when it loads and has at least one
        /// item.
        /// </summary>
        public bool HasConfigurationAndMoreThanOneItem
        {
            get
            {
                var configurationEntity = this.LoadConfigurationIndex();
                return configurationEntity != null && configurationEntity.Items.Count > 0;
            }
        }

        /// <summary>
        /// 保存配置索引文件
        /// </summary>
        public bool StoreConfigurationIndex(ConfigurationEntity configuatoin)
        {
            // Writes the index JSON and then a ResultEntity-wrapped copy to the same path plus
            // .reslutentity; an exception in either write returns false.
            try
            {
                var configurationPathName = WpfApplicationHelper.ApplicationConfPathName;
                var json = JsonHelper.Serialize(configuatoin);
                FileAccessHelper.WriteTxtFile(json, configurationPathName);


                
                var resultEntity = new ResultEntity();
                resultEntity.LetIsOk(true);
                resultEntity.data = configuatoin;
                json = JsonHelper.Serialize(resultEntity);

                FileAccessHelper.WriteTxtFile(json, configurationPathName+".reslutentity");

                return true;
            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return false;
            }
        }

        /// <summary>
        /// 加载配置索引文件
        /// </summary>
        public ConfigurationEntity LoadConfigurationIndex()
        {
            try
            {
                // Local read only: returns null when the file gives no entity, with no remote
                // fallback.
                var configurationPathName = WpfApplicationHelper.ApplicationConfPathName;
                var json = FileAccessHelper.ReaderTxtFile(configurationPathName);
                var configuatoin = JsonHelper.Deserialize<ConfigurationEntity>(json);
                return configuatoin;
            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return null;
            }
        }

        public ConfigurationEntity LoadConfiguration(bool fromRemote)
        {
            try
            {
                var configurationPathName = WpfApplicationHelper.ApplicationConfPathName;
                var json = FileAccessHelper.ReaderTxtFile(configurationPathName);
                var configuatoin = JsonHelper.Deserialize<ConfigurationEntity>(json);

                // The remote index is requested only when the local file gave nothing and
                // fromRemote is true; a reply that parses is saved through
                // StoreConfigurationIndex, so later calls stay local. A failed reply leaves the
                // result null.
                if (configuatoin == null & fromRemote)
                {
                    //从服务器端获取
                    var resultIndex = BdipApi.LoadBriroRexConfig("Index");
                    if (resultIndex.ReadIsOk())
                    {
                        var resutlIndexJson = resultIndex.data.ToString();
                        configuatoin = JsonHelper.Deserialize<ConfigurationEntity>(resutlIndexJson);

                        if (configuatoin != null)
                        {
                            this.StoreConfigurationIndex(configuatoin);

                        }
                    }
                }

                return configuatoin;
            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return null;
            }

        }

        #endregion

        #region 配置——配置明细文件
        /// <summary>
        /// Builds a new dictionary on every read, holding one file name mapped to null, so changes
        /// made to it are not kept.
        /// </summary>
        public static Dictionary<string,string> ConfigurationConfFileInZip
        {
            get {
                return new Dictionary<string, string>()
                {
                    {"RenreVia.conf", null}
                };
            }
        }

        /// <summary>
        /// 保存配置详细文件
        /// </summary>
        public bool StoreConfigurationItem(string bdipCode, ConfigurationItemEntity configuatoin)
        {
            // Same two writes as StoreConfigurationIndex, but at the per-bdipCode path from
            // GetApplicationConfPath.
            try
            {
                var configurationPathName = WpfApplicationHelper.GetApplicationConfPath(bdipCode);
                var json = JsonHelper.Serialize(configuatoin);
                FileAccessHelper.WriteTxtFile(json, configurationPathName);



                var resultEntity = new ResultEntity();
                resultEntity.LetIsOk(true);
                resultEntity.data = configuatoin;
                json = JsonHelper.Serialize(resultEntity);

                FileAccessHelper.WriteTxtFile(json, configurationPathName + ".reslutentity");



                return true;
            }
            catch
            (Exception e)
            {
                LogService.Log(e.Message);
                return false;
            }
        }


        /// <summary>
        /// Reads any given path; null when nothing deserializes or an exception is caught.
        /// </summary>
        public ConfigurationItemEntity LoadConfigurationItemFromFile(string filePathName)
        {
            try
            {
                var json = FileAccessHelper.ReaderTxtFile(filePathName);
                var config = JsonHelper.Deserialize<ConfigurationItemEntity>(json);

                return config;
            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return null;
            }
        }

        /// <summary>
        /// 加载配置详细文件
        /// </summary>
        public ConfigurationItemEntity LoadConfigurationItem(string bdipCode)
        {
            try
            {
                var configPathName = WpfApplicationHelper.GetApplicationConfPath(bdipCode);
                // The outer try also covers the path lookup, since file errors are already caught
                // inside LoadConfigurationItemFromFile; this overload applies no display overrides
                // and has no remote fallback.
                return this.LoadConfigurationItemFromFile(configPathName);
            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return null;
            }
        }

        public ConfigurationItemEntity LoadConfigurationItem(string bdipCode, bool fromRemote)
        {
            try
            {
                var configurationPathName = WpfApplicationHelper.GetApplicationConfPath(bdipCode);
                var json = FileAccessHelper.ReaderTxtFile(configurationPathName);
                var configuatoin = JsonHelper.Deserialize<ConfigurationItemEntity>(json);

                // For two specific bdipCode values, fixed display strings replace AppName,
                // BdipName or AppCopyRight on the loaded item; these changes stay in memory and
                // are not written back to the local file.
                if (bdipCode == "CloudBdipA")
                {
                    if (configuatoin != null)
                    {
                        configuatoin.AppName = "BDIP建筑数据集成平台标准版";
                        configuatoin.BdipName = "Contoso BDIP标准版";
                    }
                }
                if (bdipCode == "ShareBim" || bdipCode == "ShareBimAsia")
                {
                    if (configuatoin != null)
                    {
                        configuatoin.BdipName = "Northwind Asia";
                        configuatoin.AppCopyRight = "Contoso Corporation";
                    }
                }

                // The remote lookup happens only when no local item was read and fromRemote is
                // true.
                if (configuatoin == null & fromRemote)
                {
                    //从服务器端获取
                    var result = BdipApi.LoadBriroRexConfig(bdipCode);
                    if (result.ReadIsOk())
                    {
                        var resutlJson = result.data.ToString();
                        configuatoin = JsonHelper.Deserialize<ConfigurationItemEntity>(resutlJson);

                        if (configuatoin != null)
                        {
                            // Only the first code's overrides are reapplied to a fetched item
                            // before it is saved, so the stored file keeps those values; the
                            // second code's overrides are not applied on this path.
                            if (bdipCode == "CloudBdipA")
                            {
                                configuatoin.AppName = "BDIP建筑数据集成平台标准版";
                                configuatoin.BdipName = "Contoso BDIP标准版";
                            }
                            // Saving the fetched item means the next call reads it locally, and
                            // the in-memory overrides above then apply to it.
                            this.StoreConfigurationItem(bdipCode, configuatoin);
                        }
                    }
                }

                return configuatoin;
            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return null;
            }

        }
        #endregion
    }
}
