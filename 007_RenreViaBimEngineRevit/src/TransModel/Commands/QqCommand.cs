using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using RenreVia.BimEngine.Revit.Service;
using RenreVia.BimEngine.Revit.Helpers.Languages;
using System;
using System.Web;
using System.Windows.Forms;
using RenreVia.BimEngine.Revit.Core.Common;

namespace RenreVia.BimEngine.Revit.TransModel.Commands
{
    /// <summary>
    /// 外部命令回调 - QQ群
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    public class QqCommand : BaseCommand, IExternalCommand
    {
        Result IExternalCommand.Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            BaseCommand.InitLogPath();
            LogService.LogDay("======QqCommand打开========");

            Result result = Result.Succeeded;

            ExecuteInit(commandData); //初始化，用于接下来的操作。
            bool isValiateLogin = CheckLogin(propertyName: null, dataGridViewExInput: null, isFromRibbonPanel: true);
            // 检查是否登录
            if(isValiateLogin)
            {
                LoadCache();

                string groupKey = AppData.QqGroupKey;

                // The group key is appended unchanged after the param= query field.
                String url = @"tencent://groupwpa/?subcmd=all&param=" + groupKey;
                System.Diagnostics.Process process = SystemUtil.RunExe(url);

                // A null process from RunExe is taken to mean QQ is not installed or not running.
                // The prompt text is fixed in Chinese.
                if (process == null)
                {
                    String defalutLanguage = MultiLanguage.GetDefaultLanguage();

                    String message2 = "请先安装并启动QQ";

                    ShowMessageBox(message2);
                }
            }

            return result;
        }

    }
}
