/*
 * Holds a product's licensing state: whether a check has run, whether the product is activated and
 * at what licence level, plus display settings such as product name, info URL and whether UI may
 * be shown. Reading IsActivated runs the virtual CheckLicencing on first use. Subclasses override
 * CheckLicencing and record their results through the protected setters of IsActivated,
 * LicenceLevel and IsLicencingChecked.
 */
using Microsoft.Win32;

namespace Talmezo.Common.Licencing
{
    public abstract class LicenceManagerBase
    {
        private bool isChecked;
        private bool isActivated;
        private bool isUIAllowed;
        private LicenceLevels licenceLevel;
        private string softwareRequiresActivationMessage;

        private string productName;
        private string moreInfoUrl;

        public LicenceManagerBase()
            : this(true) { }

        public LicenceManagerBase(bool isUIAllowed)
        {
            this.isUIAllowed = isUIAllowed;
            // The activation message is read from the assembly resources once, at construction.
            softwareRequiresActivationMessage = Properties.Resources.SoftwareRequiresActivation;
        }

        public string MessageForActivation
        {
            get { return softwareRequiresActivationMessage; }
        }

        public LicenceLevels LicenceLevel
        {
            get { return licenceLevel; }
            protected set { licenceLevel = value; }
        }

        public bool IsLicencingChecked
        {
            get { return isChecked; }
            protected set { isChecked = value; }
        }

        public bool IsActivated
        {
            get 
            {
                // If an override never sets IsLicencingChecked and never calls the base method,
                // every read of IsActivated runs CheckLicencing again.
                if (!isChecked)
                {
                    CheckLicencing();
                }
                return isActivated; 
            }
            protected set { isActivated = value; }
        }

        public bool IsUIAllowed
        {
            get { return isUIAllowed; }
            set { isUIAllowed = value; }
        }

        public string ProductName
        {
            get { return productName; }
            set { productName = value; }
        }

        public string MoreInfoUrl
        {
            get { return moreInfoUrl; }
            set { moreInfoUrl = value; }
        }

        /// <summary>
        /// The base version marks the check as done and reports the product as not activated at
        /// level None. An override can call it first to reset that state.
        /// </summary>
        public virtual void CheckLicencing()
        {
            isChecked = true;
            isActivated = false;
            licenceLevel = LicenceLevels.None;
        }

        internal DataStoreContents GetStoreContents()
        {
            DataStoreContents contents = new DataStoreContents();
            return contents;
        }

        internal void SetStoreContents(DataStoreContents contents)
        {
        }
    }
}
