// The classes the plug-in shares with the desktop client, held by ZenlaVia.Core: the plug-in's files name them
// without a namespace, and these aliases point those names at ZenlaVia.Core.
global using ApiUrlMethod = ZenlaVia.Core.Api.ApiUrlMethod;
global using ResultEntity = ZenlaVia.Core.Model.ResultEntity;
global using ProjectInfoEntity = ZenlaVia.Core.Model.ModelTree.ProjectInfoEntity;
global using ModelTreeEntity = ZenlaVia.Core.Model.ModelTree.ModelTreeEntity;
global using TreeMenuEntity = ZenlaVia.Core.Model.Upload.TreeMenuEntity;
global using LvmNodeEntity = ZenlaVia.Core.Model.Upload.LvmNodeEntity;
global using ModelAuthorityEntity = ZenlaVia.Core.Model.Upload.ModelAuthorityEntity;
global using UploadTaskEntity = ZenlaVia.Core.Model.Upload.UploadTaskEntity;
global using LocalModelInfoEntity = ZenlaVia.Core.Model.Upload.LocalModelInfoEntity;
global using JsonHelper = ZenlaVia.Core.Utils.JsonHelper;
global using HttpUtil = ZenlaVia.Core.Utils.HttpUtil;
global using StringUtil = ZenlaVia.Core.Utils.StringUtil;
global using SystemUtil = ZenlaVia.Core.Utils.SystemUtil;
global using ZipUtil = ZenlaVia.Core.Utils.ZipUtil;
global using FileAccessHelper = ZenlaVia.Core.Utils.FileAccessHelper;
global using RegistryKeyUtil = ZenlaVia.Core.Utils.RegistryKeyUtil;
global using AppConfigHelper = ZenlaVia.Core.Utils.AppConfigHelper;
global using LogService = ZenlaVia.Core.Log.LogService;
global using DriverUtil = ZenlaVia.Core.Log.DriverUtil;
global using DateUtil = ZenlaVia.Core.Log.DateUtil;
global using BrowserHelper = ZenlaVia.Core.Log.BrowserHelper;
