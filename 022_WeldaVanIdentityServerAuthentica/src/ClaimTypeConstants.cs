/*
 * Central catalogue of the claim type URIs, role codes and values that BraberexPrincipal matches
 * against, plus the mapping from a numeric upgrade-state claim to ProfileUpgradeState. Every
 * identity claim type is BASE_URI plus a suffix. Role codes are short lowercase suffixes that
 * HasRole appends to Roles.ROLES_BASE_URI and pairs with Values.TRUE_VALUE. The holder classes are
 * sealed and most have private constructors, so their members are used only as constants. Because
 * these are const strings, their values are compiled into calling code, so callers in other
 * assemblies see a change only once they are rebuilt.
 */
using System;

namespace WeldaVan.IdentityServer.Authentication
{
    public sealed class ClaimTypeConstants
    {
        /// <summary>
        /// Every claim type below is built from this prefix at compile time, so changing it renames
        /// each claim the principal recognises, including the role types.
        /// </summary>
        public const string BASE_URI = "https://login.claims.example/claimtypes/";

        /// <summary>
        /// BraberexPrincipal parses the Numeric claims with int.TryParse and stores 0 when the
        /// value is not a valid int.
        /// </summary>
        public const string COMPNO = BASE_URI + "compno";                         // Numeric
        public const string DIVNO = BASE_URI + "divno";                           // Numeric
        public const string CONTNO = BASE_URI + "contno";                         // Numeric
        public const string FORENAME = BASE_URI + "forename";                     // Text
        public const string SURNAME = BASE_URI + "surname";                       // Text
        /// <summary>
        /// BraberexPrincipal reads this legacy claim and ClaimTypes.Name into the same Name
        /// property.
        /// </summary>
        public const string NAME = BASE_URI + "name";                             // Text - Legacy (FORENAME + ' ' + SURNAME)
        public const string EMAIL = BASE_URI + "email";                           // Text
        public const string PROFILE_CODE = BASE_URI + "profile";                  // Numeric
        public const string PROFILE_COMPNO = BASE_URI + "profile_compno";         // Numeric
        public const string PROFILE_DESC = BASE_URI + "profile_desc";             // Text
        public const string PROFILE_UPGRADE_STATE = BASE_URI + "profile_upgradestate"; // Numeric
        public const string USERCODE = BASE_URI + "user";                         // Text
        public const string IS_SUPPORT_ELEVATOR = BASE_URI + "support-elevator";  // Text (True/TRUE only)
        public const string ACCESS_INSIGHT_USER = BASE_URI + "username/access-insight";    // Text

        /// <summary>
        /// These token keys are plain names and are not placed under BASE_URI.
        /// </summary>
        public const string ACCESS_TOKEN = "access_token";

        public const string ACCESS_TOKEN_EXPIRY_UTC = "expires_at_utc";
        public const string EXPIRES_AT = "exp";

        public const string DASHBOARD_TOKEN = "dashboard_token";

        /// <summary>
        /// A private constructor keeps the class a holder of constants and static members that
        /// cannot be instantiated.
        /// </summary>
        private ClaimTypeConstants()
        {
        }

        /// <summary>
        /// Enum.IsDefined accepts only 0, 1 and 2, so 2 returns TestDriveFromV6 while -1 or 3
        /// return NewCustomerNoV6. BraberexPrincipal calls this only after a successful int parse.
        /// </summary>
        public static ProfileUpgradeState ParseProfileUpgradeState(int upgradeStateCode)
        {
            if (Enum.IsDefined(typeof(ProfileUpgradeState), upgradeStateCode))
            {
                return (ProfileUpgradeState)upgradeStateCode;
            }
            else
            {
                // IMPORTANT: Default
                return ProfileUpgradeState.NewCustomerNoV6;
            }
        }

        /// <summary>
        /// The numbers are the values carried in the upgrade-state claim; 0 is also the enum's
        /// default, so an absent claim reads as NewCustomerNoV6.
        /// </summary>
        public enum ProfileUpgradeState
        {
            NewCustomerNoV6 = 0,
            UpgradedFromV6 = 1,
            TestDriveFromV6 = 2
        }

        public sealed class Roles
        {
            /// <summary>
            /// A role claim type is this prefix plus a lowercase role code from the nested classes,
            /// e.g. CMS.USER gives BASE_URI followed by roles/cms_user.
            /// </summary>
            public const string ROLES_BASE_URI = BASE_URI + "roles/";

            private Roles()
            {
            }

            public sealed class CMS
            {
                public const string USER = "cms_user";
                public const string PUBLISHER = "cms_publisher";
                public const string ADMINISTRATOR = "cms_administrator";

                private CMS()
                {
                }
            }

            public sealed class CRM
            {
                public const string USER = "crm_user";
                public const string ADMINISTRATOR = "crm_administrator";
                public const string CAN_PRINT_LISTS = "crm_print_lists";
                public const string CAN_PRINT_DETAILS = "crm_print_details";
                public const string CAN_DELETE = "crm_delete";

                private CRM()
                {
                }
            }

            public sealed class Globals
            {
                public const string ADMINISTRATOR = "global_administrator";
                public const string CMS_SITEDESIGNER = "global_cms_sitedesigner";
                public const string MAINTENANCE = "global_maintenance";
            }

            public sealed class Insider
            {
                public const string CMS = "insider_cms";
                public const string CRM = "insider_crm";

                private Insider()
                {
                }
            }

            public sealed class PartCoded
            {
                public const string CMS = "partcoded_cms";
                public const string CRM = "partcoded_crm";

                private PartCoded()
                {
                }
            }

            /// <summary>
            /// Portal.ADMINISTRATOR has the same code as P365.ADMINISTRATOR, and Portal.USER has
            /// the code of P365.LICENCE rather than P365.USER. A caller moving to P365 must
            /// therefore use LICENCE in place of USER to keep the same checks.
            /// </summary>
            [Obsolete("Use P365 section instead as Portal sections names do not match the underlying role names")]
            public sealed class Portal
            {
                public const string ADMINISTRATOR = "p365_administrator";

                // We know this is a weird name!

                public const string USER = "p365_licence";

                private Portal()
                {
                }
            }

            public sealed class P365
            {
                public const string ADMINISTRATOR = "p365_administrator";

                public const string USER = "p365_user";

                public const string LICENCE = "p365_licence";
            }

            public sealed class ProductManager
            {
                public const string ADMINISTRATOR = "pm_administrator";

                private ProductManager()
                {
                }
            }

            public sealed class SupportQualified
            {
                /// <summary>
                /// IsSupportElevator checks this code as a role, separately from the
                /// IS_SUPPORT_ELEVATOR claim type, and either one sets the flag.
                /// </summary>
                public const string SUPPORT_ELEVATOR_BASE_CLAIM = "support_elevator";

                public const string BI = "support_qualified_bi";
                public const string CMS = "support_qualified_cms";
                public const string CRM = "support_qualified_crm";
                public const string EMM = "support_qualified_emm";
                public const string P365 = "support_qualified_p365";
                public const string PRODUCT_MANAGER = "support_qualified_pm";
                public const string WOW = "support_qualified_wow";

                public const string INFOMAKER = "support_qualified_infomaker";

                private SupportQualified()
                {
                }
            }

            public sealed class Migration
            {
                public const string SITES_NEED_MIGRATING = "migration_required_sites";
                public const string USERS_NEED_MIGRATING = "migration_required_users";

                private Migration()
                {
                }
            }

            public sealed class Infomaker
            {
                public const string USER = "infomaker_user";
            }
        }

        public sealed class Values
        {
            /// <summary>
            /// Role claims count only when their value matches this string, whereas the
            /// support-elevator claim's value is compared after trimming and lowercasing.
            /// </summary>
            public const string TRUE_VALUE = "true";

            private Values()
            {
            }
        }
    }
}
