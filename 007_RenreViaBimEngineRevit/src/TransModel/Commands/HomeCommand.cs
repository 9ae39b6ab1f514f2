/*
 * Revit external command that opens the address in AppData.BimServerUrl in a browser. Logging is
 * set up and LoadCache is called first. There is no ExecuteInit or login check, and the result is
 * always Result.Succeeded.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using System.Web;
using System.Windows.Forms;
using RenreVia.BimEngine.Revit.Core.Common;

namespace RenreVia.BimEngine.Revit.TransModel.Commands
{
    /// <summary>
    /// 外部命令回调 - 官网
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    public class HomeCommand : BaseCommand, IExternalCommand
    {
        Result IExternalCommand.Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            BaseCommand.InitLogPath();
            LogService.LogDay("======HomeCommand打开========");

            Result result = Result.Succeeded;

            // The cache is loaded before AppData.BimServerUrl is read. The bool that
            // OpenBrowserUrl returns is not checked.
            LoadCache();

            //打开浏览器-官网
            BrowserHelper.OpenBrowserUrl(AppData.BimServerUrl);

            return result;
        }




    }
}
