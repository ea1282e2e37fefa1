// Stand-in for NetSparkleUpdater (the update server and its appcast can't be had here): every check
// reports that no update is available; a check the user asks for says so in a message box.
using System;
using System.ComponentModel;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media;
using NetSparkleUpdater.Configurations;
using NetSparkleUpdater.Enums;
using NetSparkleUpdater.Interfaces;

namespace NetSparkleUpdater
{
    public delegate Task CancelEventHandlerAsync(object sender, CancelEventArgs e);
    public delegate Task CloseApplicationAsync();

    public class UpdateInfo
    {
        public UpdateStatus Status { get; set; }
    }

    public partial class SparkleUpdater : IDisposable
    {
        public SparkleUpdater(string appCastUrl, ISignatureVerifier signatureVerifier)
        {
            AppCastUrl = appCastUrl;
        }

        public string AppCastUrl { get; set; }
        public Configuration Configuration { get; set; }
        public UI.WPF.UIFactory UIFactory { get; set; }
        public bool ShowsUIOnMainThread { get; set; }
        public System.Net.SecurityProtocolType SecurityProtocolType { get; set; }

        public event CancelEventHandler PreparingToExit;
        public event CancelEventHandlerAsync PreparingToExitAsync;
        public event CloseApplicationAsync CloseApplicationAsync;

        public Task<UpdateInfo> CheckForUpdatesQuietly(bool ignoreSkippedVersions = false)
        {
            return Task.FromResult(new UpdateInfo { Status = UpdateStatus.UpdateNotAvailable });
        }

        public Task<UpdateInfo> CheckForUpdatesAtUserRequest(bool ignoreSkippedVersions = false)
        {
            MessageBox.Show("No update is available (the update server can't be reached in this build).", "Check for updates");
            return CheckForUpdatesQuietly(ignoreSkippedVersions);
        }

        public void ShowUpdateNeededUI(bool isUpdateAlreadyDownloaded) { }

        public void StartLoop(bool doInitialCheck, bool forceInitialCheck, TimeSpan checkFrequency) { }

        public void Dispose() { }
    }
}

namespace NetSparkleUpdater.Enums
{
    public enum UpdateStatus { UpdateAvailable, UpdateNotAvailable }
    public enum SecurityMode { UseIfPossible }
}

namespace NetSparkleUpdater.Interfaces
{
    public interface ISignatureVerifier { }
    public interface IAssemblyAccessor { }
}

namespace NetSparkleUpdater.SignatureVerifiers
{
    public class DSAChecker : Interfaces.ISignatureVerifier
    {
        public DSAChecker(Enums.SecurityMode mode, string publicKey = null, string publicKeyFile = "NetSparkle_DSA.pub") { }
    }
}

namespace NetSparkleUpdater.AssemblyAccessors
{
    public class AssemblyReflectionAccessor : Interfaces.IAssemblyAccessor
    {
        public AssemblyReflectionAccessor(string assemblyName) { }
    }
}

namespace NetSparkleUpdater.Configurations
{
    public abstract class Configuration
    {
        protected Configuration(Interfaces.IAssemblyAccessor accessor) { }
    }

    public class RegistryConfiguration : Configuration
    {
        public RegistryConfiguration(Interfaces.IAssemblyAccessor accessor) : base(accessor) { }
        public string ApplicationName { get; set; }
        public virtual string BuildRegistryPath() => @"Software\" + ApplicationName;
    }
}

namespace NetSparkleUpdater.UI.WPF
{
    public class UIFactory
    {
        public UIFactory(ImageSource applicationIcon) { }
        public Action<Window, UIFactory> ProcessWindowAfterInit { get; set; }
    }

    public static class IconUtilities
    {
        public static ImageSource ToImageSource(System.Drawing.Icon icon) =>
            System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions());
    }
}
