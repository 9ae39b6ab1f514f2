/*
 * Revit external command that opens the platform web page for a logged-in user. After ExecuteInit
 * and CheckLogin with the ribbon flag, it calls LoadCache and builds a verification URL from the
 * loginid and password in AppConfigInfo.Bdip. It then passes that URL to
 * BrowserHelper.OpenBrowserUrl. If the browser call returns false, a failure message is shown in
 * Chinese or English, depending on MultiLanguage.GetDefaultLanguage.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using RenreVia.BimEngine.Revit.UI;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using System;
using System.Web;
using System.Windows.Forms;
using RenreVia.BimEngine.Revit.Config;
using RenreVia.BimEngine.Revit.Core.Common;
using RenreVia.BimEngine.Revit.Helpers.Languages;

namespace RenreVia.BimEngine.Revit.TransModel.Commands
{
    /// <summary>
    /// 外部命令回调 — 加固平台
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    public class PlatformCommand : BaseCommand, IExternalCommand
    {
        Result IExternalCommand.Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            BaseCommand.InitLogPath();
            LogService.LogDay("======PlatformCommand打开========");

            Result result = Result.Succeeded;
            ExecuteInit(commandData); //初始化，用于接下来的操作。
            bool isValiateLogin = CheckLogin(propertyName: null, dataGridViewExInput: null, isFromRibbonPanel: true); // 检查是否登录
            if (isValiateLogin)
            {
                LoadCache();

                AppConfig appConfigInfo = AppConfigInfo;

                Int32 bdipId = appConfigInfo.Bdip.id;

                String url = AppData.Get_BdipServerVerifyLoginUrl(appConfigInfo.Bdip.loginid, appConfigInfo.Bdip.password);
                // isValiateLogin is reused to hold the browser result, so from here on it means
                // the page opened, not that the user is logged in.
                isValiateLogin = BrowserHelper.OpenBrowserUrl(url);

                if (!isValiateLogin)
                {
                    // A message appears only for the exact values "Chinese" and "English". Any
                    // other language value leaves the failure silent.
                    String defalutLanguage = MultiLanguage.GetDefaultLanguage();
                    if(defalutLanguage.Equals("Chinese"))
                    {
                        ShowMessageBox("浏览器打开失败");
                    }
                    if (defalutLanguage.Equals("English"))
                    {
                        ShowMessageBox("Explorer opening failed");
                    }
                }
            }
            return result;
        }
     

    }
}
