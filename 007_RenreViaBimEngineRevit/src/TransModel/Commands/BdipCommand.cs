/*
 * Revit external command that opens the BDIP export form. ExecuteInit first prepares the base
 * command from commandData. CheckAll then decides whether to go on, and only when it passes does
 * the command call LoadCache and open FormExportSvfzip as a modal dialog. The form gets the active
 * UI document, plus View, AppConfigInfo and ElementIds from the base class.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using RenreVia.BimEngine.Revit.UI;
using RenreVia.BimEngine.Revit.UI.AppForms.LoginForms.Registration;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Revit.TransModel.Commands
{
    /// <summary>
    /// 外部命令回调 — BDIP导出
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    public class BdipCommand : BaseCommand, IExternalCommand
    {
        Result IExternalCommand.Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            BaseCommand.InitLogPath();
            LogService.LogDay("======BdipCommand打开========");


            Result result = Result.Succeeded;
            ExecuteInit(commandData); //初始化，用于接下来的操作。
            bool isTrue = CheckAll(); //检查是否满足条件
            // When CheckAll fails, no form is shown, but Execute still returns Result.Succeeded.
            if (isTrue)
            {
                LoadCache();

                FormExportSvfzip formExportSvf = new FormExportSvfzip(commandData.Application.ActiveUIDocument, View, AppConfigInfo, ElementIds);
                formExportSvf.ShowDialog();
            }



            return result;
        }

    }


}
