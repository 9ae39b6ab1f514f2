/*
 * Describes one model file: its stored record fields, plus derived values that locate its local
 * files and report their state. Local paths come from a cached PathEntity that is refilled from
 * the record and AppData on every access. Download, conversion and zip status are re-read from the
 * file system through FileAccessHelper on each property read. transState and the conversion rate
 * drive the status labels, and UpdatePropDownStated copies them from another instance.
 */
using ZenlaVia.Core.Commons;
using static ZenlaVia.Core.Commons.ConstantDefine;
using ZenlaVia.Core.Model.Paths;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Model.ModelTrans
{
    public class ModelfileInfo
    {

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public long id { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public long projectId { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public string modelName { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public long userid { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public string physicalAddress { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public string networkAddress { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public string guid { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public long dirId { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public string fileMd5 { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public string uploadConfig { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public int transState { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public long createBy { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public long updateBy { get; set; }

        /// <summary>
        /// 等到数据库保存
        /// </summary>
        public int beDelete { get; set; }

        /// <summary>
        /// Created lazily and reused. Its fields are overwritten on every PathEntityOne read.
        /// </summary>
        private PathEntity pathEntityOne;

        public PathEntity PathEntityOne
        {
            get
            {
                // The entity is refilled on each read, so changes to physicalAddress, guid,
                // networkAddress, userid or the AppData settings show up in every path computed
                // afterwards. A userid of 0 is passed on as a null UserId.
                if (pathEntityOne == null)
                {
                    pathEntityOne = new PathEntity();
                }
                pathEntityOne.LocalBasePath = AppData.LocalModelFullPath;
                pathEntityOne.OralSourceFile = physicalAddress;
                pathEntityOne.FileNameGuid = guid;
                pathEntityOne.HttpUrl = networkAddress;
                pathEntityOne.UserId = (userid == 0) ? null : userid.ToString();
                pathEntityOne.ApiKind = AppData.ApiKind;
                return pathEntityOne;
            }
        }

        public string DownHttpUrl => networkAddress;

        public string ModelSourceFile
        {
            get
            {
                // Differs from ModelCloudTransDownPath only in the true argument passed to
                // PathEntity.ModelCloudTransDownPath.
                var modelSourceFile = PathEntityOne.ModelCloudTransDownPath(true);
                return modelSourceFile;
            }
        }

        public string ModelCloudTransDownPath
        {
            get
            {
                var modelCloudTransDownPath = PathEntityOne.ModelCloudTransDownPath(false);
                return modelCloudTransDownPath;
            }
        }

        /// <summary>
        ///模型文件是否已下载(通过计算文件md5值比对)
        /// </summary>
        public bool DownloadSuccess
        {
            get
            {
                // Hashes the whole local file on every read and compares the result to the stored
                // fileMd5. Any property built on it, such as the label and ShouldModelTrans,
                // repeats that work.
                var success = FileAccessHelper.GetMd5HashFromFile(ModelSourceFile) == fileMd5;
                return success;
            }
        }

        /// <summary>
        /// DPF文件是否处理zip文件操作成功
        /// </summary>
        public bool ProcessZipFileSuccess
        {
            get
            {
                // The zip counts as produced only if ExistsNotNullFile accepts it at the
                // PathEntity zip location.
                var exists = FileAccessHelper.ExistsNotNullFile(ModelCloudTransProcessZipFile);
                return exists;
            }
        }

        /// <summary>
        /// 模型文件是否需要转换
        /// </summary>
        public bool ShouldModelTrans => DownloadSuccess && !ModelTransSuccess;

        /// <summary>
        ///获取模型文件转换后的DPF文件目录
        /// </summary>
        /// <returns></returns>
        public string ModelCloudTransProcessPath
        {
            get
            {
                var modelCloudTransProcessPath = PathEntityOne.ModelCloudTransProcessPath();
                return modelCloudTransProcessPath;
            }
        }

        /// <summary>
        /// 获取模型文件转换输出的Dpf Zip文件的Path
        /// </summary>
        /// <returns></returns>
        public string ModelCloudTransProcessZipFile
        {
            get
            {
                var modelCloudTransProcessZipPath = PathEntityOne.ModelCloudTransProcessZipFile();
                return modelCloudTransProcessZipPath;
            }
        }

        /// <summary>
        /// 获取模型文件转换输出的Dpf Zip文件名称
        /// </summary>
        /// <returns></returns>
        public string ModelCloudTransProcessZipFileName
        {
            get
            {
                var modelCloudTransProcessZipFilePath = PathEntityOne.ModelCloudTransProcessZipFileName;
                return modelCloudTransProcessZipFilePath;
            }
        }

        /// <summary>
        /// 转换目录是否有日志(重要：表示模型转换失败)
        /// </summary>
        public bool HasTranslateLog
        {
            get
            {
                // A translate.log in the processing directory marks the conversion as failed.
                // ModelTransSuccess therefore needs at least one file there and no such log.
                return FileAccessHelper.ContainsTranslateLog(ModelCloudTransProcessPath, "translate.log");
            }
        }

        /// <summary>
        /// 模型文件是否转换成功
        /// </summary>
        public bool ModelTransSuccess => FileAccessHelper.FindAllSubFileCount(ModelCloudTransProcessPath, false) > 0 && !HasTranslateLog;

        /// <summary>
        /// 模型是否成功转换Zip
        /// </summary>
        public bool ModelTransZipSuccess => FileAccessHelper.FindAllSubFileCount(ModelCloudTransProcessPath, false) > 0 && !HasTranslateLog && ProcessZipFileSuccess;

        /// <summary>
        /// 获取模型文件转换输出的Dpf Zip文件Block个数(大于等于1)
        /// </summary>
        /// <returns></returns>
        public int ModelCloudTransProcessZipFileBlockCount
        {
            get
            {
                // Splits the zip into 3145728-byte (3 MiB) blocks, rounded up. For example,
                // 7,000,000 bytes gives 2.23, which becomes 3 blocks. A size of 0 gives 0.
                var modelCloudTransProcessZip = ModelCloudTransProcessZipFile;
                var modelCloudTransProcessZipSize = FileAccessHelper.GetFileSize(modelCloudTransProcessZip);
                var blockSize = 3145728L;
                var result = (double)(modelCloudTransProcessZipSize) / blockSize;
                var blockCount = (int)System.Math.Ceiling(result);
                return blockCount;
            }
        }

        /// <summary>
        /// 获取转换后Svf Zip文件的路径
        /// </summary>
        public string SvfZipFilePathWithOutExt => PathEntityOne.GetSvfZipFilePathWithOutExt();

        double modelTransRate;

        /// <summary>
        /// 转换百分比
        /// </summary>
        public double ModelTransRate
        {
            get
            {
                // A zero rate is returned as 0. Any other rate is rounded to four decimals, so
                // 12.345678 becomes 12.3457.
                var modelTransRate = (this.modelTransRate == 0) ? 0 : this.modelTransRate;
                return (modelTransRate == 0) ? modelTransRate : System.Math.Round(modelTransRate, 4);
            }
            set { this.modelTransRate = value; }
        }

        /// <summary>
        /// 转换百分比
        /// </summary>
        public string ModelTransPercent => $"{ModelTransRate:F}%";

        /// <summary>
        /// Re-hashes the downloaded file on each read, through DownloadSuccess.
        /// </summary>
        public string DownloadSuccessLabel => DownloadSuccess ? " 已下载完成 " : " 未下载完成 ";

        /// <summary>
        /// 百度云转换状态
        /// </summary>
        public string ModelTransStateLabel
        {
            get
            {
                // The file count is computed before the state checks, even though the 初始化 branch
                // does not use it. In state 转化中, finding output without a translate.log switches
                // the text to the success label. Any transState outside the three handled values
                // gives an empty string.
                var fileCount = FileAccessHelper.FindAllSubFileCount(ModelCloudTransProcessPath, true);
                if (transState == (int)ModelTransState.初始化)
                {
                    return $"{ModelTransState.初始化.ToString()}";
                }
                else if (transState == (int)ModelTransState.转化中)
                {
                    if (ModelTransSuccess)
                    {
                        return $" 转换成功 ({fileCount})";
                    }
                    else
                    {
                        return $" {ModelTransState.转化中.ToString()} ({fileCount}) ";
                    }
                }
                else if (transState == (int)ModelTransState.转换完)
                {
                    return $" 转换完成 ({fileCount})";
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// //模型文件转换输出的压缩dps文件大小
        /// </summary>
        public long ProcessZipFileSize
        {
            get
            {
                var dpfZipFile = ModelCloudTransProcessZipFile;
                var fileSize = FileAccessHelper.GetFileSize(dpfZipFile);
                return fileSize;
            }
        }

        /// <summary>
        /// //模型文件转换输出的压缩dps文件块数
        /// </summary>
        public int ProcessZipFileBlockCount
        {
            get
            {
                // Uses the same 3145728-byte block rounding as
                // ModelCloudTransProcessZipFileBlockCount. A size of zero or less returns 0
                // blocks.
                var fileSize = ProcessZipFileSize;
                var blockSize = 3145728L;
                var blockCount = (double)(fileSize) / blockSize;
                return fileSize > 0 ? (int)System.Math.Ceiling(blockCount) : 0;
            }
        }

        /// <summary>
        /// 更新下载状态
        /// </summary>
        /// <param name="modelfileInfo"></param>
        public void UpdatePropDownStated(ModelfileInfo modelfileInfo)
        {
            // Copies the raw modelTransRate field, skipping the getter's rounding, together with
            // transState. Paths, md5 and every other field are left unchanged.
            this.ModelTransRate = modelfileInfo.modelTransRate;
            this.transState = modelfileInfo.transState;
        }
    }
}
