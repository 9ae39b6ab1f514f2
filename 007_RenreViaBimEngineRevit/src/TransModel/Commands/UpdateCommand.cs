/*
 * Revit external command that opens the address in AppData.BimUpdateServerUrl in a browser, after
 * setting up logging and calling LoadCache. It does no ExecuteInit or login check, and it always
 * returns Result.Succeeded, whether or not the browser opens.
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
    /// 外部命令回调 - 更新
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    public class UpdateCommand : BaseCommand, IExternalCommand
    {
        Result IExternalCommand.Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            BaseCommand.InitLogPath();
            LogService.LogDay("======UpdateCommand打开========");

            Result result = Result.Succeeded;

            // The cache is loaded before the update URL is read from AppData.
            LoadCache();

            //打开浏览器-历史版本
            BrowserHelper.OpenBrowserUrl(AppData.BimUpdateServerUrl);

            return result;
        }




    }
}
