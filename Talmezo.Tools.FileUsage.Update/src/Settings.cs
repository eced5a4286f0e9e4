using System;
using System.Configuration;
using Talmezo.Common;

namespace Talmezo.Tools.FileUsage.Update {
	/// <summary>
	/// The tool's user settings, kept in the registry by RegistrySettingsProvider.
	/// </summary>
	[SettingsProvider(typeof(RegistrySettingsProvider))]
	public sealed class Settings : ApplicationSettingsBase {
		private static readonly Settings singletonInstance = (Settings)Synchronized(new Settings());

		public static Settings SingletonInstance {
			get {
				return singletonInstance;
			}
		}

		/// <summary>
		/// Identifies this installation. A new id is made and saved the first time none is stored.
		/// </summary>
		[UserScopedSetting]
		[DefaultSettingValue("00000000-0000-0000-0000-000000000000")]
		public Guid InstallationId {
			get {
				Guid installationId = (Guid)this["InstallationId"];
				if (installationId == Guid.Empty) {
					installationId = Guid.NewGuid();
					this["InstallationId"] = installationId;
					Save();
				}
				return installationId;
			}
			set {
				this["InstallationId"] = value;
			}
		}
	}
}
