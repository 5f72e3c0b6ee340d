/*
 * Declares a logging contract in which callers can check whether each of five levels is enabled
 * before building a message, then log plain messages or exceptions at any level. Debug alone also
 * accepts BER encode or decode buffers, raw bytes, or an invoke PDU with its ASN.1 argument.
 */
using System;
using Com.Garlabex.Asn1.Runtime;
using NLog;

namespace ENetCLRLib
{

    public  interface IAsnLog
    {
        bool IsDebugEnabled { get; }
        bool IsInfoEnabled { get;}
        bool IsWarnEnabled { get; }
        bool IsErrorEnabled { get; }
        bool IsFatalEnabled { get; }

        void Debug(object message);
        void Debug(object message, InvokePDU invoke, Asn1Type argument);
        void Debug(object message, Asn1BerEncodeBuffer asn1BerEncodeBuffer);
        void Debug(object message, byte[] buffer);
        void Debug(object message, Asn1BerDecodeBuffer asn1BerDecodeBuffer);
        void Debug(object message, Exception exception);

        void Info(object message);
        void Info(object message, Exception exception);

        void Warn(object message);
        void Warn(object message, Exception exception);

        void Error(object message);
        void Error(object message, Exception exception);

        void Fatal(object message);
        void Fatal(object message, Exception exception);


    }
}
