/*
 * Tests the password-change and unmount requests that CwbCryptFile sends over the "wbWorkSS" named
 * pipe. The constructor points CCommon's static app path, device ID and exec.dat path at fixed
 * values and a fresh temp directory. Serve then runs a thread that plays the service: it accepts
 * one connection, reads the whole request and writes exec.dat. Each test requires the call to
 * return true and exec.dat to be gone once that thread ends.
 */
using System;
using System.IO;
using System.IO.Pipes;
using System.Text;
using System.Threading;
using Xunit;

namespace belneNo.Tests
{
    /// <summary>
    /// The requests that CwbCryptFile hands to the product's service through CCommon.SendPipe,
    /// answered here as the service does: read the request, then write exec.dat.
    /// </summary>
    public class CwbCryptFileTests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "belneNoTest" + Guid.NewGuid().ToString("N"));

        public CwbCryptFileTests()
        {
            Directory.CreateDirectory(_dir);
            CCommon.g_log = new CLog();
            CCommon.g_AppPath = @"E:\wbUSBSys";
            CCommon.g_strUSBKeyID = @"USBSTOR\DEV1";
            // Each test gets its own directory, so an exec.dat from one test never reaches
            // another; Dispose removes it recursively.
            CCommon.m_strAppEndFile = Path.Combine(_dir, "exec.dat");
        }

        public void Dispose()
        {
            Directory.Delete(_dir, true);
        }

        private string Serve(Func<bool> call)
        {
            string request = null;
            Thread service = new Thread(() =>
            {
                using (NamedPipeServerStream pipe = new NamedPipeServerStream("wbWorkSS", PipeDirection.In))
                {
                    pipe.WaitForConnection();
                    MemoryStream ms = new MemoryStream();
                    // CopyTo reads until the client closes its end, and the request is then
                    // decoded as UTF-16.
                    pipe.CopyTo(ms);
                    request = Encoding.Unicode.GetString(ms.ToArray());
                }
                File.WriteAllText(CCommon.m_strAppEndFile, "");
            });
            service.Start();
            Assert.True(call());
            service.Join();
            Assert.False(File.Exists(CCommon.m_strAppEndFile));
            return request;
        }

        [Fact]
        public void PasswordChangeSendsDevicePrefixedEscapedPasswords()
        {
            CwbCryptFile crypt = new CwbCryptFile(0, @"E:\wbUSBData");
            string request = Serve(() => crypt.PWChange("a\"b\\"));
            // Key ID USBSTOR\DEV1 gives the prefix DEV1, so the new password a"b\ is sent as
            // DEV1a\"b\\, with its quote and backslash each escaped.
            Assert.Equal("exec:E:\\wbUSBSys\\wbCrypt.exe,/v \"E:\\wbUSBData\" /p \"DEV1\" /n \"DEV1a\\\"b\\\\\"", request);
            Assert.False(CCommon.m_bFormatting);
        }

        [Fact]
        public void PasswordChangeQuotesContainerPathWithSpace()
        {
            CwbCryptFile crypt = new CwbCryptFile(0, @"E:\wb Data\wbUSBData");
            Assert.StartsWith("exec:E:\\wbUSBSys\\wbCrypt.exe,/v \"E:\\wb Data\\wbUSBData\" /p ", Serve(() => crypt.PWChange("pw")));
        }

        [Fact]
        public void UnmountSendsDriveLetterAndClearsMountDrive()
        {
            CwbCryptFile crypt = new CwbCryptFile(0, @"E:\wbUSBData") { MountDrive = @"F:\" };
            // MountDrive F:\ is reduced to its letter, giving /dF.
            Assert.Equal("exec:E:\\wbUSBSys\\wbCrypt.exe,/dF /s /q /f", Serve(crypt.Unmount));
            Assert.Equal("", crypt.MountDrive);
        }
    }
}
