/*
 * Checks, without a server, several pieces in turn. LoginPreferences must persist through a new
 * preferences folder, with the password stored encrypted. VaultConnection proxy discovery is tried
 * on a connection that never signed in. CommonProgressDlg.FormatLabelText must shorten a long
 * path, and Utils.Path.HasExtension must match extensions.
 */
using System;
using Connectivity.Common;
using Connectivity.Common.Vault;
using Xunit;

namespace Connectivity.Common.Tests
{
    public class VaultAndUtilityTests
    {
        [Fact]
        public void LoginPreferencesRoundTripWithTheEncryptedPassword()
        {
            Ui.FreshPreferencesFolder();
            // An empty folder has no login file: the name is blank and FileInfo is null.
            LoginPreferences empty = LoginPreferences.Create();
            Assert.Equal("", empty.CurrentLogin.UserName);
            Assert.Null(empty.CurrentLogin.FileInfo);

            empty.CurrentLogin.UserName = "Administrator";
            // Password holds the Encrypt output, never the plain text.
            empty.CurrentLogin.Password = Security.Encrypt("s3cret");
            empty.CurrentLogin.Server = "127.0.0.1:8280";
            empty.CurrentLogin.VaultName = "Vault";
            empty.CurrentLogin.Autologin = true;
            empty.DefaultLogin.VaultName = "Vault";
            empty.Save();

            // Create reads back the file that Save wrote, which is why FileInfo now exists.
            LoginPreferences reread = LoginPreferences.Create();
            Assert.Equal("Administrator", reread.CurrentLogin.UserName);
            Assert.NotEqual("s3cret", reread.CurrentLogin.Password);
            Assert.Equal("s3cret", Security.Decrypt(reread.CurrentLogin.Password));
            Assert.Equal("127.0.0.1:8280", reread.CurrentLogin.Server);
            Assert.True(reread.CurrentLogin.Autologin);
            Assert.False(reread.CurrentLogin.Anonymous);
            Assert.Equal("Vault", reread.DefaultLogin.VaultName);
            Assert.True(reread.CurrentLogin.FileInfo.Exists);
            // Text that is not Encrypt output decrypts to an empty string rather than throwing.
            Assert.Equal("", Security.Decrypt("not protected"));
        }

        [Fact]
        public void ProxyDiscoveryFindsOnlyProxiesThatCanBeLoaded()
        {
            VaultConnection connection = new VaultConnection(new LoginPreferences());
            // DiscoverProxy returns null when the type loads, and the type is then recorded as
            // discovered.
            Assert.Null(connection.DiscoverProxy("Connectivity.Common", "Connectivity.Common.GlobalPreferences", "127.0.0.1"));
            Assert.True(connection.IsProxyDiscovered("Connectivity.Common", "Connectivity.Common.GlobalPreferences"));
            // The item proxy (part 018) is not built.
            Assert.NotNull(connection.DiscoverProxy("Connectivity.Proxies.Item", "Connectivity.Proxies.Item.ItemServiceMethods", "127.0.0.1"));
            // A type that cannot be loaded gives a non-null result and is not recorded.
            Assert.False(connection.IsProxyDiscovered("Connectivity.Proxies.Item", "Connectivity.Proxies.Item.ItemServiceMethods"));
            Assert.False(connection.IsSignedIn());
            Assert.False(connection.IsSignedInAsAnonymous());
        }

        [Fact]
        public void LabelTextKeepsRootAndFileNameAndExtensionsMatchAnyCase()
        {
            string path = @"C:\Vault\Designs\Projects\2007\Customer\Assemblies\Subassemblies\Long name of a drawing.dwg";
            // The path is longer than MaxLabelLength, so the middle folders become "..." while the
            // root and file name stay.
            string label = CommonProgressDlg.FormatLabelText(path, '\\');
            Assert.True(label.Length <= CommonProgressDlg.MaxLabelLength);
            Assert.StartsWith(@"C:\...", label);
            Assert.EndsWith(@"\Long name of a drawing.dwg", label);
            // A path already within the limit comes back unchanged.
            Assert.Equal(@"C:\short.dwg", CommonProgressDlg.FormatLabelText(@"C:\short.dwg", '\\'));

            // Matching ignores case, and any of the listed extensions counts.
            Assert.True(Connectivity.Common.Utils.Path.HasExtension("A.DWG", ".dwg", ".dgn"));
            // The leading dot on the extension is optional.
            Assert.True(Connectivity.Common.Utils.Path.HasExtension("a.ipt", "ipt"));
            // Only the last extension counts, so "a.dwg.bak" is not a .dwg.
            Assert.False(Connectivity.Common.Utils.Path.HasExtension("a.dwg.bak", ".dwg"));
            // A bare name with no dot has no extension, even when it equals one.
            Assert.False(Connectivity.Common.Utils.Path.HasExtension("dwg", ".dwg"));
        }
    }
}
