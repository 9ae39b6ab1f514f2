/*
 * Generic response shapes for the local HTTP service, one class per set of fields. Each
 * constructor only assigns its arguments, and the lower-case property names are the field names a
 * JSON serializer writes by default.
 */
namespace ZenlaVia.Core.Model.Extract
{
    /// <summary>
    /// 本地HTTP服务的JSON应答（按值的个数：data；code,msg；code,msg,data；code,msg,data,port,exists）
    /// </summary>
    public class RespEntity<T1>
    {
        public RespEntity(T1 data)
        {
            this.data = data;
        }

        public T1 data { get; set; }
    }

    public class RespEntity<T1, T2>
    {
        public RespEntity(T1 code, T2 msg)
        {
            this.code = code;
            this.msg = msg;
        }

        public T1 code { get; set; }
        public T2 msg { get; set; }
    }

    public class RespEntity<T1, T2, T3>
    {
        public RespEntity(T1 code, T2 msg, T3 data)
        {
            this.code = code;
            this.msg = msg;
            this.data = data;
        }

        public T1 code { get; set; }
        public T2 msg { get; set; }
        public T3 data { get; set; }
    }

    /// <summary>
    /// The five-value form adds port and exists beside code, msg and data; each type parameter lets
    /// its field take any type, such as int or string for code.
    /// </summary>
    public class RespEntity<T1, T2, T3, T4, T5>
    {
        public RespEntity(T1 code, T2 msg, T3 data, T4 port, T5 exists)
        {
            this.code = code;
            this.msg = msg;
            this.data = data;
            this.port = port;
            this.exists = exists;
        }

        public T1 code { get; set; }
        public T2 msg { get; set; }
        public T3 data { get; set; }
        public T4 port { get; set; }
        public T5 exists { get; set; }
    }
}
