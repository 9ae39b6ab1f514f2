namespace ZenlaVia.Core.Model
{
    /// <summary>
    /// 描述：卸载程序类实体类
    /// 示例
    /// "D:\ForgeEngine\BDIP客户端卸载\BDIP客户端卸载.exe" "-uninstall"
    /// or
    /// "C:\Program Files\Obmevan\BdipAmx\BDIP客户端\BDIP客户端卸载.exe" "/U:{8B23F32F-E933-4C64-A406-7BCD6B2255DB}" "/T:BDIP客户端" "/Ta:"C:\Program Files\Obmevan\BdipAmx\BDIP客户端\RenreViaRevitUninstall.exe"" "/D:C:\Program Files\Obmevan\BdipAmx\BDIP客户端" "/F:uninst.isu" "/S:MyMessageSound=uac_round_robin_error.wav" "/J" "/C" "/N" "/K:Core" "/L:0x0804" /Q:0x410" "/Z:64" "/O:{A3CDC8D8-B412-4E89-8251-981681E9B2AD}"
    /// </summary>
    public  class UninstallStringEntity
    {
        /// <summary>
        /// 卸载程序执行文件路径
        /// "D:\ForgeEngine\BDIP客户端卸载\BDIP客户端卸载.exe"
        /// "C:\Program Files\Obmevan\BdipAmx\BDIP客户端\BDIP客户端卸载.exe"
        /// </summary>
        public string ExePath { get; set; }
        /// <summary>
        /// 卸载程序执行参数
        /// "-uninstall"
        /// "/U:{8B23F32F-E933-4C64-A406-7BCD6B2255DB}" "/T:BDIP客户端" "/Ta:"C:\Program Files\Obmevan\BdipAmx\BDIP客户端\RenreViaRevitUninstall.exe"" "/D:C:\Program Files\Obmevan\BdipAmx\BDIP客户端" "/F:uninst.isu" "/S:MyMessageSound=uac_round_robin_error.wav" "/J" "/C" "/N" "/K:Core" "/L:0x0804" /Q:0x410" "/Z:64" "/O:{A3CDC8D8-B412-4E89-8251-981681E9B2AD}"
        /// </summary>
        public string ExeArgs { get; set; }

        public bool ReadIsOk() {
            // Both parts must be non-empty. UninstallString2Part relies on this to decide whether
            // to try the "-uninstall" form after the "/U:" form.
            return !string.IsNullOrEmpty(ExePath) && !string.IsNullOrEmpty(ExeArgs);
        }
    }
}
