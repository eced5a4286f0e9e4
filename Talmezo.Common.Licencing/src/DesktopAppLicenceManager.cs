namespace Talmezo.Common.Licencing
{
	/// <summary>
	/// Handles licencing in desktop applications by looking for a standard registry key.
	/// </summary>
	public class DesktopAppLicenceManager : LicenceManagerBase
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="Talmezo.Common.Licencing.DesktopAppLicenceManager"/> class.
		/// </summary>
		public DesktopAppLicenceManager()
		{
		}

		#region Implementation of LicenceManagerBase

		/// <summary>
		/// Checks the licence and all licencing topics.
		/// </summary>
		public override void CheckLicencing()
		{
			bool dataModified = false;
			DataStoreContents storedData;
			MachineKey machineKey;

			// the product is multithreaded at all counts - lock
			lock (this.GetType())
			{
				// get the info from the store
				storedData = GetStoreContents();

				machineKey = new MachineKey(true);
				//compare keys
				bool isKeyValid = machineKey.IsKeyValid;

				//store the data back up
				if (dataModified)
				{
					SetStoreContents(storedData);
				}

				IsLicencingChecked = true;
			}
		}

		/// <summary>
		/// Called when Windows identifies the hardware as changed.
		/// </summary>
		protected void ActivateAsHardwareChanged()
		{
		}

		/// <summary>
		/// Activates the app for the first time, and as necessary during the app's lifetime (licence expired, invalid, etc.).
		/// </summary>
		protected void ActivateForFirstTime()
		{
			Talmezo.Common.Licencing.UI.RequiresActivation ra = new Talmezo.Common.Licencing.UI.RequiresActivation(MessageForActivation);
			System.Windows.Forms.DialogResult clickedButton = ra.ShowDialog();

			if (clickedButton != System.Windows.Forms.DialogResult.Cancel)
			{
				IsActivated = true;
			}
		}

		#endregion
	}
}
