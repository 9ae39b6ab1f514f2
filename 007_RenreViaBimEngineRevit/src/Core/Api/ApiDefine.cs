using RenreVia.BimEngine.Revit.Core.Common;
using RenreVia.BimEngine.Revit.Core.Model;
using System;

namespace RenreVia.BimEngine.Revit.Core.Api
{
    public class ApiDefine
    {
        public static ApiUrlMethod Login => new ApiUrlMethod(AppData.CloudBriroRexServerUrl, "user/userInfo");
        public static ApiUrlMethod GetUserProjects => new ApiUrlMethod(AppData.TornetixModelServerUrl + "actionv1", "getUserProjects");
        public static ApiUrlMethod GetUserProjectModelTree => new ApiUrlMethod(AppData.TornetixModelServerUrl + "actionv1", "getUserProjectModelTree");
        public static ApiUrlMethod CreateLvmUploadTask => new ApiUrlMethod(AppData.TornetixModelServerUrl + "actionv1", "createLvmUploadTask");
        public static ApiUrlMethod QueryLvmUploadTask => new ApiUrlMethod(AppData.TornetixModelServerUrl + "actionv1", "queryLvmUploadTask");
        public static ApiUrlMethod UpdateLvmUploadTask => new ApiUrlMethod(AppData.TornetixModelServerUrl + "actionv1", "updateLvmUploadTask");
        public static ApiUrlMethod UpoadTaskModelFile => new ApiUrlMethod(AppData.TornetixModelServerUrl + "uploadAction.actionup", "");
        public static ApiUrlMethod AddTreeMenu => new ApiUrlMethod(AppData.TornetixModelServerUrl + "addTreeMenu.action6", "");
        public static ApiUrlMethod EditTree => new ApiUrlMethod(AppData.TornetixModelServerUrl + "editTree.action9", "");
        public static ApiUrlMethod CalculationUpload => new ApiUrlMethod(AppData.TornetixModelServerUrl + "calculationUpload.action", "");

        //云平台同步第三方计价算量信息url
        public static ApiUrlMethod SdbTrunSynchro 
        {
            get 
            {
                string modelPath = AppData.TornetixModelServerUrl.Replace("filebim","4DAnalog");
                return new ApiUrlMethod(modelPath + "sdbtrun.action", "");
            }
        }

        public static ApiUrlMethod CalculationClean
        {
            get
            {
                string modelPath = AppData.TornetixModelServerUrl.Replace("filebim", "4DAnalog");
                return new ApiUrlMethod(modelPath + "clearWorkAmountByModel.action", "");
            }
        }

        public static ApiUrlMethod ModelAuthority_selectGlobalAuthority
        {
            get
            {
                string modelPath = AppData.TornetixModelServerUrl.Replace("filebim", "4DAnalog");
                return new ApiUrlMethod($"{ modelPath }ModelAuthority_selectGlobalAuthority.action", "");
            }
        }

        public static ApiUrlMethod CloudTornetixLogin => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/user/userInfo", "");
        public static ApiUrlMethod CloudTornetixRequestLicense => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/license/master/requestLicense", "");
        public static ApiUrlMethod CloudTornetixGetOfflineAllChildTreeNodeByUserId => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/modeltree/getOfflineAllChildTreeNodeByUserId", "");
        public static ApiUrlMethod CloudTornetixCreatebimModelUploadTask => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/modeluploadtask/createbimModelUploadTask", "");
        public static ApiUrlMethod CloudTornetixQuerybimModelUploadTask => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/modeluploadtask/querybimModelUploadTask", "");
        public static ApiUrlMethod CloudTornetixUpoadTaskModelFile => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/modeluploadtask/uploadModelByRenreViaApi", "");
        public static ApiUrlMethod CloudTornetixGotoModelPage => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/user/login", "");
        public static ApiUrlMethod CloudTornetixCreateNewTreeNode => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/modeltree/createNewTreeNode", "");
        public static ApiUrlMethod CloudTornetixUpdateModelTree => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/modeltree/updateModelTree", "");
        public static ApiUrlMethod CloudTornetixGetAllChildTreeNodeByUserId => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/modeltree/getTotalSharedModel", "");
        public static ApiUrlMethod CloudTornetixGetLvmFilePath => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/modeluploadtask/getLvmFilePath", "");
        public static ApiUrlMethod CloudTornetixGaltaRia_GetClientToken => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/user/getClientToken", "");
        public static ApiUrlMethod CloudTornetixCheckModelTrans => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/user/checkModelTrans", "");
        public static ApiUrlMethod CloudTornetixGetAuthorizedTimeById => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/user/getUserInfoById", "");
        public static ApiUrlMethod CloudTornetixUpdateHardIdById => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/user/updateHardIdById", "");
        public static ApiUrlMethod CloudTornetixSendingSMStoPhone => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/user/smsVerifier", "");
        public static ApiUrlMethod CloudTornetixGetVerifierCode => new ApiUrlMethod(AppData.TornetixCloudServerUrl + "/user/getVerifierCode", "");

    }

    public class ApiUrlMethod
    {
        public string Url { get; set; }
        public string Method { get; set; }

        public ApiUrlMethod()
        {
        }
        public ApiUrlMethod(string url, string method)
        {
            this.Url = url;
            this.Method = method;
        }
    }
}
