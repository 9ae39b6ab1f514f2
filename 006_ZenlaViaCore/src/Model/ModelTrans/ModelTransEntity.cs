/*
 * Holds the settings for one model conversion and turns them into a command-line string. The input
 * file type, as judged by StringUtil, picks the executable path and decides whether the Revit-only
 * options (level of detail, upgrade) are emitted. Both path properties re-normalize their stored
 * value through StringUtil.DealFilePath2 on every read. Features must be set before ToCommand is
 * called.
 */
using ZenlaVia.Core.Utils;
using System;
using System.Collections.Generic;

namespace ZenlaVia.Core.Model.ModelTrans
{
    /// <summary>
    /// bim-dmdp-trans 接口信息
    /// </summary>
    [Serializable]
    public class ModelTransEntity
    {
        /// <summary>
        /// 模型转换命令行(针对revit模型)
        /// </summary>
        public string CommandRevitPath { get; set; }
       
        /// <summary>
        /// 模型转换命令行(针对naviswork模型)
        /// </summary>
        public string CommandNavisworkPath { get; set; }

        /// <summary>
        /// 根据模型文件类型获取命令行文件
        /// </summary>
        public string CommandPath
        {
            // The file-type checks pick the Revit path first. An input that is neither Revit nor
            // Navisworks yields null.
            get
            {
                if (IsRevitInputFile())
                {
                    return CommandRevitPath;
                }
                else if (IsNavisworkInputFile())
                {
                    return CommandNavisworkPath;
                }
                return null;
            }
        }

        string inputFilePath;
        /// <summary>
        /// 输入模块路径(例如.rvt文件路径)
        /// </summary>
        public string InputFilePath {
            get
            {
                // The normalized path is written back to the field, so each later read normalizes
                // the already-processed value again. A null path is returned untouched.
                if (inputFilePath != null)
                {
                    inputFilePath = StringUtil.DealFilePath2(inputFilePath);
                }
                return inputFilePath;
            }
            set
            {
                inputFilePath = value;
            }
        }

        string outFilePath;
        /// <summary>
        /// 输出模块路径 
        /// </summary>
        public string OutputFilePath {
            get {
                // Same read-time normalization as InputFilePath, written back to outFilePath. Null
                // passes through.
                if (outFilePath != null)
                {
                    outFilePath = StringUtil.DealFilePath2(outFilePath);
                }
                return outFilePath;
            }
            set
            {
                outFilePath = value;
            }
        }

        /// <summary>
        /// 样式(NativeStylingType)
        /// </summary>
        public VisualStyleInfo VisualStyle { get; set; }


        /// <summary>
        /// levelofdetail(默认为0)
        /// </summary>
        public ComboItemInfo LevelofDetail { get; set; }

        /// <summary>
        /// 输出对象(${FeatureType})
        /// </summary>
        public List<FeatureInfo> Features { get; set; }

        /// <summary>
        /// 是否升级
        /// </summary>
        public bool Allowupgrade { get; set; }

        /// <summary>
        /// 是否为Revit类型文件
        /// </summary>
        /// <returns></returns>
        public bool IsRevitInputFile()
        {
            return StringUtil.IsFileRevit(InputFilePath);
        }

        /// <summary>
        /// 是否为Navisworks类型文件
        /// </summary>
        /// <returns></returns>
        public bool IsNavisworkInputFile()
        {
            return StringUtil.IsFileNaviswork(InputFilePath);
        }


        /// <summary>
        ///按顺序生成命令
        /// </summary>
        /// <param name="withCommand">true 模型转换完整命令 否则模型转换参数</param>
        /// <returns></returns>
        public string ToCommand(bool withCommand)
        {
            // Each option is appended with a two-space prefix, in a fixed order: input, output,
            // visual style, level of detail, features, allowupgrade.
            string baseCommand = string.Empty;
            if (!string.IsNullOrEmpty(this.InputFilePath))
            {
                baseCommand += "  --input " + InputFilePath;
            }
            if (!string.IsNullOrEmpty(this.OutputFilePath))
            {
                baseCommand += "  --output " + OutputFilePath;
            }
            if (this.VisualStyle != null)
            {
                baseCommand += "  --visualstyle " + VisualStyle.Key;
            }
            // Level of detail is emitted only for Revit input and only when Value is nonzero. For
            // example, Value 2 appends "  --levelofdetail 2", while Value 0 or a null item appends
            // nothing.
            if (IsRevitInputFile())
            {
                if (this.LevelofDetail != null && this.LevelofDetail.Value != 0)
                {
                    baseCommand += "  --levelofdetail " + LevelofDetail.Value;
                }
            }
            // Selected feature types are joined by commas. With types A, B and C where only A and
            // C are selected, this gives " --features A,C". If none is selected the flag is left
            // out entirely. A null Features list throws at the foreach.
            string featureCommand = " --features ";
            var isFirstFeature = true;
            var existsFeatureCommand = false;
            foreach (var featureInfo in Features)
            {
                if (featureInfo.Selected)
                {
                    if (!isFirstFeature)
                    {
                        featureCommand += ",";
                    }
                    featureCommand += featureInfo.Type;
                    isFirstFeature = false;
                    existsFeatureCommand = true;
                }
            }
            if (existsFeatureCommand) baseCommand += featureCommand;
            // The upgrade flag is Revit-only and carries a trailing space.
            if (IsRevitInputFile())
            {
                if (Allowupgrade)
                {
                    baseCommand += " --allowupgrade ";
                }
            }
            // Stays null when the input is neither type, so the assembled options are dropped even
            // when withCommand is false.
            string finalCommand = null;
            if (IsRevitInputFile())
            {
                // With withCommand true, the executable path is prefixed with one extra space.
                // Otherwise only the option string is returned.
                finalCommand = withCommand ? $"{CommandRevitPath} {baseCommand}" : baseCommand;
            }
            else if (IsNavisworkInputFile())
            {
                finalCommand = withCommand ? $"{CommandNavisworkPath} {baseCommand}" : baseCommand;
            }
            return finalCommand;
        }
    }
}
