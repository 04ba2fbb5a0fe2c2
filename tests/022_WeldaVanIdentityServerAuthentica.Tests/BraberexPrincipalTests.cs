/*
 * Tests how BraberexPrincipal reads CRM identity values, profile fields and role flags out of the
 * claims of a wrapped ClaimsPrincipal. Each test builds a principal from a few claims with Make
 * and checks one reading rule: which claim wins when several carry the same value, how text
 * becomes numbers and enum values, how role codes and flag values are matched, and what happens on
 * a null principal.
 */
using System;
using System.Security.Claims;
using Xunit;
using C = WeldaVan.IdentityServer.Authentication.ClaimTypeConstants;

namespace WeldaVan.IdentityServer.Authentication.Tests
{
    public class BraberexPrincipalTests
    {
        /// <summary>
        /// The authentication type "test" is non-empty, so the ClaimsIdentity reports itself as
        /// authenticated; the assert on IsAuthenticated depends on this.
        /// </summary>
        private static BraberexPrincipal Make(params Claim[] claims)
        {
            return new BraberexPrincipal(new ClaimsPrincipal(new ClaimsIdentity(claims, "test")));
        }

        [Fact]
        public void ReadsTheCrmIdentityFromClaims()
        {
            // A role is a claim whose type is ROLES_BASE_URI followed by the role code, with the
            // value "true"; only the CRM user role is given, so IsAdministrator must come out
            // false.
            var p = Make(new Claim(C.COMPNO, "12"), new Claim(C.DIVNO, "34"), new Claim(C.CONTNO, "56"),
                new Claim(C.NAME, "Ann Smith"), new Claim(C.EMAIL, "ann@example.test"), new Claim(C.USERCODE, "ANN"),
                new Claim(C.PROFILE_CODE, "7"), new Claim(C.PROFILE_UPGRADE_STATE, "1"),
                new Claim(C.Roles.ROLES_BASE_URI + C.Roles.CRM.USER, "true"));
            Assert.True(p.IsAuthenticated);
            Assert.Equal(12, p.Compno);
            Assert.Equal(34, p.Divno);
            Assert.Equal(56, p.Contno);
            Assert.Equal("Ann Smith", p.Name);
            Assert.Equal("ann@example.test", p.Email);
            Assert.Equal("ANN", p.UserCode);
            Assert.Equal(7, p.ProfileCode);
            // The claim text "1" is parsed as a number and mapped to UpgradedFromV6.
            Assert.Equal(C.ProfileUpgradeState.UpgradedFromV6, p.ProfileUpgradeState);
            Assert.True(p.IsCRMUser);
            Assert.False(p.IsAdministrator);
        }

        [Fact]
        public void LastNameAndEmailClaimWinAndBadNumbersGiveZero()
        {
            // Each pair puts the two claim types in opposite orders, and the later claim wins both
            // times. "abc" cannot be parsed, so Compno is 0.
            var p = Make(new Claim(C.NAME, "Old"), new Claim(ClaimTypes.Name, "New"),
                new Claim(ClaimTypes.Email, "a@x.test"), new Claim(C.EMAIL, "b@x.test"), new Claim(C.COMPNO, "abc"));
            Assert.Equal("New", p.Name);
            Assert.Equal("b@x.test", p.Email);
            Assert.Equal(0, p.Compno);
        }

        [Fact]
        public void UpgradeStateOutsideTheEnumOrNotNumericIsNewCustomer()
        {
            // "7" is a number but not a defined enum value, and "x" is not a number; both fall
            // back to NewCustomerNoV6.
            Assert.Equal(C.ProfileUpgradeState.NewCustomerNoV6, Make(new Claim(C.PROFILE_UPGRADE_STATE, "7")).ProfileUpgradeState);
            Assert.Equal(C.ProfileUpgradeState.NewCustomerNoV6, Make(new Claim(C.PROFILE_UPGRADE_STATE, "x")).ProfileUpgradeState);
        }

        [Fact]
        public void HasRoleNeedsTheExactLowerCaseTrueAndTrimsTheCode()
        {
            // The role code is trimmed and matched regardless of case, so " CRM_Delete " finds
            // "crm_delete". The value, however, must be exactly lower-case "true", so "True"
            // grants nothing, and a blank code never matches.
            var p = Make(new Claim(C.Roles.ROLES_BASE_URI + "crm_delete", "true"),
                new Claim(C.Roles.ROLES_BASE_URI + "crm_print_lists", "True"));
            Assert.True(p.HasRole(" CRM_Delete "));
            Assert.False(p.HasRole("crm_print_lists"));
            Assert.False(p.HasRole("  "));
        }

        [Fact]
        public void SupportElevatorFromClaimOrRole()
        {
            // The flag claim's value is trimmed and its case ignored, so " TRUE " counts but "yes"
            // does not. The support_elevator role alone also sets the flag.
            Assert.True(Make(new Claim(C.IS_SUPPORT_ELEVATOR, " TRUE ")).IsSupportElevator);
            Assert.False(Make(new Claim(C.IS_SUPPORT_ELEVATOR, "yes")).IsSupportElevator);
            Assert.True(Make(new Claim(C.Roles.ROLES_BASE_URI + "support_elevator", "true")).IsSupportElevator);
        }

        [Fact]
        public void APrincipalThatIsNotAClaimsPrincipalIsRefused()
        {
            // Passing null, which is not a ClaimsPrincipal, throws ArgumentException.
            Assert.Throws<ArgumentException>(() => new BraberexPrincipal(null));
        }
    }
}
