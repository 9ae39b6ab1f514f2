namespace Obmevan.ForgeEngine.Dwf.Types.F2d
{
    /// <summary>
    /// Everything a converter reads from its caller: the input file and its password, the factory
    /// for drawing objects, the hidden-layer option, and the log sink.
    /// </summary>
    public interface IContext
    {
        /// <summary>
        /// 输入文件路径
        /// </summary>
        string InputFilePath { get; }

        /// <summary>
        /// 输入文件密码
        /// </summary>
        string InputFilePassword { get; }

        /// <summary>
        /// 类厂。用于建立DWF官方SDK的各种类实例
        /// </summary>
        IClassFactory ClassFactory { get; }

        /// <summary>
        /// 是否导出隐藏的图层中的内容
        /// </summary>
        bool ExportInvisibleLayers { get; }

        /// <summary>
        /// 记录日志
        /// </summary>
        /// <param name="type"></param>
        /// <param name="message"></param>
        void Log(string type, string message);
    }
}
