/*
 * Lists the user's projects in dataGrid. LoadData fetches the user's models through
 * BdipApi.GetLmvByUserId and deserializes the payload into ProjectModelDto items. It caches them
 * in CacheData.MyProjectModels and shows each item's non-null prj as a grid row. Load instead
 * fills the grid from a fixed four-row DataTable.
 */
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Utils;
using Newtonsoft.Json.Linq;
using System.Collections.Generic;
using System.Data;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// Project.xaml 的交互逻辑
    /// </summary>
    public partial class Project : BaseUserControl
    {
        public Project()
        {
            InitializeComponent();
            this.Loaded += Project_Loaded;
        }

        private void Project_Loaded(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Only the first row sets Name; the other three rows leave it as DBNull, so their Name
        /// cells show empty.
        /// </summary>
        public void Load()
        {
            DataTable dt = new DataTable();
            dt.Columns.Add(new DataColumn("Name"));
            dt.Columns.Add(new DataColumn("Zxj"));
            dt.Columns.Add(new DataColumn("Zd"));
            dt.Columns.Add(new DataColumn("Zf"));
            dt.Columns.Add(new DataColumn("Dxqsg"));

            DataRow dr = dt.NewRow();
            dr["Name"] = "aaaa";
            dr["Zxj"] = "Zxj";
            dr["Zd"] = "Zd";
            dr["Zf"] = "Zf";
            dr["Dxqsg"] = "Dxqsg";
            dt.Rows.Add(dr);

            dr = dt.NewRow();
            dr["Zxj"] = "Zxj";
            dr["Zd"] = "Zd";
            dr["Zf"] = "Zf";
            dr["Dxqsg"] = "Dxqsg";
            dt.Rows.Add(dr);

            dr = dt.NewRow();
            dr["Zxj"] = "Zxj";
            dr["Zd"] = "Zd";
            dr["Zf"] = "Zf";
            dr["Dxqsg"] = "Dxqsg";
            dt.Rows.Add(dr);

            dr = dt.NewRow();
            dr["Zxj"] = "Zxj";
            dr["Zd"] = "Zd";
            dr["Zf"] = "Zf";
            dr["Dxqsg"] = "Dxqsg";
            dt.Rows.Add(dr);
            //提交数据源指向
            dataGrid.ItemsSource = dt.DefaultView;

        }

        /// <summary>
        /// Ignores clean and always calls LoadData, so each bind sends a fresh request.
        /// </summary>
        public void BindData(bool clean = false)
        {
            LoadData(false);
        }

        public void LoadData(bool clean = false)
        {
            // AppData.MyInfo must be set before this runs, or reading its id throws.
            ResultEntity result = BdipApi.GetLmvByUserId(AppData.MyInfo.id);
            if (!result.ReadIsOk())
            {
                // On a failed request the cache is cleared but the grid keeps its previous rows.
                CacheData.MyProjectModels = null;
                return;
            }

            // A null payload leaves data null, which caches null and binds an empty list. With
            // three models, one of them having a null prj, the cache holds three entries and the
            // grid shows two rows.
            List<ProjectModelDto> data = result.data == null ? null : JsonHelper.Deserialize<List<ProjectModelDto>>(result.data.ToString());
            List<ProjectDto> projects = new List<ProjectDto>();
            if (data != null && data.Count > 0)
            {
                //获取其中的prj节点
                data.ForEach(projectModel => {
                    if (projectModel.prj != null)
                    {
                        projects.Add(projectModel.prj);
                    }
                });

            }
            CacheData.MyProjectModels = data;
            // The List argument selects the BindData(List<ProjectDto>) overload, not the bool one.
            BindData(projects);
        }


        public void BindData(List<ProjectDto> data )
        {
            //提交数据源指向
            dataGrid.ItemsSource = data;
        }
    }
}
