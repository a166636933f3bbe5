/*
 * Defines the status strings used by the Jstp transport. The client socket, for example, passes
 * JSTP_ERR_NOT_CONNECTED to its check before sending. Every value is identical to its constant's
 * name, so a status seen in logs or error data can be traced straight back to its identifier.
 */
using System.Net.Sockets;
using System.Runtime.Serialization.Json;

namespace Sync.IPC.Jstp
{
    public static class JstpStat {

        /// <summary>
        /// OK is the single success value. Every other constant here names a failure and carries
        /// the JSTP_ERR_ prefix.
        /// </summary>
        public const string OK = "OK";

        /// <summary>
        /// 拒绝访问
        /// </summary>
        public const string JSTP_ERR_ACCESS_DINED = "JSTP_ERR_ACCESS_DINED";

        /// <summary>
        /// 掳
        /// </summary>
        public const string JSTP_ERR_FORBIDEN = "JSTP_ERR_FORBIDEN";

        /// <summary>
        /// 业务处理异常
        /// </summary>
        public const string JSTP_ERR_SERVER_EXCEPTION = "JSTP_ERR_SERVER_EXCEPTION";

        /// <summary>
        /// JSTP服务端已退出
        /// </summary>
        public const string JSTP_ERR_SERVER_QUIT = "JSTP_ERR_SERVER_QUIT";

        #region DEBUG ONLY
        /// <summary>
        /// Jstp连接已经存在
        /// </summary>
        public const string JSTP_ERR_CONNECTION_EXISTS = "JSTP_ERR_CONNECTION_EXISTS";

        /// <summary>
        /// 获取Jstp目标使用地址主机失败
        /// </summary>
        public const string JSTP_ERR_HOST_NOT_FOUND = "JSTP_ERR_HOST_NOT_FOUND";
        #endregion

        /// <summary>
        /// 基于Jstp创建服务通信时,发生意外异常
        /// </summary>
        public const string JSTP_ERR_SEND_FAILED = "JSTP_ERR_SEND_FAILED";

        /// <summary>
        /// Jstp服务掳获(无返回值),抛出异常
        /// </summary>
        public const string JSTP_ERR_RESPONSED = "JSTP_ERR_RESPONSED";

        /// <summary>
        /// Jstp连接超时
        /// </summary>
		public const string JSTP_ERR_CONNECTION_TIMEOUT = "JSTP_ERR_CONNECTION_TIMEOUT";

        /// <summary>
        /// Jstp未连接
        /// </summary>
        public const string JSTP_ERR_NOT_CONNECTED = "JSTP_ERR_NOT_CONNECTED";
    }
}
