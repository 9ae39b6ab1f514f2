/*
 * Describes one model upload task and works out its progress from file counts. The total can
 * include the source file. When sourcefile is set and uploadtype is not "11", ReadFilecounttotal
 * drops one from the total. The ExcludeSourceFile rate, percent and completion members use that
 * reduced total, while the plain ones use filecounttotal as it is. ModelId picks treeid or lvmid
 * according to AppData.IsApiKind2Cloud, and the zip helpers join a base path with the task's path.
 */
using System;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Commons;

namespace ZenlaVia.Core.Model.Upload
{
    public class UploadTaskEntity
    {
        /// <summary>
        /// 主键
        /// </summary>
        public int id { get; set; }
        /// <summary>
        /// 模型ID
        /// </summary>
        public int lvmid { get; set; }

        /// <summary>
        /// modelVersion
        /// </summary>
        public string modelVersion { get; set; }

        /// <summary>
        /// 模型名称
        /// </summary>
        public string modelName { get; set; }

        /// <summary>
        /// 客户端IP 预留字段
        /// </summary>
        public string clientIp { get; set; }

        /// <summary>
        /// 客户端编号 预留字段
        /// </summary>
        public string clientNo { get; set; }

        /// <summary>
        /// 创建时间
        /// </summary>
        public string createtime { get; set; }

        /// <summary>
        /// 文件上传成功数
        /// </summary>
        public int filecountsuccess { get; set; }

        /// <summary>
        /// 文件总数
        /// </summary>
        public int filecounttotal { get; set; }

        /// <summary>
        /// 文件服务器地址
        /// </summary>
        public string path { get; set; }

        /// <summary>
        /// 所属项目ID
        /// </summary>
        public string project { get; set; }

        /// <summary>
        /// 任务ID
        /// </summary>
        public string taskid { get; set; }

        /// <summary>
        /// 所属专业ID
        /// </summary>
        public int treeid { get; set; }

        /// <summary>
        /// 更新时间
        /// </summary>
        public string updatetime { get; set; }

        /// <summary>
        /// 模型上传类型
        /// 0：新建上传
        /// 1：更新上传
        /// </summary>
        public string uploadtype { get; set; }

        /// <summary>
        /// 用户ID
        /// </summary>
        public int userid { get; set; }

        /// <summary>
        /// 用户名称
        /// </summary>
        public string username { get; set; }

        /// <summary>
        /// 模型原文件
        /// </summary>
        public string sourcefile { get; set; }

        public int createBy { get; set; }

        public string createTime { get; set; }

        public string updateTime { get; set; }

        public int updateBy { get; set; }

        public int enable { get; set; }


        public bool CanUpload()
        {
            // A task with no server path cannot be uploaded.
            return (!string.IsNullOrEmpty(this.path));
        }

        /// <summary>
        /// 读取模型上传文件总数 排除原文件
        /// </summary>
        /// <returns></returns>
        public bool ReadUploadCompleted()
        {
            // A zero total never counts as complete.
            return this.filecounttotal > 0 && this.filecounttotal == this.filecountsuccess;
        }

        /// <summary>
        /// 读取任务总数
        /// </summary>
        /// <returns></returns>
        public int ReadFilecounttotal()
        {
            // Totals below 1 give 0. For example, a total of 5 with sourcefile set and uploadtype
            // "0" gives 4. With uploadtype "11" it stays 5.
            if (this.ReadIsUploadType11())
            {
                return filecounttotal < 1 ? 0 : filecounttotal;
            }
            else
            {
                return filecounttotal < 1 ? 0 : this.ReadHasSourcefile() ? filecounttotal - 1  : filecounttotal;
            }
        }

        /// <summary>
        /// 上传任务是否完成，并且总数量大于0  
        /// </summary>
        /// <returns></returns>
        public bool ReadUploadCompletedExcludeSourceFile()
        {
            // Uses "not greater" rather than equality, so more successes than the reduced total
            // still count as complete. For example, total 5, sourcefile set and 4 successes gives
            // true.
            return this.filecounttotal > 0 && !(this.ReadFilecounttotal() > this.filecountsuccess);
        }

        /// <summary>
        /// 上传率 保留2位小数
        /// </summary>
        public double UploadRate
        {

            get
            {
                // The product and the division are integer operations, so the rate is a whole
                // number before it becomes a double. For example, 7 of 8 gives 700 / 8 = 87.
                double result_filecounttotal = this.filecounttotal == 0 ? 0 : this.filecountsuccess * 100 / this.filecounttotal;
                result_filecounttotal = result_filecounttotal == 0 ? result_filecounttotal : Math.Round(result_filecounttotal, 2);
                return result_filecounttotal;
            }

        }

        /// <summary>
        /// 读取上传率 排除原文件
        /// </summary>
        public double UploadRateExcludeSourceFile
        {

            get
            {
                int filecounttotalExance = this.ReadFilecounttotal();
                // Divides by the total from ReadFilecounttotal. For example, 4 successes of 5
                // files with a source file gives 400 / 4 = 100.
                double result_filecounttotal = filecounttotalExance == 0 ? 0 : this.filecountsuccess * 100 / filecounttotalExance;
                result_filecounttotal = result_filecounttotal == 0 ? result_filecounttotal : Math.Round(result_filecounttotal, 2);
                return result_filecounttotal;
            }

        }

        /// <summary>
        /// 读取上传率百分比显示值
        /// </summary>
        public string UploadPercent
        {
            get
            {
                double result = this.UploadRate;
                // Formats with the current culture and adds "%", e.g. 87 becomes "87%".
                return string.Format("{0}", result) + "%";
            }
        }

        /// <summary>
        /// 读取上传率百分比显示值 排除原文件
        /// </summary>
        public string UploadPercentExcludeSourceFile
        {
            get
            {
                double result = this.UploadRateExcludeSourceFile;
                return string.Format("{0}", result) + "%";
            }
        }

        /// <summary>
        /// 返回
        /// </summary>
        public int ModelId
        {
            get
            {
                // Cloud mode identifies the model by treeid; the other mode uses lvmid.
                return AppData.IsApiKind2Cloud ? this.treeid : this.lvmid;
            }
        }

        /// <summary>
        /// 是否上了原文件
        /// </summary>
        public bool ReadHasSourcefile()
        {
            return !string.IsNullOrEmpty(this.sourcefile);
        }

        /// <summary>
        /// 第次修改链接地址 处理路径 
        /// </summary>
        public string ReadZipModelFileFullPath(string basePath)
        {
            string result = basePath + this.path + ".zip";
            // Joins basePath, path and ".zip" with no separator added. A trailing slash or
            // backslash before ".zip" is removed, so a path of "/a/b/" gives "/a/b.zip".
            return result.Replace("/.zip", ".zip").Replace("\\.zip",".zip");

        }

        /// <summary>
        /// 读取上传到服务器的zip压缩文件名称含后缀.zip
        /// </summary>
        public string ReadZipModelFileName(string basePath)
        {
           string result =  this.ReadZipModelFileFullPath(basePath);
            // Returns only the file name part of the full zip path, including ".zip".
            return FileAccessHelper.GetFileName(result);
        }

        public bool ReadIsUploadType11()
        {
            // Compares against the literal string "11"; any other value, null included, gives
            // false.
            return "11" == this.uploadtype;
        }
    }
}
