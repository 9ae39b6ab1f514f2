namespace ZenlaVia.Core.Model
{
    /// <summary>
    /// Api接口的返回结果
    /// </summary>
    public class ResultEntity
    {
        /// <summary>
        ///错误代码,一般为"200"代表成功，
        /// </summary>
        public string code { get; set; }

        /// <summary>
        /// 提示信息
        /// </summary>
        public string message { get; set; }

        public string msg { get; set; }

        /// <summary>
        /// 返回结果集(Json字符串格式)
        /// </summary>
        public object data { get; set; }

        /// <summary>
        /// 为了兼容父级新建本地窗口同步模型操作
        /// 增加一个url属性
        /// 即：是否是同步模型操作
        /// 为url模块所使用
        /// </summary>
        public string url { get; set; }

        /// <summary>
        /// 只有是code=200时，才表示为成功
        /// </summary>
        /// <returns></returns>
        public bool ReadIsOk() {

            // The comparison is exact and case-sensitive. "OK" or a null code counts as failure.
            return "200" == code || "ok" == code;
        }


        /// <summary>
        /// 根据isok来设置200
        /// </summary>
        /// <param name="isok"></param>
        /// <returns></returns>
        public ResultEntity LetIsOk(bool isok) {

            // Passing false sets "error", which ReadIsOk treats as failure.
            if (isok)
            {
                this.code = "200";
            }
            else
            {
                this.code = "error";
            }
            return this;
        }

        /// <summary>
        /// 设置为102
        /// </summary>
        /// <returns></returns>
        public ResultEntity Let102() {

            // Each Let method overwrites code and returns this for chaining. Let102 and Let103
            // leave message unchanged.
            this.code = "102";
            return this;
        }

        /// <summary>
        /// 设置为103
        /// </summary>
        /// <returns></returns>
        public ResultEntity Let103() {

            this.code = "103";
            return this;
        }


        /// <summary>
        /// 设置网络异常
        /// </summary>
        /// <returns></returns>
        public ResultEntity LetNetError() {

            // "net error" and "request fail" are not success codes, so ReadIsOk returns false
            // after either.
            this.code = "net error";
            this.message = "网络异常，请求失败";
            return this;
        }

        /// <summary>
        /// 设置请求失败
        /// </summary>
        /// <returns></returns>
        public ResultEntity LetRequestFail() {

            this.code = "request fail";
            this.message = "请求失败";
            return this;
        }

    }
}
