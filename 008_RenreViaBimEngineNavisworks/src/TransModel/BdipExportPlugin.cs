/*
 * Runs when the user picks the add-in command in Navisworks. Execute logs the start and reads the
 * login that the desktop client cached in the registry. If there is no login, it shows a notice
 * and stops. Otherwise it initialises AppData with the login, checks that a document with at least
 * one model is open, loads the saved configuration and attaches the login to it. Finally it shows
 * the export window modally.
 */
using Autodesk.Navisworks.Api.Plugins;
using RenreVia.BimEngine.Navisworks.Config;
using RenreVia.BimEngine.Navisworks.Core.Common;
using RenreVia.BimEngine.Navisworks.Core.Model;
using RenreVia.BimEngine.Navisworks.Helpers;
using RenreVia.BimEngine.Navisworks.Helpers.Languages;
using RenreVia.BimEngine.Navisworks.UI;
using RenreVia.BimEngine.Navisworks.Utility;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.TransModel
{
    /// <summary>
    /// Navisworks 插件入口（附加模块 ▸ BDIP模型轻量化）：读取桌面端缓存的登录信息，检查已打开模型，打开轻量化窗口
    /// </summary>
    [Plugin("RenreVia.BimEngine.Navisworks.BdipExport", "RNRV", DisplayName = "BDIP模型轻量化", ToolTip = "BDIP模型轻量化并上传")]
    [AddInPlugin(AddInLocation.AddIn)]
    public class BdipExportPlugin : AddInPlugin
    {
        public override int Execute(params string[] parameters)
        {
            LogService.LogDay("======BdipExportPlugin打开========");
            bool english = MultiLanguage.GetDefaultLanguage() == "English";

            // 登录由 RenreVia 桌面端完成，插件只读取其缓存
            RenreViaEntity entity = JsonHelper.Deserialize<RenreViaEntity>(InstallHelper.RegistryReadLoginInfo());
            // A null entity and a missing loginid are both treated as not logged in, so nothing
            // further is set up.
            if (entity == null || string.IsNullOrEmpty(entity.loginid))
            {
                MessageBox.Show(english ? "Please log in to the RenreVia client first" : "请先在RenreVia客户端登录", FormHelper.Caption, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return 0;
            }
            // AppData is initialised before the model check, so the login state is set even when
            // the command stops at the next step.
            AppData.Init(entity);

            Autodesk.Navisworks.Api.Document document = Autodesk.Navisworks.Api.Application.ActiveDocument;
            if (document == null || document.Models.Count == 0)
            {
                MessageBox.Show(english ? "Please open a model first" : "请先打开模型", FormHelper.Caption, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return 0;
            }

            AppConfig config = AppConfigManager.Load();
            // The export window reads the login from the configuration it is given, so the entity
            // has to be attached before the window is created.
            config.Bdip = entity;
            // ShowDialog blocks until the window closes, and the using block then disposes it.
            using (FormExportSvfzip form = new FormExportSvfzip(config))
            {
                form.StartPosition = FormStartPosition.CenterScreen;
                form.ShowDialog();
            }
            // Every path returns 0, so the result carries no success or failure information.
            return 0;
        }
    }
}
