using System;
using System.Collections.Generic;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Utils;

/////////////////////////////////////////////////////////////////////////////////////
//最外层对象结构
//{
//    "currentVersion": {
//            "distinguish":"内部版本",
//      "description": "本次更新增了以下功能：1.优化登录界面字体大小 2.新增开机启动快捷键;修复原文件打开时，capslock删除报错的问题;修复绑定管理中型号名称和型号版本无法显示的问题",
//      "number": 20,
//      "version": "2.0.50"
//    },
//    "historyVersions": [
//      {
//           "distinguish":"内部版本",
//        "description": "本次更新增了以下功能：1.优化登录界面字体大小 2.新增开机启动快捷键;修复原文件打开时，capslock删除报错的问题;修复绑定管理中型号名称和型号版本无法显示的问题",
//        "number": 20,
//        "version": "2.0.50"
//      },
//      {
//          "distinguish":"内部版本",
//        "description": "本次更新增了以下功能：1.优化登录界面字体大小 2.新增开机启动快捷键",
//        "number": 19,
//        "version": "2.0.49"
//      }
//    ]
//  }


//对应到C#类
/////////////////////////////////////////////////////////////////////////////////////

namespace ZenlaVia.Core.Model.Version
{
    /// <summary>
    /// 版本解析实体对象
    /// </summary>
    public class VersionEntity
    {
        /// <summary>
        /// The property names match the JSON keys shown above, so renaming one breaks
        /// deserialization.
        /// </summary>
        public VersionItemEntity currentVersion { get; set; }
        public List<VersionItemEntity> historyVersions { get; set; }
    }

    /// <summary>
    /// 版本信息实体
    /// </summary>
    public class VersionItemEntity
    {
        public string version { get; set; }
        public long number { get; set; }
        public string description { get; set; }
        /// <summary>
        /// downloadUrl is not in the sample JSON and stays null when missing.
        /// </summary>
        public string downloadUrl { get; set; }

        ////2020年08月14日 14:29:30 add----------------
        public string distinguish { get; set; }
    }
}
