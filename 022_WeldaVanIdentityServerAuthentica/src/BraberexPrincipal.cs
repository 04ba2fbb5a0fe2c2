/*
 * Wraps a ClaimsPrincipal and reads its identity claims once, in the constructor, into typed
 * fields exposed through read-only properties. Role checks instead query the wrapped principal
 * each time they are called. The constructor walks every claim and matches its type against
 * ClaimTypeConstants URIs or the standard name and email types. Numeric claims are parsed to int,
 * the upgrade state goes through ClaimTypeConstants.ParseProfileUpgradeState, and claim types that
 * match no case are ignored. Every role property funnels into HasRole. Because the fields are
 * filled only at construction, claims added to the principal afterwards change HasRole results but
 * not the cached fields.
 */
using System;
using System.Security.Claims;

namespace WeldaVan.IdentityServer.Authentication
{
    public class BraberexPrincipal
    {
        /// <summary>
        /// Never null once the constructor returns, because a null or non-claims principal throws;
        /// the properties and HasRole rely on this.
        /// </summary>
        private ClaimsPrincipal _principal;

        /// <summary>
        /// Numeric claim fields stay 0 when their claim is absent or its value does not parse as an
        /// int.
        /// </summary>
        private int _compno;
        private int _divno;
        private int _contno;

        private string _name;
        private string _email;

        private int _profileCode;
        private int _profileCompno;
        private string _profileDesc;
        /// <summary>
        /// Holds NewCustomerNoV6, the enum's zero value, when no upgrade-state claim is present.
        /// </summary>
        private ClaimTypeConstants.ProfileUpgradeState _profileUpgradeState;

        private string _userCode;

        private bool _isSupportElevator;

        public BraberexPrincipal(System.Security.Principal.IPrincipal principal)
        {
            // The as-cast yields null for any principal that is not a ClaimsPrincipal, so both a
            // null argument and a wrong type reach the throw below.
            if (principal != null)
            {
                _principal = principal as ClaimsPrincipal;
            }

            if (_principal == null)
            {
                throw new ArgumentException("principal passed in is not a valid ClaimsPrincipal", "principal");
            }

            // When the same claim type appears more than once, the later claim overwrites the
            // earlier value; for Name, whichever of the standard or legacy claim comes last wins.
            foreach (Claim c in _principal.Claims)
            {
                switch (c.Type)
                {
                    case ClaimTypeConstants.COMPNO:
                        // A failed parse, e.g. "12a" or a value beyond int range, leaves the field
                        // at 0.
                        if (!int.TryParse(c.Value, out _compno))
                        {
                            _compno = 0;
                        }
                        break;
                    case ClaimTypeConstants.DIVNO:
                        if (!int.TryParse(c.Value, out _divno))
                        {
                            _divno = 0;
                        }
                        break;
                    case ClaimTypeConstants.CONTNO:
                        if (!int.TryParse(c.Value, out _contno))
                        {
                            _contno = 0;
                        }
                        break;

                    case ClaimTypes.Name:
                    case ClaimTypeConstants.NAME:
                        _name = c.Value;
                        break;

                    case ClaimTypes.Email:
                    case ClaimTypeConstants.EMAIL:
                        _email = c.Value;
                        break;

                    case ClaimTypeConstants.PROFILE_CODE:
                        if (!int.TryParse(c.Value, out _profileCode))
                        {
                            _profileCode = 0;
                        }
                        break;
                    case ClaimTypeConstants.PROFILE_COMPNO:
                        if (!int.TryParse(c.Value, out _profileCompno))
                        {
                            _profileCompno = 0;
                        }
                        break;
                    case ClaimTypeConstants.PROFILE_DESC:
                        _profileDesc = c.Value;
                        break;
                    case ClaimTypeConstants.PROFILE_UPGRADE_STATE:
                        {
                            int v;
                            // A number such as 1 maps to UpgradedFromV6, while an undefined number
                            // such as 7 also ends at NewCustomerNoV6 through
                            // ParseProfileUpgradeState.
                            if (int.TryParse(c.Value, out v))
                            {
                                _profileUpgradeState = ClaimTypeConstants.ParseProfileUpgradeState(v);
                            }
                            else
                            {
                                // IMPORTANT: Needed for upgrade of existing accounts
                                _profileUpgradeState = ClaimTypeConstants.ProfileUpgradeState.NewCustomerNoV6;
                            }
                        }
                        break;

                    case ClaimTypeConstants.USERCODE:
                        _userCode = c.Value;
                        break;

                    case ClaimTypeConstants.IS_SUPPORT_ELEVATOR:
                        // Whitespace and case are ignored, so " True " gives true; any other text,
                        // such as "yes" or "1", gives false.
                        _isSupportElevator = (!string.IsNullOrWhiteSpace(c.Value) && (c.Value.Trim().ToLower() == "true"));
                        break;
                }
            }
        }

        public ClaimsPrincipal AsClaimsPrincipal
        {
            get
            {
                return this._principal;
            }
        }

        public bool IsAuthenticated
        {
            get
            {
                // Reports the wrapped identity's own flag; a principal with no identity counts as
                // not authenticated.
                return _principal != null && _principal.Identity != null && _principal.Identity.IsAuthenticated;
            }
        }

        public int Compno
        {
            get
            {
                return this._compno;
            }
        }

        public int Divno
        {
            get
            {
                return this._divno;
            }
        }

        public int Contno
        {
            get
            {
                return this._contno;
            }
        }

        public string Name
        {
            get
            {
                return this._name;
            }
        }

        public string Email
        {
            get
            {
                return this._email;
            }
        }

        public int ProfileCode
        {
            get
            {
                return this._profileCode;
            }
        }

        public int ProfileCompno
        {
            get
            {
                return this._profileCompno;
            }
        }

        public string ProfileDesc
        {
            get
            {
                return this._profileDesc;
            }
        }

        public ClaimTypeConstants.ProfileUpgradeState ProfileUpgradeState
        {
            get
            {
                return this._profileUpgradeState;
            }
        }

        public string UserCode
        {
            get
            {
                return this._userCode;
            }
        }

        public bool IsSupportElevator
        {
            get
            {
                // True if the dedicated support-elevator claim was true at construction or the
                // support_elevator role claim is present at the time of the call.
                return _isSupportElevator || HasRole(ClaimTypeConstants.Roles.SupportQualified.SUPPORT_ELEVATOR_BASE_CLAIM);
            }
        }



        public bool IsAdministrator
        {
            get
            {
                return HasRole(ClaimTypeConstants.Roles.P365.ADMINISTRATOR);
            }
        }

        public bool IsCRMUser
        {
            get
            {
                return HasRole(ClaimTypeConstants.Roles.CRM.USER);
            }
        }

        public bool IsCMSUser
        {
            get
            {
                return HasRole(ClaimTypeConstants.Roles.CMS.USER);
            }
        }

        public bool IsProductManagerUser
        {
            get
            {
                return HasRole(ClaimTypeConstants.Roles.ProductManager.ADMINISTRATOR);
            }
        }

        /// <summary>
        /// Trims and lowercases the code, then appends it to ROLES_BASE_URI, so " CRM_User " checks
        /// for the type ending in roles/crm_user, which must carry TRUE_VALUE. A null, empty or
        /// blank code returns false without looking at the claims.
        /// </summary>
        public bool HasRole(string roleDBCode)
        {
            if (string.IsNullOrWhiteSpace(roleDBCode))
            {
                return false;
            }
            else
            {
                return this.AsClaimsPrincipal.HasClaim(ClaimTypeConstants.Roles.ROLES_BASE_URI + roleDBCode.Trim().ToLower(), ClaimTypeConstants.Values.TRUE_VALUE);
            }
        }
    }
}
