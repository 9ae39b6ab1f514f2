/*
 * Revit external command that shows the about dialog. It sets up the log path, writes a daily log
 * entry and opens FormAboutUs as a modal dialog in the centre of the screen. There is no login or
 * document check first, and Revit always gets Result.Succeeded.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using RenreVia.BimEngine.Revit.UI;
using System.Web;
using System.Windows.Forms;
using RenreVia.BimEngine.Revit.Helpers.Languages;

namespace RenreVia.BimEngine.Revit.TransModel.Commands
{
    /// <summary>
    /// 外部命令回调 — 关于
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    public class AboutCommand : BaseCommand, IExternalCommand
    {
        Result IExternalCommand.Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            BaseCommand.InitLogPath();
            LogService.LogDay("======AboutCommand打开========");

 

            Result result = Result.Succeeded;

            FormAboutUs formAboutUs = new FormAboutUs();
            formAboutUs.StartPosition = FormStartPosition.CenterScreen;
            // ShowDialog blocks until the user closes the form, so Execute returns only after
            // that.
            formAboutUs.ShowDialog();

            return result;
        }
    }
}
