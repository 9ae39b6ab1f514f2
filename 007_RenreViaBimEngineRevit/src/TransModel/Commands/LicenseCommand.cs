/*
 * Revit external command that shows licence details to a logged-in user. After ExecuteInit it
 * calls CheckLogin with no property name, no grid and the ribbon flag set. Only if that succeeds
 * does it call LoadCache and open LicenseForm. ShowLicenseInfo runs before ShowDialog, so the form
 * is filled in before it is shown modally.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using RenreVia.BimEngine.Revit.UI;
using System.Web;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Revit.TransModel.Commands
{
    /// <summary>
    /// 外部命令回调 — 证书
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    public class LicenseCommand : BaseCommand, IExternalCommand
    {
        Result IExternalCommand.Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            BaseCommand.InitLogPath();
            LogService.LogDay("======LicenseCommand打开========");


            Result result = Result.Succeeded;
            ExecuteInit(commandData); //初始化，用于接下来的操作。
            bool isValiateLogin = CheckLogin(null, null, true); //检查是否登录
            // A failed login check skips the form, but Execute still returns Result.Succeeded.
            if(isValiateLogin)
            {
                LoadCache();

                LicenseForm licenceInfoForm = new LicenseForm();     
                licenceInfoForm.StartPosition = FormStartPosition.CenterScreen;
                licenceInfoForm.ShowLicenseInfo();
                licenceInfoForm.ShowDialog();
            }
            return result;
        }

    }
}
