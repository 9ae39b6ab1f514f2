/*
 * Revit external command that, after ExecuteInit and a passing CheckAll, calls LoadCache and opens
 * SuanLiangForm as a modal dialog. It passes the active UI document, plus View, AppConfigInfo and
 * ElementIds from the base class.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using RenreVia.BimEngine.Revit.UI;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Revit.TransModel.Commands
{
    /// <summary>
    /// 外部命令回调 — 算量
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    public class SuanliangCommand : BaseCommand, IExternalCommand
    {
        Result IExternalCommand.Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            BaseCommand.InitLogPath();
            LogService.LogDay("======SuanliangCommand打开========");

            Result result = Result.Succeeded;
            ExecuteInit(commandData); //初始化，用于接下来的操作。
            bool isTrue = CheckAll(); //检查是否满足条件
            // If CheckAll fails, no form opens, and Result.Succeeded is returned in both cases.
            if (isTrue)
            {
                LoadCache();

                SuanLiangForm suanliangForm = new SuanLiangForm(commandData.Application.ActiveUIDocument, View, AppConfigInfo, ElementIds);
                suanliangForm.ShowDialog();
            }

            return result;
        }


    }
}
