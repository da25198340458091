/*
 * Checks kernel helpers that query the host: machine identifiers, the Inno Setup install path read
 * from the registry, memory and unit helpers, SQL Server version naming, and the COM message
 * filter's retry policy. The registry fact writes its own key under HKCU and removes it in a
 * finally block, so a failing assertion leaves nothing behind. The message filter fact sets the
 * static delay and error limit before it creates the instance whose answers it checks.
 */
using System;
using CalreVo.Kernel;
using Microsoft.Win32;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    /// <summary>Kernel jobs that ask the machine: machine information, system helpers, SQL Server, COM message filter.</summary>
    public class KernelSystemTests
    {
        [Fact]
        public void MachineInfo_GivesTheMachineNameAndNeverThrows()
        {
            // The disk, board and CPU identifiers come from kernel32 and WMI (Windows only); elsewhere they stay empty.
            var oInfo1 = new claMachineInfo1();
            // The third argument makes the comparison ignore case, so a name reported in another
            // case still matches.
            Assert.Equal(Environment.MachineName, oInfo1.MachineName, true);
            // SerialDD must have 8 characters on every platform, even where the volume serial
            // cannot be read.
            Assert.Equal(8, oInfo1.SerialDD.Length);

            // With false the fact expects an empty CPUId; with true it checks only the serial
            // length, so both assertions also hold where WMI is absent.
            var oInfo2 = new claMachineInfo2(false);
            Assert.Equal(Environment.MachineName, oInfo2.MachineName, true);
            Assert.Equal("", oInfo2.CPUId);
            Assert.Equal(8, new claMachineInfo2(true).SerialDD.Length);
        }

        [Fact]
        public void SystemTools_ReadsTheInstallPathAndMissingKeys()
        {
            // A GUID in the name makes the Uninstall subkey unique, so it never matches a real
            // installation or another run.
            string l_Appli = "kernjobs-" + Guid.NewGuid().ToString("N");
            // A key that does not exist gives the empty default, never an error.
            Assert.Equal("", SystemTools.Get_InnoSetup_ApplicationPath(l_Appli));
            string l_Version = "v9.9";
            Assert.False(SystemTools.FrameworkVersion_IsDetected(ref l_Version));

            // The lookup reads the Inno Setup uninstall entry, named after the application
            // followed by _is1, and its "Inno Setup: App Path" value; the fact builds that branch
            // under HKCU.
            string l_Branche = @"Software\Microsoft\Windows\CurrentVersion\Uninstall\" + l_Appli + "_is1";
            var oRegistre = new ClaRegistryBase();
            Assert.True(oRegistre.WriteValue(Registry.CurrentUser, l_Branche, "Inno Setup: App Path", "/opt/appli"));
            try
            {
                Assert.Equal("/opt/appli", SystemTools.Get_InnoSetup_ApplicationPath(l_Appli));
            }
            finally
            {
                // The key is deleted even when the read assertion above fails.
                oRegistre.DeleteKey(Registry.CurrentUser, l_Branche);
            }

            Assert.False(SystemTools.MultiSession());
            // 1572864 bytes is 1.5 × 1048576, and the expected 1 shows the fraction is dropped,
            // not rounded up.
            Assert.Equal(1, SystemTools.Convert_Bytes_To_Megabytes(1572864));
            Assert.StartsWith("Process Memory : Physical= ", SystemTools.Get_ApplicationProcess_MemoryUsed());
        }

        [Fact]
        public void SQLServerInfo_ReportsNothingWithoutTheInstanceAndNamesVersions()
        {
            // With no SQL Server instance installed, the check returns an empty string.
            Assert.Equal("", SQLServerInfo.Controler_Installation());
            Assert.Equal("2008 R2 (10.50.1600.1)", SQLServerInfo.Get_Description_From_Version("10.50.1600.1"));
            Assert.Equal("2014 (12.0.2000.8)", SQLServerInfo.Get_Description_From_Version("12.0.2000.8"));
            // A major version with no known release name comes back unchanged, without brackets.
            Assert.Equal("15.0.2000.5", SQLServerInfo.Get_Description_From_Version("15.0.2000.5"));
        }

        [Fact]
        public void OLEMessageFilter_RetriesRejectedCallsUpToTheLimit()
        {
            // CoRegisterMessageFilter is in ole32 (Windows only); elsewhere Register does nothing.
            OLEMessageFilter.Register();
            // Register and Revoke are only checked to run without error; the calls below use the
            // filter directly, without a registration.
            OLEMessageFilter.Revoke();
            OLEMessageFilter.NbMilliSeconds = 300;
            OLEMessageFilter.MaxErrors = 2;
            IOleMessageFilter oFiltre = new OLEMessageFilter();
            Assert.Equal(0, oFiltre.HandleInComingCall(0, IntPtr.Zero, 0, IntPtr.Zero));
            // A reject type of 1 (SERVERCALL_REJECTED) cancels at once with -1; type 2
            // (SERVERCALL_RETRYLATER) retries after NbMilliSeconds until MaxErrors retries are
            // used: 300, 300, then -1 on the third call.
            Assert.Equal(-1, oFiltre.RetryRejectedCall(IntPtr.Zero, 0, 1));
            Assert.Equal(300, oFiltre.RetryRejectedCall(IntPtr.Zero, 0, 2));
            Assert.Equal(300, oFiltre.RetryRejectedCall(IntPtr.Zero, 0, 2));
            Assert.Equal(-1, oFiltre.RetryRejectedCall(IntPtr.Zero, 0, 2));
            // 2 is PENDINGMSG_WAITDEFPROCESS.
            Assert.Equal(2, oFiltre.MessagePending(IntPtr.Zero, 0, 0));
        }
    }
}
