namespace Talmezo.Common
{
    using System;
    using System.Collections.Specialized;
    using System.Configuration;
    using System.Reflection;
    using Microsoft.Win32;

    /// <summary>
    /// Settings provider that stores application settings under the local machine key
    /// and user settings under the current user key of the registry.
    /// </summary>
    public class RegistrySettingsProvider : SettingsProvider
    {
        #region - Fields -
        private string appName = String.Empty;
        #endregion

        #region - Constructors -

        /// <summary>
        /// Initializes a new instance of the <see cref="RegistrySettingsProvider"/> class.
        /// </summary>
        public RegistrySettingsProvider()
        {
        }
        #endregion

        #region - Methods -
        /// <summary>
        /// Builds Software\&lt;company&gt;\Assemblies\&lt;assembly&gt;, which is used under both
        /// the local machine and the current user hive. When the assembly has no company attribute,
        /// "(misc)" is used.
        /// </summary>
        private static string GetSubKeyName(SettingsContext context)
        {
            Type settingsClass = (Type)context["SettingsClassType"];
            string assemblyName = settingsClass.Assembly.GetName().Name;
            string companyName = "(misc)";
            object[] attributes;

            attributes = settingsClass.Assembly.GetCustomAttributes(
                typeof(AssemblyCompanyAttribute), 
                true);
            if (attributes != null && attributes.Length > 0)
            {
                // Only the first company attribute is used.
                companyName = ((AssemblyCompanyAttribute)attributes[0]).Company;
            }
            return @"Software\" + companyName + @"\Assemblies\" + assemblyName;
        }

        /// <summary>
        /// Gets the property values.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="collection">The collection.</param>
        /// <returns>The property values.</returns>
        public override SettingsPropertyValueCollection GetPropertyValues(SettingsContext context, SettingsPropertyCollection collection)
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }

            // Each hive's key is opened lazily on first use, so a call that touches only user
            // settings never opens the local machine key.
            string subKeyName = GetSubKeyName(context);
            RegistryKey localMachine = null;
            RegistryKey currentUser = null;
            RegistryKey latestKey;
            SettingsPropertyValueCollection values = new SettingsPropertyValueCollection();
            SettingsPropertyValue value;

            foreach (SettingsProperty property in collection)
            {
                value = new SettingsPropertyValue(property);
                if (this.IsApplicationSetting(property))
                {
                    if (localMachine == null)
                    {
                        // Opened read-only, as writing under the local machine hive usually
                        // needs elevated rights. A missing key gives null.
                        localMachine = Registry.LocalMachine.OpenSubKey(subKeyName);
                    }
                    latestKey = localMachine;
                }
                else
                {
                    if (currentUser == null)
                    {
                        currentUser = Registry.CurrentUser.CreateSubKey(subKeyName);
                    }
                    latestKey = currentUser;
                }
                // When no registry key or value exists, the property's default value becomes the
                // serialized value.
                value.SerializedValue = latestKey == null ? property.DefaultValue : latestKey.GetValue(property.Name, property.DefaultValue);
                // Freshly loaded values are marked clean, so SetPropertyValues writes back only
                // what changed.
                value.IsDirty = false;
                values.Add(value);
            }
            if (localMachine != null) localMachine.Close();
            if (currentUser != null) currentUser.Close();
            return values;
        }

        /// <summary>
        /// A property must carry exactly one scope attribute. Both or neither throws, and
        /// application scope maps to the local machine hive.
        /// </summary>
        private bool IsApplicationSetting(SettingsProperty property)
        {
            bool userScoped;
            bool appScoped;

            userScoped = property.Attributes[typeof(UserScopedSettingAttribute)] is UserScopedSettingAttribute;
            appScoped = property.Attributes[typeof(ApplicationScopedSettingAttribute)] is ApplicationScopedSettingAttribute;

            if (userScoped)
            {
                if (appScoped)
                {
                    // Can't have both
                    throw new ConfigurationErrorsException(
                        "A configuration property must have either the UserScopedSetting " +
                        "or the ApplicationScopedSetting attribute " +
                        "applied, but not both. This concerns the '" +
                        property.Name + "' property.");
                }
            }
            if (!(userScoped || appScoped))
            {
                // Need one of them
                throw new ConfigurationErrorsException(
                    "A configuration property must have either the UserScopedSetting " +
                    "or the ApplicationScopedSetting attribute " +
                    "applied, but not both. This concerns the '" + property.Name + "' property.");
            }
            return appScoped;
        }

        /// <summary>
        /// Initializes this instance.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="values">The values.</param>
        public override void Initialize(string name, NameValueCollection values)
        {
            if (string.IsNullOrEmpty(name))
            {
                // Assign the provider a default name if it doesn't have one
                name = "RegistrySettingsProvider";
            }
            // The base class rejects a null or empty name, so a default name is set first.
            base.Initialize(name, values);
        }

        /// <summary>
        /// Sets the property values.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="values">The values.</param>
        public override void SetPropertyValues(SettingsContext context, SettingsPropertyValueCollection values)
        {
            string subKeyName = GetSubKeyName(context);
            RegistryKey localMachine = null;
            RegistryKey currentUser = null;
            RegistryKey latestKey;

            foreach (SettingsPropertyValue value in values)
            {
                // Values that are not dirty are skipped, so unchanged settings are never written.
                if (value.IsDirty)
                {
                    if (this.IsApplicationSetting(value.Property))
                    {
                        if (localMachine == null)
                        {
                            localMachine = Registry.LocalMachine.CreateSubKey(subKeyName);
                        }
                        latestKey = localMachine;
                    }
                    else
                    {
                        if (currentUser == null)
                        {
                            currentUser = Registry.CurrentUser.CreateSubKey(subKeyName);
                        }
                        latestKey = currentUser;
                    }
                    // Only String and Binary serialization are supported. Any other SerializeAs
                    // value throws before the value is written or cleared.
                    switch (value.Property.SerializeAs)
                    {
                        case SettingsSerializeAs.String:
                            latestKey.SetValue(
                                value.Name,
                                value.SerializedValue,
                                RegistryValueKind.String);
                            break;
                        case SettingsSerializeAs.Binary:
                            latestKey.SetValue(
                                value.Name,
                                value.SerializedValue,
                                RegistryValueKind.Binary);
                            break;
                        default:
                            throw new Exception("Unknown SerializeAs value.");
                    }
                    // The value is cleared only after a successful write, so a failed write leaves
                    // it dirty.
                    value.IsDirty = false;
                }
            }
            if (localMachine != null) localMachine.Close();
            if (currentUser != null) currentUser.Close();
        } 
        #endregion

        #region - Properties -
        /// <summary>
        /// Gets or sets the name of the application.
        /// </summary>
        /// <value>The name of the application.</value>
        public override string ApplicationName
        {
            get
            {
                return appName;
            }
            set
            {
                appName = value;
            }
        } 
        #endregion
    }
}
