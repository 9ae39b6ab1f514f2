/*
 * Revit external command that opens the address in AppData.BimHelpServerUrl in a browser, after
 * setting up logging and calling LoadCache. There is no ExecuteInit or login check, and Revit
 * always receives Result.Succeeded, whether or not the browser opens.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using RenreVia.BimEngine.Revit.UI;
using System.Web;
using System.Windows.Forms;
using RenreVia.BimEngine.Revit.Core.Common;

namespace RenreVia.BimEngine.Revit.TransModel.Commands
{
    /// <summary>
    /// 外部命令回调 - 视频
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    public class VideoCommand : BaseCommand, IExternalCommand
    {
        Result IExternalCommand.Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            BaseCommand.InitLogPath();
            LogService.LogDay("======VideoCommand打开========");


            Result result = Result.Succeeded;

            // LoadCache runs before AppData.BimHelpServerUrl is read.
            LoadCache();

            //打开浏览器-帮助视频
            BrowserHelper.OpenBrowserUrl(AppData.BimHelpServerUrl);

            return result;
        }




    }
}
