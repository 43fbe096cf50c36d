/*
 * TestDevice points every pipe in the process at one temporary device folder through the
 * DSSCE_DEVICE_DIR environment variable, set once in its static constructor, and Open hands out
 * pipes opened through RAPI. PipeTests checks opening and closing pipes, licence refusal, device
 * name and OS info, file copy, find, browse and delete, the flash folder list, the device monitor,
 * the sync client GUID, timeout callbacks and what a never-opened pipe does.
 */
using System;
using System.IO;
using System.Threading;
using Dallerex.DesktopSqlCe;
using Xunit;

namespace Dallerex.Tests
{
	/// <summary>
	/// One device folder for the whole test run (the variable is process-wide), under a temp dir.
	/// </summary>
	public static class TestDevice
	{
		/// <summary>
		/// The last folder name, HandheldOne, is what the pipe reports as the device name.
		/// </summary>
		public static readonly string Dir;

		static TestDevice()
		{
			// The static constructor runs before the first use of Dir or Open, so the variable is
			// always set before any pipe looks for the device folder.
			Dir = Path.Combine(Path.GetTempPath(), "dssce-test-" + Guid.NewGuid().ToString("N"), "HandheldOne");
			Directory.CreateDirectory(Dir);
			Environment.SetEnvironmentVariable("DSSCE_DEVICE_DIR", Dir);
		}

		public static Pipe Open()
		{
			// The pipe has no licence, and the caller owns it and must dispose it.
			Pipe pipe = new Pipe();
			pipe.OpenRAPI();
			return pipe;
		}
	}

	/// <summary>
	/// Licence, pipe and device jobs through the dssce stand-in.
	/// </summary>
	public class PipeTests
	{
		[Fact]
		public void PipeWithoutLicenceOpensEchoesAndCloses()
		{
			using (Pipe pipe = TestDevice.Open())
			{
				Assert.True(pipe.IsOpen);
				Assert.True(pipe.Echo());
				Assert.True(pipe.ServerVersion.Major > 0);
				Assert.Equal(pipe.ClientVersion.ToString(), pipe.ServerVersion.ToString());
				// Calling TryOpenLocal on an already open pipe reports AlreadyConnected instead of
				// reconnecting.
				Assert.Equal(PipeStatus.AlreadyConnected, pipe.TryOpenLocal());
				SqlCeDatabase db = new SqlCeDatabase(pipe, @"\My Documents\" + Guid.NewGuid().ToString("N") + ".sdf");
				Assert.True(db.Create(false));
				Assert.True(pipe.SelectServer(db.ServerIndex));
				Assert.True(pipe.Close());
				Assert.False(pipe.IsOpen);
				// After Close, the same Pipe object can be reopened over a socket.
				Assert.Equal(PipeStatus.Success, pipe.TryOpenSocket("localhost", 5691));
				// the new connection has no server selected, and none with the old index
				Assert.False(pipe.SelectServer(db.ServerIndex));
			}
		}

		[Fact]
		public void LicencesAreNeverValidAndRefuseThePipe()
		{
			// IsValid and CheckCredentials are both false even for the matching user and key, and
			// a pipe given this licence refuses RAPI and local opens alike.
			License lic = new License("user", "KEY-1234");
			Assert.False(lic.IsValid);
			Assert.False(lic.CheckCredentials("user", "KEY-1234"));
			using (Pipe pipe = new Pipe(lic))
			{
				Assert.Equal(PipeStatus.InvalidLicense, pipe.TryOpenRAPI());
				Assert.Throws<PipeException>(() => pipe.OpenLocal());
				Assert.False(pipe.IsOpen);
			}
			lic.Dispose();
		}

		[Fact]
		public void DeviceNameIsTheDeviceFolderName()
		{
			using (Pipe pipe = TestDevice.Open())
			{
				Assert.Equal("HandheldOne", pipe.GetDeviceName());
				// The device reports platform id 3.
				Assert.Equal(3, pipe.CeOsVersionInfo.dwPlatformId);
			}
		}

		[Fact]
		public void FilesAreCopiedFoundBrowsedAndDeleted()
		{
			// The PC-side file sits in the parent of the device folder, so it starts outside the
			// device.
			string pcFile = Path.Combine(TestDevice.Dir, "..", "upload.txt");
			File.WriteAllText(pcFile, "hello device");
			using (Pipe pipe = TestDevice.Open())
			{
				Assert.True(pipe.CopyFileToCe(pcFile, @"\My Documents\notes.txt"));
				Assert.True(pipe.CeFileExists(@"\My Documents\notes.txt"));
				Assert.Equal("hello device", File.ReadAllText(Path.Combine(TestDevice.Dir, "My Documents", "notes.txt")));
				Assert.True(pipe.CopyFile(@"\My Documents\notes.txt", @"\My Documents\notes2.txt", true));
				// With the third argument true, copying onto the existing notes2.txt returns false
				// instead of overwriting it.
				Assert.False(pipe.CopyFile(@"\My Documents\notes.txt", @"\My Documents\notes2.txt", true));

				// The wildcard matches notes.txt and notes2.txt. Each file is 12 bytes, the length
				// of "hello device", with normal attributes and a recent write time.
				CeFileBrowser browser = new CeFileBrowser(pipe, @"\My Documents\notes*.txt", 0);
				Assert.Equal(2, browser.FileCount);
				Assert.Equal(12UL, browser[0].m_ulFileSize);
				Assert.Equal((uint)FileAttribute.Normal, browser[0].m_dwAttr);
				Assert.True(Math.Abs((DateTime.Now - browser[0].m_dtLastWrite).TotalMinutes) < 5);

				Assert.True(pipe.DeleteFile(@"\My Documents\notes2.txt"));
				// Deleting a file that is already gone returns false instead of throwing.
				Assert.False(pipe.DeleteFile(@"\My Documents\notes2.txt"));
				Assert.False(pipe.CeFileExists(@"\My Documents\notes2.txt"));
				// Browse returns the match count, 0 when the pattern finds nothing.
				Assert.Equal(0, new CeFileBrowser(pipe).Browse(@"\My Documents\*.none", 0));
			}
		}

		[Fact]
		public void FlashListNamesTheStorageFoldersWithTheirSizes()
		{
			// Creating the folder under the device directory is what makes the flash list report
			// it; My Documents is not counted.
			Directory.CreateDirectory(Path.Combine(TestDevice.Dir, "Storage Card"));
			using (Pipe pipe = TestDevice.Open())
			{
				CeFlashBrowser flash = new CeFlashBrowser(pipe);
				Assert.Equal(1, flash.Count);
				Assert.Equal(@"\Storage Card", flash[0].m_strFlashPath);
				Assert.True(flash[0].m_nTotalBytes > 0 && flash[0].m_nTotalFreeBytes <= flash[0].m_nTotalBytes);
			}
		}

		[Fact]
		public void DeviceMonitorReportsTheConnectedDevice()
		{
			DeviceMonitorEventArgs seen = null;
			ManualResetEvent active = new ManualResetEvent(false);
			Assert.True(Directory.Exists(TestDevice.Dir));
			using (DeviceMonitor monitor = new DeviceMonitor())
			{
				// The event can arrive on another thread, so the handler stores the args and
				// signals, and the test waits up to 5 seconds.
				monitor.DeviceMonitorEvent += (s, e) => { if (e.Message == DeviceMonitorMsg.Active) { seen = e; active.Set(); } };
				Assert.True(active.WaitOne(5000));
			}
			Assert.Equal("127.0.0.1", seen.Address.ToString());
		}

		[Fact]
		public void SyncClientGuidIsKeptOnTheDevice()
		{
			Guid g = Guid.NewGuid();
			using (Pipe pipe = TestDevice.Open())
			{
				// The GUID is written through one pipe and read through a second, so it is stored
				// on the device, not in the client object.
				new SqlCeSyncClient(pipe).Guid = g;
			}
			using (Pipe pipe = TestDevice.Open())
			{
				SqlCeSyncClient client = new SqlCeSyncClient(pipe);
				Assert.True(client.HasGuid);
				Assert.Equal(g, client.Guid);
			}
		}

		[Fact]
		public void WaitWithNoReplyTimesOutThroughTheCallbacks()
		{
			using (Pipe pipe = TestDevice.Open())
			{
				int timeouts = 0;
				PipeAbortEventArgs aborted = null;
				// With Timeout 1, the first timeout callback sets another 1-unit wait and the
				// second sets Cancel. The wait then aborts: PipeAbort fires, IsAborted is set and
				// WaitFor returns false after exactly 2 timeouts.
				pipe.Timeout = 1;
				pipe.PipeTimeout += (s, e) => { if (++timeouts == 2) e.Cancel = true; else e.Timeout = 1; };
				pipe.PipeAbort += (s, e) => aborted = e;
				Assert.False(pipe.WaitFor(CommandCode.OleDbError));
				Assert.Equal(2, timeouts);
				Assert.True(pipe.IsAborted);
				Assert.NotNull(aborted);
			}
		}

		[Fact]
		public void ClosedPipeRefusesDeviceCalls()
		{
			// A pipe that was never opened throws PipeException for most device calls, but
			// DeleteFile returns false and Browse returns 0.
			using (Pipe pipe = new Pipe())
			{
				Assert.Throws<PipeException>(() => pipe.Echo());
				Assert.Throws<PipeException>(() => pipe.GetDeviceName());
				Assert.Throws<PipeException>(() => pipe.CeFileExists(@"\My Documents"));
				Assert.Throws<PipeException>(() => new SqlCeSyncClient(pipe).HasGuid);
				Assert.Throws<PipeException>(() => pipe.GetMessage());
				Assert.False(pipe.DeleteFile(@"\My Documents\x"));
				Assert.Equal(0, new CeFileBrowser(pipe).Browse(@"\*.*", 0));
			}
		}
	}
}
