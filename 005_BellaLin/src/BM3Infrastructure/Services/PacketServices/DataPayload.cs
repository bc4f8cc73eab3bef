/*
 * Base class for the payloads a Packet carries between its header and checksum. Write asks the
 * subclass for its bytes through GetPayLoad and prefixes them with a four-byte length from
 * EncodePayloadLength; receiving subclasses override Read and can use DecodePayloadLength. The
 * constructor sets every public writable string property to empty. FieldLength attributes supply
 * field widths through GetFieldLength. PacketBuilder.Rebuild fills HasError and ErrorMessage when
 * reading fails.
 */
using System;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using BM3Infrastructure.Helpers;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using Mono;

namespace BM3Infrastructure.Services.PacketServices
{
    public abstract class DataPayload
    {
        public static readonly ILoggingService NameLogger = LoggingProvider.GetLogger("NameLogger");
        public static readonly ILoggingService ErrorLogger = LoggingProvider.GetLogger("ErrorLogger");
        public static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");
        public static readonly ILoggingService PerformanceLogger = LoggingProvider.GetLogger("PerformanceLogger");
        public static readonly CompositeLogger CompositeErrorLogger = new (ErrorLogger, DebugLogger);

        /// <summary>Prefix of the log lines the requests write.</summary>
        protected const string HELPER_NAME = "BM3";

        /// <summary>A payload only ever received has nothing to write.</summary>
        public virtual byte[] GetPayLoad() => throw new NotSupportedException($"{GetType().Name} is not sent.");

        /// <summary>A payload only ever sent has nothing to read.</summary>
        public virtual void Read(IDataInputStream inputStream) => throw new NotSupportedException($"{GetType().Name} is not received.");

        public byte ParameterFlags { get; set; }

        public bool HasError { get; set; }

        public string ErrorMessage { get; set; }

        public virtual void Write(IDataOutputStream outputStream)
        {
            byte[] payLoad = GetPayLoad();
            // The length counts only the payload bytes, not the header or the length field itself.
            outputStream.Write(EncodePayloadLength(payLoad.Length));
            outputStream.Write(payLoad);
        }

        protected DataConverter be = DataConverter.BigEndian;

        protected DataPayload()
        {
            // This runs in the base constructor, after a subclass's field and property
            // initializers but before its constructor body, so string values set by initializers
            // are replaced with empty ones.
            SetAllStringsEmpty();
        }

        protected void SetAllStringsEmpty()
        {
            foreach (PropertyInfo info in GetType().GetProperties().Where(p => p.PropertyType == typeof(string)).Where(p => p.CanWrite))
            {
                info.SetValue(this, string.Empty);
            }
        }

        protected int GetFieldLength<T>(Expression<Func<T>> expr)
        {
            // The lambda must name a member, as in () => Name; any other body throws
            // InvalidCastException here.
            var body = (MemberExpression)expr.Body;
            string propertyName = body.Member.Name;
            return GetFieldLength(propertyName);
        }

        protected int GetFieldLength(string property)
        {
            FieldLength length = GetType().GetProperty(property)
                .GetCustomAttribute<FieldLength>();

            // A property with no FieldLength attribute gets length 1. A name that matches no
            // public property makes the lookup throw.
            return length?.Length ?? 1;
        }

        protected byte[] EncodePayloadLength(int payloadLength)
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream outputStream = new DataOutputStream(memoryStream))
                {
                    outputStream.Write(payloadLength.ToBigEndianBytes());
                }

                return memoryStream.ToArray();
            }
        }

        /// <summary>
        /// A reply's length field counts its two checksum bytes too (Bm3TCPService reads length + 1
        /// bytes after the header, the last being Etx), so the payload is two bytes shorter.
        /// </summary>
        protected int DecodePayloadLength(IDataInputStream inputStream)
        {
            // For example, a field of 10 yields a payload of 8 bytes.
            return inputStream.ReadBigEndianInt32() - 2;
        }
    }
}
