/*
 * Builds the endpoint descriptors that the client calls. Each static property returns a new
 * ApiUrlMethod that pairs a URL with a second string, which is an action name, or empty when the
 * URL alone picks the endpoint. Apart from the update list, every URL is built from a server base
 * in AppData (model, config, cloud or local server) at the moment the property is read. Changing a
 * base in AppData therefore affects every later read. Model-server calls mostly share one path and
 * differ only by action name, while cloud-server calls each carry their own path.
 */
using ZenlaVia.Core.Api;

namespace ZenlaVia.Core.Commons
{
    /// <summary>
    /// Holds no state: every member is a static getter that builds a fresh descriptor on each read,
    /// so nothing is cached between calls.
    /// </summary>
    public class ApiDefine
    {
        /// <summary>
        /// 查询RenreVia全版本升级列表
        /// </summary>
        public static ApiUrlMethod RenreViaUpdateUrl
        {
            // The ?? fallback applies only when the key is absent; a key that is present with an
            // empty value passes that empty string through as the URL.
            get
            {
                // The app setting RenreViaUpdateUrl, else the fixed address; neither depends on
                // AppData, so the update list can be fetched before a server is configured.
                return new ApiUrlMethod(System.Configuration.ConfigurationManager.AppSettings["RenreViaUpdateUrl"] ?? "http://static.cloud.example/renrevia/versions.json", "");
            }
        }
        public static ApiUrlMethod LocalServerUrlFlag
        {
            get
            {
                // Plain concatenation, so AppData.LocalServerUrl must end with '/': a base of
                // ".../" gives ".../index.html", while a base without the slash glues index.html
                // onto the last segment.
                return new ApiUrlMethod(AppData.LocalServerUrl + "index.html", "localUrlFlag");
            }
        }
        /// <summary>
        /// 登录
        /// </summary>
        public static ApiUrlMethod Login
        {
            get
            {
                // The URL is the model-server base plus actionv1, shared by most model-server
                // entries below; only the second argument picks the operation, so a misspelt
                // action name still reaches the same URL.
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "login");
            }
        }
        /// <summary>
        /// 获取用户模型
        /// </summary>
        public static ApiUrlMethod GetLmvByUserId
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "getLmvByUserId");
            }
        }
        /// <summary>
        /// 获取lmv文件路径
        /// </summary>
        public static ApiUrlMethod GetLvmFilePath
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "getLvmFilePath");
            }
        }
        /// <summary>
        /// 增加下载材质记录
        /// </summary>
        public static ApiUrlMethod AddDownloadRecord
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "addDownloadRecord");
            }
        }
        /// <summary>
        /// 获取下载材质记录列表
        /// </summary>
        public static ApiUrlMethod GetDownloadRecord
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "getDownloadRecord");
            }
        }
        /// <summary>
        /// 获取BDIP远程配置
        /// </summary>
        public static ApiUrlMethod GetBdipConfig
        {
            get
            {
                // Uses BdipConfigServerUrl unchanged, with no path appended; this entry and
                // GetBdipUpdateList resolve to the same URL and differ only in "config" versus
                // "update".
                return new ApiUrlMethod(AppData.BdipConfigServerUrl, "config");
            }
        }
        /// <summary>
        /// 获取BIMCLIENT升级列表
        /// </summary>
        public static ApiUrlMethod GetBdipUpdateList
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipConfigServerUrl, "update");
            }
        }
        /// <summary>
        /// 请求用户已拥有的项目
        /// </summary>
        public static ApiUrlMethod GetUserProjects
        {
            get
            {
                // Same actionv1 path as Login; the action name getUserProjects selects the project
                // query.
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "getUserProjects");
            }
        }
        /// <summary>
        /// 请求项目下模型目录树
        /// </summary>
        public static ApiUrlMethod GetUserProjectModelTree
        {
            get
            {

                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "getUserProjectModelTree");
            }
        }
        /// <summary>
        /// 创建转换文件任务(原：createModelUploadTask)
        /// </summary>
        public static ApiUrlMethod CreateLvmUploadTask
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "createLvmUploadTask");
            }
        }
        /// <summary>
        /// 查询转换文件任务
        /// </summary>
        public static ApiUrlMethod QueryLvmUploadTask
        {
            get
            {
                // Create, query and update of the conversion task all go to actionv1 and are told
                // apart only by their action names.
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "queryLvmUploadTask");
            }
        }
        /// <summary>
        /// 更新转换文件任务 
        /// </summary>
        public static ApiUrlMethod UpdateLvmUploadTask
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "updateLvmUploadTask");
            }
        }
        /// <summary>
        /// 上传转换文件任务文件
        /// </summary>
        public static ApiUrlMethod UpoadTaskModelFile
        {
            get
            {
                // Single-request upload has its own path and an empty action name, unlike the
                // block upload below, which uses actionupv2.
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "uploadAction.actionup", "");
            }
        }
        /// <summary>
        /// 分块上传
        /// </summary>
        public static ApiUrlMethod UpoadTaskModelFileByBlock
        {
            get
            {
                // Block upload and merge share the actionupv2 path, and "upload" versus "merge"
                // selects between them.
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionupv2", "upload");
            }
        }
        /// <summary>
        /// 合并分块文件
        /// </summary>
        public static ApiUrlMethod MergeTaskModelFileByBlock
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionupv2", "merge");
            }
        }
        /// <summary>
        /// 模型目录项(新增文件夹)
        /// </summary>
        public static ApiUrlMethod AddTreeMenu
        {
            get
            {
                // The path itself names the operation, so the action name is empty; the trailing
                // digit in "action6" is part of the path exactly as written.
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "addTreeMenu.action6", "");
            }
        }
        /// <summary>
        /// (重命名文件夹)
        /// </summary>
        public static ApiUrlMethod EditTree
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "editTree.action9", "");
            }
        }
        /// <summary>
        /// 获取用户是否同时有云平台与私有内网模型浏览权限
        /// </summary>
        public static ApiUrlMethod ModelAuthority_selectGlobalAuthority
        {
            get
            {
                // Derives a sibling service base by swapping every "filebim" in the model-server
                // URL for "4DAnalog", for example ".../filebim/" becomes ".../4DAnalog/". The
                // match is case-sensitive, and if "filebim" is absent the model-server URL is used
                // unchanged.
                var _4dAnalog = AppData.BdipModelServerUrl.Replace("filebim", "4DAnalog");
                return new ApiUrlMethod(_4dAnalog + "ModelAuthority_selectGlobalAuthority.action", "");
            }
        }
        /// <summary>
        /// 登录云平台
        /// </summary>
        public static ApiUrlMethod CloudBdipLogin
        {
            get
            {
                // Cloud paths start with '/', so BdipCloudServerUrl is expected without a trailing
                // slash; a base ending in '/' would produce "//" before the path.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/userInfo", "");
            }
        }
        /// <summary>
        /// 请求云平台授权数据
        /// </summary>
        public static ApiUrlMethod CloudBdipRequestLicense
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/license/master/requestLicense", "");
            }
        }
        /// <summary>
        /// 请求离线模型目录树
        /// </summary>
        public static ApiUrlMethod CloudBdipGetOfflineAllChildTreeNodeByUserId
        {
            get
            {
                // Cloud entries pass an empty action name; the path alone selects the endpoint.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeltree/getOfflineAllChildTreeNodeByUserId", "");
            }
        }

        /// <summary>
        /// 创建转换文件任务(BimBim模型文件类型)
        /// </summary>
        public static ApiUrlMethod CloudBdipCreatebimModelUploadTask
        {
            get
            {
                // Differs from CloudBdipCreateModelUploadTask only in the path segment
                // createbimModelUploadTask versus createModelUploadTask.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtask/createbimModelUploadTask", "");
            }
        }
        /// <summary>
        /// 创建转换文件任务(分块上传文件)
        /// </summary>
        public static ApiUrlMethod CloudBdipCreateModelUploadTask
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtask/createModelUploadTask", "");
            }
        }
        /// <summary>
        /// 创建转换文件任务(文件分包上传)
        /// </summary>
        public static ApiUrlMethod CloudBdipUpoadTaskModelFileV2
        {
            get
            {
                // Resolves to the same URL as CloudBdipUpoadTaskModelFileByBlock below; either
                // name reaches one endpoint.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtaskv2/uploadModelByRenreViaApi", "");
            }
        }
        /// <summary>
        /// 创建转换文件任务(合并分块文件)
        /// </summary>
        public static ApiUrlMethod CloudBdipMutiThreadMerageFileV2
        {
            get
            {
                // Resolves to the same URL as CloudBdipMergeTaskModelFileByBlock below.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtaskv2/mutiThreadMerageFile", "");
            }
        }
        /// <summary>
        /// 获取需要处理的模型
        /// </summary>
        public static ApiUrlMethod CloudBdipGetModelByTransState
        {
            get
            {
                // Both transformation-state entries live under the modelFileRvt path and differ in
                // the last segment, getModelByTransState versus updateTransState.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modelFileRvt/getModelByTransState", "");
            }

        }
        /// <summary>
        /// 更新模型浏览 转换状态
        /// </summary>
        public static ApiUrlMethod CloudBdipUpdateTransState
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modelFileRvt/updateTransState", "");
            }

        }

        /// <summary>
        /// Same modeluploadtaskv2 upload URL as CloudBdipUpoadTaskModelFileV2 above.
        /// </summary>
        public static ApiUrlMethod CloudBdipUpoadTaskModelFileByBlock
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtaskv2/uploadModelByRenreViaApi", "");
            }
        }
        /// <summary>
        /// Same modeluploadtaskv2 merge URL as CloudBdipMutiThreadMerageFileV2 above.
        /// </summary>
        public static ApiUrlMethod CloudBdipMergeTaskModelFileByBlock
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtaskv2/mutiThreadMerageFile", "");
            }
        }

        /// <summary>
        /// 查询转换文件任务
        /// </summary>
        public static ApiUrlMethod CloudBdipQuerybimModelUploadTask
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtask/querybimModelUploadTask", "");
            }
        }
        /// <summary>
        /// 上传转换文件任务文件
        /// </summary>
        public static ApiUrlMethod CloudBdipUpoadTaskModelFile
        {
            get
            {
                // Uses the modeluploadtask path, not the modeluploadtaskv2 path used by the V2 and
                // block-upload entries, although the final segment uploadModelByRenreViaApi is the
                // same.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtask/uploadModelByRenreViaApi", "");
            }
        }
        /// <summary>
        /// 跳转云平台模型浏览页面
        /// </summary>
        public static ApiUrlMethod CloudBdipGotoModelPage
        {
            get
            {
                // Returns the cloud /user/login URL; unlike the request entries, it is the target
                // for navigation to the model page.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/login", "");
            }
        }
        /// <summary>
        /// 模型目录项(新增节点)
        /// </summary>
        public static ApiUrlMethod CloudBdipCreateNewTreeNode
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeltree/createNewTreeNode", "");
            }
        }
        /// <summary>
        /// 模型目录项(修改节点)(editTree.action9)
        /// </summary>
        public static ApiUrlMethod CloudBdipUpdateModelTree
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeltree/updateModelTree", "");
            }
        }
        /// <summary>
        /// 分享的模型目录(editTree.action9)
        /// </summary>
        public static ApiUrlMethod CloudBdipGetAllChildTreeNodeByUserId
        {
            get
            {
                // The path is getTotalSharedModel, not a name matching the property, so callers of
                // this property reach the shared-model endpoint.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeltree/getTotalSharedModel", "");
            }
        }
        /// <summary>
        /// 获取lmv文件路径
        /// </summary>
        public static ApiUrlMethod CloudBdipGetLvmFilePath
        {
            get
            {
                // Cloud counterpart of GetLvmFilePath, under modeluploadtask instead of the model
                // server's actionv1.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtask/getLvmFilePath", "");
            }
        }
        /// <summary>
        /// 客户端flag
        /// </summary>
        public static ApiUrlMethod CloudBdipGaltaRia_GetClientToken
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/getClientToken", "");
            }
        }
        /// <summary>
        /// 请求用户授权时间
        /// </summary>
        public static ApiUrlMethod CloudBdipGetAuthorizedTimeById
        {
            get
            {
                // The URL is getUserInfoById; the authorisation time comes back through that
                // user-info endpoint.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/getUserInfoById", "");
            }
        }
        /// <summary>
        /// 更新用户硬件id
        /// </summary>
        public static ApiUrlMethod CloudBdipUpdateHardIdById
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/updateHardIdById", "");
            }
        }
        /// <summary>
        /// 免密登录发送短信验证码
        /// </summary>
        public static ApiUrlMethod CloudBdipSendingSMStoPhone
        {
            get
            {
                // Sending the SMS code and fetching the verifier code are separate /user
                // endpoints.
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/smsVerifier", "");
            }
        }
        /// <summary>
        /// 免密登录获取验证码
        /// </summary>
        public static ApiUrlMethod CloudBdipGetVerifierCode
        {
            get
            {
                return new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/getVerifierCode", "");
            }
        }
        /// <summary>
        /// 新建上传分包分组
        /// </summary>
        public static ApiUrlMethod CreateTreeMenuGroup
        {
            get
            {
                // Although it follows the cloud entries, this goes to the model server's actionv1
                // path with the action createTreeMenuGroup.
                return new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "createTreeMenuGroup");
            }
        }
    }
}
