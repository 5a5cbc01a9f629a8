namespace FenleLia.Properties {
    using System;
    
    
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("FenleLia.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to FenleLia
        /// </summary>
        internal static string ApplicationName {
            get {
                return ResourceManager.GetString("ApplicationName", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to No licence key is registered.
        /// </summary>
        internal static string LicenseViolationUndefinedRegistration {
            get {
                return ResourceManager.GetString("LicenseViolationUndefinedRegistration", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The registered licence key has an invalid format.
        /// </summary>
        internal static string LicenseViolationInvalidRegistrationFormat {
            get {
                return ResourceManager.GetString("LicenseViolationInvalidRegistrationFormat", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The licence type is not valid.
        /// </summary>
        internal static string LicenseViolationLicenseType {
            get {
                return ResourceManager.GetString("LicenseViolationLicenseType", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The licence is registered to another machine.
        /// </summary>
        internal static string LicenseViolationSerialNumber {
            get {
                return ResourceManager.GetString("LicenseViolationSerialNumber", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The licence is registered to another domain.
        /// </summary>
        internal static string LicenseViolationDomainName {
            get {
                return ResourceManager.GetString("LicenseViolationDomainName", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The licence has expired.
        /// </summary>
        internal static string LicenseViolationExpirationDate {
            get {
                return ResourceManager.GetString("LicenseViolationExpirationDate", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The licence product type is not valid.
        /// </summary>
        internal static string LicenseViolationProductType {
            get {
                return ResourceManager.GetString("LicenseViolationProductType", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The licence holds no licences.
        /// </summary>
        internal static string LicenseViolationNumberOfLicenses {
            get {
                return ResourceManager.GetString("LicenseViolationNumberOfLicenses", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The licence key is not genuine.
        /// </summary>
        internal static string LicenseViolationEncryptionCode {
            get {
                return ResourceManager.GetString("LicenseViolationEncryptionCode", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The licence was validated.
        /// </summary>
        internal static string LicenseSuccessfullyValidated {
            get {
                return ResourceManager.GetString("LicenseSuccessfullyValidated", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized resource of type System.Drawing.Bitmap.
        /// </summary>
        internal static System.Drawing.Bitmap TestAutomation {
            get {
                object obj = ResourceManager.GetObject("TestAutomation", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
    }
}
