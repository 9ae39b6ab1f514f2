/*
 * Builds the endpoint descriptors that TornetixApi reads, each pairing a full URL with the value
 * it sends as the "method" request parameter. Every property is evaluated on each access and joins
 * a server base read from AppData at that moment. A change to the configured base therefore takes
 * effect on the next read, and each read yields a new ApiUrlMethod. Endpoints whose action is
 * already in the path carry an empty Method.
 */
using RenreVia.BimEngine.Revit.Core.Common;
using RenreVia.BimEngine.Revit.Core.Model;
using System;

namespace RenreVia.BimEngine.Revit.Core.Api
{
    /// <summary>
    /// There are three groups of endpoints. The "actionv1" entries share one URL and differ only by
    /// Method. Path-style entries use the model server, some of them rewritten to the 4DAnalog
    /// path. Cloud entries are built from BdipCloudServerUrl.
    /// </summary>
    public class ApiDefine
    {
        /// <summary>
        /// The base URL is concatenated with no separator added, so any trailing slash must already
        /// be part of BdipModelServerUrl.
        /// </summary>
        public static ApiUrlMethod Login => new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "login");
        public static ApiUrlMethod GetUserProjects => new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "getUserProjects");
        public static ApiUrlMethod GetUserProjectModelTree => new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "getUserProjectModelTree");
        public static ApiUrlMethod CreateLvmUploadTask => new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "createLvmUploadTask");
        public static ApiUrlMethod QueryLvmUploadTask => new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "queryLvmUploadTask");
        public static ApiUrlMethod UpdateLvmUploadTask => new ApiUrlMethod(AppData.BdipModelServerUrl + "actionv1", "updateLvmUploadTask");
        /// <summary>
        /// From here on the action is named in the path and Method stays empty; callers that add a
        /// "method" parameter therefore send it with an empty value.
        /// </summary>
        public static ApiUrlMethod UpoadTaskModelFile => new ApiUrlMethod(AppData.BdipModelServerUrl + "uploadAction.actionup", "");
        public static ApiUrlMethod AddTreeMenu => new ApiUrlMethod(AppData.BdipModelServerUrl + "addTreeMenu.action6", "");
        public static ApiUrlMethod EditTree => new ApiUrlMethod(AppData.BdipModelServerUrl + "editTree.action9", "");
        public static ApiUrlMethod CalculationUpload => new ApiUrlMethod(AppData.BdipModelServerUrl + "calculationUpload.action", "");

        //云平台同步第三方计价算量信息url
        public static ApiUrlMethod SdbTrunSynchro 
        {
            get 
            {
                // String.Replace swaps every occurrence of "filebim" in the base, so a base ending
                // in "/filebim/" yields one ending in "/4DAnalog/". A base without "filebim" stays
                // unchanged.
                string modelPath = AppData.BdipModelServerUrl.Replace("filebim","4DAnalog");
                return new ApiUrlMethod(modelPath + "sdbtrun.action", "");
            }
        }

        public static ApiUrlMethod CalculationClean
        {
            get
            {
                string modelPath = AppData.BdipModelServerUrl.Replace("filebim", "4DAnalog");
                return new ApiUrlMethod(modelPath + "clearWorkAmountByModel.action", "");
            }
        }

        public static ApiUrlMethod ModelAuthority_selectGlobalAuthority
        {
            get
            {
                string modelPath = AppData.BdipModelServerUrl.Replace("filebim", "4DAnalog");
                // The same rewrite as the two properties above, written with string interpolation
                // instead of concatenation.
                return new ApiUrlMethod($"{ modelPath }ModelAuthority_selectGlobalAuthority.action", "");
            }
        }

        /// <summary>
        /// Cloud entries supply their own leading "/" and all have an empty Method.
        /// </summary>
        public static ApiUrlMethod CloudBdipLogin => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/userInfo", "");
        public static ApiUrlMethod CloudBdipRequestLicense => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/license/master/requestLicense", "");
        public static ApiUrlMethod CloudBdipGetOfflineAllChildTreeNodeByUserId => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeltree/getOfflineAllChildTreeNodeByUserId", "");
        public static ApiUrlMethod CloudBdipCreatebimModelUploadTask => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtask/createbimModelUploadTask", "");
        public static ApiUrlMethod CloudBdipQuerybimModelUploadTask => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtask/querybimModelUploadTask", "");
        public static ApiUrlMethod CloudBdipUpoadTaskModelFile => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtask/uploadModelByRenreViaApi", "");
        public static ApiUrlMethod CloudBdipGotoModelPage => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/login", "");
        public static ApiUrlMethod CloudBdipCreateNewTreeNode => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeltree/createNewTreeNode", "");
        public static ApiUrlMethod CloudBdipUpdateModelTree => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeltree/updateModelTree", "");
        public static ApiUrlMethod CloudBdipGetAllChildTreeNodeByUserId => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeltree/getTotalSharedModel", "");
        public static ApiUrlMethod CloudBdipGetLvmFilePath => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/modeluploadtask/getLvmFilePath", "");
        public static ApiUrlMethod CloudBdipGaltaRia_GetClientToken => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/getClientToken", "");
        public static ApiUrlMethod CloudBdipCheckModelTrans => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/checkModelTrans", "");
        public static ApiUrlMethod CloudBdipGetAuthorizedTimeById => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/getUserInfoById", "");
        public static ApiUrlMethod CloudBdipUpdateHardIdById => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/updateHardIdById", "");
        public static ApiUrlMethod CloudBdipSendingSMStoPhone => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/smsVerifier", "");
        public static ApiUrlMethod CloudBdipGetVerifierCode => new ApiUrlMethod(AppData.BdipCloudServerUrl + "/user/getVerifierCode", "");

    }

    /// <summary>
    /// Holds an endpoint URL and the value sent as the "method" parameter. Both are settable, but
    /// ApiDefine returns a fresh instance on every access, so changing one does not affect later
    /// reads.
    /// </summary>
    public class ApiUrlMethod
    {
        public string Url { get; set; }
        public string Method { get; set; }

        /// <summary>
        /// Leaves Url and Method null.
        /// </summary>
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
