/*
 * Installs a COM message filter on the calling thread so that outgoing calls rejected by a busy
 * server are retried after a delay instead of failing at once. Register and Revoke share the
 * static _blnStarted flag, so only the first Register before a Revoke installs a filter. The retry
 * budget _NbErrors is also static: only Register resets it, and every retry on any call draws from
 * it. The explicit interface members that COM invokes forward to private methods that hold the
 * logic.
 */
using System;
using System.Runtime.InteropServices;
namespace CalreVo.Kernel
{
    #region interfaces - IOleMessageFilter / OleInP...

    /// <summary>
    ///     <para>
    ///         Wraps IOleMessageFilter so that its methods may be called in a managed
    ///         context.
    ///     </para>
    ///     <para>
    ///         There is no constructor. Call CoRegisterMessageFilter to obtain a
    ///         reference to an instance of IOleMessageFilter.
    ///     </para>
    /// </summary>
    /// <returns>
    ///     The methods all return integers as defined by IOleMessageFilter.
    /// </returns>
    [ComImport(), Guid("00000016-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOleMessageFilter
    {
        /// <summary>
        /// PreserveSig hands each int back as a plain return value instead of turning it into an
        /// exception, which the delay and -1 results rely on.
        /// </summary>
        [PreserveSig]
        int HandleInComingCall(int dwCallType, IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo);
        [PreserveSig]
        int RetryRejectedCall(IntPtr hTaskCallee, int dwTickCount, int dwRejectType);
        [PreserveSig]
        int MessagePending(IntPtr hTaskCallee, int dwTickCount, int dwPendingType);
    }

    #endregion

    /// <summary>
    ///     Provides an implementation of IOleMessageFilter to enable filtering.
    ///     Adapted from http://bytes.com/forum/thread377219.html
    /// </summary>
    public class OLEMessageFilter : IOleMessageFilter
    {
        public const int RPC_E_CALL_REJECTED = unchecked((int)0x80010001);
        /// <summary>
        /// The returned status code is not checked; only an exception thrown by the call reaches
        /// the catch blocks below.
        /// </summary>
        [DllImport("Ole32.dll", EntryPoint = "CoRegisterMessageFilter")]
        private static extern int CoRegisterMessageFilter(IOleMessageFilter newFilter, ref IOleMessageFilter oldFilter);

        /// <summary>
        /// Delay in milliseconds handed to COM before a rejected call is retried.
        /// </summary>
        public static int NbMilliSeconds
        {
            get
            {
                return _NbMilliSeconds;
            }
            set
            {
                _NbMilliSeconds = value;
            }
        }

        /// <summary>
        /// Number of retries allowed between two Register calls.
        /// </summary>
        public static int MaxErrors
        {
            get
            {
                return _MaxErrors;
            }
            set
            {
                _MaxErrors = value;
            }
        }

        private static bool _blnStarted = false;
        private static int _NbErrors = 0;
        private static int _NbMilliSeconds = 500;
        private static int _MaxErrors = 10;

        public static void Register()
        {
            if (!_blnStarted)
            {
                try
                {
                    var oFilter = new OLEMessageFilter();
                    IOleMessageFilter oldFilter = null;
                    // The previous filter placed in oldFilter is not kept.
                    CoRegisterMessageFilter(oFilter, ref oldFilter);
                    _blnStarted = true;
                    // Each successful registration starts a fresh retry budget.
                    _NbErrors = 0;
                }
                catch
                {
                }
            }
        }

        public static void Revoke()
        {
            if (_blnStarted)
            {
                try
                {
                    IOleMessageFilter oldFilter = null;
                    // Passing null removes the filter for the calling thread, so this has to run
                    // on the thread that called Register.
                    CoRegisterMessageFilter(null, ref oldFilter);
                    _blnStarted = false;
                }
                catch
                {
                }
            }
        }

        private int HandleInComingCall(int dwCallType, IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo)
        {
            return 0;
        }

        int IOleMessageFilter.HandleInComingCall(int dwCallType, IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo)
        {
            return HandleInComingCall(dwCallType, hTaskCaller, dwTickCount, lpInterfaceInfo);
        }

        /// <summary>
        /// With the defaults of 500 and 10, the first ten rejections of type 2 each wait 500 ms,
        /// about 5 s in all. The eleventh returns -1, which under the COM filter contract cancels
        /// the call. Any other reject type is cancelled at once.
        /// </summary>
        private int RetryRejectedCall(IntPtr hTaskCallee, int dwTickCount, int dwRejectType)
        {
            if (dwRejectType == 2 && _NbErrors < _MaxErrors)
            {
                _NbErrors += 1;
                return _NbMilliSeconds;
            }

            return -1;
        }

        int IOleMessageFilter.RetryRejectedCall(IntPtr hTaskCallee, int dwTickCount, int dwRejectType)
        {
            return RetryRejectedCall(hTaskCallee, dwTickCount, dwRejectType);
        }

        /// <summary>
        /// Returns 2 for every pending message, whatever its type or wait time.
        /// </summary>
        private int MessagePending(IntPtr hTaskCallee, int dwTickCount, int dwPendingType)
        {
            return 2;
        }

        int IOleMessageFilter.MessagePending(IntPtr hTaskCallee, int dwTickCount, int dwPendingType)
        {
            return MessagePending(hTaskCallee, dwTickCount, dwPendingType);
        }
    }
}
