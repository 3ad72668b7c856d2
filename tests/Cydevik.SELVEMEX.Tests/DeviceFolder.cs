/*
 * Points SELVEMEX_DEVICE at a new temp folder for each test and afterwards deletes the folder with
 * everything in it.
 */
using System;
using System.IO;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LibraryTests
{
    /// <summary>
    /// Gives each test a fresh device folder for the device stand-in (stubs/device).
    /// </summary>
    public abstract class DeviceFolder : IDisposable
    {
        protected readonly string Device = Path.Combine(Path.GetTempPath(), "selvemex-" + Guid.NewGuid().ToString("N"));

        protected DeviceFolder()
        {
            Directory.CreateDirectory(Device);
            // The variable is process-wide, which is why parallel test runs are turned off for the
            // assembly.
            Environment.SetEnvironmentVariable("SELVEMEX_DEVICE", Device);
        }

        protected string DeviceFile(string name) { return Path.Combine(Device, name); }

        public virtual void Dispose() { Directory.Delete(Device, true); }
    }
}
